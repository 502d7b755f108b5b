' Wraps an HTTP client for a REST service that uses Basic authentication. ToccoConfig builds the
' base address and the encoded credential, and ToccoClient sets them once as default headers. Each
' public call builds a GET request and passes it to SendRequestAsync. That method sets the
' business-unit header, sends the request, prints the body, and returns the outcome as a string
' array whose first element is "True" or "False".
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Public Class ToccoClient
    Private Property Client As HttpClient

    Public Sub New(config As ToccoConfig)
        Client = New HttpClient With {
                .BaseAddress = New Uri(config.BasePath)
            }
        ' Default headers go on every request, so the credential stays fixed for this instance.
        Client.DefaultRequestHeaders.Add("Authorization", String.Format("Basic {0}", config.EncodedAuthKey))
        Client.DefaultRequestHeaders.Add("User-Agent", "Tocco Vb.net REST Client")
    End Sub

    ''' <summary>
    ''' A modelName of "User" requests /nice2/rest/models/User relative to BasePath.
    ''' </summary>
    Public Async Function GetModelAsync(modelName As String, Optional businessUnit As String = Nothing) As Task(Of String())
        Using req As New HttpRequestMessage(HttpMethod.Get, String.Format("/nice2/rest/models/{0}", modelName))
            Return Await SendRequestAsync(req, businessUnit)
        End Using
    End Function

    Public Async Function GetEntitiesAsync(entity As String, Optional businessUnit As String = Nothing) As Task
        Using req As New HttpRequestMessage(HttpMethod.Get, String.Format("/nice2/rest/entities/{0}", entity))
            ' The returned array is discarded, so callers see neither the body nor the error
            ' message.
            Await SendRequestAsync(req, businessUnit)
        End Using
    End Function


    Private Async Function SendRequestAsync(req As HttpRequestMessage, businessUnit As String) As Task(Of String())
        Try
            SetBusinessUnit(businessUnit)
            Using result = Await Client.SendAsync(req)
                Dim content As String = Await result.Content.ReadAsStringAsync()
                Console.WriteLine(content)
                ' This runs after the body is printed; a failing status throws, and the Catch
                ' returns {False, message}.
                result.EnsureSuccessStatusCode()
                If result.Headers.Location IsNot Nothing Then
                    Return {True, result.ToString, result.Headers.Location.ToString}
                Else
                    Return {True, content, result.IsSuccessStatusCode.ToString}
                End If
            End Using
        Catch ex As Exception
            Return {False, ex.Message}
        End Try
    End Function

    Private Sub SetBusinessUnit(change As String)
        Dim currentBusinessUnit As IEnumerable(Of String) = Nothing
        ' Keeps one X-businessUnit value on the shared client and replaces it only when the first
        ' value differs.
        If Client.DefaultRequestHeaders.TryGetValues("X-businessUnit", currentBusinessUnit) Then
            If currentBusinessUnit(0).Equals(change) Then
                Return
            End If
            Client.DefaultRequestHeaders.Remove("X-businessUnit")
        End If
        Client.DefaultRequestHeaders.Add("X-businessUnit", change)
    End Sub
End Class
Public Class ToccoConfig
    Public ReadOnly Property Host
    Public Property BasePath As String
    Public Property Username As String
    Public Property ApiKey As String

    Public Sub New(host As String, username As String, apiKey As String)
        BasePath = String.Format("https://{0}", Me.Host)
        _Host = host
        BasePath = String.Format("https://{0}", host)
        Me.Username = username
        Me.ApiKey = apiKey
    End Sub

    Public ReadOnly Property EncodedAuthKey
        Get
            ' The key is "username:apiKey" in UTF-8, Base64-encoded; "a" and "b" give "a:b", which
            ' becomes "YTpi".
            Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(String.Format("{0}:{1}", Username, ApiKey)))
        End Get
    End Property
End Class
