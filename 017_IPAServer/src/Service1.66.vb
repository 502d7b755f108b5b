' Sends a German notice about a failed document conversion by SMTP, as part of the Service1
' Windows service. SendMailSMTP reads host, user, encrypted password, SSL flag and port from the
' shared smtpConfig object. For O365 it uses the username and token held in SmtpO365OAuth2Object
' against a fixed Office 365 host. The recipient is the ToAddress argument, or the service's
' FileFormatNotConvertableEmail when that is empty. Being an Async Sub, it cannot be awaited by
' callers, and any exception inside the outer Try ends it silently.
Imports System.IO
Imports System.Reflection
Imports GdPicture14
Imports ipa_api.general_functions
Imports zalratec
Imports pelvozo.conversion
Imports pelvozo.database_mssql
Imports pelvozo.debugging
Imports pelvozo.encryption.StringVerschlusseln
Imports pelvozo.ftp
Imports pelvozo.mail.attachments
Imports pelvozo.text
Imports LicenseSpring
Imports Limilabs
Imports Limilabs.Mail
Imports Limilabs.Mail.Fluent
Imports Microsoft.Identity.Client

Imports PdfMetamorphosis
Imports SautinSoft
Imports ipa_api
Imports pelvozo
Imports pelvozo.settings
Imports System.ServiceProcess
Imports Limilabs.Client
Imports Limilabs.Client.IMAP
Imports Limilabs.Client.POP3
Imports Limilabs.Client.SMTP
Imports SautinSoft.PdfFocus.Global.License
Imports Limilabs.Mail.Enums
Imports Limilabs.Mail.Fields
Imports System.Net.Mail
Imports System.Drawing.Imaging
Imports Limilabs.Mail.Headers
Imports System.Security.Cryptography
Imports Renci.SshNet
Imports its_server_postfix_configuration
Imports ITSCOM.ITSCOMMAIL
Imports System.Runtime.CompilerServices
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Script.Serialization
Imports System.Runtime.InteropServices
Imports System.Threading.ApplicationException
Imports pelvozo.xml_infrastructure
Imports garnodex
Imports zalratecrive
Imports System.Net.NetworkInformation
Imports pelvozo.data_conversion
Imports System.Configuration.Install
Imports System.Management
Imports System.Security.AccessControl
Imports Microsoft.SharePoint.Client
Imports System.Globalization.CultureInfo

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Each step is logged under code 60165 with the method name.
    ''' </summary>
    Private Async Sub SendMailSMTP(mailbody As String, ii As Integer, Optional FromAddress As String = "", Optional ToAddress As String = "")

        Try

            Logging("", 60165, MethodBase.GetCurrentMethod().Name)

            ' For O365, ProcessPendingAsync is awaited before anything else, so whatever it does
            ' to shared state finishes before the token is checked below.
            If smtpConfig.AuthType = "O365" Then
                Await ProcessPendingAsync()
            End If

            Dim HostSMTP As String = smtpConfig.Host
            Dim UserSMTP As String = smtpConfig.User
            ' The stored password is kept encrypted and is decrypted here with
            ' StringEntschluesseln.
            Dim PasswordSMTP As String = StringEntschluesseln(smtpConfig.Password)
            Dim SslSMTP As String = smtpConfig.SSL
            Dim PortSMTP As String = smtpConfig.Port
            Dim m_Subject As String = ""
            Dim m_Text As String = ""
            Dim rcpt_smtp As String = Me.FileFormatNotConvertableEmail


            ' Because of Or, O365 proceeds even with an empty host, since it connects to a fixed
            ' host; Basic and other types need a host.
            If Not String.IsNullOrEmpty(HostSMTP) Or smtpConfig.AuthType = "O365" Then

                ' The configured fallback recipient also gates sending: if
                ' FileFormatNotConvertableEmail is empty, nothing is sent even when ToAddress is
                ' given.
                If Not (rcpt_smtp = "") Then

                    'Send email via SMTP

                    Dim builder As New MailBuilder
                    ' The sender is always the configured SMTP user.
                    builder.From.Add(New MailBox(UserSMTP))

                    Logging("Set MailFrom: " & UserSMTP, 60165, MethodBase.GetCurrentMethod().Name)

                    If Not ToAddress = "" Then
                        builder.To.Add(New MailBox(ToAddress))
                        Logging("Set MailTo: " & ToAddress, 60165, MethodBase.GetCurrentMethod().Name)
                    Else
                        builder.To.Add(New MailBox(rcpt_smtp))
                        Logging("Set MailTo: " & rcpt_smtp, 60165, MethodBase.GetCurrentMethod().Name)
                    End If

                    builder.Subject = "Fehler bei der Dokumentenkonvertierung"

                    Logging("Set MailSubject: " & m_Subject, 60165, MethodBase.GetCurrentMethod().Name)

                    ' With mailbody "Datei a.tif" the line reads "es ist ein Fehler bei der
                    ' Konvertierung aufgetreten Datei a.tif." followed by a greeting with the
                    ' machine name; m_Text is empty, so it adds nothing.
                    builder.Text = "Hallo," & vbCrLf & vbCrLf & m_Text & "es ist ein Fehler bei der Konvertierung aufgetreten " + mailbody & "." & vbCrLf & vbCrLf & "Gruss " & Environment.MachineName.ToString

                    Dim email As IMail = builder.Create()

                    Using smtp As New Smtp
                        If smtpConfig.AuthType = "Basic" Then

                            ' SslSMTP is compared as text. Only "False" makes STARTTLS optional,
                            ' used when the server advertises it. Any other value, including
                            ' "True" or empty, forces STARTTLS.
                            If SslSMTP = "False" Then

                                Logging("Basic" & SslSMTP, 60165, MethodBase.GetCurrentMethod().Name)

                                smtp.Connect(HostSMTP, PortSMTP)

                                If smtp.SupportedExtensions().Contains(SmtpExtension.StartTLS) Then smtp.StartTLS()

                            Else
                                Logging("Basic" & SslSMTP, 60165, MethodBase.GetCurrentMethod().Name)

                                smtp.Connect(HostSMTP, PortSMTP)
                                smtp.StartTLS()

                            End If

                            Logging("Try to Login to SMTP Account: " & UserSMTP, 60165, MethodBase.GetCurrentMethod().Name)

                            ' In VB, vbNullString compares equal to "", so an empty password skips
                            ' login and the message is sent without authentication.
                            If Not (PasswordSMTP = vbNullString) Then

                                Logging("Try to Login to SMTP Account with Password", 60165, MethodBase.GetCurrentMethod().Name)

                                smtp.UseBestLogin(UserSMTP, PasswordSMTP)

                            Else

                                Logging("Try to Login to SMTP Account without Password", 60165, MethodBase.GetCurrentMethod().Name)

                            End If


                        ElseIf smtpConfig.AuthType = "O365" Then
                            If Not String.IsNullOrEmpty(SmtpO365OAuth2Object.token) Then
                                Logging("Try to Login to SMTP Account: " & SmtpO365OAuth2Object.username & " with Token (OAuth)", 60165, MethodBase.GetCurrentMethod().Name)

                                ' Connect and login errors are caught and logged here, so
                                ' execution still continues to the send below.
                                Try
                                    smtp.Connect("smtp.office365.com", 587)
                                    smtp.StartTLS()
                                    smtp.LoginOAUTH2(SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token)
                                Catch ex As Exception
                                    Logging("SMTP - " & ex.Message, 60165, MethodBase.GetCurrentMethod().Name)
                                End Try

                            Else
                                ' With no token, no connection is opened, yet control still falls
                                ' through to SendMessage.
                                Logging("token is Null exit sub", 60165, MethodBase.GetCurrentMethod().Name)
                            End If
                        End If

                        ' Reached for every AuthType; for values other than Basic or O365 no
                        ' connection is opened first.
                        smtp.SendMessage(email)

                        smtp.Close()

                    End Using

                Else

                    Logging("", 60165, MethodBase.GetCurrentMethod().Name)

                End If

            End If

            ' Logged whenever no exception occurred, including when nothing was sent because the
            ' recipient or host was empty.
            Logging("Calling SendMailSMTP successfully", 60165, MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception
        End Try

    End Sub

End Class
