Imports Chilkat
Imports DotNetBox
Imports pelvozo.logging
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.IO
Imports System.Diagnostics

Namespace oneDrive
    Public Class oneDrive
        Private webServer As New Thread(AddressOf ActivateWebServer)


        Private jsonToken As New Chilkat.JsonObject()
        Public Sub New()
            Dim glob As New Chilkat.Global()
            Dim success As Boolean = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
            If success <> True Then

                Return
            End If

            Dim unlockStatus As Integer = glob.UnlockStatus


            Return
        End Sub
        Private Sub ActivateWebServer()
            Dim listener As TcpListener = Nothing

            Try
                Dim port As Int32 = 3017
                Dim localAddr As IPAddress = IPAddress.Parse("127.0.0.1")
                listener = New TcpListener(localAddr, port)
                listener.Start()

                Dim client As TcpClient = listener.AcceptTcpClient()
                Console.WriteLine("Connected!")
                client.Close()
            Catch e As SocketException
                Console.WriteLine("SocketException: {0}", e)
            Finally
                listener.Stop()
                Thread.CurrentThread.Abort()
            End Try

        End Sub

        Public Function CreateOneDriveAccessToken(ClientID As String, ClientSecretValue As String) As OperationalResult(Of String)
            Dim results As New OperationalResult(Of String)
            Try
                ' Set properties for the OAuth2 authorization code flow.
                Dim oauth2 As New Chilkat.OAuth2()
                oauth2.ListenPort = CInt("3017")
                oauth2.AuthorizationEndpoint = "https://login.live.com/oauth20_authorize.srf"
                oauth2.TokenEndpoint = "https://login.live.com/oauth20_token.srf"
                oauth2.ClientId = ClientID
                oauth2.ClientSecret = ClientSecretValue

                ' Proof Key for Code Exchange (PKCE) is not used.
                oauth2.CodeChallenge = False
                oauth2.Scope = "User.Read Files.Read Files.ReadWrite Files.ReadWrite.All  Sites.ReadWrite.All offline_access"

                ' Begin the OAuth2 authorization code flow.
                'https://stackoverflow.com/questions/10353329/which-oauth-scope-for-outlook-live-hotmail-com-api
                ' An authorization code is acquired at this point if successful.
                Dim url As String = oauth2.StartAuth()
                If (oauth2.LastMethodSuccess <> True) Then
                    results.HasError = True
                    results.ResultMessage = "OAuth2.AccessTokenResponse: " & oauth2.LastErrorText
                    Return results
                End If

                ' In this case, we've automatically opened the authorization code URL in the default browser
                ' to acquire the authorization code.  In other cases, such as when creating a 
                ' Desktop GUI Application with a Web Browser embedded, it would be necessary
                ' to handle the navigate events and extract the authorization code directly.

                ' Launch the default browser with the authorization code URL.
                System.Diagnostics.Process.Start(url)

                ' Wait for the authorization.
                ' Note: Any polling done must be in a background thread
                ' if using this code in a GUI application.  Otherwise
                ' the GUI will freeze and the OAuth2 callback response
                ' will not be processed.
                Dim numMsDelay As Integer = 0
                While ((numMsDelay < 15000) And (oauth2.AuthFlowState < 3))
                    oauth2.SleepMs(100)
                    numMsDelay = numMsDelay + 100
                End While

                If (oauth2.AuthFlowState < 3) Then
                    oauth2.Cancel()
                    results.HasError = True
                    results.ResultMessage = "Timed out waiting for authentication."
                    Return results
                End If

                ' If we get here, the AuthFlowState indicates either success or failure.
                If (oauth2.AuthFlowState = 5) Then
                    results.HasError = True
                    results.ResultMessage = "OAuth2.AccessTokenResponse: " & oauth2.FailureInfo
                    Return results
                ElseIf (oauth2.AuthFlowState = 4) Then
                    results.HasError = True
                    results.ResultMessage = "OAuth2.AccessTokenResponse: " & oauth2.AccessTokenResponse
                    Return results
                ElseIf (oauth2.AuthFlowState <> 3) Then
                    results.HasError = True
                    results.ResultMessage = "Unexpected AuthFlowState: " & oauth2.AuthFlowState
                    Return results
                End If

                ' The OAuth2 response contains an access token, as well as optional expiration and refresh tokens.
                ' This example will load the response into a JSON object so that we can easily 
                ' examine the individual members.
                Dim jsonToken As New Chilkat.JsonObject()
                jsonToken.Load(oauth2.AccessTokenResponse)
                jsonToken.EmitCompact = False
                If Not jsonToken.HasMember("ExpiresAt") Then
                    ' ExpiresAt not automatically added by Chilkat,
                    ' so calculate the datetime when the token expires.
                    Dim dt As New Chilkat.CkDateTime()
                    dt.SetFromCurrentSystemTime()
                    dt.AddSeconds(jsonToken.IntOf("expires_in"))
                    jsonToken.AppendString("ExpiresAt", dt.GetAsUnixTimeStr(False))
                End If


                Dim uo As String = jsonToken.Emit()
                Dim enc As New System.Text.UTF8Encoding()
                Dim byteData() As Byte = enc.[GetBytes](uo)
                Dim strOut As String = enc.[GetString](byteData)
                results.Result = strOut
                results.Success = True
            Catch ex As Exception
                results.HasException = True
                results.ExceptionMessage = ex.Message
            End Try
            Return results
        End Function

        Private Function OneDrive_RefreshToken(clientID As String, ClientSecretValue As String) As OperationalResult(Of String)
            Dim results As New OperationalResult(Of String)
            Try
                jsonToken.StringOf("refresh_token")


                While True
                    Dim tokenReq As New Chilkat.HttpRequest()

                    tokenReq.AddParam("grant_type", "refresh_token")
                    tokenReq.AddParam("redirect_uri", "https://127.0.0.1")
                    tokenReq.AddParam("client_id", clientID)
                    tokenReq.AddParam("client_secret", ClientSecretValue)
                    tokenReq.AddParam("refresh_token", jsonToken.StringOf("refresh_token"))

                    Dim http As New Chilkat.Http()
                    Dim resp As Chilkat.HttpResponse = http.PostUrlEncoded("https://login.live.com/oauth20_token.srf", tokenReq)
                    If (Not http.LastMethodSuccess) Then
                        results.HasError = True
                        results.ResultMessage = http.LastErrorText
                        Return results
                    End If

                    ' Make sure the response status equals 200, otherwise the response probably contains an error response.
                    jsonToken.Load(resp.BodyStr)
                    jsonToken.EmitCompact = False
                    If (resp.StatusCode <> 200) Then
                        results.HasError = True
                        results.ResultMessage = "Unexpected response status code: " & resp.StatusCode
                        Return results
                    End If

                    ' Success..
                    ' Only an expires_in indicating the number of seconds from "now" in which the token will expire is provided.
                    ' We'll automatically add a "ExpiresAt" member indicating the expiration datetime.

                    If Not jsonToken.HasMember("ExpiresAt") Then
                        ' ExpiresAt not automatically added by Chilkat,
                        ' so calculate the datetime when the token expires.
                        Dim dt As New Chilkat.CkDateTime()
                        dt.SetFromCurrentSystemTime()
                        dt.AddSeconds(jsonToken.IntOf("expires_in"))
                        jsonToken.AppendString("ExpiresAt", dt.GetAsUnixTimeStr(False))
                    End If

                    Dim uo As String = jsonToken.Emit()
                    Dim enc As New System.Text.UTF8Encoding()
                    Dim byteData() As Byte = enc.[GetBytes](uo)
                    Dim strOut As String = enc.[GetString](byteData)
                    results.Result = strOut
                    Exit While


                End While
                results.Success = True
            Catch ex As Exception
                results.HasException = True
                results.ExceptionMessage = ex.Message
            End Try
            Return results
        End Function
        Public Function UploadLargeFile(fileToProcess As String, _json As String, ClientID As String, ClientSecretValue As String, pathInOneDrive As String) As OperationalResult(Of String)
            ' Refresh the access token before the upload.
            Dim results As New OperationalResult(Of String)
            Try
                Dim repo As New Chilkat.JsonObject()

                While True
                    If Not repo.Load(_json) Then
                        results.HasError = True
                        results.ResultMessage = "json" & repo.LastErrorText
                        Return results
                    End If
                    jsonToken = repo


                    If String.IsNullOrEmpty(fileToProcess) = True Or File.Exists(fileToProcess) = False Then
                        results.HasError = True
                        results.ResultMessage = "No file to upload. Or file does not exist"
                        Return results
                    End If

                    OneDrive_RefreshToken(ClientID, ClientSecretValue)


                    Dim http As New Chilkat.Http()
                    http.AuthToken = jsonToken.StringOf("access_token")

                    Dim apiPath As String = pathInOneDrive
                    If apiPath.Contains("\") Then
                        apiPath = apiPath.Replace("\", "/")
                    End If
                    If apiPath.StartsWith("/") = False Then
                        apiPath = "/" & apiPath
                    End If
                    If apiPath.EndsWith("/") = False Then
                        apiPath = apiPath & "/"
                    End If
                    Dim fileName As String = Path.GetFileName(fileToProcess)
                    http.SetUrlVar("path", apiPath & fileName)

                    Dim url As String = "https://graph.microsoft.com/v1.0/me/drive/special/approot:" & "{path}" & ":/createUploadSession"
                    Dim resp As Chilkat.HttpResponse = http.PostJson2(url, "Application/json", "")
                    If (Not http.LastMethodSuccess) Then
                        results.HasError = True
                        results.ResultMessage = "json" & http.LastErrorText
                        Return results
                    End If
                    Dim jsonResp As New Chilkat.JsonObject()
                    jsonResp.EmitCompact = False
                    jsonResp.Load(resp.BodyStr)

                    ' S'assurer que l'on reçoit le status "success" code 200.
                    If (resp.StatusCode <> 200) Then
                        results.HasError = True
                        results.ResultMessage = "OAuth2.AccessTokenResponse: " & resp.StatusCode
                        Return results
                    End If

                    ' Send the file in 320KB chunks.
                    ' It is the client's responsibility to make sure the file content is sent in the correct byte sequence order. 
                    ' i.e. send the bytes for byte range 0-327679 before sending 327680-655359 ...
                    ' The FileAccess object is used to read chunks of bytes from the file.
                    Dim chunkSize As Integer = 320 * 1024
                    Dim data As String = fileToProcess
                    Dim fac As New Chilkat.FileAccess()
                    Dim sbTotalContentLen As Integer = fac.FileSize(data)
                    If (fac.OpenForRead(data) <> True) Then
                        results.HasError = True
                        results.ResultMessage = "json" & fac.LastErrorText
                        Return results
                    End If

                    Dim numChunks As Integer = fac.GetNumBlocks(chunkSize)
                    fac.FileClose()
                    Dim i As Integer = 0
                    Dim url2 As New Chilkat.Url()

                    url2.ParseUrl(jsonResp.StringOf("uploadUrl"))
                    ' The UploadSession links expire at a certain time.
                    ' This program does not detect the condition when the UploadSession link expired.
                    ' The best thing to do would be to full file upload again and create a new UploadSession link.
                    ' You can, however check the LastMethodSuccess, StatusCode, and LastResponseHeader status.
                    Dim jsonUpload As New Chilkat.JsonObject()
                    jsonUpload.EmitCompact = False
                    Dim req As New Chilkat.HttpRequest()
                    req.HttpVerb = "PUT"
                    req.Path = url2.PathWithQueryParams
                    req.ContentType = "application/octet-stream"
                    Dim sbBytesToUpload As New Chilkat.StringBuilder()
                    Dim sbOffset As New Chilkat.StringBuilder()
                    Dim sbRange As New Chilkat.StringBuilder()

                    Dim chunkLen As Integer

                    http.AuthToken = ""
                    Dim bytesRemaining As Integer = sbTotalContentLen
                    While i < numChunks
                        chunkLen = chunkSize
                        Dim expect As Integer = 202
                        ' 202 for incomplete, 201 for last chunk upload.
                        If bytesRemaining < chunkLen Then
                            chunkLen = bytesRemaining
                            expect = 201
                        End If
                        sbBytesToUpload.Clear()
                        sbBytesToUpload.AppendInt(i * chunkSize)
                        sbOffset.Clear()
                        sbOffset.AppendInt(chunkLen)
                        req.StreamChunkFromFile(data, sbBytesToUpload.GetAsString(), sbOffset.GetAsString())
                        sbRange.SetString("bytes {start}-{upper_bound}/{file_size}")
                        sbRange.ReplaceI("{start}", i * chunkSize)
                        sbRange.ReplaceI("{upper_bound}", i * chunkSize + chunkLen - 1)
                        sbRange.ReplaceI("{file_size}", sbTotalContentLen)
                        req.AddHeader("Content-Range", sbRange.GetAsString())

                        resp = http.SynchronousRequest(url2.Host, 443, True, req)
                        If (Not http.LastMethodSuccess) Then
                            results.HasError = True
                            results.ResultMessage = "json" & http.LastErrorText
                            Return results
                        End If

                        jsonUpload.Load(resp.BodyStr)
                        If (resp.StatusCode <> expect) Then
                            results.HasError = True
                            results.ResultMessage = "Expected 202 for incomplete, 201 for last chunk upload: " & resp.StatusCode
                            Return results
                        End If

                        ' Success!
                        bytesRemaining = bytesRemaining - chunkLen
                        i = i + 1
                    End While


                    results.ResultMessage = "OAuth2.AccessTokenResponse: success"
                    Exit While


                End While
                results.Success = True
                Return results
            Catch ex As Exception
                results.HasException = True
                results.ExceptionMessage = ex.Message
            End Try
            Return results
        End Function

    End Class

End Namespace
