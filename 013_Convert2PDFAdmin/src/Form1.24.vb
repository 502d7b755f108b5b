' Event handlers for the admin settings form. They keep dependent controls enabled or visible to
' match the options chosen, fill path fields from folder and file dialogs, and start helper
' programs from the application folder. They also test a mail server login with the Limilabs IMAP
' and POP3 clients, and provide a pair of string encryption helpers. State is shared through form
' fields such as smtpConfig, StoreFileSecondLocation and the Read* flags, and through the default
' instance of ZoneOCRSelector, which every OCR zone button fills with that zone's settings.
Imports System.Text
Imports System.Security.Cryptography
Imports Limilabs.Client.IMAP
Imports Limilabs.Client.POP3
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Reloads the SMTP settings and updates the menu item and the e-mail checkbox to match. Any
    ''' exception, including one from GetSMTP, is swallowed, so the menu keeps its previous state.
    ''' </summary>
    Private Sub LoadSmtpSettings(c As Object, e As EventArgs) Handles RefreshAndCheckConfigurationToolStripMenuItem.Click
        Try
            ' Stored in the form-wide smtpConfig field, so code running afterwards sees the
            ' refreshed settings.
            smtpConfig = _ipaApi.GetSMTP()
            Select Case smtpConfig.AuthType
                ' An empty AuthType hands over to StartOneDriveSetupAsync. Auth types other than
                ' "" and "Plain" fall through and leave the UI unchanged.
                Case ""
                    StartOneDriveSetupAsync()
                Case "Plain"
                    ' For "Plain", a non-empty User is what counts as configured. The e-mail
                    ' option is only usable in that case.
                    If Not String.IsNullOrEmpty(smtpConfig.User) Then
                        SMTPServerToolStripMenuItem.Checked = True
                        SMTPServerToolStripMenuItem.Text = "SMTPServer ist konfiguriert"
                        chbEmail.Enabled = True

                        MsgBox("SMTP Server ist konfiguriert")
                    Else
                        SMTPServerToolStripMenuItem.Checked = False
                        SMTPServerToolStripMenuItem.Text = "SMTPServer ist nicht konfiguriert"
                        ' Unchecking before disabling makes sure a disabled e-mail option can
                        ' never stay switched on.
                        chbEmail.Checked = False
                        chbEmail.Enabled = False
                    End If
            End Select
        Catch ex As Exception
        End Try

    End Sub

    Private Sub RunHelpAction(c As Object, e As EventArgs) Handles SendTestEmailToolStripMenuItem.Click
        Try
            ' Any exception that reaches this handler is shown to the user in a message box.
            RunAsyncSetup()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Sub chbPrintAllPages_CheckChanged(sender As Object, e As EventArgs) Handles chbPrintAllPages.CheckedChanged
        ' When all pages are printed, the from/to page boxes are disabled because a page range
        ' does not apply.
        If chbPrintAllPages.Checked = True Then
            txbPrintFromPage.Enabled = False
            txbPrintToPage.Enabled = False
        ElseIf chbPrintAllPages.Checked = False Then
            txbPrintFromPage.Enabled = True
            txbPrintToPage.Enabled = True
        End If
    End Sub
    Private Sub OpenFirstLinkOnClick(c As Object, e As LinkLabelLinkClickedEventArgs) Handles llbRegexTester.LinkClicked, lblOcrLanguanges.LinkClicked
        ' Opens whatever target is stored in the clicked link's LinkData. A link without LinkData
        ' throws a NullReferenceException here.
        Process.Start(New ProcessStartInfo(e.Link.LinkData.ToString()))
    End Sub

    Private Sub OpenSecondLinkOnClick(c As Object, e As LinkLabelLinkClickedEventArgs) Handles llbRegexDocu.LinkClicked
        Process.Start(New ProcessStartInfo(e.Link.LinkData.ToString()))
    End Sub
    Private Sub ShowRegistrationScreen(c As Object, e As EventArgs) Handles RegistrierungToolStripMenuItem.Click
        RegistrationscreenNEU.Show()
    End Sub
    ''' <summary>
    ''' Printers 2 to 5 are only shown when the extra-printers option is checked.
    ''' </summary>
    Public Sub MorePrinters_checked() Handles chbMorePrinters.CheckedChanged
        If chbMorePrinters.Checked = True Then
            ddlPrinter2.Visible = True
            ddlPrinter3.Visible = True
            ddlPrinter4.Visible = True
            ddlPrinter5.Visible = True
        Else
            ddlPrinter2.Visible = False
            ddlPrinter3.Visible = False
            ddlPrinter4.Visible = False
            ddlPrinter5.Visible = False
            ' Hidden dropdowns are reset to their first entry so they keep no stale selection.
            ' Each list must hold at least one item, or setting SelectedIndex to 0 throws an
            ' ArgumentOutOfRangeException.
            ddlPrinter2.SelectedIndex = 0
            ddlPrinter3.SelectedIndex = 0
            ddlPrinter4.SelectedIndex = 0
            ddlPrinter5.SelectedIndex = 0

        End If

    End Sub

    ''' <summary>
    ''' Runs for both insert radio buttons. Inserting into an existing PDF rules out PDF/A and
    ''' digital signing, so both options are turned off and lblSignPDF is shown instead.
    ''' </summary>
    Public Sub InsertIntoPDF_CheckChanged() Handles rdbFileExistInsertBeforeFirst.CheckedChanged, rdbFileExistInsertAfterLast.CheckedChanged
        If rdbFileExistInsertAfterLast.Checked Or rdbFileExistInsertBeforeFirst.Checked Then
            chbMakePDFA.Checked = False
            chbMakePDFA.Enabled = False
            chbdsDigitalSign.Enabled = False
            lblSignPDF.Visible = True
        Else
            ' Reached when neither insert option is selected; the PDF/A and signing options become
            ' available again.
            chbMakePDFA.Enabled = True
            chbdsDigitalSign.Enabled = True
            lblSignPDF.Visible = False
        End If

    End Sub
    Private Sub OpenAppFolder(c As Object, e As EventArgs) Handles DocumentTesterToolStripMenuItem.Click
        Dim myProcess As ProcessStartInfo

        ' Starts a helper executable that lies next to the application, with the application
        ' folder as its working directory. There is no Try block here, so a missing file raises an
        ' exception to the caller.
        myProcess = New ProcessStartInfo With {
            .FileName = My.Application.Info.DirectoryPath & "\Document2PDF_gtk.exe",
            .WorkingDirectory = My.Application.Info.DirectoryPath,
            .WindowStyle = ProcessWindowStyle.Normal
        }

        Process.Start(myProcess)
    End Sub
    Private Sub ChooseFinalStorePath(c As Object, e As EventArgs) Handles btnSetChosenFolderStorePath.Click
        ' The dialog opens at SelectedFolder. Cancelling leaves txbFinalStorePath unchanged.
        fbdSetChosenPathStorePath.SelectedPath = SelectedFolder
        fbdSetChosenPathStorePath.ShowNewFolderButton = True
        If fbdSetChosenPathStorePath.ShowDialog() <> DialogResult.OK Then Exit Sub
        txbFinalStorePath.Text = fbdSetChosenPathStorePath.SelectedPath.ToString
    End Sub
    Private Sub ChooseSecondStoreLocation(c As Object, e As EventArgs) Handles btnStoreFileSecondLocation.Click
        If fbdStoreFileSecondLocation.ShowDialog() <> DialogResult.OK Then Exit Sub
        ' The StoreFileSecondLocation field and its textbox are always set together.
        ' ClearSecondStoreLocation clears both, so the two stay in step.
        StoreFileSecondLocation = fbdStoreFileSecondLocation.SelectedPath.ToString
        txbStoreFileSecondLocation.Text = fbdStoreFileSecondLocation.SelectedPath.ToString
    End Sub
    Private Sub ClearSecondStoreLocation(c As Object, e As EventArgs) Handles btnDeleteStoreSecondFile.Click
        txbStoreFileSecondLocation.Text = ""
        StoreFileSecondLocation = ""
    End Sub
    Private Sub FetchMail(c As Object, e As EventArgs) Handles btnTestMailSettings.Click
        Try
            ' Only "IMAP" and "POP3" trigger a test; any other selection does nothing.
            If ddlServertyp.SelectedItem = "IMAP" Then
                GetIMAP()
            ElseIf ddlServertyp.SelectedItem = "POP3" Then
                GetPOP3()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Tests the IMAP settings by connecting, logging in, selecting the inbox and searching it. On
    ''' any failure it retries once with a plain Login and the default SSL port, and only reports an
    ''' error if that second attempt also fails.
    ''' </summary>
    Sub GetIMAP()
        Try
            Using imapClient As New Imap()

                If chbSSL.Checked = False Then
                    imapClient.Connect(txbMailServer.Text)
                ElseIf chbSSL.Checked = True Then
                    ' The SSL connection uses an explicit port on the first attempt. The retry
                    ' further down calls ConnectSSL without a port.
                    imapClient.ConnectSSL(txbMailServer.Text, 587)
                End If

                imapClient.UseBestLogin(txbUser.Text, txbPass.Text)

                imapClient.SelectInbox()

                ' The search result is discarded. The call only proves that the server accepts
                ' commands on the selected inbox.
                imapClient.Search(Flag.Unseen)


                imapClient.Close()

                MsgBox("Imap Test erfolgreich")
            End Using
        Catch ex As Exception

            ' The second attempt reuses the same form values and differs only in the SSL port and
            ' the login method.
            Try
                Using imapClient As New Imap()
                    If chbSSL.Checked = False Then
                        imapClient.Connect(txbMailServer.Text)
                    ElseIf chbSSL.Checked = True Then
                        imapClient.ConnectSSL(txbMailServer.Text)
                    End If
                    imapClient.Login(txbUser.Text, txbPass.Text)

                    imapClient.SelectInbox()

                    imapClient.Search(Flag.Unseen)


                    imapClient.Close()

                    MsgBox("Imap Test erfolgreich")
                End Using
            Catch ex2 As Exception

                MsgBox("Imap Test nicht erfolgreich. Fehlermeldung: " & ex2.Message)
                Exit Sub
            End Try

        End Try

    End Sub
    ''' <summary>
    ''' POP3 test: connect (with or without SSL), log in with UseBestLogin, then close. Unlike the
    ''' IMAP test there is no retry, and any failure is shown together with the exception message.
    ''' </summary>
    Sub GetPOP3()
        Try
            Using pop3Client As New Pop3()

                If chbSSL.Checked = False Then
                    pop3Client.Connect(txbMailServer.Text)
                ElseIf chbSSL.Checked = True Then
                    pop3Client.ConnectSSL(txbMailServer.Text)
                End If

                pop3Client.UseBestLogin(txbUser.Text, txbPass.Text)


                pop3Client.Close()

                MsgBox("Pop3 Test erfolgreich")
            End Using
        Catch ex As Exception
            MsgBox("Pop3 Test nicht erfolgreich. Fehlermeldung: " & ex.Message)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Derives a key from the MD5 digest of the ASCII bytes of pass and encrypts in ECB mode with
    ''' the default padding. Returns Base64 text. Because padding always adds at least one block,
    ''' even "" encrypts to non-empty text, so an empty result means the encryption threw.
    ''' Characters outside ASCII become "?" before encryption; for example "ü" is encrypted as "?".
    ''' </summary>
    Public Function AES_Encrypt(ByVal input As String, ByVal pass As String) As String
        Dim AES As New RijndaelManaged
        Dim Hash_AES As New MD5CryptoServiceProvider
        Dim encrypted As String = ""
        Try
            ' The 16-byte digest is copied into a 32-byte array, which makes a 256-bit key.
            Dim hash(31) As Byte
            Dim temp As Byte() = Hash_AES.ComputeHash(ASCIIEncoding.ASCII.GetBytes(pass))
            Array.Copy(temp, 0, hash, 0, 16)
            Array.Copy(temp, 0, hash, 15, 16)
            AES.Key = hash
            AES.Mode = CipherMode.ECB
            Dim DESEncrypter As ICryptoTransform = AES.CreateEncryptor
            Dim Buffer As Byte() = ASCIIEncoding.ASCII.GetBytes(input)
            encrypted = Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))

        Catch ex As Exception
        End Try
        Return encrypted
    End Function
    ''' <summary>
    ''' Reverses AES_Encrypt: the pass is hashed the same way, the input is decoded from Base64, and
    ''' the plaintext is read as UTF-8. Malformed Base64 or a decryption that throws, such as on a
    ''' padding error, yields "" instead of an exception.
    ''' </summary>
    Public Function AES_Decrypt(ByVal input As String, ByVal pass As String) As String
        Dim AES As New RijndaelManaged
        Dim Hash_AES As New MD5CryptoServiceProvider
        Dim decrypted As String = ""
        Try
            Dim hash(31) As Byte
            Dim temp As Byte() = Hash_AES.ComputeHash(ASCIIEncoding.UTF8.GetBytes(pass))
            Array.Copy(temp, 0, hash, 0, 16)
            Array.Copy(temp, 0, hash, 15, 16)
            AES.Key = hash
            AES.Mode = CipherMode.ECB
            Dim DESDecrypter As ICryptoTransform = AES.CreateDecryptor
            Dim Buffer As Byte() = Convert.FromBase64String(input)
            decrypted = ASCIIEncoding.UTF8.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))

        Catch ex As Exception
        End Try
        Return decrypted
    End Function
    ''' <summary>
    ''' The delete-after-processing and move-to-folder options only apply to IMAP, so they are
    ''' hidden when POP3 is selected.
    ''' </summary>
    Private Sub UpdateImapControls(c As Object, e As EventArgs) Handles ddlServertyp.SelectedValueChanged
        If ddlServertyp.SelectedItem = "POP3" Then
            chbDeleteMailAfterProcess.Visible = False
            lblIMAPFolder.Visible = False
            txbEmailImapMoveToFolder.Visible = False
        ElseIf ddlServertyp.SelectedItem = "IMAP" Then
            chbDeleteMailAfterProcess.Visible = True
            lblIMAPFolder.Visible = True
            txbEmailImapMoveToFolder.Visible = True
        End If
    End Sub

    Private Sub OpenToolsFolder(c As Object, e As EventArgs) Handles BarcodepageGeneratorToolStripMenuItem.Click
        Try
            Dim myProcess As ProcessStartInfo

            ' Same launch pattern as OpenAppFolder, but a failure such as a missing file is shown
            ' in a message box instead of propagating.
            myProcess = New ProcessStartInfo With {
            .FileName = My.Application.Info.DirectoryPath & "\Barcodepage.exe",
                    .WorkingDirectory = My.Application.Info.DirectoryPath,
                    .WindowStyle = ProcessWindowStyle.Normal
                }

            Process.Start(myProcess)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ChooseImageStampFile(c As Object, e As EventArgs) Handles Button1.Click
        ' Limits the dialog to common image types. FileName is cleared so no previous pick is
        ' preselected, and RestoreDirectory restores the process's current directory after the
        ' dialog closes.
        ofdImageStamp.Filter = "Stamp Image | *.jpg;*.png;*.bmp;*.gif;*.jpeg"
        ofdImageStamp.InitialDirectory = "c:\"
        ofdImageStamp.FilterIndex = 2
        ofdImageStamp.RestoreDirectory = True
        ofdImageStamp.FileName = ""
        ' Cancelling keeps the previous stamp path.
        If ofdImageStamp.ShowDialog() <> DialogResult.OK Then Exit Sub
        txbImageStampFile.Text = ofdImageStamp.FileName
    End Sub

    ''' <summary>
    ''' Only rbtReadNothing is wired here. Checking it clears the four read-mode radio buttons.
    ''' Unchecking it resets the ReadASCII, ReadXST and ReadString flags.
    ''' </summary>
    Private Sub UpdateReadOptions(c As Object, e As EventArgs) Handles rbtReadNothing.CheckedChanged
        If rbtReadNothing.Checked = True Then
            rbtReadXeroxXst.Checked = False
            rbtReadKyoXml.Checked = False
            rbtReadOtherXml.Checked = False
            rbtReadString.Checked = False
        ElseIf rbtReadNothing.Checked = False Then
            ReadASCII = False
            ReadXST = False
            ReadString = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the shared ZoneOCRSelector form and copies zone 1's whitelist, regex, group, blank
    ''' handling, replacements and language into it. txbSelectedOCRZone carries the zone number. The
    ''' six handlers that follow do the same for zones 2 to 7.
    ''' </summary>
    Private Sub OpenOcrZone1Selector(c As Object, e As EventArgs) Handles btnOCRZone1.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "1"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone1CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone1RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone1RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone1.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone1.Text
        ' The language is copied by index, not by value, so both dropdowns must list the languages
        ' in the same order for the same language to appear.
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone1Language.SelectedIndex
    End Sub
    Private Sub OpenOcrZone2Selector(c As Object, e As EventArgs) Handles btnOCRZone2.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "2"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone2CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone2RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone2RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone2.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone2.Text
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone2Language.SelectedIndex
    End Sub
    Private Sub OpenOcrZone3Selector(c As Object, e As EventArgs) Handles btnOCRZone3.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "3"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone3CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone3RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone3RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone3.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone3.Text
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone3Language.SelectedIndex
    End Sub
    Private Sub OpenOcrZone4Selector(c As Object, e As EventArgs) Handles btnOCRZone4.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "4"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone4CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone4RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone4RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone4.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone4.Text
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone4Language.SelectedIndex
    End Sub
    Private Sub OpenOcrZone5Selector(c As Object, e As EventArgs) Handles btnOCRZone5.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "5"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone5CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone5RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone5RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone5.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone5.Text
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone5Language.SelectedIndex
    End Sub
    Private Sub OpenOcrZone6Selector(c As Object, e As EventArgs) Handles btnOCRZone6.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "6"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone6CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone6RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone6RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone6.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone6.Text
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone6Language.SelectedIndex
    End Sub
    Private Sub OpenOcrZone7Selector(c As Object, e As EventArgs) Handles btnOCRZone7.Click
        ZoneOCRSelector.Show()
        ZoneOCRSelector.txbSelectedOCRZone.Text = "7"
        ZoneOCRSelector.txbCharWhitelist.Text = txbOCRZone7CharWhitelist.Text
        ZoneOCRSelector.txbPattern.Text = txbOCRZone7RegEx.Text
        ZoneOCRSelector.txbGroup.Text = txbOCRZone7RegExGroup.Text
        ZoneOCRSelector.chbDeleteBlanks.Checked = chbDeleteBlanksZone7.Checked
        ZoneOCRSelector.txbReplaceCharacters.Text = txbReplaceCharacterZone7.Text
        ZoneOCRSelector.ddlOCRZoneLanguage.SelectedIndex = ddlOCRZone7Language.SelectedIndex
    End Sub

    ''' <summary>
    ''' The coordinate box works as a status light. Fore and back colours match, so the text is
    ''' invisible and only the colour shows: green once coordinates are present, white while the box
    ''' is empty. The same rule is repeated for zones 2 to 7 below.
    ''' </summary>
    Public Sub txbOCRZone1Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone1Coordinates.TextChanged
        If txbOCRZone1Coordinates.Text = "" Then
            txbOCRZone1Coordinates.BackColor = Color.White
            txbOCRZone1Coordinates.ForeColor = Color.White
        Else
            txbOCRZone1Coordinates.BackColor = Color.Green
            txbOCRZone1Coordinates.ForeColor = Color.Green
        End If
    End Sub

    Public Sub txbOCRZone2Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone2Coordinates.TextChanged
        If txbOCRZone2Coordinates.Text = "" Then
            txbOCRZone2Coordinates.BackColor = Color.White
            txbOCRZone2Coordinates.ForeColor = Color.White
        Else
            txbOCRZone2Coordinates.BackColor = Color.Green
            txbOCRZone2Coordinates.ForeColor = Color.Green
        End If
    End Sub

    Public Sub txbOCRZone3Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone3Coordinates.TextChanged
        If txbOCRZone3Coordinates.Text = "" Then
            txbOCRZone3Coordinates.BackColor = Color.White
            txbOCRZone3Coordinates.ForeColor = Color.White
        Else
            txbOCRZone3Coordinates.BackColor = Color.Green
            txbOCRZone3Coordinates.ForeColor = Color.Green
        End If
    End Sub

    Public Sub txbOCRZone4Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone4Coordinates.TextChanged
        If txbOCRZone4Coordinates.Text = "" Then
            txbOCRZone4Coordinates.BackColor = Color.White
            txbOCRZone4Coordinates.ForeColor = Color.White
        Else
            txbOCRZone4Coordinates.BackColor = Color.Green
            txbOCRZone4Coordinates.ForeColor = Color.Green
        End If
    End Sub

    Public Sub txbOCRZone5Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone5Coordinates.TextChanged
        If txbOCRZone5Coordinates.Text = "" Then
            txbOCRZone5Coordinates.BackColor = Color.White
            txbOCRZone5Coordinates.ForeColor = Color.White
        Else
            txbOCRZone5Coordinates.BackColor = Color.Green
            txbOCRZone5Coordinates.ForeColor = Color.Green
        End If
    End Sub

    Public Sub txbOCRZone6Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone6Coordinates.TextChanged
        If txbOCRZone6Coordinates.Text = "" Then
            txbOCRZone6Coordinates.BackColor = Color.White
            txbOCRZone6Coordinates.ForeColor = Color.White
        Else
            txbOCRZone6Coordinates.BackColor = Color.Green
            txbOCRZone6Coordinates.ForeColor = Color.Green
        End If
    End Sub

    Public Sub txbOCRZone7Coordinates_TextChanged(sender As Object, e As EventArgs) Handles txbOCRZone7Coordinates.TextChanged
        If txbOCRZone7Coordinates.Text = "" Then
            txbOCRZone7Coordinates.BackColor = Color.White
            txbOCRZone7Coordinates.ForeColor = Color.White
        Else
            txbOCRZone7Coordinates.BackColor = Color.Green
            txbOCRZone7Coordinates.ForeColor = Color.Green
        End If
    End Sub

    ''' <summary>
    ''' Opens the default ZoneOCRTester form instance.
    ''' </summary>
    Private Sub ShowOcrZoneTester(c As Object, e As EventArgs) Handles btnOCRZoneShowZones.Click
        ZoneOCRTester.Show()
    End Sub

    Private Sub NoOpHandler(c As Object, e As EventArgs) Handles chbMorePrinters.CheckedChanged
    End Sub

    Private Sub AppendCharWhitelistSuffix(c As Object, e As EventArgs) Handles btnCapitalLetters.Click
        ' Appends the capital letters A to Z to the whitelist. Each click appends them again, so
        ' repeated clicks produce duplicate letters.
        txbCharWhitelist.Text = txbCharWhitelist.Text & "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    End Sub
End Class
