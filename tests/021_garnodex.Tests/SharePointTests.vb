' Covers three SharePoint clients. The 2013 CSOM service and the Online CSOM service both run
' against the WebDAV folder /dav, where each freshly named library is a sub-folder. The
' Graph-based Online client talks to a GraphStandIn instance, whose files the test reads straight
' from its Root folder. Folder paths go in with backslashes and come back as server-relative URLs
' with forward slashes, and failures such as a missing folder or a wrong password surface as
' HasError on the returned result.
Imports garnodex

' SharePoint 2013 over CSOM, through the CSOM stand-in: the site is the WebDAV folder /dav,
' its sub-folders are the document libraries.
Public Class SharePoint2013Tests
    <Fact>
    Public Sub UploadsIntoNewFoldersOfALibrary()
        Dim library As String = UniqueName("lib")
        ' The service is given the library name before the library exists; the first assertion
        ' creates it.
        Dim sp As New ITSComSharepoint.SharepointService2013(User, Password, DavUrl, library)
        Dim localFile As String = MakeFile("scan.pdf", "sharepoint upload")

        Assert.True(sp.CreateFolder(library).Success)
        ' A folder that is not there yet is reported through HasError, not through a False result.
        Assert.True(sp.FolderExist("in\2024").HasError)
        Dim created = sp.CreateFoldersWithChildern("in\2024")
        Assert.True(created.Success)
        ' "in\2024" becomes "/dav/" plus the library plus "/in/2024": the path of DavUrl, then the
        ' library, then the folder path with '/' separators.
        Assert.Equal("/dav/" & library & "/in/2024", created.Result.ServerRelativeUrl)
        Assert.False(sp.FileInDriveExist("scan.pdf").Result)
        Assert.True(sp.UploadFileToFolder(localFile, created.Result.ServerRelativeUrl & "/scan.pdf").Success)

        ' A fresh service object from the other namespace sees the same folder, so this check does
        ' not rest on state held by sp.
        Assert.True(New SelleNexSharepoint.SharepointService2013(User, Password, DavUrl, library).FolderExist("in\2024").Success)
        Assert.True(sp.FileInDriveExist("scan.pdf").Result)
        Assert.Equal("sharepoint upload", Download(DavUrl & "/" & library & "/in/2024/scan.pdf"))
        Assert.Contains(library, sp.GetMyDriveFolder().Result)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsReported()
        Dim sp As New SelleNexSharepoint.SharepointService2013(User, "wrong", DavUrl, UniqueName("lib"))
        ' A wrong password must come back with "Access denied" in ExceptionMessage, and the
        ' listing call must fail the same way.
        Dim refused = sp.CreateFoldersWithChildern("in")
        Assert.True(refused.HasError)
        Assert.Contains("Access denied", refused.ExceptionMessage)
        Assert.True(sp.GetMyDriveFolder().HasError)
    End Sub
End Class

' SharePoint Online over Graph (SharePointOnlineOAuth2), against GraphStandIn.
Public Class SharePointGraphTests
    <Fact>
    Public Sub GetsATokenAndUploadsIntoNewFolders()
        Using graph As New GraphStandIn()
            ' The shared login and Graph URLs are pointed at the local server before the client is
            ' built, for both tests in this class.
            SelleNexSharepoint.SharePointOnlineOAuth2.GraphUrl = graph.BaseUrl
            SelleNexSharepoint.SharePointOnlineOAuth2.LoginUrl = graph.BaseUrl
            Dim sp As New ITSComSharepoint.SharePointOnlineOAuth2("client", "secret", "tenant", "https://contoso.example/sites/Team", "Documents")
            Dim localFile As String = MakeFile("scan.pdf", "graph upload")

            Assert.True(sp.TestConnection().Success)
            ' The path carries a drive letter and backslashes; the created folder comes back as
            ' "/in/2024", so both are stripped on the way.
            Assert.True(sp.FolderExist("C:\in\2024").HasError)
            Dim created As pelvozo.logging.OperationalResult(Of ITSComSharepoint.SharePointGraphFolder) = sp.CreateFoldersWithChildern("C:\in\2024")
            Assert.Equal("/in/2024", created.Result.ServerRelativeUrl)
            Assert.True(sp.UploadFileToFolder(localFile, "in/2024/scan.pdf").Success)
            Assert.True(sp.FileInDriveExist("in/2024/scan.pdf").Result)
            ' Uploading onto an existing name with "old.pdf" as the fourth argument first renames
            ' the present file through the PATCH route and then writes the new one, as the two
            ' reads from graph.Root show.
            Assert.True(sp.UploadFileToFolder(MakeFile("scan.pdf", "renamed"), "in/2024/scan.pdf", False, "old.pdf").Success)

            Assert.Equal("graph upload", File.ReadAllText(Path.Combine(graph.Root, "in/2024/old.pdf")))
            Assert.Equal("renamed", File.ReadAllText(Path.Combine(graph.Root, "in/2024/scan.pdf")))
            Assert.Contains("Documents", sp.GetMyDriveFolder().Result)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedTokenFailsTheConnectionTest()
        Using graph As New GraphStandIn()
            SelleNexSharepoint.SharePointOnlineOAuth2.GraphUrl = graph.BaseUrl
            SelleNexSharepoint.SharePointOnlineOAuth2.LoginUrl = graph.BaseUrl
            ' With the wrong client secret the token endpoint answers 401, and TestConnection must
            ' report "token request failed" in ResultMessage instead of succeeding.
            Dim result = New SelleNexSharepoint.SharePointOnlineOAuth2("client", "wrong", "tenant", "https://contoso.example/sites/Team", "Documents").TestConnection()
            Assert.False(result.Success)
            Assert.Contains("token request failed", result.ResultMessage)
        End Using
    End Sub
End Class

' SharePoint Online over CSOM with SharePoint Online credentials, through the CSOM stand-in.
Public Class SharePointOnlineTests
    <Fact>
    Public Sub UploadsIntoNewFoldersOfALibrary()
        Dim library As String = UniqueName("lib")
        Using client As New WebClient With {.Credentials = New NetworkCredential(User, Password)}
            ' MKCOL creates the library folder directly over WebDAV, because this test never
            ' creates it through the service.
            client.UploadString(DavUrl & "/" & library & "/", "MKCOL", "")
        End Using
        Dim sp As New SelleNexSharepoint.SharePointOnline(User, Password, DavUrl, library)

        Dim created = sp.CreateFoldersWithChildern("in\2024")
        Assert.True(created.Success)
        ' FolderExist returns the folder's server-relative URL as its Result.
        Assert.Equal("/dav/" & library & "/in/2024", sp.FolderExist("in\2024").Result)
        Assert.True(sp.UploadFileToFolder(MakeFile("scan.pdf", "online upload"), created.Result.ServerRelativeUrl & "/scan.pdf").Success)

        Assert.Equal("online upload", Download(DavUrl & "/" & library & "/in/2024/scan.pdf"))
        Assert.True(New SelleNexSharepoint.SharePointOnline(User, Password, DavUrl, library).GetMyDriveFolder().Result.Contains(library))
    End Sub

    <Fact>
    Public Sub MissingFolderAndWrongPasswordAreReported()
        Dim sp As New SelleNexSharepoint.SharePointOnline(User, Password, DavUrl, UniqueName("lib"))
        ' A folder in a library that was never created is reported through HasError.
        Assert.True(sp.FolderExist("none").HasError)
        Assert.True(New SelleNexSharepoint.SharePointOnline(User, "wrong", DavUrl, UniqueName("lib")).CreateFoldersWithChildern("in").HasError)
    End Sub
End Class
