' Checks the plain FTP client and the FTPS client against the local FTP server. The tests create a
' folder, upload a file, check that it exists and list the root folders, and each upload is
' confirmed by downloading it through the server. The calls return result objects with Success,
' HasError, Result and ResultList, and a wrong password must come back as HasError on that object,
' since an exception would fail the test.
Imports garnodex

Public Class FtpTests
    <Fact>
    Public Sub UploadsIntoANewFolderAndListsIt()
        Dim ftp As New FtpServer.FtpServer(User, Password, FtpUri)
        Dim folder As String = UniqueName("ftp")
        Dim localFile As String = MakeFile("report.txt", "ftp upload")

        Assert.True(ftp.CreateFoldersWithChildren(folder).Success)
        Assert.True(ftp.UploadFile(localFile, folder & "/report.txt").Success)

        ' FileExist takes the file name and the folder separately, while UploadFile takes one
        ' combined remote path.
        Assert.True(ftp.FileExist("report.txt", folder).Result)
        Assert.Equal("ftp upload", Download(FtpUri & "/" & folder & "/report.txt"))
        Assert.Contains(folder, ftp.GetRootFolders().ResultList)
    End Sub

    <Fact>
    Public Sub DeleteBeforeUploadReplacesTheFile()
        Dim ftp As New FtpServer.FtpServer(User, Password, FtpUri)
        Dim folder As String = UniqueName("ftp")
        ftp.CreateFoldersWithChildren(folder)
        ftp.UploadFile(MakeFile("a.txt", "old"), folder & "/a.txt")

        ' True as the third argument deletes the existing remote file first; the later download
        ' shows "new", not "old".
        Assert.True(ftp.UploadFile(MakeFile("a.txt", "new"), folder & "/a.txt", True).Success)

        Assert.Equal("new", Download(FtpUri & "/" & folder & "/a.txt"))
    End Sub

    <Fact>
    Public Sub MissingFileAndWrongPasswordAreReported()
        Dim ftp As New FtpServer.FtpServer(User, Password, FtpUri)
        Assert.False(ftp.FileExist("missing.txt", UniqueName("none")).Result)

        ' A second client with a bad password; the refusal is read from the returned object, not
        ' caught as an exception.
        Dim refused = New FtpServer.FtpServer(User, "wrong", FtpUri).CreateFoldersWithChildren(UniqueName("ftp"))
        Assert.True(refused.HasError)
        Assert.False(refused.Success)
    End Sub
End Class

Public Class FtpsTests
    ''' <summary>
    ''' This callback accepts every certificate for the whole process, which lets the TLS
    ''' connections to the self-signed server succeed; it is set once, before the first FTPS test
    ''' runs.
    ''' </summary>
    Shared Sub New()
        ' The local vsftpd uses Debian's self-signed snakeoil certificate.
        ServicePointManager.ServerCertificateValidationCallback = Function(sender, cert, chain, errors) True
    End Sub

    <Fact>
    Public Sub UploadsOverTlsIntoANewFolder()
        ' The FTPS client is given the address with a trailing slash, unlike the plain FTP client.
        Dim ftps As New FTPsServer.FtpServer(User, Password, FtpUri & "/")
        Dim folder As String = UniqueName("ftps")
        Dim localFile As String = MakeFile("scan.pdf", "ftps upload")

        Assert.True(ftps.CreateFoldersWithChildren(folder).Success)
        Assert.True(ftps.UploadFile(localFile, folder & "/scan.pdf").Success)

        ' Only Success is checked here, while the plain FTP test reads Result.
        Assert.True(ftps.FileExist("scan.pdf", folder).Success)
        Assert.Equal("ftps upload", Download(FtpUri & "/" & folder & "/scan.pdf"))
        Assert.Contains(folder, ftps.GetRootFolders().ResultList)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsReported()
        Dim refused = New FTPsServer.FtpServer(User, "wrong", FtpUri & "/").CreateFoldersWithChildren(UniqueName("ftps"))
        Assert.True(refused.HasError)
    End Sub
End Class
