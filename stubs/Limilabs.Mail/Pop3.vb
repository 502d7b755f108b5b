' Stand-in for the Limilabs POP3 client (not served): the members the callers use, handing on to
' MailKit's Pop3Client. Messages are addressed by their UIDL; deletions take effect on Close.
Imports MailKit.Net.Pop3
Imports MailKit.Security

Namespace Limilabs.Client.POP3

    Public Class Pop3
        Implements IDisposable

        Private ReadOnly _client As New Pop3Client()

        Public Sub Connect(host As String)
            Connect(host, 110)
        End Sub

        Public Sub Connect(host As String, port As Integer)
            ' Unlike Limilabs Mail, whose Connect stays in plain text until StartTLS is called,
            ' this stub upgrades with STLS while connecting when the server offers it.
            _client.Connect(host, port, SecureSocketOptions.StartTlsWhenAvailable)
        End Sub

        Public Sub ConnectSSL(host As String)
            ConnectSSL(host, 995)
        End Sub

        Public Sub ConnectSSL(host As String, port As Integer)
            _client.Connect(host, port, SecureSocketOptions.SslOnConnect)
        End Sub

        Public Sub Login(user As String, password As String)
            _client.Authenticate(user, password)
        End Sub

        Public Sub UseBestLogin(user As String, password As String)
            _client.Authenticate(user, password)
        End Sub

        ' The UIDs of all messages in the mailbox.
        Public Function GetAll() As List(Of String)
            Return _client.GetMessageUids().ToList()
        End Function

        Public Function GetMessageByUID(uid As String) As Byte()
            Using ms As New System.IO.MemoryStream()
                _client.GetMessage(IndexOf(uid)).WriteTo(ms)
                Return ms.ToArray()
            End Using
        End Function

        Public Sub DeleteMessageByUID(uid As String)
            _client.DeleteMessage(IndexOf(uid))
        End Sub

        Private Function IndexOf(uid As String) As Integer
            Dim i = _client.GetMessageUids().IndexOf(uid)
            If i < 0 Then Throw New ArgumentException("No message has the UID " & uid)
            Return i
        End Function

        Public Sub Close()
            If _client.IsConnected Then _client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _client.Dispose()
        End Sub
    End Class

End Namespace
