' Form1 reacts to changes on the settings form. Checkbox handlers show, hide or enable groups of
' related controls. Link labels load sample metafile text, and folder dialogs fill path boxes. The
' three counter-digit boxes write shared digit fields and zero-padded preview labels. A prompt
' sets the scan counter of SelectedFolder through _ipaApi, the five printer drop-downs are filled
' from the installed printers, and a menu item launches a bundled SMTP server program. Most
' failures are passed to Logging together with the name of the current method.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.ServiceProcess
Imports System.Net.Mail
Imports Microsoft.Win32
Imports ConfigDatabase
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Sockets
Imports System.Drawing.Printing
Imports System.Runtime


Partial Public Class Form1
    Inherits Form

#Region "Set Form Elements DEU 2024-09-(25)"

    ''' <summary>
    ''' Overwrites whatever is in txbMetafileText with the XML sample returned by
    ''' xmlExamplemetafile. If that call throws, the box keeps its old text and the error is logged
    ''' under this method's name.
    ''' </summary>
    Private Sub LoadMetafileTextSample(c As Object, e As LinkLabelLinkClickedEventArgs) Handles llbExampleXML.LinkClicked

        Try
            txbMetafileText.Text = xmlExamplemetafile()
        Catch ex As Exception
            Logging("Error: " & ex.Message, "", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Works like the XML sample loader but takes its text from txtExampleMetafile. It also
    ''' replaces any text the user has already typed into txbMetafileText.
    ''' </summary>
    Private Sub LoadMetafileTextTemplate(c As Object, e As LinkLabelLinkClickedEventArgs) Handles llbExampleTXT.LinkClicked

        Try
            txbMetafileText.Text = txtExampleMetafile()
        Catch ex As Exception
            Logging("Error: " & ex.Message, "", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Shows or hides every extended LDAP control as one group: five root and five server label and
    ''' textbox pairs, plus the search value, logged-in-user and additional-field controls. Hiding
    ''' clears the text of only txbLDAProot and txbLDAPSearchvalue. Roots 2 to 5, all server boxes
    ''' and the additional field keep their text while hidden.
    ''' </summary>
    Private Sub UpdateLdapSettingsVisibility(c As Object, e As EventArgs) Handles chbErweiterteLDAPEinstellungen.CheckedChanged
        If chbErweiterteLDAPEinstellungen.Checked = True Then

            lblLDAPRoot.Visible = True
            lblLDAPRoot2.Visible = True
            lblLDAPRoot3.Visible = True
            lblLDAPRoot4.Visible = True
            lblLDAPRoot5.Visible = True


            txbLDAProot.Visible = True
            txbLDAProot2.Visible = True
            txbLDAProot3.Visible = True
            txbLDAProot4.Visible = True
            txbLDAProot5.Visible = True

            lblLDAPserver.Visible = True
            lblLDAPserver2.Visible = True
            lblLDAPserver3.Visible = True
            lblLDAPserver4.Visible = True
            lblLDAPserver5.Visible = True

            txbLDAPserver.Visible = True
            txbLDAPserver2.Visible = True
            txbLDAPserver3.Visible = True
            txbLDAPserver4.Visible = True
            txbLDAPserver5.Visible = True

            lblLDAPExample.Visible = True
            lblLDAPping.Visible = True
            lblLDAPSearchvalue.Visible = True
            txbLDAPSearchvalue.Visible = True
            lblLDAPSearchvalueExample.Visible = True

            lblLDAPLoggedInUSerFromVar.Visible = True
            ddlLoggedInUserFromVar.Visible = True

            lblLDAPAdditionalField.Visible = True
            txbLDAPAdditionalField.Visible = True

        Else

            lblLDAPRoot.Visible = False
            lblLDAPRoot2.Visible = False
            lblLDAPRoot3.Visible = False
            lblLDAPRoot4.Visible = False
            lblLDAPRoot5.Visible = False

            txbLDAProot.Visible = False
            txbLDAProot2.Visible = False
            txbLDAProot3.Visible = False
            txbLDAProot4.Visible = False
            txbLDAProot5.Visible = False

            lblLDAPExample.Visible = False
            lblLDAPping.Visible = False
            lblLDAPSearchvalue.Visible = False
            txbLDAPSearchvalue.Visible = False
            lblLDAPSearchvalueExample.Visible = False

            lblLDAPAdditionalField.Visible = False
            txbLDAPAdditionalField.Visible = False


            ' These two boxes are emptied on hide, so turning the option back on shows them blank.
            txbLDAProot.Text = ""
            txbLDAPSearchvalue.Text = ""

            '28.07.2022 Multiserver
            lblLDAPserver.Visible = False
            lblLDAPserver2.Visible = False
            lblLDAPserver3.Visible = False
            lblLDAPserver4.Visible = False
            lblLDAPserver5.Visible = False

            txbLDAPserver.Visible = False
            txbLDAPserver2.Visible = False
            txbLDAPserver3.Visible = False
            txbLDAPserver4.Visible = False
            txbLDAPserver5.Visible = False

            lblLDAPLoggedInUSerFromVar.Visible = False
            ddlLoggedInUserFromVar.Visible = False


        End If
    End Sub


    ''' <summary>
    ''' Toggles the barcode labels, type and variable drop-downs, and the factor, position and value
    ''' boxes together with the checkbox. Their contents are left as they are, so values entered
    ''' earlier come back when the box is re-checked.
    ''' </summary>
    Private Sub UpdateAddBarcodeVisibility(c As Object, e As EventArgs) Handles chbAddBarcode.CheckedChanged
        If chbAddBarcode.Checked = True Then
            lblAddBarcode1.Visible = True
            lblAddBarcode2.Visible = True
            lblAddBarcode3.Visible = True
            lblAddBarcode4.Visible = True
            lblAddBarcode5.Visible = True
            lblAddBarcode6.Visible = True
            ddlAddBarcodeBarcodeType.Visible = True
            ddlAddBarcodeVariables.Visible = True
            txbAddBarcodeFaktor.Visible = True
            txbAddBarcodeTop.Visible = True
            txbAddBarcodeTopLeft.Visible = True
            txbAddBarcodeValue.Visible = True

        Else
            lblAddBarcode1.Visible = False
            lblAddBarcode2.Visible = False
            lblAddBarcode3.Visible = False
            lblAddBarcode4.Visible = False
            lblAddBarcode5.Visible = False
            lblAddBarcode6.Visible = False
            ddlAddBarcodeBarcodeType.Visible = False
            ddlAddBarcodeVariables.Visible = False
            txbAddBarcodeFaktor.Visible = False
            txbAddBarcodeTop.Visible = False
            txbAddBarcodeTopLeft.Visible = False
            txbAddBarcodeValue.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' When checked, the metafile takes the same path as the file, so the custom path box and its
    ''' variable list are disabled. The path box is also emptied. Unchecking only re-enables them
    ''' and does not restore the cleared path.
    ''' </summary>
    Private Sub UpdateMetafileStorePathState(c As Object, e As EventArgs) Handles chbMetafileStorePathLikeFile.CheckedChanged
        If chbMetafileStorePathLikeFile.Checked = True Then
            txbMetafileStorePath.Enabled = False
            ddlMetaFileStoreVariables.Enabled = False
            txbMetafileStorePath.Text = ""

        Else
            txbMetafileStorePath.Enabled = True
            ddlMetaFileStoreVariables.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the scan log path, filename, variable and browse controls. Hiding them leaves
    ''' their text in place.
    ''' </summary>
    Private Sub UpdateScanlogVisibility(c As Object, e As EventArgs) Handles chbScanlog.CheckedChanged
        If chbScanlog.Checked = True Then
            txbScanlogPfad.Visible = True
            txbScanlogVariables.Visible = True
            llbScanlog1.Visible = True
            ddlScanlogVariables.Visible = True
            llbScanlog2.Visible = True
            txbScanlogFilename.Visible = True
            btnScanlog.Visible = True
            lblScanlog3.Visible = True

        Else
            txbScanlogPfad.Visible = False
            txbScanlogVariables.Visible = False
            llbScanlog1.Visible = False
            ddlScanlogVariables.Visible = False
            llbScanlog2.Visible = False
            txbScanlogFilename.Visible = False
            btnScanlog.Visible = False
            lblScanlog3.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Only the Visible flags change here. Checkbox states underneath, such as
    ''' chbMetafileStorePathLikeFile and its disabling of the path box, persist while the group is
    ''' hidden.
    ''' </summary>
    Private Sub UpdateMetafileOptionsVisibility(c As Object, e As EventArgs) Handles chbCreateMetafile.CheckedChanged
        If chbCreateMetafile.Checked = True Then
            txbMetafileText.Visible = True
            txbMetafileStorePath.Visible = True
            txbMetafileNameExtension.Visible = True
            llbExampleXML.Visible = True
            llbExampleTXT.Visible = True
            ddlMetaFileTextVariables.Visible = True
            llbMetadatei1.Visible = True
            chbMetafileStorePathLikeFile.Visible = True
            ddlMetaFileStoreVariables.Visible = True
            chbAttachMetadataFileToPDF.Visible = True
            chbSwissQr.Visible = True
            chbOverwriteMetadataFileIfExists.Visible = True
            chbExtendMetadataFileIfExists.Visible = True

        Else
            txbMetafileText.Visible = False
            txbMetafileStorePath.Visible = False
            txbMetafileNameExtension.Visible = False
            llbExampleXML.Visible = False
            llbExampleTXT.Visible = False
            ddlMetaFileTextVariables.Visible = False
            llbMetadatei1.Visible = False
            chbMetafileStorePathLikeFile.Visible = False
            ddlMetaFileStoreVariables.Visible = False
            chbAttachMetadataFileToPDF.Visible = False
            chbSwissQr.Visible = False
            chbOverwriteMetadataFileIfExists.Visible = False
            chbExtendMetadataFileIfExists.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' If the dialog is cancelled, the handler exits and txbBackup keeps its previous path.
    ''' </summary>
    Private Sub BrowseBackupFolder(c As Object, e As EventArgs) Handles btnBackupSelectPath.Click
        If fbdBackup.ShowDialog() <> DialogResult.OK Then Exit Sub
        txbBackup.Text = fbdBackup.SelectedPath
    End Sub

    ''' <summary>
    ''' Toggles the backup path label, textbox and browse button. A path already entered survives
    ''' hiding.
    ''' </summary>
    Private Sub UpdateBackupVisibility(c As Object, e As EventArgs) Handles chbBackup.CheckedChanged
        If chbBackup.Checked = True Then
            lblBackup1.Visible = True
            txbBackup.Visible = True
            lblBackup2.Visible = True
            btnBackupSelectPath.Visible = True

        Else
            lblBackup1.Visible = False
            txbBackup.Visible = False
            lblBackup2.Visible = False
            btnBackupSelectPath.Visible = False

        End If
    End Sub



    ''' <summary>
    ''' Fills txbScanlogPfad only when the dialog returns OK. Cancelling changes nothing.
    ''' </summary>
    Private Sub BrowseScanlogFolder(c As Object, e As EventArgs) Handles btnScanlog.Click
        If fbdScanlog.ShowDialog() <> DialogResult.OK Then Exit Sub
        txbScanlogPfad.Text = fbdScanlog.SelectedPath

    End Sub

    ''' <summary>
    ''' All three digit boxes share this one handler, so typing in any of them re-evaluates all
    ''' three fields and refreshes all three previews. An empty box keeps that field's previous
    ''' value. Non-numeric or negative input becomes 1. For example, "3" gives a preview of "001",
    ''' while "abc" or "-2" gives "1".
    ''' </summary>
    Sub folderCounterDigitsChange(sender As Object, e As EventArgs) Handles txbFolderCounterDigits.TextChanged, txbMainCounterDigits.TextChanged, txbTotalpageCounterDigits.TextChanged

        ' Each box is compared with this empty string to decide whether its previous digit count
        ' should be kept.
        Const String_empty As String = ""


        Try
            '2024-03-08 changed to int32.tryparse not ToInt32 (Error when not a number is entered)
            If txbFolderCounterDigits.Text = String_empty Then
                'Do nothing
            ElseIf Int32.TryParse(txbFolderCounterDigits.Text, folderCounterDigits) = False OrElse CInt(folderCounterDigits) < 0 Then
                ' TryParse has written 0 to the field on failure, and this line replaces that 0,
                ' or a negative value, with 1.
                folderCounterDigits = 1
            End If
            If txbMainCounterDigits.Text = String_empty Then
                'Do nothing
            ElseIf Int32.TryParse(txbMainCounterDigits.Text, mainCounterDigits) = False OrElse CInt(mainCounterDigits) < 0 Then
                mainCounterDigits = 1
            End If
            If txbTotalpageCounterDigits.Text = String_empty Then
                'Do nothing
            ElseIf Int32.TryParse(txbTotalpageCounterDigits.Text, totalpageCounterDigits) = False OrElse CInt(totalpageCounterDigits) < 0 Then
                totalpageCounterDigits = 1
            End If

        Catch ex As Exception
            'Reset value to 1
            folderCounterDigits = 1
            ' If anything in the parsing block throws, all three fields go back to 1, not just the
            ' one being edited.
            mainCounterDigits = 1
            totalpageCounterDigits = 1
        End Try

        'Example for folderCounter
        lblFolderCounterDigitsExample.Text = "1"
        ' Each preview is reset to a single "1" before padding, so repeated edits don't pile up
        ' zeros.
        lblMainCounterDigitsExample.Text = "1"
        lblTotalpageCounterDigitsExample.Text = "1"
        ' PadLeft pads to the total width, so 4 digits gives "0001". A width of 0 or 1 leaves "1"
        ' unchanged because the string already has length 1.
        lblFolderCounterDigitsExample.Text = lblFolderCounterDigitsExample.Text.PadLeft(CInt(folderCounterDigits), "0"c)
        lblMainCounterDigitsExample.Text = lblMainCounterDigitsExample.Text.PadLeft(CInt(mainCounterDigits), "0"c)
        lblTotalpageCounterDigitsExample.Text = lblTotalpageCounterDigitsExample.Text.PadLeft(CInt(totalpageCounterDigits), "0"c)

    End Sub

    ''' <summary>
    ''' Asks for a start value in the display language and stores it as the scan counter of
    ''' SelectedFolder. An empty entry, or a cancelled box (which also returns an empty string),
    ''' does nothing.
    ''' </summary>
    Private Sub PromptScanCounter(c As Object, e As EventArgs) Handles btnSetFolderCounterValue.Click

        ' Only "DE" and "EN" prompt. Any other Anzeigesprache value falls to Case Else and the
        ' click has no effect.
        Select Case Anzeigesprache
            Case "DE"


                Dim str1 As String = InputBox("Bitte geben Sie den Startwert ein.", "Folgezähler", "")
                If str1 <> "" Then
                    Dim val As Integer = 0
                    Dim result As Boolean = Integer.TryParse(str1, val)

                    If result = False Then
                        ' -1 marks input that is not a whole number. A typed -1 is treated the
                        ' same way, so the counter cannot be set to -1 from here.
                        val = -1
                    End If

                    If val <> -1 Then
                        ' Path.GetFullPath turns a relative SelectedFolder into an absolute path
                        ' against the process's current directory before the API call.
                        _ipaApi.SetScansCounter(Path.GetFullPath(SelectedFolder), val, "")
                    End If

                    MsgBox("Wert geändert", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Folgezähler")

                End If


            Case "EN"

                Dim str1 As String = InputBox("Please enter the start value.", "Folgezähler", "")
                If str1 <> "" Then
                    Dim val As Integer = 0
                    Dim result As Boolean = Integer.TryParse(str1, val)

                    If result = False Then
                        val = -1
                    End If

                    If val <> -1 Then
                        ' This is the same counter update as the German branch, with only the
                        ' prompt and message text differing.
                        _ipaApi.SetScansCounter(Path.GetFullPath(SelectedFolder), val, "")
                    End If

                    MsgBox("Value changed", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Folgezähler")

                End If

            ' No prompt or message is shown for other languages.
            Case Else

        End Select

    End Sub

    'Hilfe
    Private Sub OpenWebsite(c As Object, e As EventArgs) Handles IchHabeEineFrageRufenSieMichZurückToolStripMenuItem.Click
        'Open Form
        System.Diagnostics.Process.Start("https://forms.office.com/r/ExampleForm")

    End Sub

    ''' <summary>
    ''' Process.Start with a web address hands it to the system's default handler, normally the
    ''' browser.
    ''' </summary>
    Private Sub OpenDocumentation(c As Object, e As EventArgs) Handles RemotesupporttoolStartenToolStripMenuItem.Click
        'Open Support
        System.Diagnostics.Process.Start("https://www.vendor.example/support/")

    End Sub


#End Region

#Region " Printer"

    ''' <summary>
    ''' Fills the main drop-down and the four additional printer drop-downs with the same entries.
    ''' Nothing is cleared first, so a second call would append the entries again.
    ''' </summary>
    Private Sub LoadPrinterLists()
        Try

            'Den ersten Eintrag bei Drucker (Standard) leer lassen
            ddlPrinter.Items.Add("")

            ' The additional lists also start with an empty entry, so index 0 means the same thing
            ' in all five lists.
            ddlPrinter2.Items.Add("")
            ddlPrinter3.Items.Add("")
            ddlPrinter4.Items.Add("")
            ddlPrinter5.Items.Add("")

            '28.07.2022 multiserver changed 
            'install all printers in printer dropdown

            For Each p As String In PrinterSettings.InstalledPrinters

                ' Every installed printer is added to all five lists in the same order, so a given
                ' index refers to the same printer in each list. If enumeration throws partway,
                ' the lists keep whatever was added before the error is logged.
                ddlPrinter.Items.Add(p)

                ddlPrinter2.Items.Add(p)
                ddlPrinter3.Items.Add(p)
                ddlPrinter4.Items.Add(p)
                ddlPrinter5.Items.Add(p)
            Next


        Catch ex As Exception
            Logging("Error: " & ex.Message, "", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

#End Region

#Region "SMTP Server"

    ''' <summary>
    ''' Starts smtpserver.exe only while the menu item is unchecked. Any failure is reported with a
    ''' message box instead of the Logging call used elsewhere in this form.
    ''' </summary>
    Private Sub StartConverterProcess(c As Object, e As EventArgs) Handles SMTPServerToolStripMenuItem.Click

        Try
            If SMTPServerToolStripMenuItem.Checked = False Then
                Dim myprocess As New Process

                ' The path is built by appending "\smtpserver\smtpserver.exe" to appPath, so
                ' appPath is expected without a trailing backslash. No arguments are passed to the
                ' program.
                Process.Start(appPath & "\smtpserver\smtpserver.exe", "")

            End If

        Catch ex As Exception
            MsgBox("xx")
        End Try

    End Sub

#End Region

End Class
