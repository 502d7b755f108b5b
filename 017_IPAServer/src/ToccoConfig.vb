' Holds connection settings for one host: the host name, an https base URL built from it, a user
' name, an API key, and an encoded credential derived from the last two.
Imports System.Text

Public Class ToccoConfig

    Public ReadOnly Property Host
    Public Property BasePath As String
    Public Property Username As String
    Public Property ApiKey As String


    Public Sub New(ByVal host As String, ByVal username As String, ByVal apiKey As String)
        BasePath = String.Format("https://{0}", Me.Host)
        _Host = host
        BasePath = String.Format("https://{0}", host)
        Me.Username = username
        Me.ApiKey = apiKey
    End Sub

    ''' <summary>
    ''' Base64 of the UTF-8 text "Username:ApiKey", the credential form used by HTTP Basic
    ''' authentication, recomputed on every read.
    ''' </summary>
    Public ReadOnly Property EncodedAuthKey
        Get
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes($"{Me.Username}:{Me.ApiKey}"))
        End Get
    End Property
End Class
