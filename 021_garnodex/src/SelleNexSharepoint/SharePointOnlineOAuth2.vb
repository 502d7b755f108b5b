' Wraps Microsoft Graph access to one SharePoint site's document libraries: it gets an app-only
' token, resolves the site and a drive, then checks, creates, uploads, renames and deletes items
' by drive-relative path. The constructor parses the site URL into a host name and site path,
' which GetSiteId turns into a cached site id. GetDriveId then picks a drive from that site, and
' most public operations start from that drive id. Every Graph call builds a fresh Http object
' through CreateHttp, so each request first fetches a new access token. Private helpers mostly
' throw on failure, while the public methods catch those exceptions and report them through
' OperationalResult objects, often with timestamped progress messages.
Imports System.IO

Imports Newtonsoft.Json.Linq
Imports Chilkat
Imports pelvozo.logging


Namespace SelleNexSharepoint
Public Class SharePointOnlineOAuth2
    ''' <summary>
    ''' _clientId and _clientSecret are sent as the client credentials in every token request made
    ''' by CreateHttp.
    ''' </summary>
    Private ReadOnly _clientId As String
    Private ReadOnly _clientSecret As String
    Private ReadOnly _tenantId As String
    Private ReadOnly _domain As String
    ''' <summary>
    ''' Name of the drive (library) to use, trimmed of slashes. When empty, GetDriveId takes the
    ''' site's first drive and ParseDomain reads the site path differently.
    ''' </summary>
    Private ReadOnly _storageFolder As String
    Private ReadOnly _productName As String
    ''' <summary>
    ''' Cache for the Graph site id. It is empty until the first successful GetSiteId, after which
    ''' this instance makes no more site lookups.
    ''' </summary>
    Private _siteId As String = String.Empty
    ''' <summary>
    ''' _hostName and _siteBaseName are filled by ParseDomain from the domain URL, e.g. host
    ''' 'example.sharepoint.com' and site path '/sites/Sales'.
    ''' </summary>
    Private _hostName As String = String.Empty
    Private _siteBaseName As String = String.Empty

    ''' <summary>
    ''' Starts empty. FolderExist, EnsureFolder and UploadFileToFolder set it to '/' plus the
    ''' normalized path of the last folder found or created, or the last file uploaded.
    ''' </summary>
    Public Property ServerPath As String

    ''' <summary>Addresses of Microsoft Graph and of the Microsoft sign-in; a setting can point them at a local stand-in.</summary>
    Public Shared Property GraphUrl As String = "https://graph.microsoft.com"
    Public Shared Property LoginUrl As String = "https://login.microsoftonline.com"

    ''' <summary>
    ''' Passes userName and password on as the client id and client secret, with a fixed tenant
    ''' value in place of a tenant id.
    ''' </summary>
    Public Sub New(userName As String, password As String, domain As String, sharePointStorageFolder As String)
        Me.New(userName, password, "YOUR_TENANT_ID", domain, sharePointStorageFolder)
    End Sub

    ''' <summary>
    ''' Order matters here: _storageFolder must be set before ParseDomain runs, because ParseDomain
    ''' reads it to decide how many path segments form the site path. A null domain becomes empty
    ''' and makes ParseDomain throw. A domain that is not an absolute URL makes the Uri constructor
    ''' throw.
    ''' </summary>
    Public Sub New(clientId As String, clientSecret As String, tenantId As String, domain As String, sharePointStorageFolder As String)

        Me._clientId = clientId
        Me._clientSecret = clientSecret
        Me._tenantId = tenantId
        Me._domain = (If(domain, String.Empty)).Trim()
        Me._storageFolder = (If(sharePointStorageFolder, String.Empty)).Trim("/"c)
        Me.ServerPath = String.Empty

        Dim versionInfo = Diagnostics.FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location)
        Me._productName = versionInfo.ProductName
        Me.ParseDomain(Me._domain, Me._hostName, Me._siteBaseName)
    End Sub

    ''' <summary>
    ''' Runs the OAuth 2.0 client credentials flow against LoginUrl for the configured tenant. It
    ''' returns an Http object that carries the resulting token and JSON Accept and Content-Type
    ''' headers. No token is cached, so each caller pays for one token request.
    ''' </summary>
    Private Function CreateHttp() As Http
        Dim authHttp As New Http()
        Dim tokenJson As New JsonObject()
        Dim tokenRequest As New HttpRequest()

        tokenRequest.AddParam("client_id", Me._clientId)
        tokenRequest.AddParam("client_secret", Me._clientSecret)
        ' The scope always names the Graph default scope on graph.microsoft.com, whatever GraphUrl
        ' is set to.
        tokenRequest.AddParam("scope", "https://graph.microsoft.com/.default")
        tokenRequest.AddParam("grant_type", "client_credentials")
        Dim tokenResponse As HttpResponse = authHttp.PostUrlEncoded($"{LoginUrl}/{Me._tenantId}/oauth2/v2.0/token", tokenRequest)
        ' Fails when the POST returns nothing, the status is not 200, or the body is not JSON. The
        ' message carries either the transport error or the server's body.
        If tokenResponse Is Nothing OrElse tokenResponse.StatusCode <> 200 OrElse Not tokenJson.Load(tokenResponse.BodyStr) Then
            Throw New Exception("SharePoint Online token request failed: " & If(tokenResponse Is Nothing, authHttp.LastErrorText, tokenResponse.BodyStr))
        End If

        authHttp.AuthToken = tokenJson.StringOf("access_token")
        authHttp.Accept = "application/json"
        ' The header is set on the object itself, so it also goes out with the later GET requests
        ' made through it.
        authHttp.SetRequestHeader("Content-Type", "application/json")

        Return authHttp

    End Function

    ''' <summary>
    ''' Splits the site URL into host and site path. Without a storage folder, a path that starts
    ''' with sites or teams and has at least three segments is cut to its first two, e.g.
    ''' '/sites/Sales/Docs' gives '/sites/Sales'. Paths such as '/sites/Sales' or '/x/y/z' stay
    ''' whole. With a storage folder, any path of two or more segments is cut to its first two,
    ''' whatever the prefix.
    ''' </summary>
    Private Sub ParseDomain(domain As String, ByRef hostName As String, ByRef siteBaseName As String)
        If String.IsNullOrWhiteSpace(domain) Then Throw New ArgumentException("Domain cannot be null or empty.")

        Dim cleanedDomain As String = domain.Trim()

        Dim domainUri As New Uri(cleanedDomain)
        hostName = domainUri.Host

        Dim path As String = domainUri.AbsolutePath.TrimEnd("/"c)
        If String.IsNullOrWhiteSpace(path) Then Throw New ArgumentException("Invalid domain URL. A valid path (e.g., /sites/MySite or /teams/MyTeam) is required.")

        Dim segments As String()

        If String.IsNullOrWhiteSpace(Me._storageFolder) Then

            segments = path.Trim("/"c).Split("/"c)
            If segments.Length >= 3 AndAlso (segments(0).Equals("sites", StringComparison.OrdinalIgnoreCase) OrElse segments(0).Equals("teams", StringComparison.OrdinalIgnoreCase)) Then
                siteBaseName = $"/{segments(0)}/{segments(1)}"
            Else
                siteBaseName = path
            End If
            Return
        End If

        segments = path.Trim("/"c).Split("/"c)

        ' A one-segment path such as '/Sales' is kept as is.
        If segments.Length >= 2 Then
            siteBaseName = $"/{segments(0)}/{segments(1)}"
        Else
            siteBaseName = path
        End If
    End Sub

    ''' <summary>
    ''' Resolves the site through Graph's hostname:path addressing and caches the returned id in
    ''' _siteId. Only the first successful call per instance goes to the network.
    ''' </summary>
    Private Function GetSiteId() As String
        Dim siteId As String

        If Not String.IsNullOrWhiteSpace(Me._siteId) Then
            siteId = Me._siteId
        Else

            Dim http As Http = Me.CreateHttp()
            Dim resp As New StringBuilder()
            ' Undoes the %20 that Uri.AbsolutePath left in the site path, so the Graph URL carries
            ' literal spaces. Other escapes are left alone.
            Dim safeSitePath As String = Me._siteBaseName.Replace("%20", " ")

            Dim url As String = $"{GraphUrl}/v1.0/sites/{Me._hostName}:{safeSitePath}:"

            ' QuickGetSb returns False only on a transport failure. A non-200 answer is checked
            ' separately through LastStatus.
            If Not http.QuickGetSb(url, resp) Then
                Throw New Exception("SharePoint Online Authentication failed: " & http.LastErrorText)
            End If

            If http.LastStatus <> 200 Then
                Throw New Exception($"SharePoint Authentication Failed! Status: {http.LastStatus.ToString()}. Response: {resp.GetAsString()}")
            End If

            Dim siteObject As JObject = JObject.Parse(resp.GetAsString())

            ' A response without an id makes this line throw, because indexing a missing property
            ' gives Nothing.
            Me._siteId = siteObject("id").ToString()
            siteId = Me._siteId
        End If
        Return siteId

    End Function

    ''' <summary>
    ''' Lists the site's drives with only id and name selected and returns the 'value' array. If the
    ''' response has no 'value', the result is Nothing, which GetDriveId treats like an empty list.
    ''' </summary>
    Private Function GetDrives() As JArray
        Dim mediaSiteId As String = Me.GetSiteId()
        Dim http As Http = Me.CreateHttp()
        Dim resp As New StringBuilder()
        Dim url As String = $"{GraphUrl}/v1.0/sites/{mediaSiteId}/drives?select=id,name"
        If Not http.QuickGetSb(url, resp) Then
            Throw New Exception("Failed to retrieve drives: " & http.LastErrorText)
        End If
        If http.LastStatus <> 200 Then Throw New Exception($"Failed to get drives. Status: {http.LastStatus.ToString()}. Response: {resp.GetAsString()}")
        Return DirectCast(JObject.Parse(resp.GetAsString())("value"), JArray)
    End Function

    ''' <summary>
    ''' Drives are not cached, so each call lists them again. Without a storage folder, the first
    ''' drive is taken. With one, the drive whose name matches it ignoring case is taken, e.g.
    ''' 'documents' matches 'Documents'. No match throws, and so does an empty list.
    ''' </summary>
    Private Function GetDriveId() As String
        Dim listsRoot As JArray = Me.GetDrives()
        If listsRoot Is Nothing OrElse listsRoot.Count = 0 Then Throw New Exception("Unable to locate suitable drive in target SharePoint site")
        Dim mainDriveId As String

        If String.IsNullOrWhiteSpace(Me._storageFolder) Then
            mainDriveId = listsRoot(0)("id").ToString()
        Else
            For Each drive As JObject In listsRoot
                If drive("name").ToString().Equals(Me._storageFolder, StringComparison.OrdinalIgnoreCase) Then
                    Return drive("id").ToString()
                End If
            Next
            Throw New Exception($"Drive named '{Me._storageFolder}' not found in this SharePoint Site")
        End If

        Return mainDriveId
    End Function

    ''' <summary>
    ''' Turns a local-style or URL-style path into a drive-relative path. If ':\' appears and the
    ''' text has at least three characters, the first three characters are dropped, so
    ''' 'C:\Data\a.txt' becomes 'Data\a.txt'. Backslashes then become slashes and outer slashes are
    ''' trimmed, giving 'Data/a.txt'. Blank input gives an empty string, which callers read as the
    ''' drive root.
    ''' </summary>
    Private Function NormalizePath(curPath As String) As String
        If String.IsNullOrWhiteSpace(curPath) Then Return String.Empty
        Dim trimmedPath As String = curPath.Trim()
        If trimmedPath.Contains(":\") Then If trimmedPath.Length >= 3 Then trimmedPath = trimmedPath.Remove(0, 3)
        trimmedPath = trimmedPath.Replace("\"c, "/"c)
        trimmedPath = trimmedPath.Trim("/"c)

        Return trimmedPath
    End Function

    ''' <summary>
    ''' Percent-encodes each segment on its own so the slashes survive as separators, e.g. 'My
    ''' Docs/a#b.txt' becomes 'My%20Docs/a%23b.txt'. Blank input gives an empty string.
    ''' </summary>
    Private Function EncodePath(path As String) As String
        If String.IsNullOrWhiteSpace(path) Then Return String.Empty
        Dim segments As String() = path.Split("/"c)
        For i As Integer = 0 To segments.Length - 1 : segments(i) = Uri.EscapeDataString(segments(i)) : Next
        Return String.Join("/", segments)
    End Function

    ''' <summary>
    ''' Fetches full metadata for the item at a drive-relative path, or for the drive root when the
    ''' path is blank, using the 'root:/path:' form. Unlike TryGetItem, it throws on any non-200
    ''' status, including 404.
    ''' </summary>
    Private Function GetItem(driveId As String, curPath As String) As JObject
        Dim realPath = Me.NormalizePath(curPath)

        Dim httpClient As Http = Me.CreateHttp()
        Dim response As New StringBuilder()
        Dim getFolderRequestUri As String

        If String.IsNullOrWhiteSpace(realPath) Then
            getFolderRequestUri = $"{GraphUrl}/v1.0/drives/{driveId}/root"
        Else
            getFolderRequestUri = $"{GraphUrl}/v1.0/drives/{driveId}/root:/{EncodePath(realPath)}:"
        End If

        If Not httpClient.QuickGetSb(getFolderRequestUri, response) Then
            Throw New Exception($"OneDrive API Error: " & httpClient.LastErrorText)
        End If

        If httpClient.LastStatus <> 200 Then
            Throw New Exception($"Failed to create folder. Status: {httpClient.LastStatus.ToString()}. Response: {response.GetAsString()}")
        End If

        Return JObject.Parse(response.GetAsString())
    End Function

    ''' <summary>
    ''' Existence check. It returns the item's JSON on 200, and Nothing on 404 or when the request
    ''' could not be sent at all. Any other status, such as 401 or 500, throws. For a non-root path
    ''' only id and name are selected, so webUrl is absent from its result.
    ''' </summary>
    Private Function TryGetItem(driveId As String, curPath As String) As JObject
        Dim realPath As String = Me.NormalizePath(curPath)
        Dim http As Http = Me.CreateHttp()
        Dim resp As New StringBuilder()
        Dim requestUri As String
        If String.IsNullOrWhiteSpace(realPath) Then
            requestUri = $"{GraphUrl}/v1.0/drives/{driveId}/root"
        Else
            requestUri = $"{GraphUrl}/v1.0/drives/{driveId}/root:/{Me.EncodePath(realPath)}?select=id,name"
        End If
        If Not http.QuickGetSb(requestUri, resp) Then
            Return Nothing
        End If

        If http.LastStatus = 200 Then
            Return JObject.Parse(resp.GetAsString())
        ElseIf http.LastStatus = 404 Then
            Return Nothing
        Else
            Throw New Exception("Error checking folder existence: " & http.LastStatus.ToString() & " - " & resp.GetAsString())
        End If
    End Function

    ''' <summary>
    ''' Returns the drive root's id, or an empty string if the root JSON has no id. Exceptions from
    ''' GetItem pass through.
    ''' </summary>
    Private Function GetRootFolderId(driveId As String) As String
        Dim rootFolder As JObject = Me.GetItem(driveId, String.Empty)
        If rootFolder("id") IsNot Nothing Then
            Return rootFolder("id").ToString()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Walks the path one segment at a time, checking each prefix with TryGetItem and creating only
    ''' a missing level under its parent. For 'A/B/C' with only 'A' present, it finds 'A', creates
    ''' 'B' under 'A', then creates 'C' under 'A/B'. The JSON of the last level becomes the returned
    ''' folder.
    ''' </summary>
    Private Function EnsureFolder(driveId As String, curPath As String) As SharePointGraphFolder
        Dim realPath As String = Me.NormalizePath(curPath)
        ' A blank path means the drive root, which is read but never created. ServerPath is left
        ' unchanged in this case.
        If String.IsNullOrWhiteSpace(realPath) Then
            Dim rootFolder As JObject = Me.GetItem(driveId, String.Empty)

            Return New SharePointGraphFolder With {
                    .Id = rootFolder("id").ToString(),
                    .Name = rootFolder("name").ToString(),
                    .WebUrl = (If(rootFolder("webUrl"), String.Empty)).ToString(),
                    .ParentPath = String.Empty,
                    .ServerRelativeUrl = String.Empty
                }
        End If

        Dim segments As String() = realPath.Split("/"c)
        Dim buildingPath As String = String.Empty
        Dim currentFolderJson As JObject = Nothing

        For i As Integer = 0 To segments.Length - 1

            If String.IsNullOrWhiteSpace(buildingPath) Then
                buildingPath = segments(i)
            Else
                buildingPath = buildingPath & "/" & segments(i)
            End If

            currentFolderJson = Me.TryGetItem(driveId, buildingPath)
            If currentFolderJson Is Nothing Then
                Dim parentPath As String = String.Empty
                ' parentPath is the prefix before segment i, e.g. i = 2 of ['A','B','C'] gives
                ' 'A/B'. For i = 0 it stays empty, so the folder is made at the root.
                If i > 0 Then parentPath = String.Join("/", segments, 0, i)
                currentFolderJson = Me.CreateFolder(driveId, parentPath, segments(i))
            End If
        Next

        ' Set only after every level exists; any failure above throws before ServerPath changes.
        Me.ServerPath = "/" & realPath

        ' WebUrl falls back to empty when the last level came from TryGetItem, whose select leaves
        ' webUrl out. ParentPath and ServerRelativeUrl are both built from the full requested
        ' path.
        Return New SharePointGraphFolder With {
            .Id = currentFolderJson("id").ToString(),
            .Name = currentFolderJson("name").ToString(),
            .WebUrl = (If(currentFolderJson("webUrl"), String.Empty)).ToString(),
            .ParentPath = realPath,
            .ServerRelativeUrl = "/" & realPath
        }

    End Function

    ''' <summary>
    ''' Posts a new folder named folderToMake into the children of curPath, or of the root when
    ''' curPath is blank. The conflictBehavior value tells Graph what to do if that name already
    ''' exists; EnsureFolder only calls this after TryGetItem found nothing. Both 200 and 201 count
    ''' as success.
    ''' </summary>
    Private Function CreateFolder(driveId As String, curPath As String, folderToMake As String) As JObject
        Dim http As Http = Me.CreateHttp()
        Dim body As New JsonObject()
        body.UpdateString("name", folderToMake)
        body.UpdateNewObject("folder")
        body.UpdateString("@microsoft.graph.conflictBehavior", "replace")

        Dim realPath = Me.NormalizePath(curPath)
        Dim requestUri As String

        If String.IsNullOrWhiteSpace(realPath) Then
            requestUri = $"{GraphUrl}/v1.0/drives/{driveId}/root/children"
        Else
            requestUri = $"{GraphUrl}/v1.0/drives/{driveId}/root:/{EncodePath(realPath)}:/children"
        End If

        ' PostJson3 sends the JsonObject as the request body. It returns Nothing on a transport
        ' failure, which is checked next.
        Dim resp As HttpResponse = http.PostJson3(requestUri, "application/json", body)

        If resp Is Nothing Then Throw New Exception("Failed to create folder. Response is null: " & http.LastErrorText)
        Dim responseText As String = resp.BodyStr

        If resp.StatusCode <> 201 AndAlso resp.StatusCode <> 200 Then
            Throw New Exception($"Failed to create folder '{folderToMake}'. HTTP {resp.StatusCode.ToString()}. Response: {responseText}")
        End If

        Return JObject.Parse(responseText)
    End Function

    ''' <summary>
    ''' Returns the names of the site's drives, skipping any entry without a name. Any failure,
    ''' including a token or site lookup error, becomes a failed result that carries the exception.
    ''' </summary>
    Public Function GetMyDriveFolder() As OperationalResult(Of List(Of String))
        Dim folderList As New List(Of String)
        Try

            Dim drives As JArray = Me.GetDrives()
            For Each drive As JObject In drives
                If drive("name") IsNot Nothing Then
                    folderList.Add(drive("name").ToString())
                End If
            Next

            Return New OperationalResult(Of List(Of String)) With {
                .Result = folderList,
                .Success = True,
                .ResultMessage = "Folder Retrieved",
                .HasError = False,
                .HasException = False
                }

        Catch ex As Exception
            Return New OperationalResult(Of List(Of String)) With {
            .Result = Nothing,
            .Success = False,
            .ResultMessage = ex.Message,
            .HasError = True,
            .HasException = True,
            .Exception = ex,
            .ExceptionMessage = ex.ToString()
        }
        End Try
    End Function

    ''' <summary>
    ''' Looks up a drive-relative path and returns the item's id in Result; files match as well as
    ''' folders, since TryGetItem accepts any item. A missing path gives Success False and HasError
    ''' True without an exception. A thrown error also sets HasException. Both cases report
    ''' '&lt;path&gt; not found.'.
    ''' </summary>
    Public Function FolderExist(path As String) As OperationalResult(Of String)

        Dim result As New OperationalResult(Of String)

        Try
            Me.AddMessage(result, $"FolderExist called. Path: {path}")

            Dim driveId As String = Me.GetDriveId()
            Me.AddMessage(result, $"Drive resolved successfully.")

            ' TryGetItem normalizes again. A second pass leaves an already normalized path
            ' unchanged, because no backslash remains for ':\' to match.
            Dim cleanedPath As String = Me.NormalizePath(path)
            Me.AddMessage(result, $"Path cleaned successfully. {cleanedPath}")
            Dim folderData As JObject = Me.TryGetItem(driveId, cleanedPath)

            If folderData Is Nothing Then


                result.HasError = True
                result.HasException = False
                result.Result = Nothing
                result.ResultMessage = $"{path} not found."
                result.Success = False

                Me.AddMessage(result, $"Folder not found in SharePoint Drive.")
                Return result

            End If

            ' ServerPath is updated as soon as the item is found, before its id is read. If the
            ' JSON has no id, this path string becomes the Result. A blank path means the root and
            ' sets ServerPath to '/'.
            Me.ServerPath = "/" & cleanedPath
            Dim finalFolderId As String = Me.ServerPath


            If folderData("id") IsNot Nothing Then
                finalFolderId = folderData("id").ToString()
            End If

            result.HasError = False
            result.HasException = False
            result.Result = finalFolderId
            result.ResultMessage = $"{path} found."
            result.Success = True

            Me.AddMessage(result, $"Folder Found. Id: {finalFolderId}")
            Return result

        Catch ex As Exception

            result.HasError = True
            result.HasException = True
            result.Result = Nothing
            result.ResultMessage = $"{path} not found."
            result.Exception = ex
            result.ExceptionMessage = ex.ToString()
            result.Success = False

            Me.AddMessage(result, $"EXCEPTION on MainFile DB Operation: " & ex.ToString())
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Creates every missing folder along the path in the resolved drive and returns the deepest
    ''' one. A null or empty path returns an error at once, with no network call. A whitespace-only
    ''' path passes this check and resolves to the drive root in EnsureFolder.
    ''' </summary>
    Public Function CreateFoldersWithChildern(path As String) As OperationalResult(Of SharePointGraphFolder)

        If String.IsNullOrEmpty(path) Then

            Return New OperationalResult(Of SharePointGraphFolder) With {
                .ExceptionMessage = "",
                .HasError = True,
                .Result = Nothing,
                .ResultMessage = "App DataStorage not found, Please make sure .env.DataStorage variable is set to a valid App DataStorage folder",
                .Success = False
            }
        End If

        Try

            Dim driveId As String = Me.GetDriveId()
            Dim createdOrExistingFolder As SharePointGraphFolder = Me.EnsureFolder(driveId, path)

            Return New OperationalResult(Of SharePointGraphFolder) With {.HasError = False, .Result = createdOrExistingFolder, .Success = True}

        Catch ex As Exception

            Return New OperationalResult(Of SharePointGraphFolder) With {
                .HasError = True,
                .HasException = True,
                .Exception = ex,
                .ExceptionMessage = ex.Message,
                .Result = Nothing,
                .Success = False
            }
        End Try
    End Function

    ''' <summary>
    ''' Uploads the local file at path to the remote file path folderUri, which names the target
    ''' file itself, e.g. 'Reports/q1.pdf'. When newName is given without delete, the existing
    ''' remote file at that path is first renamed to newName. When delete is set without newName,
    ''' the existing remote file is removed first. When both are given, neither step runs.
    ''' </summary>
    Public Function UploadFileToFolder(path As String, folderUri As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As OperationalResult(Of String)

        Dim result As New OperationalResult(Of String)

        Try

            Me.AddMessage(result, $"UploadFileToFolder called. Path: {path}. Drive: {folderUri}. Delete: {delete.ToString()}")

            ' The three input checks run before any network call, so bad input never costs a token
            ' request.
            If String.IsNullOrEmpty(path) Then
                result.ResultMessage = "Path cannot be null"
                result.HasError = True
                result.Success = False
                Me.AddMessage(result, $"Path Is required")
                Return result
            End If

            If String.IsNullOrEmpty(folderUri) Then
                result.ResultMessage = "Folder detail/URI cannot be null"
                result.HasError = True
                result.Success = False
                Me.AddMessage(result, $"Folder detail/URI cannot be null")
                Return result
            End If

            If Not File.Exists(path) Then
                result.ResultMessage = $"Cannot find file at path: {path}"
                result.HasError = True
                result.Success = False
                Me.AddMessage(result, $"Cannot find file at path.")
                Return result
            End If

            Dim driveId As String = Me.GetDriveId()
            Me.AddMessage(result, $"Drive resolved successfully.")

            Dim targetPath As String = Me.NormalizePath(folderUri)
            Me.AddMessage(result, $"Path cleaned successfully. {targetPath}")

            ' Renaming moves the current remote file aside so the upload below takes its original
            ' name. GetItem inside RenameItem throws if nothing exists at that path, which aborts
            ' the whole upload.
            If Not String.IsNullOrEmpty(newName) AndAlso Not delete Then

                ' Path.GetDirectoryName may return backslashes, so its result is normalized back
                ' to slash form. For 'Reports/q1.pdf' this gives parent 'Reports' and name
                ' 'q1.pdf'.
                Dim parentFolderPath As String = Me.NormalizePath(IO.Path.GetDirectoryName(targetPath))
                Dim currentName As String = IO.Path.GetFileName(targetPath)

                Me.AddMessage(result, $"Renaming file from '{currentName}' to {newName}")


                Me.RenameItem(driveId, parentFolderPath, currentName, newName)

            End If

            If delete AndAlso String.IsNullOrEmpty(newName) Then
                Me.AddMessage(result, $"Checking for existing file and deleting...")
                ' FileInDriveExist resolves the drive again, and its messages are copied into this
                ' result. A lookup error there yields Result False, so the delete is skipped and
                ' the upload goes on.
                Dim existsResult As OperationalResult(Of Boolean) = Me.FileInDriveExist(targetPath)
                Me.MergeMessages(existsResult, result)
                If existsResult.Result = True Then Me.AddMessage(result, $"File found. Now trying to delete...") : Me.DeleteItem(driveId, targetPath) Else Me.AddMessage(result, $"Unable to find file on the server.")

            End If
            Dim cleanParentPath As String = Me.NormalizePath(IO.Path.GetDirectoryName(targetPath))
            Dim finalFileName As String = IO.Path.GetFileName(targetPath)
            ' When the target path ends without a file name, the local file's own name is used
            ' under the parent path.
            If String.IsNullOrWhiteSpace(finalFileName) Then
                finalFileName = IO.Path.GetFileName(path)
                targetPath = If(String.IsNullOrWhiteSpace(cleanParentPath), finalFileName, $"{cleanParentPath}/{finalFileName}")
            End If

            Me.AddMessage(result, $"Updated path: {targetPath}")

            Dim uploadedFileId As String = Me.UploadFile(driveId, targetPath, path)
            result.Result = uploadedFileId
            result.ResultMessage = "File uploaded successfully"
            result.Success = True
            result.HasError = False
            result.HasException = False
            ' ServerPath only changes after UploadFile returned without throwing.
            Me.ServerPath = "/" & targetPath
            Me.AddMessage(result, $"MainFile upload successful. Id: {uploadedFileId}")

            Return result

        Catch ex As Exception
            result.ResultMessage = ex.Message
            result.Exception = ex
            result.ExceptionMessage = ex.ToString()
            result.HasException = True
            result.HasError = True
            result.Result = Nothing
            result.Success = False

            Me.AddMessage(result, $"EXCEPTION on MainFile Upload: " & ex.ToString())
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any item exists at the drive-relative path. Not found gives Result False and
    ''' Success False with HasError False. An exception also gives Result False but sets HasError
    ''' and HasException, which tells a failed lookup apart from a missing item.
    ''' </summary>
    Public Function FileInDriveExist(folderUri As String) As OperationalResult(Of Boolean)
        Try
            Dim driveId As String = Me.GetDriveId()
            Dim filePath As String = Me.NormalizePath(folderUri)
            If Me.TryGetItem(driveId, filePath) Is Nothing Then
                Return New OperationalResult(Of Boolean) With {.HasError = False, .Result = False, .HasException = False, .Success = False}
            End If

            Return New OperationalResult(Of Boolean) With {.HasError = False, .Result = True, .HasException = False, .Success = True}

        Catch ex As Exception
            Return New OperationalResult(Of Boolean) With {
                .HasError = True,
                .Result = False,
                .HasException = True,
                .Exception = ex,
                .ExceptionMessage = ex.Message,
                .ResultMessage = ex.Message,
                .Success = False
            }
        End Try
    End Function

    ''' <summary>
    ''' Sends the file as one PUT to the content endpoint addressed by path and returns the new
    ''' item's id. If the response has no id, the text '&lt;id unavailable&gt;' is returned instead.
    ''' Status 200 or 201 counts as success.
    ''' </summary>
    Private Function UploadFile(driveId As String, remotePath As String, sourcePath As String) As String

        Dim http As Http = Me.CreateHttp()
        Dim request As New HttpRequest()
        request.HttpVerb = "PUT"
        request.Path = $"/v1.0/drives/{driveId}/root:/{Me.EncodePath(Me.NormalizePath(remotePath))}:/content"
        request.ContentType = "application/octet-stream"

        ' The whole file is loaded into the request body first. LoadBodyFromFile returns False
        ' when the file cannot be read at this point.
        If Not request.LoadBodyFromFile(sourcePath) Then Throw New Exception($"Could not find file at path: {sourcePath}.")

        ' SynchronousRequest takes host, port and TLS flag separately. The request path therefore
        ' carries the /v1.0 prefix, and only the host, port and scheme of GraphUrl are used.
        Dim resp As HttpResponse = http.SynchronousRequest(New Uri(GraphUrl).Host, New Uri(GraphUrl).Port, GraphUrl.StartsWith("https"), request)
        If resp Is Nothing Then Throw New Exception("Failed to upload file. " & http.LastErrorText)
        If resp.StatusCode <> 201 AndAlso resp.StatusCode <> 200 Then Throw New Exception($"File upload failed with status {resp.StatusCode.ToString()}. Response: {resp.BodyStr}")

        Dim uploadResult As JObject = JObject.Parse(resp.BodyStr)
        If uploadResult("id") IsNot Nothing Then Return uploadResult("id").ToString() Else Return "<id unavailable>"

    End Function

    ''' <summary>
    ''' Deletes the item at a drive-relative path. Only 204 counts as success, so any other status,
    ''' including 404 for an item already gone, throws.
    ''' </summary>
    Private Sub DeleteItem(driveId As String, curPath As String)

        Dim http As Http = Me.CreateHttp()
        Dim request As New HttpRequest()
        request.HttpVerb = "DELETE"
        request.Path = $"/v1.0/drives/{driveId}/root:/{Me.EncodePath(Me.NormalizePath(curPath))}:"

        Dim resp As HttpResponse = http.SynchronousRequest(New Uri(GraphUrl).Host, New Uri(GraphUrl).Port, GraphUrl.StartsWith("https"), request)
        If resp Is Nothing Then
            Throw New Exception("Unable to delete file: " & http.LastErrorText)
        End If

        If resp.StatusCode <> 204 Then Throw New Exception($"Failed to delete file from OneDrive with response status: {resp.StatusCode.ToString()}. Error: {resp.BodyStr}")

    End Sub

    ''' <summary>
    ''' Runs the same chain an upload relies on: token and site lookup, the drive list, then drive
    ''' selection, logging each step. On success, Result holds the chosen drive id. The drive list
    ''' is fetched twice, once here and once inside GetDriveId.
    ''' </summary>
    Public Function TestConnection() As OperationalResult(Of String)

        Dim result As New OperationalResult(Of String)
        Try
            Me.AddMessage(result, $"Category Conn. Test: Started.")

            Dim siteId As String = Me.GetSiteId()
            Me.AddMessage(result, $"Category Conn. Test: Got access token. {siteId}")

            Dim driveList As JArray = Me.GetDrives()
            Me.AddMessage(result, $"Category Conn. Test: Got all 'Drives'. {driveList.Count.ToString()}")

            Dim mainFolderId As String = Me.GetDriveId()
            Me.AddMessage(result, $"Category Conn. Test: Drive Id retrieved successfully: {mainFolderId}")

            result.Success = True
            result.HasError = False
            result.HasException = False
            result.Result = mainFolderId
            result.ResultMessage = "Connection Test Successful"
            Me.AddMessage(result, $"TestConnection Operation Completed with Success")

            Return result

        Catch ex As Exception

            result.Success = False
            result.HasError = True
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.ToString()
            result.ResultMessage = $"Connection Test Failed. Error: {ex.Message}"

            Me.AddMessage(result, $"EXCEPTION on ConnectionTest: " & ex.ToString())

            Return result
        End Try
    End Function

    ''' <summary>
    ''' Finds the item's id by path, then PATCHes its name through the items/{id} endpoint; only 200
    ''' counts as success. Two token requests are made, one by GetItem and one here.
    ''' </summary>
    Private Sub RenameItem(driveId As String, curPath As String, currentName As String, newName As String)

        ' With a blank parent path the name alone is the item path, so '' and 'a.txt' give
        ' 'a.txt', while 'Reports' and 'a.txt' give 'Reports/a.txt'.
        Dim fullItemPath As String = If(String.IsNullOrWhiteSpace(curPath), currentName, $"{curPath}/{currentName}")

        Dim itemId As String = Me.GetItem(driveId, fullItemPath)("id").ToString()

        Dim http As Http = Me.CreateHttp()
        Dim request As New HttpRequest()
        Dim body As New JsonObject()

        request.HttpVerb = "PATCH"
        request.Path = $"/v1.0/drives/{driveId}/items/{itemId}"
        request.ContentType = "application/json"

        body.UpdateString("name", newName)

        request.LoadBodyFromString(body.Emit(), "utf-8")
        Dim resp As HttpResponse = http.SynchronousRequest(New Uri(GraphUrl).Host, New Uri(GraphUrl).Port, GraphUrl.StartsWith("https"), request)

        If resp Is Nothing Then Throw New Exception("Rename failed: " & http.LastErrorText)
        If resp.StatusCode <> 200 Then Throw New Exception($"Failed to rename item with status {resp.StatusCode.ToString()}. Error: {resp.BodyStr}")
    End Sub

    ''' <summary>
    ''' Appends a message prefixed with the local time as year-month-day and 24-hour clock time. The
    ''' list is created on first use.
    ''' </summary>
    Private Sub AddMessage(Of T0)(cpro As OperationalResult(Of T0), message As String)
        If cpro.ResultMessages Is Nothing Then cpro.ResultMessages = New List(Of String)
        cpro.ResultMessages.Add(Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & ": " & message)
    End Sub

    ''' <summary>
    ''' Copies cpro1's messages, in order, onto the end of cpro2's list. It returns without doing
    ''' anything when cpro1 or its list is null. cpro2 must not be null.
    ''' </summary>
    Private Sub MergeMessages(Of T0, T1)(cpro1 As OperationalResult(Of T0), cpro2 As OperationalResult(Of T1))

        If cpro1 Is Nothing Then Return
        If cpro1.ResultMessages Is Nothing Then Return
        If cpro2.ResultMessages Is Nothing Then cpro2.ResultMessages = New List(Of String)
        For Each msg In cpro1.ResultMessages : cpro2.ResultMessages.Add(msg) : Next

    End Sub
End Class
End Namespace
