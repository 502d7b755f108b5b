' Tests the SFTP client and the WebDAV upload helper against the local servers. The SFTP test
' uploads a file of 300000 characters and checks existence both ways. The WebDAV test reads the
' uploaded content back over HTTP, and in both classes a wrong password must be reported on the
' returned result.
Imports garnodex

Public Class SftpTests
    <Fact>
    Public Sub UploadsIntoANewFolderAndListsIt()
        Dim sftp As New SFTPServer.FtpServer(User, Password, SftpHost)
        Dim folder As String = UniqueName("sftp")
        Dim localFile As String = MakeFile("invoice.txt", New String("x"c, 300000))

        ' The folder is created with a leading '/' but uploaded to and queried without one.
        Assert.True(sftp.CreateFoldersWithChildren("/" & folder).Success)
        Assert.True(sftp.UploadFile(localFile, folder & "/invoice.txt").Success)

        Dim exists = sftp.FileExists("invoice.txt", folder)
        Assert.True(exists.Success)
        ' FileExists reports presence as the strings "1" and "0" in Result, not as a Boolean.
        Assert.Equal("1", exists.Result)
        Assert.Equal("0", sftp.FileExists("other.txt", folder).Result)
        Assert.Contains("home", sftp.GetRootFolders().ResultList)
    End Sub

    <Fact>
    Public Sub WrongPasswordAndMissingFileAreReported()
        Dim refused = New SFTPServer.FtpServer(User, "wrong", SftpHost).UploadFile(MakeFile("a.txt", "a"), "a.txt")
        Assert.True(refused.HasError)
        Assert.NotEmpty(refused.ResultMessage)

        ' A local file that does not exist also ends as HasError rather than an exception.
        Dim missing = New SFTPServer.FtpServer(User, Password, SftpHost).UploadFile("/nonexistent/a.txt", UniqueName("sftp") & ".txt")
        Assert.True(missing.HasError)
    End Sub
End Class

Public Class WebdavTests
    <Fact>
    Public Sub PutsTheFileIntoTheFolder()
        Dim localFile As String = MakeFile(UniqueName("dav") & ".txt", "webdav upload")

        ' The port is passed apart from the address and is added to it; the second test passes an
        ' empty port with a URL that already holds one.
        Dim result = Webdav.Webdav.WriteToWebdav(localFile, "http://127.0.0.1/dav", "8089", User, Password)

        Assert.True(result.Success)
        Assert.Equal("webdav upload", Download(DavUrl & "/" & Path.GetFileName(localFile)))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsNotASuccess()
        Dim result = Webdav.Webdav.WriteToWebdav(MakeFile("a.txt", "a"), DavUrl, "", User, "wrong")
        Assert.False(result.Success)
        Assert.True(result.HasException)
    End Sub
End Class
