' Tests the outgoing mail settings, checks a Tocco connection and sets the Office 365 OAuth2
' sign-in state shown in the menu item and the e-mail checkbox. The mail test loads smtpConfig
' from _ipaApi on first use and copies the client ID and username from its OAuth2 JSON into
' o365OAuth2Object. SetO365OAuth2ConnectionState uses that client ID to sign in and stores the
' access token back in the same object. The mail test then takes one of two paths by AuthType: a
' direct SMTP session with the decrypted stored password, or OtherFunctions.SendEmailO365OAuth2
' with that token, which must already be present.
Imports ipa_api
Imports zalratecrive
Imports System.IO
Imports System.Drawing.Printing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports iniFileClass
Imports garnodex
Imports pelvozo.cloud
Imports Google.Apis.Drive.v3.FilesResource
Imports NativeSDK.Settings
Imports pelvozo.encryption
Imports Google.Apis.Drive.v3.Data
Imports pelvozo
Imports Google.Apis.Drive.v3
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "SMTP"

    Private Async Sub cmdSMTPSendTestmail_Click()
        Try
            Logging(EmbeddedTextLoader.DecodeText("", 62822), EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' smtpConfig is loaded only while it is Nothing, so later clicks reuse the cached
            ' settings and the OAuth2 fields are copied only on that first load.
            If IsNothing(smtpConfig) Then
                smtpConfig = _ipaApi.GetSMTP()
                ' Without a target type the JSON is deserialized late-bound, so the object is read
                ' by property name in the two lines below.
                Dim oAuth2 = JsonConvert.DeserializeObject(smtpConfig.OAuth2)
                o365OAuth2Object.clientID = oAuth2(EmbeddedTextLoader.DecodeText("", 58387))
                o365OAuth2Object.username = oAuth2(EmbeddedTextLoader.DecodeText("", 63634))
            End If

            ' For the OAuth2 auth type, which is the same value tested again in the ElseIf below,
            ' StartOneDriveSetupAsync is awaited before any sending is attempted.
            If smtpConfig.AuthType = EmbeddedTextLoader.DecodeText("", 62445) Then
                Await StartOneDriveSetupAsync()
            End If

            Dim host = smtpConfig.Host
            Dim user = smtpConfig.User
            ' The stored password is encrypted and is decrypted here with a fixed key before it is
            ' used to log in.
            Dim pwd = StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, EmbeddedTextLoader.DecodeText("", 62011))
            ' SSL is turned into text so it can be compared with the decoded string that selects
            ' the StartTLS branch.
            Dim ssl = CStr(smtpConfig.SSL)
            Dim port = smtpConfig.Port
            ' The sender address is always the login user.
            Dim from = user
            Dim subject = EmbeddedTextLoader.DecodeText("", 57492)
            Dim body = EmbeddedTextLoader.DecodeText("", 57529)
            Dim rcpt = smtpConfig.stdEmail

            ' Direct SMTP path. An empty host skips sending without a log entry, while an empty
            ' recipient is logged in the Else below.
            If smtpConfig.AuthType = EmbeddedTextLoader.DecodeText("", 61270) Then
                If String.IsNullOrEmpty(host) = False Then
                    If rcpt <> "" Then
                        'Emailnachricht erstellen
                        Dim oAFMessage = New Limilabs.Mail.MailBuilder()
                        oAFMessage.From.Add(New Limilabs.Mail.Headers.MailBox(from))

                        Logging(EmbeddedTextLoader.DecodeText("", 60605) & from, EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)

                        oAFMessage.[To].Add(New Limilabs.Mail.Headers.MailBox(rcpt))

                        Logging(EmbeddedTextLoader.DecodeText("", 61636) & rcpt, EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)

                        oAFMessage.Subject = subject

                        Logging(EmbeddedTextLoader.DecodeText("", 61648) & subject, EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)

                        'Create a message, send it using your favourite SMTP client.
                        Dim message = oAFMessage.Create()

                        'Open connection
                        Using client = New Limilabs.Client.SMTP.Smtp()

                            'Try connecting via TLS.
                            If ssl = EmbeddedTextLoader.DecodeText("", 60439) Then

                                Logging(EmbeddedTextLoader.DecodeText("", 57714) & ssl, EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                client.Connect(host, CInt(port))

                                ' Both branches connect the same way; only this branch upgrades
                                ' the open connection with StartTLS, and it does so before the
                                ' login, so credentials follow the upgrade.
                                client.StartTLS()

                            Else
                                Logging(EmbeddedTextLoader.DecodeText("", 57714) & ssl, EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                client.Connect(host, CInt(port))
                            End If

                            Logging(EmbeddedTextLoader.DecodeText("", 59718) & user, EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' In VB comparing a string with Nothing treats Nothing as an empty
                            ' string, so an empty password also skips the login and the message is
                            ' sent without authentication.
                            If pwd <> Nothing Then
                                Logging(EmbeddedTextLoader.DecodeText("", 61178), EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                client.UseBestLogin(user, pwd)
                            Else
                                Logging(EmbeddedTextLoader.DecodeText("", 61878), EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If

                            'Send message
                            client.SendMessage(message)

                            ' The session is closed before the blocking message box, so the server
                            ' connection does not stay open while the dialog waits.
                            client.Close()
                            MsgBox(EmbeddedTextLoader.DecodeText("", 59603) & rcpt & EmbeddedTextLoader.DecodeText("", 59952))

                        End Using

                    Else
                        Logging(EmbeddedTextLoader.DecodeText("", 58949), EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If

                End If
            ElseIf smtpConfig.AuthType = EmbeddedTextLoader.DecodeText("", 62445) Then
                ' Without a token nothing is sent; the early Return also skips the closing log
                ' entry.
                If String.IsNullOrEmpty(o365OAuth2Object.token) Then
                    MsgBox(EmbeddedTextLoader.DecodeText("", 61528))
                    Return
                End If
                ' The recipient is the configured default address, and the username is passed both
                ' as sender and as login, with port 587.
                Dim returnMsg = OtherFunctions.SendEmailO365OAuth2(o365OAuth2Object.username, "", smtpConfig.stdEmail, subject, body, o365OAuth2Object.username, o365OAuth2Object.token, EmbeddedTextLoader.DecodeText("", 59802), 587, False)
                ' On failure the exception text is shown if there is one, otherwise the result
                ' text; on success the result text is shown.
                If returnMsg.Success = False Then
                    If returnMsg.HasException = True Then
                        MsgBox(returnMsg.ExceptionMessage)
                    Else
                        MsgBox(returnMsg.ResultMessage)
                    End If
                Else
                    MsgBox(returnMsg.ResultMessage)
                End If
            End If

            'Logging
            Logging(EmbeddedTextLoader.DecodeText("", 61934), EmbeddedTextLoader.DecodeText("", 59983), System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Tocco"
    ''' <summary>
    ''' A new client is built from the current text box values on every click, so edits are tested
    ''' without being saved; the first element of the returned model selects which message is shown.
    ''' </summary>
    Private Async Sub cmdTest_Click(sender As Object, e As EventArgs)
        Try
            Dim tocco = New ToccoClient(New ToccoConfig(txbToccoUrl.Text, txbToccoUser.Text, txbToccoApiKey.Text))
            Dim features = Await tocco.GetModelAsync(EmbeddedTextLoader.DecodeText("", 58954), EmbeddedTextLoader.DecodeText("", 62436))
            If features(0) Then
                MsgBox(EmbeddedTextLoader.DecodeText("", 58463))
            Else
                MsgBox(EmbeddedTextLoader.DecodeText("", 57947))
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
#End Region

#Region "Web-O365OAuth2Connect"
    Public Async Function SetO365OAuth2ConnectionState() As Task
        ' A missing file under appPath means OAuth2 is treated as not set up: the menu item is
        ' unchecked and e-mail is unchecked and disabled, without any sign-in attempt.
        If Not System.IO.File.Exists(appPath & EmbeddedTextLoader.DecodeText("", 58195)) Then
            SMTPServerToolStripMenuItem.Checked = False
            SMTPServerToolStripMenuItem.Text = EmbeddedTextLoader.DecodeText("", 57392)
            chbEmail.Checked = False
            chbEmail.Enabled = False
        Else
            'Client-ID, Domain

            Try
                Dim result As Microsoft.Identity.Client.AuthenticationResult = Nothing


                ' Signs in with the client ID held in o365OAuth2Object, which the mail test fills
                ' when it first loads smtpConfig.
                result = Await OAuth.Office365.Connect(o365OAuth2Object.clientID, EmbeddedTextLoader.DecodeText("", 57740))


                If Not IsNothing(result) Then
                    If Not String.IsNullOrEmpty(result.AccessToken.ToString()) Then

                        o365OAuth2Object.token = result.AccessToken.ToString()

                        SMTPServerToolStripMenuItem.Checked = True
                        SMTPServerToolStripMenuItem.Text = EmbeddedTextLoader.DecodeText("", 59563)
                        ' Success enables the e-mail checkbox but leaves its checked state as it
                        ' was; both failure branches uncheck and disable it.
                        chbEmail.Enabled = True
                    Else
                        SMTPServerToolStripMenuItem.Checked = False
                        SMTPServerToolStripMenuItem.Text = EmbeddedTextLoader.DecodeText("", 57392)
                        chbEmail.Checked = False
                        chbEmail.Enabled = False
                    End If
                Else
                    SMTPServerToolStripMenuItem.Checked = False
                    SMTPServerToolStripMenuItem.Text = EmbeddedTextLoader.DecodeText("", 57392)
                    chbEmail.Checked = False
                    chbEmail.Enabled = False
                End If
            Catch ex As Exception
                ' An exception shows its message and leaves the menu item and checkbox in whatever
                ' state they had before.
                MsgBox(ex.Message)
            End Try

        End If

    End Function
#End Region

End Class
