' Signs in once per user through Google's installed-application flow and keeps one DriveService
' that every other method uses, so CreateDriveService or CreateDriveServiceAsyn has to run first.
' A folder path is split into names and walked from "root" one level at a time through ChildId,
' which asks Drive for a child of that name that is not in the trash. FolderExist only looks,
' while CreateFoldersWithChildern creates the levels that are missing; both store the final id in
' FolderId. Callers can then pass that id as parentId to FileInDriveExist and UploadFileToFolder.
' The methods returning an OperationalResult catch exceptions and report them there instead of
' throwing.
Imports System.Threading
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Drive.v3
Imports Google.Apis.Services
Imports Google.Apis.Util.Store

Namespace Global.zalratecrive
    ''' <summary>
    ''' Google Drive access of the service (UploadToGoogleDrive) and of the admin program: sign-in of
    ''' an installed application (token kept per user under %APPDATA%\IPA.GoogleDrive), folders
    ''' addressed by backslash paths from My Drive, uploads. Hands on to Google.Apis.Drive.v3.
    ''' </summary>
    Public Class GoogleDriveService
        ''' <summary>
        ''' Drive tells a folder from a file only by this MIME type, which ChildId, folder creation
        ''' and GetMyDriveFolder all filter or set on.
        ''' </summary>
        Private Const FolderMime As String = "application/vnd.google-apps.folder"
        ''' <summary>
        ''' Stays Nothing until a CreateDriveService call, so every Drive method before that fails.
        ''' </summary>
        Private _service As DriveService

        ''' <summary>Id of the folder the last FolderExist / CreateFoldersWithChildern found or made.</summary>
        Public Property FolderId As String = ""

        Public Async Function CreateDriveServiceAsyn(clientId As String, clientSecret As String, applicationName As String, user As String) As Task
            ' AuthorizeAsync reuses a token already stored for user and opens the browser sign-in
            ' only when none is stored; Scope.Drive grants access to all of the user's files.
            Dim credential = Await GoogleWebAuthorizationBroker.AuthorizeAsync(
                New ClientSecrets With {.ClientId = clientId, .ClientSecret = clientSecret},
                {DriveService.Scope.Drive}, user, CancellationToken.None, New FileDataStore("IPA.GoogleDrive"))
            _service = New DriveService(New BaseClientService.Initializer With {.HttpClientInitializer = credential, .ApplicationName = applicationName})
        End Function

        Public Sub CreateDriveService(clientId As String, clientSecret As String, applicationName As String, user As String)
            ' Wait blocks the caller until sign-in completes, and an error surfaces wrapped in an
            ' AggregateException.
            CreateDriveServiceAsyn(clientId, clientSecret, applicationName, user).Wait()
        End Sub

        Private Async Function ChildId(parentId As String, name As String, folder As Boolean) As Task(Of String)
            Dim req = _service.Files.List()
            ' Single quotes are escaped for the Drive query, so O'Brien becomes O\'Brien; folder
            ' True also requires the folder MIME type, while False matches files and folders
            ' alike.
            req.Q = String.Format("'{0}' in parents and name = '{1}' and trashed = false{2}", parentId, name.Replace("'", "\'"), If(folder, " and mimeType = '" & FolderMime & "'", ""))
            req.Fields = "files(id)"
            Dim list = Await req.ExecuteAsync()
            ' Where several children share the name, the first one returned wins; "" means not
            ' found.
            Return If(list.Files.Count > 0, list.Files(0).Id, "")
        End Function

        Private Shared Function Parts(folderPath As String) As String()
            ' Both separators count and empty parts are dropped, so "\Archiv//Rechnungen\" gives
            ' Archiv, Rechnungen, and Nothing or "" gives no parts.
            Return If(folderPath, "").Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>The id of the folder at the path (FolderId), or "" where a part is missing.</summary>
        Public Async Function FolderExist(folderPath As String) As Task(Of String)
            ' "root" is Drive's alias for My Drive; an empty path therefore returns "root" itself.
            Dim id As String = "root"
            For Each p In Parts(folderPath)
                id = Await ChildId(id, p, True)
                ' A missing level returns "" and leaves FolderId at its earlier value.
                If id = "" Then Return ""
            Next
            FolderId = id
            Return id
        End Function

        ''' <summary>Creates the missing folders of the path; FolderId is the last one.</summary>
        Public Function CreateFoldersWithChildern(folderPath As String) As pelvozo.logging.OperationalResult(Of String)
            Dim r As New pelvozo.logging.OperationalResult(Of String)
            Try
                Dim id As String = "root"
                For Each p In Parts(folderPath)
                    ' Result blocks on the async lookup.
                    Dim child = ChildId(id, p, True).Result
                    ' Only missing levels are created, so repeating the call with the same path
                    ' creates nothing new.
                    If child = "" Then
                        Dim meta As New Google.Apis.Drive.v3.Data.File With {.Name = p, .MimeType = FolderMime, .Parents = New List(Of String) From {id}}
                        Dim create = _service.Files.Create(meta)
                        create.Fields = "id"
                        ' The new folder's id becomes the parent of the next level.
                        child = create.Execute().Id
                    End If
                    id = child
                Next
                FolderId = id
                r.Result = id
                r.Success = True
            Catch ex As Exception
                r.HasException = True
                r.ExceptionMessage = ex.Message
            End Try
            Return r
        End Function

        Public Async Function FileInDriveExist(fileName As String, parentId As String) As Task(Of Boolean)
            ' Files and folders both count here, because ChildId runs with folder False.
            Return (Await ChildId(parentId, fileName, False)) <> ""
        End Function

        ''' <summary>Uploads the file into the folder under the name of targetPath; overwrite replaces a file of that name.</summary>
        Public Function UploadFileToFolder(localFile As String, parentId As String, targetPath As String, overwrite As Boolean, progress As Object) As pelvozo.logging.OperationalResult(Of Boolean)
            Dim r As New pelvozo.logging.OperationalResult(Of Boolean)
            Try
                ' Only the file name of targetPath is used, so "A\B\report.pdf" is uploaded as
                ' report.pdf into parentId.
                Dim name = IO.Path.GetFileName(targetPath)
                ' With overwrite False this id goes unused, and a new file of the same name is
                ' created beside the existing one.
                Dim existing = ChildId(parentId, name, False).Result
                Using s = IO.File.OpenRead(localFile)
                    ' Every upload is sent as application/octet-stream, whatever the file type.
                    Dim mime = "application/octet-stream"
                    If overwrite AndAlso existing <> "" Then
                        ' Empty metadata leaves the name and parents as they are; only the content
                        ' is replaced.
                        Dim upd = _service.Files.Update(New Google.Apis.Drive.v3.Data.File(), existing, s, mime)
                        ' Upload reports failure through the returned progress rather than by
                        ' throwing, so rethrowing its Exception sends it to the Catch.
                        Dim p = upd.Upload()
                        If p.Exception IsNot Nothing Then Throw p.Exception
                    Else
                        Dim meta As New Google.Apis.Drive.v3.Data.File With {.Name = name, .Parents = New List(Of String) From {parentId}}
                        Dim cre = _service.Files.Create(meta, s, mime)
                        Dim p = cre.Upload()
                        If p.Exception IsNot Nothing Then Throw p.Exception
                    End If
                End Using
                r.Result = True
                r.Success = True
                ' On success ResultMessage carries targetPath; on failure it carries the exception
                ' text.
                r.ResultMessage = targetPath
            Catch ex As Exception
                r.HasException = True
                r.ExceptionMessage = ex.Message
                r.ResultMessage = ex.Message
            End Try
            Return r
        End Function

        ''' <summary>Names of the folders in My Drive.</summary>
        Public Function GetMyDriveFolder() As pelvozo.logging.OperationalResult(Of List(Of String))
            Dim r As New pelvozo.logging.OperationalResult(Of List(Of String))
            ' The list exists before the call, so a failure still returns an empty list, not
            ' Nothing.
            r.Result = New List(Of String)
            Try
                Dim req = _service.Files.List()
                ' Only folders directly in My Drive are listed, and trashed ones are left out.
                req.Q = "'root' in parents and trashed = false and mimeType = '" & FolderMime & "'"
                req.Fields = "files(name)"
                For Each f In req.Execute().Files
                    r.Result.Add(f.Name)
                Next
                r.Success = True
            Catch ex As Exception
                r.HasException = True
                r.ExceptionMessage = ex.Message
            End Try
            Return r
        End Function
    End Class
End Namespace
