' Stand-in for Chilkat.OAuth2 (not served): the OAuth2 authorization-code flow. StartAuth gives
' the consent URL and listens on 127.0.0.1:ListenPort for the browser's redirect; the code it
' brings is exchanged at TokenEndpoint. AuthFlowState: 0 idle, 1 waiting for the redirect,
' 2 waiting for the token, 3 done, 4 failed (error answer, in AccessTokenResponse),
' 5 failed or cancelled (FailureInfo).
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Namespace Chilkat
    Public Class OAuth2
        Private _listener As TcpListener
        Private _state As String
        Private _codeVerifier As String
        Private _redirectUri As String
        Private _authFlowState As Integer

        Public Property AuthorizationEndpoint As String = String.Empty
        Public Property TokenEndpoint As String = String.Empty
        Public Property ClientId As String = String.Empty
        Public Property ClientSecret As String = String.Empty
        Public Property AppCallbackUrl As String = String.Empty
        Public Property Scope As String = String.Empty
        Public Property CodeChallenge As Boolean
        Public Property IncludeNonce As Boolean
        ''' <summary>Local port for the redirect; 0 lets the system choose one.</summary>
        Public Property ListenPort As Integer
        Public Property LastMethodSuccess As Boolean
        Public Property LastErrorText As String = String.Empty
        Public Property FailureInfo As String = String.Empty
        Public Property AccessTokenResponse As String = String.Empty

        Public ReadOnly Property AuthFlowState As Integer
            Get
                Return Thread.VolatileRead(_authFlowState)
            End Get
        End Property

        Private Sub SetState(value As Integer)
            Thread.VolatileWrite(_authFlowState, value)
        End Sub

        Public Function StartAuth() As String
            Try
                _state = RandomToken()
                Dim query As New List(Of String) From {
                    "response_type=code",
                    "client_id=" & Uri.EscapeDataString(ClientId),
                    "state=" & _state
                }
                If String.IsNullOrEmpty(AppCallbackUrl) Then
                    _listener = New TcpListener(IPAddress.Loopback, ListenPort)
                    _listener.Start()
                    _redirectUri = "http://localhost:" & CType(_listener.LocalEndpoint, IPEndPoint).Port & "/"
                    Dim waiter As New Thread(AddressOf AwaitRedirect) With {.IsBackground = True}
                    waiter.Start()
                Else
                    _redirectUri = AppCallbackUrl
                End If
                query.Add("redirect_uri=" & Uri.EscapeDataString(_redirectUri))
                If Not String.IsNullOrEmpty(Scope) Then query.Add("scope=" & Uri.EscapeDataString(Scope))
                If CodeChallenge Then
                    _codeVerifier = RandomToken()
                    Using sha As SHA256 = SHA256.Create()
                        query.Add("code_challenge=" & Base64Url(sha.ComputeHash(Encoding.ASCII.GetBytes(_codeVerifier))))
                    End Using
                    query.Add("code_challenge_method=S256")
                End If
                If IncludeNonce Then query.Add("nonce=" & RandomToken())
                SetState(1)
                LastMethodSuccess = True
                Dim separator As String = If(AuthorizationEndpoint.Contains("?"), "&", "?")
                Return AuthorizationEndpoint & separator & String.Join("&", query)
            Catch ex As Exception
                LastErrorText = ex.Message
                LastMethodSuccess = False
                Return Nothing
            End Try
        End Function

        Private Sub AwaitRedirect()
            Try
                Dim parameters As New Dictionary(Of String, String)
                Using client As TcpClient = _listener.AcceptTcpClient()
                    Dim stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream, Encoding.ASCII)
                    Dim requestLine As String = reader.ReadLine()
                    Dim target As String = requestLine.Split(" "c)(1)
                    If target.Contains("?") Then
                        For Each pair In target.Substring(target.IndexOf("?"c) + 1).Split("&"c)
                            Dim parts = pair.Split({"="c}, 2)
                            parameters(Uri.UnescapeDataString(parts(0))) = If(parts.Length > 1, Uri.UnescapeDataString(parts(1).Replace("+", " ")), String.Empty)
                        Next
                    End If
                    Dim page As Byte() = Encoding.UTF8.GetBytes("<html><body>You may close this window.</body></html>")
                    Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/html; charset=utf-8" & vbCrLf & "Content-Length: " & page.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    stream.Write(head, 0, head.Length)
                    stream.Write(page, 0, page.Length)
                End Using
                _listener.Stop()

                If parameters.ContainsKey("error") Then
                    AccessTokenResponse = "{""error"":""" & parameters("error") & """}"
                    SetState(4)
                    Return
                End If
                If Not parameters.ContainsKey("code") OrElse Not parameters.ContainsKey("state") OrElse parameters("state") <> _state Then
                    FailureInfo = "The redirect brought no authorization code for this request."
                    SetState(5)
                    Return
                End If

                SetState(2)
                Dim tokenRequest As New HttpRequest()
                tokenRequest.AddParam("grant_type", "authorization_code")
                tokenRequest.AddParam("code", parameters("code"))
                tokenRequest.AddParam("redirect_uri", _redirectUri)
                tokenRequest.AddParam("client_id", ClientId)
                If Not String.IsNullOrEmpty(ClientSecret) Then tokenRequest.AddParam("client_secret", ClientSecret)
                If _codeVerifier IsNot Nothing Then tokenRequest.AddParam("code_verifier", _codeVerifier)
                Dim http As New Http()
                Dim response As HttpResponse = http.PostUrlEncoded(TokenEndpoint, tokenRequest)
                If response Is Nothing Then
                    FailureInfo = http.LastErrorText
                    SetState(5)
                    Return
                End If
                ' Only the raw token response is kept. Chilkat's OAuth2 also fills its AccessToken
                ' and RefreshToken properties from this response, and this stub has neither
                ' property.
                AccessTokenResponse = response.BodyStr
                SetState(If(response.StatusCode = 200, 3, 4))
            Catch ex As Exception
                If AuthFlowState < 3 Then
                    FailureInfo = ex.Message
                    SetState(5)
                End If
            End Try
        End Sub

        Public Sub SleepMs(milliseconds As Integer)
            Thread.Sleep(milliseconds)
        End Sub

        Public Function Cancel() As Boolean
            If AuthFlowState >= 3 Then Return False
            FailureInfo = "Cancelled."
            SetState(5)
            _listener?.Stop()
            Return True
        End Function

        Private Shared Function RandomToken() As String
            Dim bytes(31) As Byte
            Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                rng.GetBytes(bytes)
            End Using
            Return Base64Url(bytes)
        End Function

        Private Shared Function Base64Url(bytes As Byte()) As String
            Return Convert.ToBase64String(bytes).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Function
    End Class
End Namespace
