''' <summary>
''' Holds a host, a username and an API key, and derives a base path from the host through a format
''' string; EncodedAuthKey Base64-encodes the UTF-8 bytes of username and key joined by another
''' format string.
''' </summary>
Public Class ToccoConfig
    Public ReadOnly Property Host As Object
    ''' <summary>
    ''' Gets or sets the fully qualified Basepath
    ''' </summary>
    Public Property BasePath As String
    Public Property Username As String
    Public Property ApiKey As String

    Public Sub New(host As String, username As String, apiKey As String)
        Me.BasePath = String.Format(My.ObfuscatedStrings.aphSABpKmgH01XYaWcT9eAozCEEApph, Me.Host)
        Me._Host = host
        Me.BasePath = String.Format(My.ObfuscatedStrings.aphSABpKmgH01XYaWcT9eAozCEEApph, host)
        Me.Username = username
        Me.ApiKey = apiKey
    End Sub
    ReadOnly Property EncodedAuthKey

        Get
            ' Computed on each read, so later changes to Username or ApiKey show up in the next
            ' value.
            Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(String.Format(My.ObfuscatedStrings.aR6G6tkJW3YuJzWdZ1jpW4lVOtkj05, Username, ApiKey)))
        End Get
    End Property

End Class
