' Event handlers for the main admin form. Most handlers react to menu items, buttons and check
' boxes by switching module-level flags, showing or hiding dependent controls, or opening helper
' forms. Each settings toggle reads the menu item's current checked state, flips both the flag and
' the check mark itself, then overwrites a small text file in the startup folder with one
' "Key+Value#" entry. SendNotificationEmail loads the SMTP configuration from _ipaApi on first use
' and caches it in smtpConfig for later calls. It then sends either through an SMTP session with
' password login or through pelvozo.OtherFunctions for OAuth2.
Imports System.Threading
Imports LicenseSpring
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub AppendToCharWhitelist1(sender As Object, e As EventArgs) Handles btnSmallLetters.Click
        ' Each click appends the range again with no duplicate check, so two clicks give "a-za-z".
        txbCharWhitelist.Text = txbCharWhitelist.Text + "a-z"
    End Sub

    Private Sub AppendToCharWhitelist2(sender As Object, e As EventArgs) Handles btnAddDigits.Click
        txbCharWhitelist.Text = txbCharWhitelist.Text + "0-9"
    End Sub

    Private Sub AppendToCharWhitelist3(sender As Object, e As EventArgs) Handles btnAddUmlauts.Click
        ' Adds the German umlauts and ß as single characters, not as a range.
        txbCharWhitelist.Text = txbCharWhitelist.Text + "äöüßÄÖÜ"
    End Sub

    Private Sub OnOcrActiveChecked(sender As Object, e As EventArgs) Handles chbOcrActive.CheckedChanged
        Dim checkbStatus = chbOcrActive.Checked
    End Sub

    Private Sub ShowXmlRegexTest(sender As Object, e As EventArgs) Handles btnXmlTest.Click
        ' The form is shown before the pattern is copied, so an already open test form also gets
        ' the current pattern from txbReadASCIIRegEx.
        XML_Regex_Test.Show()
        XML_Regex_Test.txbRegexPattern.Text = txbReadASCIIRegEx.Text
    End Sub

    Private Sub ShowXstRegexTest(sender As Object, e As EventArgs) Handles btnXstTest.Click
        XST_Regex_Test.Show()
    End Sub

    Private Sub ShowPanelPlusRegexTest(sender As Object, e As EventArgs) Handles btnPanelPlusTest.Click
        PanelPlus_Regex_Test.Show()
    End Sub

    Private Sub ShowLoggingView(sender As Object, e As EventArgs) Handles ViewLogfileToolStripMenuItem.Click
        LoggingView.Show()
    End Sub

    ''' <summary>
    ''' The handler takes no parameters; VB relaxed delegate conversion lets it still handle
    ''' CheckedChanged.
    ''' </summary>
    Private Sub UpdatePageSeparatorVisibility() Handles chbExtractTextAsMetafile.CheckedChanged
        If chbExtractTextAsMetafile.Checked = True Then
            lblExtractTextAsMetafilePageSeperator.Visible = True
            txbExtractTextAsMetafilePageSeperator.Visible = True
        Else
            lblExtractTextAsMetafilePageSeperator.Visible = False
            txbExtractTextAsMetafilePageSeperator.Visible = False
            ' The separator text is cleared when the option is turned off. A hidden field then
            ' does not keep an old separator that could be saved with the settings.
            txbExtractTextAsMetafilePageSeperator.Text = ""
        End If
    End Sub

    Private Sub EnsureServiceRunning(sender As Object, e As EventArgs)
        Try
            ' The service is only stopped when ServiceStatus reports exactly "Running"; any other
            ' status skips straight to the wait.
            If ServiceStatus() = "Running" Then
                ServiceStop()
            End If
            ' This wait runs on the UI thread, so the form stays unresponsive for the full 2000
            ' ms.
            Thread.Sleep(2000)
            lblServiceStatus.Text = "ERROR"
            lblServiceStatus.ForeColor = Color.Red

            FolderWatcher.Show()
        Catch ex As Exception
            ' The message is shown only for "Deutsch" or "English"; for any other Anzeigesprache
            ' value the exception is swallowed without notice.
            Select Case Anzeigesprache
                Case "Deutsch"
                    MsgBox("Fehler! Der Dienst kann mit benutzerdefinierten Befehlen gestartet werden unter " + appPath + EmbeddedTextLoader.DecodeText("", 60543))
                Case "English"
                    MsgBox("ERROR. The service can be started manually by commands at " + appPath + EmbeddedTextLoader.DecodeText("", 60543))
            End Select
        End Try
    End Sub

    Private Sub ToggleLoopSecurity(sender As Object, e As EventArgs) Handles DeactivateSecurityForLoopsToolStripMenuItem.Click
        ' The menu item's state is read before it changes, so Checked = True here means the user
        ' is turning the option off.
        If DeactivateSecurityForLoopsToolStripMenuItem.Checked = True Then
            LoopSecurity = False
            DeactivateSecurityForLoopsToolStripMenuItem.Checked = False
            ' Passing False for append overwrites settings.txt, so the file holds only the
            ' LoopSecurity entry afterwards.
            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\settings.txt", "LoopSecurity+False#", False)
        Else
            LoopSecurity = True
            DeactivateSecurityForLoopsToolStripMenuItem.Checked = True
            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\settings.txt", "LoopSecurity+True#", False)
        End If
    End Sub

    Private Sub ToggleUpdateCheck(sender As Object, e As EventArgs) Handles CheckForUpdatesInternetConnectionRequiredToolStripMenuItem.Click
        If CheckForUpdatesInternetConnectionRequiredToolStripMenuItem.Checked = True Then
            CheckForUpdates = False
            CheckForUpdatesInternetConnectionRequiredToolStripMenuItem.Checked = False
            ' updater.txt is rewritten in the same single-entry "Key+Value#" format as
            ' settings.txt.
            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\updater.txt", "CheckForUpdates+False#", False)
        Else
            CheckForUpdates = True
            CheckForUpdatesInternetConnectionRequiredToolStripMenuItem.Checked = True
            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\updater.txt", "CheckForUpdates+True#", False)
        End If
    End Sub

    ''' <summary>
    ''' The parameter e is the text appended to the fixed body on the password path. Any exception
    ''' anywhere in the method ends it silently, and the closing log line is written only when no
    ''' exception occurs.
    ''' </summary>
    Private Sub SendNotificationEmail(e As String)
        Try
            Logging("---------Starting SendLogFile-----------", EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' smtpConfig is assigned before the OAuth2 JSON is parsed. If parsing or the later
            ' steps in this block throw, the next call still finds smtpConfig set and does not
            ' fetch or parse it again.
            If IsNothing(smtpConfig) Then
                smtpConfig = _ipaApi.GetSMTP()
                ' The OAuth2 field must hold JSON with "clientID" and "username" keys; these feed
                ' o365OAuth2Object, which the OAuth2 branch below reads.
                Dim oauthData As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(smtpConfig.OAuth2)
                o365OAuth2Object.clientID = oauthData("clientID")
                o365OAuth2Object.username = oauthData("username")
                ' The call is not awaited, so sending continues before the OneDrive setup
                ' finishes.
                StartOneDriveSetupAsync()
            End If

            Dim mailserver = smtpConfig.Host
            Dim username = smtpConfig.User
            ' The stored password is passed through StringEntschluesseln with a fixed key before
            ' use.
            Dim password = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, "<SMTP_PASSWORD_KEY>")
            ' SSL is kept as a string and later compared with "True" exactly, so a value such as
            ' "true" takes the plain-connection path.
            Dim ssl As String = smtpConfig.SSL
            Dim port = smtpConfig.Port
            Dim sender = username
            Dim subject = "Self Services Portal"
            Dim body = "Self Services Portal"
            ' Despite its name, attachment holds the stdEmail address and is used as the
            ' recipient. The sender address is the SMTP user name.
            Dim attachment = smtpConfig.stdEmail

            ' An AuthType other than "Password" or "OAuth2" sends nothing and only writes the
            ' start and end log lines.
            If smtpConfig.AuthType = "Password" Then

                If String.IsNullOrEmpty(mailserver) = False Then
                    ' An empty recipient is logged as missing. An empty mailserver is skipped
                    ' without any log entry.
                    If attachment <> "" Then
                        'Login bei deutschem Mailserver oder anderem
                        Dim builder = New Limilabs.Mail.MailBuilder()
                        builder.From.Add(New Limilabs.Mail.Headers.MailBox(sender))
                        Logging("Receiver: " + sender, EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                        builder.[To].Add(New Limilabs.Mail.Headers.MailBox(attachment))
                        Logging("Sender: " + attachment, EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                        builder.Subject = subject
                        Logging("Subject: " + subject, EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                        ' The body is the fixed portal text, a CRLF and then the caller's text.
                        ' For e = "done" the mail text is "Self Services Portal", a line break and
                        ' "done".
                        builder.[Text] = body + vbCrLf + e
                        Dim email = builder.Create()

                        Using smtp = New Limilabs.Client.SMTP.Smtp()
                            If ssl = "True" Then
                                ' 1. connect over SSL
                                Logging("SSL: " + ssl, EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                ' On this path the connection opens unencrypted and is upgraded
                                ' with STARTTLS on the same port.
                                smtp.Connect(mailserver, port)
                                smtp.StartTLS()
                            Else
                                Logging("SSL: " + ssl, EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                '1. connect normal
                                smtp.Connect(mailserver, port)
                            End If

                            Logging("Username: " + username, EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' In VB a String compared with Nothing is treated as empty, so an
                            ' empty decrypted password skips login and the message is sent
                            ' unauthenticated.
                            If password <> Nothing Then
                                Logging("UseBestLogin chosen", EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                smtp.UseBestLogin(username, password)
                            Else
                                Logging("UseBestLogin chosen", EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If

                            ' 4. Send message 
                            smtp.SendMessage(email)
                            ' 5. Close and dispose
                            smtp.Close()
                        End Using
                    Else
                        Logging("Keine Empfangsadresse in der Datenbank hinterlegt.", EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                End If
            ElseIf smtpConfig.AuthType = "OAuth2" Then
                ' Here the caller's text is not added, so only the fixed body is sent. The token
                ' must already be set on o365OAuth2Object by other code.
                pelvozo.OtherFunctions.SendEmailO365OAuth2(smtpConfig.User, "", smtpConfig.stdEmail, subject, body, o365OAuth2Object.username, o365OAuth2Object.token, "module@mailer.example", 587, False)
            End If

            Logging("--------------------Senden Ende-----------------------------", EmbeddedTextLoader.DecodeText("", 62128), System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Turning the option on writes the True entry and returns early. Turning it off falls through
    ''' to the shared False write after the If.
    ''' </summary>
    Private Sub ToggleDailyLogDeletion(sender As Object, e As EventArgs) Handles DeleteLogfileDailyAt1amToolStripMenuItem.Click
        Try
            If DeleteLogfileDailyAt1amToolStripMenuItem.Checked = True Then
                DeleteLogfileDaily = False
                DeleteLogfileDailyAt1amToolStripMenuItem.Checked = False
            Else
                DeleteLogfileDaily = True
                DeleteLogfileDailyAt1amToolStripMenuItem.Checked = True
                My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\deletelogfiles.txt", "DeleteLogfileDaily+True#", False)
                Return
            End If
            ' Only reached from the off branch; a failed write is swallowed by the Catch.
            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\deletelogfiles.txt", "DeleteLogfileDaily+False#", False)
        Catch ex As Exception
            Return
        End Try
    End Sub

    Private Sub ToggleConfigurationBackup(sender As Object, e As EventArgs) Handles CreateConfigurationBackupToolStripMenuItem.Click
        Try
            If CreateConfigurationBackupToolStripMenuItem.Checked = True Then
                CreateConfigurationBackupToolStripMenuItem.Checked = False
                DailyConfigBackupCreate = False
                ' The history length is fixed at 7 in both states and written into the file next
                ' to the create flag.
                DailyConfigBackupHistory = 7
            Else
                CreateConfigurationBackupToolStripMenuItem.Checked = True
                DailyConfigBackupCreate = True
                DailyConfigBackupHistory = 7
                ' Writes both keys into one file as "Key+Value#" pairs, replacing any earlier
                ' content.
                My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\backupconfig.txt", "DailyConfigBackupCreate+True#DailyConfigBackupHistory+7#", False)
                Return
            End If
            My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\backupconfig.txt", "DailyConfigBackupCreate+False#DailyConfigBackupHistory+7#", False)
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Packing and MRC compression are mutually exclusive. Packing disables and unchecks MRC, and
    ''' the packing quality and scale controls are shown only while packing is on.
    ''' </summary>
    Private Sub OnPackPdfChanged(sender As Object, e As EventArgs) Handles chbPackPDF.CheckedChanged
        If chbPackPDF.Checked = True Then
            chbPDFUseMRCCompression.Enabled = False
            chbPDFUseMRCCompression.Checked = False
            lblCompression.Visible = True
            lblPack1.Visible = True
            lblPack2.Visible = True
            lblPack3.Visible = True
            lblPackQualColor.Visible = True
            lblPackQualGray.Visible = True
            lblPackScale.Visible = True
            chbQualAllBW.Visible = True
            chbQualAllGray.Visible = True
            txbQualColor.Visible = True
            txbQualGray.Visible = True
            txbScaleFactor.Visible = True
        Else
            ' Unchecking packing re-enables MRC but leaves it unchecked, so the user has to select
            ' it again.
            chbPDFUseMRCCompression.Enabled = True
            lblCompression.Visible = False
            lblPack1.Visible = False
            lblPack2.Visible = False
            lblPack3.Visible = False
            lblPackQualColor.Visible = False
            lblPackQualGray.Visible = False
            lblPackScale.Visible = False
            chbQualAllBW.Visible = False
            chbQualAllGray.Visible = False
            txbQualColor.Visible = False
            txbQualGray.Visible = False
            txbScaleFactor.Visible = False
        End If
    End Sub
End Class
