''' <summary>
''' Holds a host, username and API key for a connection, builds an https base URL from the host and
''' exposes the two credentials Base64-encoded.
''' </summary>
Public Class ToccoConfig
    Public ReadOnly Property Host As Object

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
            ' Encodes "Username:ApiKey" as UTF-8 and then Base64, the user:password form used by
            ' HTTP Basic authentication.
            Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(String.Format("{0}:{1}", Username, ApiKey)))
        End Get
    End Property

End Class
