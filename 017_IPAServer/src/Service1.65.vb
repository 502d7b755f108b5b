' Sends alert e-mails about errors in the overflow service over SMTP, using the SMTP settings held
' in smtpConfig. A caller passes a message and an optional recipient to SendAlertOverFlow, which
' builds the mail, opens an SMTP session by password login or OAuth2, and sends it. Both methods
' await ProcessPendingAsync when the auth type is OAuth2, and the OAuth2 branch then reads the
' user name and token from SmtpO365OAuth2Object. Progress and failures go through Logging, tagged
' with the current method name.
Imports System.Security.AccessControl
Imports System.Data.OleDb
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mime.MediaTypeNames
Imports System.ServiceProcess
Imports System.Net.Mime
Imports pelvozo.encryption

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Awaits ProcessPendingAsync when the configured auth type is OAuth2, and logs any exception
    ''' instead of passing it to the caller.
    ''' </summary>
    Private Async Function RefreshOAuth2TokenAsync() As Task
        Try
            If smtpConfig.AuthType = "OAUTH2" Then
                ' ConfigureAwait(False) lets the continuation run without returning to the calling
                ' context.
                Await ProcessPendingAsync().ConfigureAwait(False)
            End If
        Catch ex As Exception
            Logging("Error getting OAuth2 token: " & ex.Message.ToString, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Function

    ''' <summary>
    ''' Declared Async Sub, so callers cannot await it or see when the send finishes. Any exception
    ''' ends the method in the empty Catch, and "alert mail finished" is then not logged.
    ''' </summary>
    Private Async Sub SendAlertOverFlow(ByVal nachricht As String, ByVal adminmail As String)
        Try

            Logging("sending alert mail", ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim host As String = smtpConfig.Host
            Dim username As String = smtpConfig.User
            ' The stored password is decrypted with a fixed key before use. If decryption throws,
            ' the whole send is abandoned through the outer Catch.
            Dim pass As String = StringVerschlusseln.StringEntschluesseln(Me.smtpConfig.Password, "ENCRYPTION_KEY_PLACEHOLDER")
            Dim ssl As String = smtpConfig.SSL
            Dim port As String = smtpConfig.Port

            Dim von As String = username
            Dim betreff As String = "Alert Overflow-Service"
            Dim vkz As String = "DEFAULT"
            Dim von_check As String = Me.smtpConfig.stdEmail

            ' Or evaluates both sides. Either a host or the OAuth2 auth type is enough to try
            ' sending.
            If Not String.IsNullOrEmpty(host) Or smtpConfig.AuthType = "OAuth2" Then

                ' The default address is required even when a recipient is passed. Without it,
                ' nothing is sent and the "settings not found" message is logged.
                If Not von_check = "" Then

                    Dim builder As New Limilabs.Mail.MailBuilder()
                    builder.From.Add(New Limilabs.Mail.Headers.MailBox(von))
                    Logging("send from " & von, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Add one To
                    If adminmail <> "" Then
                        builder.To.Add(New Limilabs.Mail.Headers.MailBox(adminmail))
                        Logging("send to " & adminmail, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Else
                        builder.To.Add(New Limilabs.Mail.Headers.MailBox(von_check))
                        Logging("send to " & von_check, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                    builder.Subject = betreff
                    Logging("with Subject " & betreff, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    ' The body has the fixed client label, the error text and the machine name, so
                    ' the alert shows which host raised it.
                    builder.Text = "Mandant: " & vkz & vbNewLine & "Overflow-Service has Error: " & nachricht & vbNewLine & vbNewLine & System.Environment.MachineName.ToString

                    Dim mail As Limilabs.Mail.IMail = builder.Create()

                    Using smtp = New Limilabs.Client.SMTP.Smtp()

                        If smtpConfig.AuthType = "LOGIN" Then

                            ' SSL is a string, and only the exact value "True" upgrades the plain
                            ' connection with STARTTLS on the same port.
                            If ssl = "True" Then
                                Logging("connection via " & ssl, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                smtp.Connect(host, CInt(port))
                                smtp.StartTLS()
                            Else
                                Logging("connection via " & ssl, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                smtp.Connect(host, CInt(port))
                            End If

                            Logging("mit UserName: " & username, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' In VB, a string compared with Nothing also equals "", so an empty
                            ' decrypted password skips the login call.
                            If pass <> Nothing Then
                                Logging("und Password", ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                smtp.UseBestLogin(username, pass)
                            Else
                                Logging("ohne Password", ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If

                        ElseIf smtpConfig.AuthType = "OAuth2" Then

                            ' Awaited before the token and user name on SmtpO365OAuth2Object are
                            ' read.
                            Await ProcessPendingAsync()

                            If Not String.IsNullOrEmpty(SmtpO365OAuth2Object.token) Then
                                Logging("login via OAUHT2 with UserName:" & SmtpO365OAuth2Object.username, ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                Try
                                    ' OAuth2 ignores the configured host and port and uses this
                                    ' fixed endpoint on port 587 with STARTTLS.
                                    smtp.Connect("smtp.office365.com", CInt(587))
                                    smtp.StartTLS()
                                    smtp.LoginOAUTH2(SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token)
                                Catch ex As Exception
                                    ' A connection or login error is only logged as a warning.
                                    ' Execution continues to the send below.
                                    Logging("Error logging in: " & ex.Message, ProtokollLevel.warn, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                End Try
                            Else
                                Logging("Error logging in 2nd LOGIN: empty OAuth2 Options detected", ProtokollLevel.warn, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If

                        End If


                        ' Runs after either auth branch. A failure here or in Close goes to the
                        ' outer Catch.
                        smtp.SendMessage(mail)
                        smtp.Close()

                    End Using
                Else
                    Logging("smtp-Settings for overflow not found", ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

            End If

            Logging("alert mail finished", ProtokollLevel.info, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
        End Try

    End Sub

End Class
