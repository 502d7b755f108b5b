' Sends daily token-usage records to a Zoho Creator form over HTTP. SendUsageDataAsync first calls
' GetValidAccessTokenAsync, which trades the stored refresh token for an access token through a
' form-encoded OAuth POST. It then posts a JSON record to the form endpoint under a
' Zoho-oauthtoken header. No token is cached, so every send makes two HTTP requests. The remaining
' classes are plain property holders.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json

Public Class ExtractedField
    Public Property name As String
    Public Property value As String
    Public Property type As String
    Public Property accuracy As Single
    Public Property isStrong As Boolean
    Public Property publicName As String
End Class

Public Class ZohoApiService
    ''' <summary>
    ''' Every setting is ReadOnly and set only by its initializer, with no constructor, so all
    ''' instances share the same credentials and target form.
    ''' </summary>
    Private ReadOnly clientId As String = ""
    Private ReadOnly clientSecret As String = ""
    Private ReadOnly refreshToken As String = ""
    Private ReadOnly redirectUri As String = ""
    Private ReadOnly tokenUrl As String = ""
    Private ReadOnly apiBaseUrl As String = ""
    Private ReadOnly appOwner As String = ""
    Private ReadOnly appName As String = ""
    Private ReadOnly formLinkName As String = "" ' Form Link Name aus Zoho Creator

    ''' <summary>
    ''' The token counts are forwarded unchanged, and nothing checks that total_token equals
    ''' prompt_token plus completion_token.
    ''' </summary>
    Public Async Function SendUsageDataAsync(serialnumber As String, licenseeEmail As String, meldedatum As String, prompt_token As Integer, completion_token As Integer, total_token As Integer) As Task
        Dim accessToken As String = Await GetValidAccessTokenAsync()
        ' A failed token request already throws inside GetValidAccessTokenAsync, so this guard
        ' only trips when the token endpoint succeeds but returns an empty token string.
        If String.IsNullOrEmpty(accessToken) Then
            Throw New Exception("Access Token konnte nicht generiert werden.")
        End If

        ' API-Endpunkt für das Hinzufügen eines Records
        Dim endpoint As String = $"{apiBaseUrl}/{appOwner}/{appName}/form/{formLinkName}"

        ' Daten, die du eintragen willst
        Dim data = New With {
            .data = New With {
                .serialnumber = serialnumber,
                .email = licenseeEmail,
                .datum_aufzeichnung = DateTime.Today.AddDays(-1).ToString("dd-MMMM-yyyy"),
                .meldedatum = meldedatum,
                .prompt_token = prompt_token,
                .completion_token = completion_token,
                .total_token = total_token
            }
        }

        ' The payload above dates the record to the day before today, formatted as dd-MMMM-yyyy
        ' with the current culture's full month name, so the text depends on the machine's locale.
        Using client As New HttpClient()
            ' The header is set on a new HttpClient per call, using the Zoho-oauthtoken scheme
            ' instead of Bearer.
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Zoho-oauthtoken", accessToken)
            ' Serializing the anonymous object produces a top-level data key that wraps fields
            ' named exactly as declared, so those names must match the form's field link names.
            Dim content As New StringContent(JsonConvert.SerializeObject(data), Encoding.UTF8, "application/json")
            Dim response = Await client.PostAsync(endpoint, content)
        End Using
    End Function

    ''' <summary>
    ''' Uses the refresh_token grant on every call, so each invocation requests a new access token
    ''' from tokenUrl.
    ''' </summary>
    Private Async Function GetValidAccessTokenAsync() As Task(Of String)
        Using client As New HttpClient()
            Dim bodyParams As New List(Of KeyValuePair(Of String, String)) From {
                New KeyValuePair(Of String, String)("refresh_token", refreshToken),
                New KeyValuePair(Of String, String)("client_id", clientId),
                New KeyValuePair(Of String, String)("client_secret", clientSecret),
                New KeyValuePair(Of String, String)("redirect_uri", redirectUri),
                New KeyValuePair(Of String, String)("grant_type", "refresh_token")
            }

            Dim body As New FormUrlEncodedContent(bodyParams)
            Dim response = Await client.PostAsync(tokenUrl, body)
            Dim json = Await response.Content.ReadAsStringAsync()

            If response.IsSuccessStatusCode Then
                ' If the success response has no access_token key, the dictionary lookup throws
                ' KeyNotFoundException.
                Dim result = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(json)
                Return result("access_token").ToString()
            Else
                ' The raw response body goes into the message so that the token endpoint's error
                ' details reach the caller.
                Throw New Exception($"Fehler: {response.StatusCode} - {json}")
            End If
        End Using
    End Function

End Class

Friend Class ZohoCredentials
    Public Property clientID As String
    Public Property token As String
    Public Property username As String
End Class

''' <summary>
''' Each property only reads or writes its own backing field, and FieldType maps to _Typ. Activity
''' and ActivityString are stored independently, so setting one does not update the other.
''' </summary>
Friend Class FormField
    Private _ID As Integer
    Private _Name As String
    Private _Typ As Integer
    Private _Required As Boolean
    Private _Activity As Integer
    Private _ActivityString As String

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property FieldType As Integer
        Get
            Return _Typ
        End Get
        Set(ByVal value As Integer)
            _Typ = value
        End Set
    End Property

    Public Property Required As Boolean
        Get
            Return _Required
        End Get
        Set(ByVal value As Boolean)
            _Required = value
        End Set
    End Property

    Public Property Activity As Integer
        Get
            Return _Activity
        End Get
        Set(ByVal value As Integer)
            _Activity = value
        End Set
    End Property

    Public Property ActivityString As String
        Get
            Return _ActivityString
        End Get
        Set(ByVal value As String)
            _ActivityString = value
        End Set
    End Property
End Class
