' Exercises two Dropbox service classes against the open WebDAV folder, whose address the shared
' constructor puts into an environment variable before any test here builds a service. Each test
' works under a freshly named folder, uploads a temporary local file and checks the outcome by
' downloading it again over HTTP with the shared credentials.
Imports garnodex

' Dropbox through the DotNetBox stand-in, whose Dropbox space is the open WebDAV folder.
Public Class DropBoxTests
    Shared Sub New()
        ' A shared constructor runs once, before the first test of this class, so every service
        ' created below sees the same endpoint.
        Environment.SetEnvironmentVariable("DOTNETBOX_ENDPOINT", OpenDavUrl)
    End Sub

    <Fact>
    Public Async Function UploadsIntoNewFoldersAndListsThem() As Task
        Dim box As New ITSComDropBox.DropBoxService("token")
        Dim root As String = UniqueName("box")
        Dim target As String = "/" & root & "/in/scan.pdf"
        Dim localFile As String = MakeFile("scan.pdf", "dropbox upload")

        Assert.True(Await box.CreateDropBoxServiceAsyn())
        ' An empty Result means the path does not exist yet; once CreateFoldersWithChildernAsyn
        ' has run, the same check returns a non-empty Result.
        Assert.Equal("", (Await box.FolderExistAsyn(target)).Result)
        Assert.NotEmpty(Await box.CreateFoldersWithChildernAsyn(target))
        Assert.NotEmpty((Await box.FolderExistAsyn(target)).Result)
        Assert.False(Await box.DropBoxFileExistAsyn(localFile, target))
        Assert.True(Await box.UploadFileToFolderAsyn(localFile, target, False))

        Assert.True(Await box.DropBoxFileExistAsyn(localFile, target))
        Assert.Equal("dropbox upload", Download(OpenDavUrl & target))
        ' The root folder's name appearing in the drive listing shows that the nested path was
        ' created from the top down.
        Assert.Contains(root, (Await box.GetMyDriveFolderAsyn()).Result)
    End Function

    <Fact>
    Public Sub UploadOntoAnExistingFileNeedsDeleteOrNewName()
        Dim box As New SelleNexDropBox.DropBoxService("token")
        Dim folder As String = "/" & UniqueName("box")
        Dim localFile As String = MakeFile("a.txt", "first")
        Assert.True(box.CreateDropBoxService())
        box.UploadFileToFolder(localFile, folder)

        ' Without the third argument, an upload onto a name that is already taken returns False;
        ' passing True lets the later upload replace it, and the download of "third" shows the
        ' replacement.
        Assert.False(box.UploadFileToFolder(MakeFile("a.txt", "second"), folder))
        Assert.True(box.UploadFileToFolder(MakeFile("a.txt", "third"), folder, True))

        Assert.Equal("third", Download(OpenDavUrl & folder & "/a.txt"))
    End Sub

    <Fact>
    Public Sub MissingLocalFileIsNotUploaded()
        Dim box As New SelleNexDropBox.DropBoxService("token")
        box.CreateDropBoxService()
        ' The local file does not exist, so the upload must return False instead of throwing; the
        ' existence check on a fresh folder must also return False.
        Assert.False(box.UploadFileToFolder("/nonexistent/a.txt", "/" & UniqueName("box")))
        Assert.False(box.DropBoxFileExist("a.txt", "/" & UniqueName("box")))
    End Sub
End Class
