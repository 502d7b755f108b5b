' Stand-in for the Limilabs SMTP client (not served): the members the callers use, handing on to
' MailKit's SmtpClient.
Imports MailKit.Net.Smtp
Imports MailKit.Security

Namespace Limilabs.Client.SMTP

    Public Enum SendMessageStatus
        Success
        Failure
    End Enum

    Public Enum SmtpExtension
        StartTLS
        Authentication
        Size
        EightBitMime
        Pipelining
    End Enum

    ' One reply line of the server.
    Public Class SmtpResponse
        Public ReadOnly Property Message As String
        Friend Sub New(message As String)
            Me.Message = message
        End Sub
        Public Overrides Function ToString() As String
            Return Message
        End Function
    End Class

    Public Interface ISendMessageResult
        ReadOnly Property Status As SendMessageStatus
        ReadOnly Property AllResponses As List(Of SmtpResponse)
    End Interface

    Friend Class SendMessageResult
        Implements ISendMessageResult
        Public Property Status As SendMessageStatus Implements ISendMessageResult.Status
        Public ReadOnly Property AllResponses As New List(Of SmtpResponse) Implements ISendMessageResult.AllResponses
    End Class

    Public Class Smtp
        Implements IDisposable

        Private ReadOnly _client As New SmtpClient()
        Private _sslOnConnect As Boolean

        Public Sub Connect(host As String, port As Integer)
            ' Unlike Limilabs Mail, where Connect leaves the session in plain text until StartTLS
            ' is called, this stub already upgrades with STARTTLS while connecting when the server
            ' offers it.
            _client.Connect(host, port, SecureSocketOptions.StartTlsWhenAvailable)
        End Sub

        Public Sub Connect(host As String)
            Connect(host, 25)
        End Sub

        Public Sub ConnectSSL(host As String)
            ConnectSSL(host, 465)
        End Sub

        Public Sub ConnectSSL(host As String, port As Integer)
            _client.Connect(host, port, SecureSocketOptions.SslOnConnect)
            _sslOnConnect = True
        End Sub

        ' The extensions the server announced; StartTLS also where the connection was upgraded by it.
        Public Function SupportedExtensions() As List(Of SmtpExtension)
            Dim list As New List(Of SmtpExtension)
            Dim caps = _client.Capabilities
            If (_client.IsSecure AndAlso Not _sslOnConnect) OrElse caps.HasFlag(SmtpCapabilities.StartTLS) Then list.Add(SmtpExtension.StartTLS)
            If caps.HasFlag(SmtpCapabilities.Authentication) Then list.Add(SmtpExtension.Authentication)
            If caps.HasFlag(SmtpCapabilities.Size) Then list.Add(SmtpExtension.Size)
            If caps.HasFlag(SmtpCapabilities.EightBitMime) Then list.Add(SmtpExtension.EightBitMime)
            If caps.HasFlag(SmtpCapabilities.Pipelining) Then list.Add(SmtpExtension.Pipelining)
            Return list
        End Function

        ' The connection is upgraded while connecting where the server offers STARTTLS.
        Public Sub StartTLS()
            ' Unlike Limilabs Mail, whose StartTLS upgrades the connection, this stub sends no
            ' command and only throws when the connection is not already encrypted.
            If Not _client.IsSecure Then Throw New InvalidOperationException("The server does not offer STARTTLS.")
        End Sub

        Public Sub UseBestLogin(user As String, password As String)
            If _client.AuthenticationMechanisms.Count > 0 Then _client.Authenticate(user, password)
        End Sub

        Public Sub LoginOAUTH2(user As String, accessToken As String)
            _client.Authenticate(New SaslMechanismOAuth2(user, accessToken))
        End Sub

        Public Function SendMessage(mail As Limilabs.Mail.IMail) As ISendMessageResult
            Dim result As New SendMessageResult()
            Try
                result.AllResponses.Add(New SmtpResponse(_client.Send(mail.Message)))
                result.Status = SendMessageStatus.Success
            Catch ex As SmtpCommandException
                result.AllResponses.Add(New SmtpResponse(CInt(ex.StatusCode) & " " & ex.Message))
                result.Status = SendMessageStatus.Failure
            End Try
            Return result
        End Function

        Public Sub Close()
            If _client.IsConnected Then _client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _client.Dispose()
        End Sub
    End Class

End Namespace
