Public Class OAuth2

    Dim oauth2 As New Chilkat.OAuth2
    Dim OAuthListener As New System.Threading.Thread(AddressOf OneDriveAccessToken_TCPListener)
    Private clientID As String
    Private clientSecretValue As String
    Dim decodedString As String = ""
    Public Sub New(_clientID As String, _clientSecretValue As String)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent().
        clientID = _clientID
        clientSecretValue = _clientSecretValue
    End Sub

    Private Sub OneDriveAccessToken_TCPListener()
        Dim tcpListener As System.Net.Sockets.TcpListener = Nothing

        Try
            Dim port As Integer = 3017

            Dim localAddr As Net.IPAddress = Net.IPAddress.Parse("127.0.0.1")

            tcpListener = New System.Net.Sockets.TcpListener(localAddr, port)
            tcpListener.Start()
            Dim client As System.Net.Sockets.TcpClient = tcpListener.AcceptTcpClient()
            Console.WriteLine("Connection made by the OAuth2 server.")
            client.Close()

        Catch ex As System.Net.Sockets.SocketException
            Console.WriteLine("An exception has occurred: {0}", ex)
        Finally
            tcpListener.[Stop]()
            Threading.Thread.CurrentThread.Abort()
        End Try
    End Sub

    Private Sub OAuth2_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            CreateOneDriveAccessToken(clientID, clientSecretValue)

            Dim ThWaiting As New System.Threading.Thread(AddressOf startWaiting)
            ThWaiting.IsBackground = True
            ThWaiting.Start()
        Catch ex As Exception

        End Try
    End Sub

    Sub startWaiting()
        Waiting()
    End Sub

    Sub Waiting()
        ' Thirty seconds max wait time.
        Dim success As Boolean
        Dim waitedMs As Integer
        waitedMs = 0
        Do While (waitedMs < 30000 And oauth2.AuthFlowState < 3)
            oauth2.SleepMs(100)
            waitedMs = waitedMs + 100
        Loop
        If (oauth2.AuthFlowState < 3) Then
            oauth2.Cancel()
            decodedString = "Aborted, Timeout reached, Authentication flow is not completed."
        Else

            If oauth2.AuthFlowState = 5 Then
                ' The OAuth2 process was cancelled.
                decodedString = "Aborted, OAuth2 authentication flow aborted from the server.."
            Else
                If oauth2.AuthFlowState = 4 Then
                    ' The OAuth2 process failed.
                    decodedString = "Aborted, OAuth2 failed.."
                Else
                    If oauth2.AuthFlowState <> 3 Then
                        ' The AuthFlowState should be equal to 3 indicating that the entire
                        ' multi-step process has completed.
                        decodedString = "Aborted, Unexpected AuthFlowState: " & oauth2.AuthFlowState
                    Else
                        ' The last step in our process is to examine the access token JSON.
                        ' This is where an app might extract the access token so that it can
                        ' be used in REST calls (or whatever is needed).

                        Dim json As New Chilkat.JsonObject
                        success = json.Load(oauth2.AccessTokenResponse)
                        json.EmitCompact = False

                        If Not json.HasMember("expiration_time") Then
                            'When one auth token expires, another can be retrieved from the refresh token : is needed adding parameter 'offline_access at the ConsentUrl

                            Dim dateTime As New Chilkat.CkDateTime
                            dateTime.SetFromCurrentSystemTime()
                            ' add the expiration_time computed from expires_in to the JSON
                            dateTime.AddSeconds(json.IntOf("expires_in"))
                            json.AppendString("expiration_time", dateTime.GetAsUnixTimeStr(False))
                        End If

                        Dim toFileStr As String = json.Emit()

                        Dim enc As New System.Text.UTF8Encoding
                        Dim encBytes() As Byte = enc.GetBytes(toFileStr)
                        decodedString = enc.GetString(encBytes)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OAuth2_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try

            If Not String.IsNullOrEmpty(decodedString) Then
                'the form calling this one, should be the main Admin form... so close every form need to be called here as close.
                Form1.txbOneDriveMsGraphAzureAdJson.Text = decodedString
            Else
                Form1.txbOneDriveMsGraphAzureAdJson.Text = "No AzureAD available"

            End If
        Catch ex As Exception

        Finally
            'the listener may close: the connection is available or not!
            If OAuthListener.IsAlive Then OAuthListener.Suspend()

        End Try
    End Sub

    '''<summary>
    ''' create an access token to be admitted by OneDrive for all souces files involved in the data extraction process
    ''' </summary>
    ''' <param name="ClientID">this represent the records of Application(client) ID at the ms azure portal for the OneDrive)</param>
    Public Function CreateOneDriveAccessToken(ClientID As String, ClientSecretValue As String) As pelvozo.logging.OperationalResult(Of String)

        CreateOneDriveAccessToken = New pelvozo.logging.OperationalResult(Of String)

        Try

            If Not OAuthListener.IsAlive Then
                OAuthListener.Start()
            End If
            oauth2.AuthorizationEndpoint = "https://login.microsoftonline.com/common/oauth2/v2.0/authorize"
            oauth2.TokenEndpoint = "https://login.microsoftonline.com/common/oauth2/v2.0/token"
            oauth2.ClientId = ClientID
            oauth2.ClientSecret = ClientSecretValue
            oauth2.CodeChallenge = False
            oauth2.Scope = "openid offline_access Files.ReadWrite.All"
            Dim ConsentUrl As String = oauth2.StartAuth()
            'e.g., ConsentUrl = 'https://login.microsoftonline.com/common/oauth2/v2.0/authorize?'

            If Not oauth2.LastMethodSuccess Then
                CreateOneDriveAccessToken.HasError = True
                CreateOneDriveAccessToken.ResultMessage = "The OAuth2 authentication failed: " & oauth2.LastErrorText
                Exit Function
            End If

            Me.webBrowser.Navigate(New Uri(ConsentUrl))

            CreateOneDriveAccessToken.Success = True
        Catch ex As Exception
            CreateOneDriveAccessToken.HasException = True
            CreateOneDriveAccessToken.ExceptionMessage = ex.Message
        End Try

        Exit Function
    End Function

End Class
