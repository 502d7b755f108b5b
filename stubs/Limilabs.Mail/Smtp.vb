' Stand-in for the Limilabs SMTP client (not served): the members the callers use, handing on to
' MailKit's SmtpClient.
Imports MailKit.Net.Smtp
Imports MailKit.Security

Namespace Limilabs.Client.SMTP

    Public Enum SendMessageStatus
        Success
        Failure
    End Enum

    Public Interface ISendMessageResult
        ReadOnly Property Status As SendMessageStatus
        ReadOnly Property AllResponses As List(Of String)
    End Interface

    Friend Class SendMessageResult
        Implements ISendMessageResult
        Public Property Status As SendMessageStatus Implements ISendMessageResult.Status
        Public ReadOnly Property AllResponses As New List(Of String) Implements ISendMessageResult.AllResponses
    End Class

    Public Class Smtp
        Implements IDisposable

        Private ReadOnly _client As New SmtpClient()

        Public Sub Connect(host As String, port As Integer)
            _client.Connect(host, port, SecureSocketOptions.StartTlsWhenAvailable)
        End Sub

        Public Sub ConnectSSL(host As String, port As Integer)
            _client.Connect(host, port, SecureSocketOptions.SslOnConnect)
        End Sub

        ' The connection is upgraded while connecting where the server offers STARTTLS.
        Public Sub StartTLS()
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
                result.AllResponses.Add(_client.Send(mail.Message))
                result.Status = SendMessageStatus.Success
            Catch ex As SmtpCommandException
                result.AllResponses.Add(CInt(ex.StatusCode) & " " & ex.Message)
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
