' Addresses of the local test servers started by servers/setup.sh, and small helpers.
' Mono's configuration and class loading failed now and then with the test classes running side by side: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Servers
    Public Const User As String = "garnodex"
    Public Const Password As String = "garnodex_test"
    Public Const FtpUri As String = "ftp://127.0.0.1"
    Public Const SftpHost As String = "127.0.0.1:22"
    Public Const DavUrl As String = "http://127.0.0.1:8089/dav"
    Public Const OpenDavUrl As String = "http://127.0.0.1:8089/open"

    ''' <summary>A name no other test run uses.</summary>
    Public Function UniqueName(prefix As String) As String
        Return prefix & "_" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>A local file with the given text.</summary>
    Public Function MakeFile(name As String, text As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), UniqueName("garnodex"))
        Directory.CreateDirectory(folder)
        Dim filePath As String = Path.Combine(folder, name)
        File.WriteAllText(filePath, text)
        Return filePath
    End Function

    Public Function Download(url As String) As String
        Using client As New WebClient With {.Credentials = New NetworkCredential(User, Password)}
            Return client.DownloadString(url)
        End Using
    End Function
End Module
