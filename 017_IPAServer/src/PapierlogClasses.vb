' Three document services are reached over HTTP. EfaliaConnector logs in to get a private key,
' uploads a file into a bannette with that key as a bearer token, and starts pre-classement on the
' document id from the upload. eGeckoRequestGenerator posts a classifier proposal with Basic
' credentials. VitecClient takes its base address and Basic key from VitecConfig and posts a file
' as JSON. The Efalia methods each build their own HttpClient and block on the tasks. On failure
' they return the exception message in place of a result.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class EfaliaConnector
    ''' <summary>
    ''' Gets the api key.
    ''' </summary>
    ''' <param name="apiUrl">The URL of efalia app see TUTORIAL for details</param>
    ''' <param name="apiUser">The api user login</param>
    ''' <param name="apiPass">The api user password</param>
    ''' <returns></returns>
    Public Function GetAPIKey(apiUrl As String, apiUser As String, apiPass As String) As String
        ' The privateKey member of the response JSON is returned. Network errors, non-2xx codes
        ' from EnsureSuccessStatusCode, and a missing privateKey (the null indexer result fails on
        ' ToString) are all caught. In those cases the exception message comes back as an ordinary
        ' string, so a caller cannot tell it from a key by type.
        Try
            Dim client As New HttpClient
            Dim request = New HttpRequestMessage() With {
                .Method = HttpMethod.Post,
                .RequestUri = New Uri(apiUrl & "/api/public/v1/login"),
                .Content = New StringContent("{""username"": """ & apiUser & """,""password"": """ & apiPass & """}")
            }
            ' StringContent defaults to text/plain, so the content type is replaced to mark the
            ' login body as JSON.
            request.Content.Headers.ContentType = New MediaTypeHeaderValue("application/json")
            Dim tsk = client.SendAsync(request)
            ' Wait blocks the calling thread until the response arrives. A transport failure
            ' surfaces as an AggregateException, and its Message is what the catch returns.
            tsk.Wait()
            Dim response = tsk.Result
            response.EnsureSuccessStatusCode()
            Dim resulttask = response.Content.ReadAsStringAsync()
            resulttask.Wait()
            Return JObject.Parse(resulttask.Result)("privateKey").ToString()
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Uploads the document.
    ''' </summary>
    ''' <param name="apiUrl">The api URL.</param>
    ''' <param name="apikey">The apikey.</param>
    ''' <param name="bannetteId">Where docuement is sent to.</param>
    ''' <param name="filePath">Filepath of the file to be uploaded</param>
    ''' <param name="fileName">Filename for efalia database</param>
    ''' <returns></returns>
    Public Function UploadDocument(apiUrl As String, apikey As String, bannetteId As String, filePath As String, fileName As String) As String
        Try
            Dim client As New HttpClient

            ' The key from GetAPIKey is sent as a bearer token. A fresh client per call means the
            ' header does not carry over to other calls.
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", apikey)
            Dim multiContent = New MultipartFormDataContent
            Dim fileContent = New ByteArrayContent(File.ReadAllBytes(filePath))
            ' The file part is named "file" and its filename is quoted explicitly. The same name
            ' is also sent as a separate custom_name text field.
            fileContent.Headers.ContentDisposition = New ContentDispositionHeaderValue("form-data") With {
                .Name = "file",
                .FileName = """" & fileName & """"
            }
            multiContent.Add(fileContent)
            multiContent.Add(New StringContent(fileName), "custom_name")
            ' The raw response body is returned unparsed. PreClassement needs the document id
            ' taken from it.
            Dim tsk = client.PostAsync($"{apiUrl}/api/public/v1/bannettes/{bannetteId}/documents", multiContent)
            tsk.Wait()

            Dim response = tsk.Result
            response.EnsureSuccessStatusCode()
            Dim resulttask = response.Content.ReadAsStringAsync
            resulttask.Wait()
            Return resulttask.Result
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Pres the classement - starts automatic analyzer of efalia app - the created efalia document must exist!
    ''' </summary>
    ''' <param name="apiUrl">The api URL.</param>
    ''' <param name="documentId">The document identifier of the uploaded document.</param>
    ''' <param name="apiKey">The api key.</param>
    ''' <param name="gabarit">The name of the template you would like to link to your file.</param>
    ''' <returns></returns>
    Public Function PreClassement(apiUrl As String, documentId As String, apiKey As String, gabarit As String) As String
        Try
            Dim client As New HttpClient
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", apiKey)
            ' The template name is spliced into a JSON literal. For example, gabarit Facture gives
            ' {"template": "Facture"}.
            Dim templateform As String = "{""template"": """ & gabarit & """}"
            Dim request = New HttpRequestMessage() With {
                .Method = HttpMethod.Post,
                .RequestUri = New Uri($"{apiUrl}/api/public/v1/documents/{documentId}/pre-classement"),
                .Content = New StringContent(templateform)
            }

            request.Content.Headers.ContentType = New MediaTypeHeaderValue("application/json")
            Dim tsk = client.SendAsync(request)
            tsk.Wait()
            Dim response = tsk.Result
            response.EnsureSuccessStatusCode()
            Dim resulttask = response.Content.ReadAsStringAsync
            resulttask.Wait()
            ' The raw pre-classement response body is returned as text.
            Return resulttask.Result
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Class

Public Class eGeckoRequestGenerator
    Public Function eGeckoRequest(apiurl As String, apiuser As String, apipass As String, gid As String, organisationUnit As Integer, fulltext As String) As String
        Dim Url As String = $"{apiurl}/api/classifiers"
        ' Every occurrence of the literal search text is replaced before the text is embedded in
        ' the JSON body.
        Dim cleanedText As String = fulltext.Replace("REPLACE_FROM", "REPLACE_TO")

        ' Doubled braces produce literal braces in the interpolated string. For example, gid 42
        ' and organisationUnit 7 give name "Vorschlag: 42" and folder_id "7", which is quoted as a
        ' string although the parameter is an Integer.
        Dim PostString = $"{{ ""name"": ""Vorschlag: {gid}"", ""folder_id"" : ""{organisationUnit}"", ""fulltext"" : ""{cleanedText}"" }}"
        Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)

        request.Method = "POST"
        request.ContentType = "application/json;charset=UTF-8"
        ' The Basic token is the base64 of "user:pass" encoded as ASCII.
        Dim credentials As String = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes($"{apiuser}:{apipass}"))
        request.Headers(HttpRequestHeader.Authorization) = $"Basic {credentials}"

        'Send Request  

        Using writer As New StreamWriter(request.GetRequestStream())
            writer.Write(PostString)
            writer.Flush()
            writer.Close()
        End Using

        ' GetResponse throws a WebException for error status codes, and this method does not catch
        ' it. So only success status names such as OK or Created are returned.
        Return (CType(request.GetResponse(), HttpWebResponse)).StatusCode.ToString()
    End Function
End Class
''' <summary>
''' With Newtonsoft's default naming this serializes as
''' {"model":…,"paths":{"relDomain":{"key":…},"label":…}}.
''' </summary>
Public Class EntityCreation
    Public Property model As String
    Public Property paths As Paths
    Public Sub New(model As String, key As String, label As String)
        Me.model = model
        paths = New Paths With {
            .relDomain = New RelDomain With {
                .key = key
            },
            .label = label
        }
    End Sub
End Class
Public Class Paths
    Public Property relDomain As RelDomain
    Public Property label As String
End Class

Public Class RelDomain
    Public Property key As String
End Class
''' <summary>
''' Newtonsoft writes the data byte array as a base64 string, so the whole file travels inside the
''' JSON body.
''' </summary>
Public Class FileData
    Public Property data As Byte()
    Public Property name As String
    Public Property advertise As Boolean
End Class

Public Class VitecClient
    Private Property Client As HttpClient
    ''' <summary>
    ''' One HttpClient serves every request of this instance. Its base address and Authorization
    ''' header are fixed at construction.
    ''' </summary>
    Public Sub New(config As VitecConfig)
        Me.Client = New HttpClient With {
            .BaseAddress = New Uri(config.BasePath)
        }
        Me.Client.DefaultRequestHeaders.Add("Authorization", $"Basic {config.EncodedAuthKey}")
    End Sub
    Public Async Function AddDocumentAsync(customerId As String, estateId As String, filePath As String, Optional advertise As Boolean = False) As Task(Of String())
        Dim fileContent As String = JsonConvert.SerializeObject(New FileData With {
                                                                    .data = IO.File.ReadAllBytes(filePath),
                                                                    .name = IO.Path.GetFileName(filePath),
                                                                    .advertise = advertise
                                                                   })
        Using request = New HttpRequestMessage(HttpMethod.Post, $"asp/gateway.asp?key=INSERT_VITEC_KEY&service=docmgmt&call=insertdocument&customerid={customerId}&estateid={estateId}")
            request.Content = New StringContent(fileContent, Encoding.UTF8, "application/json")
            Return Await SendAsyncString(request)
        End Using
    End Function

    ''' <summary>
    ''' The Boolean in the first slot becomes "True" or "False". A success with a Location header
    ''' returns {"True", response text, location}. Any other success returns {"True", body, "True"}.
    ''' A failure returns only two elements: {"False", message}.
    ''' </summary>
    Private Async Function SendAsyncString(request As HttpRequestMessage) As Task(Of String())
        Try
            Using response As HttpResponseMessage = Await Me.Client.SendAsync(request)
                Dim result = Await response.Content.ReadAsStringAsync()
                ' The body is printed before EnsureSuccessStatusCode, so error responses also
                ' reach the console.
                Console.WriteLine(result)
                response.EnsureSuccessStatusCode()
                If Not response.Headers.Location Is Nothing Then
                    Return New String() {True, response.ToString(), response.Headers.Location.ToString()}
                End If
                Return New String() {True, result, response.IsSuccessStatusCode.ToString()}
            End Using
        Catch ex As Exception
            Return New String() {False, ex.Message}
        End Try
    End Function

End Class

Public Class VitecConfig
    Public ReadOnly Property Host As Object
    Public Property BasePath As String
    Public Property Username As String
    Public Property ApiKey As String

    Public Sub New(host As String, username As String, apiKey As String)
        BasePath = $"https://{Me.Host}"
        _Host = host
        BasePath = $"https://{host}"
        Me.Username = username
        Me.ApiKey = apiKey
    End Sub

    ''' <summary>
    ''' The value is the base64 of UTF-8 "Username:ApiKey", which VitecClient sends as the Basic
    ''' credential. The property has no declared type, so it is typed Object.
    ''' </summary>
    Public ReadOnly Property EncodedAuthKey
        Get
            Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes($"{Username}:{ApiKey}"))
        End Get
    End Property
End Class
