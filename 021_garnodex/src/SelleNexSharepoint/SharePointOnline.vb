' Wraps a SharePoint Online site so that local files can be stored under a configured library
' folder. The constructor builds a shared client context with credentials from the user name and
' password. GetMyDriveFolder, FolderExist, FileInDriveExist and UploadFileToFolder query through
' that context, while CreateFoldersWithChildern opens its own short-lived context. A local Windows
' path becomes a forward-slash relative path by dropping a leading "C:\" and any empty segments.
' FolderExist or CreateFoldersWithChildern store the resolved folder URL in ServerPath, which the
' rename, delete and existence checks join with a file name, so one of them has to run first.
Imports System.IO
Imports pelvozo.logging
Imports Microsoft.SharePoint.Client

Namespace SelleNexSharepoint
	Public Class SharePointOnline
		Dim ReadOnly _userName As String
		Dim ReadOnly _password As String
		Dim _domain As String
		Dim _sharePointStorageFolder As String
		''' <summary>
		''' Created by Connect and shared by the instance query methods; UploadFileToFolder disposes
		''' it on its success path.
		''' </summary>
		Dim _ctx As ClientContext
		Dim _applicationName As String

		''' <summary>
		''' Server-relative URL of the last folder found or created. Until one is set, file lookups
		''' resolve to "/" plus the file name.
		''' </summary>
		Public Property ServerPath As String = String.Empty

		Public Sub New(userName As String, password As String, domain As String, sharePointStorageFolder As String)
			_userName = userName
			_password = password
			_domain = domain
			_sharePointStorageFolder = sharePointStorageFolder
			Dim methodName As String
			Dim ver As FileVersionInfo
			methodName = System.Reflection.MethodBase.GetCurrentMethod().Name
			ver = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
			_applicationName = ver.ProductName
			' Connect catches its own exceptions, so a failure here does not stop construction.
			' _ctx may then be left Nothing, and the error exists only in the discarded result.
			Dim t = Connect().Result
			Dim glob = New Chilkat.Global()
			' The Chilkat global unlock applies to the whole process, and its outcome is not
			' passed back to the caller.
			Dim unlocked As Boolean = glob.UnlockBundle("STRANJ.SETRM_p6TeL3LmpO5D")

			If unlocked = True Then
				Dim unlockStatus = glob.UnlockStatus
			End If
		End Sub

		Private Function Connect() As OperationalResult(Of Boolean)
			Try
				_ctx = New ClientContext(_domain)
				_ctx.Credentials = GetCredentials(_userName, _password)
				Return New OperationalResult(Of Boolean) With {
					.Result = True
				}

			Catch ex As Exception
				Return New OperationalResult(Of Boolean) With {
					.Exception = ex,
					.HasError = True,
					.HasException = True,
					.ExceptionMessage = ex.Message,
					.Result = False
				}
			End Try
		End Function

		''' <summary>
		''' SharePointOnlineCredentials takes a SecureString, so the plain password is copied into
		''' one character by character. A Nothing input fails on ToCharArray.
		''' </summary>
		Private Shared Function GetCredentials(userName As String, input As String) As SharePointOnlineCredentials
			Dim ss As New Security.SecureString()
			For Each c As Char In input.ToCharArray()
				ss.AppendChar(c)
			Next

			Return New SharePointOnlineCredentials(userName, ss)
		End Function

		Public Function GetMyDriveFolder() As OperationalResult(Of List(Of String))
			Dim titles As New List(Of String)

			Try
				Dim parentFolders As FolderCollection = _ctx.Web.RootFolder.Folders
				_ctx.Load(parentFolders)
				_ctx.ExecuteQuery()

				' The filter runs on the server and returns only document libraries. The Hidden
				' check below then keeps the visible ones, and their titles stay in server order.
				Dim lists = _ctx.LoadQuery(_ctx.Web.Lists.Where(Function(x) x.BaseType = BaseType.DocumentLibrary))
				_ctx.ExecuteQuery()

				For Each lst As List In lists
					If lst.Hidden = False Then
						titles.Add(lst.Title)
					End If
				Next

				Return New OperationalResult(Of List(Of String)) With {.Result = titles, .Success = True, .ResultMessage = "List of libraries", .HasError = False, .HasException = False}

			Catch ex As Exception
				Return New OperationalResult(Of List(Of String)) With {.Result = Nothing, .Success = False, .ResultMessage = ex.Message, .HasError = True, .HasException = True, .Exception = ex, .ExceptionMessage = ex.ToString()}
			End Try
		End Function

		''' <summary>
		''' The path is converted before the lookup. For example, "C:\Docs\Reports\" becomes
		''' "Docs\Reports\", splits into "Docs", "Reports" and "", and yields "Docs/Reports/". That
		''' is appended to the storage folder as its URL prefix.
		''' </summary>
		Public Function FolderExist(path As String) As OperationalResult(Of String)
			If (path.Contains("C:\")) Then
				path = path.Remove(0, 3)
			End If
			Dim folders = path.Split("\"c)
			Dim relativePath As String = String.Empty

			For i = 0 To folders.Length - 1
				If Not String.IsNullOrEmpty(folders(i)) Then
					relativePath += folders(i) & "/"
				End If
			Next

			Try
				Dim myFolder As Folder = _ctx.Web.GetFolderByServerRelativeUrl(_sharePointStorageFolder & "/" & relativePath)
				_ctx.Load(myFolder)
				_ctx.ExecuteQuery()

				ServerPath = myFolder.ServerRelativeUrl

				Return New OperationalResult(Of String) With {.HasError = False, .HasException = False, .Result = myFolder.ServerRelativeUrl, .ResultMessage = $"Folder {path} exit", .Success = True}

			Catch ex As ServerException

				' A folder that is missing surfaces as a ServerException from ExecuteQuery. Other
				' exception types are not caught here and reach the caller.
				Return New OperationalResult(Of String) With {.HasError = True, .HasException = True, .Result = Nothing, .ResultMessage = $"Folder {path} does not exit", .Exception = ex, .ExceptionMessage = ex.Message, .Success = False}

			End Try

		End Function

		''' <summary>
		''' Uses the same path conversion as FolderExist. Here the storage folder name is passed on
		''' as a library title rather than a URL prefix. The work runs on a separate context inside
		''' Using, so the shared _ctx is not touched.
		''' </summary>
		Public Function CreateFoldersWithChildern(path As String) As OperationalResult(Of Folder)
			' A path that is only "C:\" passes this check but converts to an empty relative path.
			' Recursive_Folder_Creation then rejects it with ArgumentNullException, which the
			' Catch below turns into an error result.
			If String.IsNullOrEmpty(path) Then
				Return New OperationalResult(Of Folder) With {.ExceptionMessage = "Path can not be empty", .HasError = True, .Result = Nothing, .ResultMessage = "Path can not be empty", .Success = False}
			End If

			If (path.Contains("C:\")) Then
				path = path.Remove(0, 3)
			End If
			Dim folders = path.Split("\"c)
			Dim relativePath As String = String.Empty

			For i = 0 To folders.Length - 1
				If Not String.IsNullOrEmpty(folders(i)) Then
					relativePath += folders(i) & "/"
				End If
			Next

			Dim methodName As String

			methodName = System.Reflection.MethodBase.GetCurrentMethod().Name

			Try

				Using spContext = New ClientContext(_domain)
					spContext.Credentials = GetCredentials(_userName, _password)
					Dim createdFolder As Folder = Recursive_Folder_Creation(spContext.Web, _sharePointStorageFolder, relativePath)
					ServerPath = createdFolder.ServerRelativeUrl
					Return New OperationalResult(Of Folder) With {.HasError = False, .Result = createdFolder, .Success = True}
				End Using

			Catch ex As Exception

				Return New OperationalResult(Of Folder) With {.HasError = True, .HasException = True, .Exception = ex, .ExceptionMessage = ex.Message, .Result = Nothing}
			End Try
		End Function

		''' <summary>
		''' folderUri is the target file URL, and only its file name and directory are used. The
		''' steps run in order: an optional rename, an optional delete, then the upload. The outcome
		''' is also given as the string "True" or "False".
		''' </summary>
		Public Function UploadFileToFolder(path As String, folderUri As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As OperationalResult(Of String)
			Dim result As New OperationalResult(Of String)()

			If String.IsNullOrEmpty(path) Then
				result.ResultMessage = "Path can not be empty"
				result.HasError = True
				result.Result = CStr(False)
				Return result
			End If

			If folderUri Is Nothing Then
				result.ResultMessage = "Folder can not be empty"
				result.HasError = True
				result.Result = CStr(False)
				Return result
			End If

			Try

				' Renames only when newName is given and delete is False. It loads the file's list
				' item so that its FileRef field can build the move target, and the move
				' overwrites anything already there.
				If Not String.IsNullOrEmpty(newName) AndAlso delete = False Then
					Dim name As String = System.IO.Path.GetFileName(folderUri)
					Dim sourceFile = _ctx.Web.GetFileByServerRelativeUrl(ServerPath & "/" & name)
					_ctx.Load(sourceFile.ListItemAllFields)
					_ctx.ExecuteQuery()
					sourceFile.MoveTo(CStr(sourceFile.ListItemAllFields("FileRef") & "/" & newName), MoveOperations.Overwrite)
					_ctx.ExecuteQuery()
				End If

				' Deletes only when no new name is given and FileInDriveExist finds the file. Both
				' steps look up the same ServerPath plus file name.
				If delete AndAlso String.IsNullOrEmpty(newName) AndAlso FileInDriveExist(folderUri).Result Then

					Dim name As String = System.IO.Path.GetFileName(folderUri)

					Dim deleteFile = _ctx.Web.GetFileByServerRelativeUrl(ServerPath & "/" & name)
					_ctx.Load(deleteFile)
					deleteFile.DeleteObject()
					_ctx.ExecuteQuery()
				End If

				' When the local file is missing, the upload is skipped and the method still
				' reports success.
				If IO.File.Exists(path) Then

					Dim binaryData As Byte()

					Dim binaryReader = New BinaryReader(IO.File.OpenRead(path))

					' The whole file is read into memory. Lengths above Integer.MaxValue overflow
					' in CInt, and the Catch reports the error.
					binaryData = binaryReader.ReadBytes(CInt((binaryReader.BaseStream.Length)))

					Dim byteStream = New MemoryStream(binaryData, 0, binaryData.Length)
					' Overwrite True replaces any file already stored at the target name.
					Dim sfci = New FileCreationInformation() With {.ContentStream = byteStream, .Overwrite = True}

					sfci.Url = System.IO.Path.GetFileName(folderUri)

					Dim dir = System.IO.Path.GetDirectoryName(folderUri)
					Dim myFolder As Folder = _ctx.Web.GetFolderByServerRelativeUrl(System.IO.Path.GetDirectoryName(folderUri))
					Dim uploadfile = myFolder.Files.Add(sfci)

					_ctx.Load(uploadfile)
					_ctx.ExecuteQuery()

					binaryReader.Close()
					binaryReader.Dispose()

				End If

				' Reached only when no exception occurred. On the error path the context stays
				' open.
				_ctx.Dispose()

				result.Success = True
				result.Result = CStr(True)

			Catch ex As Exception

				result.ResultMessage = ex.Message
				result.Exception = ex
				result.HasException = True
				result.HasError = True
				result.Result = CStr(False)
			End Try

			Return result
		End Function

		''' <summary>
		''' Only the file name from folderUri is used, joined with ServerPath. A missing file, shown
		''' by Exists being False or by a FileNotFoundException from the server, gives Result False
		''' with HasError False. Any other server error sets HasError.
		''' </summary>
		Public Function FileInDriveExist(folderUri As String) As OperationalResult(Of Boolean)
			Try
				Dim name As String = Path.GetFileName(folderUri)
				Dim myFile As Microsoft.SharePoint.Client.File = _ctx.Web.GetFileByServerRelativeUrl(ServerPath & "/" & name)
				_ctx.Load(myFile)
				_ctx.ExecuteQuery()

				If Not myFile.Exists Then
					Return New OperationalResult(Of Boolean) With {.HasError = False, .Result = False, .HasException = False, .Success = False}
				End If

				Return New OperationalResult(Of Boolean) With {.HasError = False, .Result = True, .HasException = False, .Success = True}
			Catch ex As ServerException

				If ex.ServerErrorTypeName = "System.IO.FileNotFoundException" Then
					Return New OperationalResult(Of Boolean) With {.HasError = False, .HasException = True, .Result = False, .Success = False}
				End If
				Return New OperationalResult(Of Boolean) With {.HasError = True, .Result = False, .HasException = True, .Exception = ex, .ExceptionMessage = ex.Message, .ResultMessage = ex.Message, .Success = False}

			End Try
		End Function

		''' <summary>
		''' libraryName is resolved by list title. An empty folder path throws, because
		''' CreateFolderInternal needs at least one segment.
		''' </summary>
		Private Shared Function Recursive_Folder_Creation(ByVal web As Web, ByVal libraryName As String, ByVal folderPath As String) As Folder
			If String.IsNullOrEmpty(folderPath) Then
				Throw New ArgumentNullException("folderPath")
			End If
			Dim library As List = web.Lists.GetByTitle(libraryName)
			Return CreateFolderInternal(web, library.RootFolder, folderPath)
		End Function

		''' <summary>
		''' Creates one level per call, with one server round trip each, and returns the deepest
		''' folder. For "Docs/Reports/", the split gives "Docs" and "Reports". "Docs" is added under
		''' the parent, and the call recurses with "Reports", which is returned.
		''' </summary>
		Private Shared Function CreateFolderInternal(ByVal web As Web, ByVal parentFolder As Folder, ByVal folderPath As String) As Folder
			Dim folderNames As String() = folderPath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
			Dim folderName As String = folderNames(0)
			Dim curFolder As Folder = parentFolder.Folders.Add(folderName)
			web.Context.Load(curFolder)
			web.Context.ExecuteQuery()
			Dim retFolder As Folder
			If folderNames.Length > 1 Then
				' Joins the names from index 1 onward, Length - 1 of them, dropping the level just
				' created.
				Dim subFolderPath As String = String.Join("/", folderNames, 1, folderNames.Length - 1)
				retFolder = CreateFolderInternal(web, curFolder, subFolderPath)
			Else
				retFolder = curFolder
			End If
			Return retFolder
		End Function

	End Class
End Namespace
