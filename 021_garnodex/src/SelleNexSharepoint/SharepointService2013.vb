' Wraps the SharePoint client object model for one site. It checks, creates and lists folders and
' document libraries, tests whether a file exists, and renames, deletes or uploads files. The
' constructor builds a shared ClientContext through GetContext, and most methods queue loads on
' that context and send them with ExecuteQuery. ServerPath is state shared between calls:
' FolderExist and CreateFoldersWithChildern set it to a folder's server-relative URL, and
' FileInDriveExist and UploadFileToFolder build file URLs from it, so one of the setters has to
' run first. Each public method reports the failures it catches through an OperationalResult
' instead of throwing.
Imports System.Net
Imports Microsoft.SharePoint.Client
Imports System.Data
Imports pelvozo.logging
Imports System.IO
Imports System.Reflection
Imports System.Diagnostics

Namespace SelleNexSharepoint


    Public Class SharepointService2013

        ''' <summary>
        ''' Account name and password used for the shared context in GetContext and again for the
        ''' private context that CreateFoldersWithChildern opens.
        ''' </summary>
        Private ReadOnly _login As String
        Private ReadOnly _password As String
        ''' <summary>
        ''' Used both as the site URL passed to ClientContext and as the domain part of the shared
        ''' context's credentials.
        ''' </summary>
        Dim _domain As String
        ''' <summary>
        ''' Title of the document library whose root anchors FolderExist lookups and
        ''' CreateFoldersWithChildern creation.
        ''' </summary>
        Dim _sharePointStorageFolder As String
        ''' <summary>
        ''' Built once by GetContext; UploadFileToFolder disposes it at the end of a run that
        ''' reaches its last step.
        ''' </summary>
        Private _ClientContext As ClientContext
        Dim _executingAssemblyName As String

        Public Sub New(userName As String,
                       password As String,
                       domain As String,
                       sharePointStorageFolder As String)

            _login = userName
            _password = password
            _domain = domain
            _sharePointStorageFolder = sharePointStorageFolder
            ' ServerPath starts empty, so a FileInDriveExist call before any folder lookup builds
            ' a URL that starts with "/".
            ServerPath = String.Empty

            Dim testName As String
            testName = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim myFileVersionInfo As FileVersionInfo =
               FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location)

            _executingAssemblyName = myFileVersionInfo.ProductName

            Dim result As Boolean

            ' GetContext catches its own exceptions, so construction does not fail here, and only
            ' the Result flag of its outcome is read.
            result = GetContext().Result

        End Sub

        Public Function GetMyDriveFolder() As OperationalResult(Of List(Of String))

            Dim DriveFolderList As New List(Of String)

            Dim result As OperationalResult(Of List(Of String))

            Try
                ' Loads the root folder's subfolders in a first round trip; the returned list is
                ' built only from the library query below.
                Dim folders = _ClientContext.Web.RootFolder.Folders
                _ClientContext.Load(folders)
                _ClientContext.ExecuteQuery()

                ' LoadQuery with a LINQ filter asks the server only for lists whose BaseType is
                ' DocumentLibrary; the enumerable is filled by the next ExecuteQuery, not before.
                Dim lists As IEnumerable(Of List) = _ClientContext.LoadQuery(_ClientContext.Web.Lists.Where(Function(list) list.BaseType = BaseType.DocumentLibrary))
                _ClientContext.ExecuteQuery()

                For Each lst As List In lists
                    ' Hidden libraries are skipped, so the list holds only visible titles; an
                    ' empty list still counts as success.
                    If lst.Hidden = False Then DriveFolderList.Add(lst.Title)
                Next

                result = New OperationalResult(Of List(Of String)) With {
                    .Result = DriveFolderList,
                    .Success = True,
                    .ResultMessage = "",
                    .HasError = False,
                    .HasException = False
    }
            Catch ex As Exception
                ' On failure Result is Nothing, so callers must check Success or HasError before
                ' using the list.
                result = New OperationalResult(Of List(Of String)) With {
                    .Result = Nothing,
                    .Success = False,
                    .ResultMessage = ex.Message,
                    .HasError = True,
                    .HasException = True,
                    .Exception = ex,
                    .ExceptionMessage = ex.ToString
                }
            End Try


            Return result
        End Function

        ''' <summary>
        ''' Prüft ob Ordner existiert und legt ihn an, wenn nicht
        ''' </summary>
        ''' <param name="folderName"></param>
        ''' <returns></returns>
        Public Function CreateFolder(folderName As String) As OperationalResult(Of String)
            Dim result As OperationalResult(Of String)
            ' check if Folder exist.
            If FolderFound(folderName) = True Then
                Return New OperationalResult(Of String) With {
                 .HasError = False,
                .HasException = False,
                .Result = Nothing,
                .ResultMessage = "Ordner " & folderName & " existiert schon.",
                .Success = True
                }
            End If

            Dim fld As Folder

            Try
                Dim folders = _ClientContext.Web.RootFolder.Folders

                ' The body runs once because of the Exit While: load the root folders, add
                ' folderName, then send the add in a second ExecuteQuery.
                While True
                    _ClientContext.Load(folders)
                    _ClientContext.ExecuteQuery()

                    fld = folders.Add(folderName)
                    _ClientContext.ExecuteQuery()
                    Exit While
                End While

                result = New OperationalResult(Of String) With {
                        .HasError = False,
                        .HasException = False,
                        .Result = fld.ServerRelativeUrl,
                        .ResultMessage = $"Ordner {folderName} erfolgreich angelegt.",
                        .Success = True
    }

            Catch ex As Exception
                ' Here ExceptionMessage holds the short message and ResultMessage the full
                ' ToString text, the reverse of GetMyDriveFolder.
                result = New OperationalResult(Of String) With {
                    .HasError = True,
                    .HasException = True,
                    .Exception = ex,
                    .Success = False,
                    .ExceptionMessage = ex.Message,
                    .ResultMessage = ex.ToString,
                    .Result = Nothing
                }
            End Try
            Return result

        End Function

        ''' <summary>
        ''' Holt die ServerRelativeUrl wenn der Ordner existiert, sonst Nothing. Gibt just ein leeres Result
        ''' bei Fehler zurück.
        ''' </summary>
        ''' <param name="path">Pfad im Format "SPRoot\Ordner1\Ordner2"</param>
        ''' <returns></returns>
        Public Function FolderExist(path As String) As OperationalResult(Of String)
            Dim result As OperationalResult(Of String)

            ' Strips the first three characters whenever the path contains "..\", which matches a
            ' leading "..\" prefix.
            If path.Contains("..\") Then path = path.Remove(0, 3)

            ' Example: "..\SPRoot\A\B" becomes "SPRoot\A\B", and the loop below builds
            ' "SPRoot/A/B/", skipping empty segments from doubled or trailing backslashes.
            Dim splittedPath() As String = path.Split("\"c)

            Dim lastFolder As String = String.Empty

            For i As Integer = 0 To splittedPath.Length - 1
                If Not String.IsNullOrEmpty(splittedPath(i)) Then
                    lastFolder &= splittedPath(i) & "/"
                End If
            Next

            Try
                ' The lookup URL is the library name, a slash and the joined segments, e.g.
                ' "Docs/SPRoot/A/B/"; the server checks the folder only when it is loaded and
                ' executed.
                Dim folder As Folder = _ClientContext.Web.GetFolderByServerRelativeUrl(_sharePointStorageFolder &
                                                                                        "/" & lastFolder)
                _ClientContext.Load(folder)
                _ClientContext.ExecuteQuery()

                ' Remembers the found folder for later file calls; on failure ServerPath keeps its
                ' previous value.
                ServerPath = folder.ServerRelativeUrl
                result = New OperationalResult(Of String) With {
                    .HasError = False,
                    .HasException = False,
                    .Result = folder.ServerRelativeUrl,
                    .ResultMessage = "Ordner " & path & " wurde schon gefunden.",
                    .Success = True
    }

            Catch ex As ServerException
                ' Only ServerException is caught here; exceptions of other types propagate to the
                ' caller.
                result = New OperationalResult(Of String) With {
                    .HasError = True,
                    .HasException = True,
                    .Result = Nothing,
                    .Success = False,
                    .ResultMessage = "Ordner " & path & " konnte nicht angelegt oder gefunden werden.",
                    .Exception = ex,
                    .ExceptionMessage = ex.Message
                }
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Erstellt den Folder mit seinen untergeordneten Ordnern, wenn diese nicht vorhanden sind.
        ''' </summary>
        ''' <param name="path">Pfad im Format "SPRoot\Ordner1\Ordner2"</param>
        ''' <returns></returns>
        Public Function CreateFoldersWithChildern(path As String) As OperationalResult(Of Folder)
            Dim result As OperationalResult(Of Folder)

            ' This early return leaves Success False and opens no context.
            If String.IsNullOrEmpty(path) Then
                Return New OperationalResult(Of Folder) With {
                    .ExceptionMessage = "Kein Pfad angegeben.",
                    .HasError = True,
                    .Result = Nothing,
                    .ResultMessage = "Der Ordner konnte nicht erstellt werden, weil kein Pfad angegeben wurde."
                }


            End If

            ' Same normalization as FolderExist: drop a "..\" prefix and join the backslash
            ' segments with "/", ending in "/".
            If path.Contains("..\") Then
                path = path.Remove(0, 3)
            End If

            Dim splittedPath() As String = path.Split("\"c)
            Dim lastFolder As String = String.Empty

            For i As Integer = 0 To splittedPath.Length - 1
                If Not String.IsNullOrEmpty(splittedPath(i)) Then
                    lastFolder &= splittedPath.ElementAt(i) & "/"
                End If
            Next


            Dim testName As String
            testName = System.Reflection.MethodBase.GetCurrentMethod().Name

            Try
                ' Uses its own context, disposed by the Using block, with credentials that carry
                ' no domain, unlike the shared one from GetContext.
                Using ClientContext As ClientContext = New ClientContext(_domain)
                    ClientContext.Credentials = New NetworkCredential(_login, _password)

                    ' Walks or creates each segment beneath the root folder of the library titled
                    ' _sharePointStorageFolder and returns the deepest folder.
                    Dim fl As Folder = GetFolderByPath(ClientContext.Web, _sharePointStorageFolder, lastFolder)
                    ' ServerPath now holds the deepest folder's server-relative URL for
                    ' FileInDriveExist and UploadFileToFolder.
                    ServerPath = fl.ServerRelativeUrl

                    result = New OperationalResult(Of Folder) With {
                    .HasError = False,
                    .Result = fl,
                    .Success = True
    }

                End Using

            Catch ex As Exception
                result = New OperationalResult(Of Folder) With {
                    .HasError = True,
                    .HasException = True,
                    .Exception = ex,
                    .ExceptionMessage = ex.Message,
                    .Result = Nothing
                }
            End Try


            Return result
        End Function

        ''' <summary>
        ''' Prüft, ob eine Datei mit demselben Namen wie in folderUri angegeben im übergebenen SharePoint Folder existiert.
        ''' </summary>
        ''' <param name="folderUri">Format: C:\Datei.txt</param>
        ''' <returns></returns>
        Public Function FileInDriveExist(folderUri As String) As OperationalResult(Of Boolean)
            Dim result As OperationalResult(Of Boolean)

            Try
                ' Only the file name of the given path counts: "C:\Daten\a.txt" looks up
                ' ServerPath & "/a.txt".
                Dim fileName As String = Path.GetFileName(folderUri)

                Dim filecollection As Microsoft.SharePoint.Client.File = _ClientContext.Web.GetFileByServerRelativeUrl(
                    ServerPath & "/" &
                    fileName)

                _ClientContext.Load(filecollection)
                _ClientContext.ExecuteQuery()

                ' A file that does not exist returns Result False with Success left False, while a
                ' found file sets Success True.
                If filecollection.Exists = True Then
                    result = New OperationalResult(Of Boolean) With {
                        .HasError = False,
                        .Result = True,
                        .HasException = False,
                        .Success = True
    }
                Else
                    Return New OperationalResult(Of Boolean) With {
                        .HasError = False,
                        .Result = False,
                        .HasException = False
                    }
                End If

            Catch ex As ServerException
                ' A server-side FileNotFoundException is read as file absent: Result False and
                ' HasError False, with only HasException set.
                If ex.ServerErrorTypeName = "System.IO.FileNotFoundException" Then
                    Return New OperationalResult(Of Boolean) With {
                        .HasError = False,
                        .HasException = True,
                        .Result = False
                    }
                Else
                    ' Any other ServerException is reported as an error; exceptions of other types
                    ' propagate to the caller.
                    result = New OperationalResult(Of Boolean) With {
                        .HasError = True,
                        .Result = False,
                        .HasException = True,
                        .Exception = ex,
                        .ExceptionMessage = ex.Message,
                        .ResultMessage = ex.Message
                    }
                End If

            End Try

            Return result
        End Function

        ''' <summary>
        ''' Fügt Datei dem angegebenen Ordner hinzu.
        ''' </summary>
        ''' <param name="path">Serverpfad zur Datei z.B: "C:\DateinameMitPunktUndEndung.txt"</param>
        ''' <param name="folderUri">Ordnerstruktur der Datei z.B.: "/ROOT/Folder/Subfolder"</param>
        ''' <param name="delete">"True" = löscht die Datei im Ziel-Ordner, falls vorhanden. "False" = keine Löschung, Überschreibung</param>
        ''' <param name="newName">Neuer Datei-Name ohne Punkt und Endung im Sharepoint</param>
        ''' <returns>True oder False</returns>
        Public Function UploadFileToFolder(path As String, folderUri As String, Optional delete As Boolean = False,
                                           Optional newName As String = Nothing) As OperationalResult(Of String)

            Dim result As OperationalResult(Of String)

            Dim operationalResult As New OperationalResult(Of String)

            ' The input checks return Result "False" as a string, matching this method's
            ' CStr(True)/CStr(False) convention.
            If String.IsNullOrEmpty(path) Then
                operationalResult.ResultMessage = "Pfad ist leer!"
                operationalResult.HasError = True
                operationalResult.Result = CStr(False)
                Return operationalResult
            End If

            If folderUri Is Nothing Then
                operationalResult.ResultMessage = $"Ordner existiert nicht. (Wurde folderUri bei Aufruf angegeben?)"
                operationalResult.HasError = True
                operationalResult.Result = CStr(False)
                Return operationalResult
            End If

            Try
                ' Rename branch: with a new name and no delete, the file named by folderUri under
                ' ServerPath is moved to the folder stored in its list item's "Sel_x0020_folder"
                ' field, under newName, overwriting any file already there.
                If Not String.IsNullOrEmpty(newName) AndAlso delete = False Then
                    Dim fileName As String = System.IO.Path.GetFileName(folderUri)

                    Dim file As Microsoft.SharePoint.Client.File = _ClientContext.Web.GetFileByServerRelativeUrl(
                        ServerPath & "/" &
                        fileName)

                    ' The list item fields must be loaded and executed before the field can be
                    ' read on the move line.
                    _ClientContext.Load(file.ListItemAllFields)
                    _ClientContext.ExecuteQuery()

                    ' "_x0020_" is SharePoint's encoding of a space in an internal field name.
                    file.MoveTo(CStr(file.ListItemAllFields("Sel_x0020_folder") & "/" & newName), MoveOperations.Overwrite)
                    _ClientContext.ExecuteQuery()

                End If

                ' The delete branch runs only when no new name is given and FileInDriveExist
                ' confirms the file, so rename and delete never both apply in one call.
                If delete = True AndAlso String.IsNullOrEmpty(newName) AndAlso FileInDriveExist(folderUri).Result = True Then
                    Dim deleteFileName As String = System.IO.Path.GetFileName(folderUri)
                    Dim fileToDelete As Microsoft.SharePoint.Client.File = _ClientContext.Web.GetFileByServerRelativeUrl(ServerPath &
                                                                                                                 "/" & deleteFileName)

                    _ClientContext.Load(fileToDelete)
                    ' DeleteObject is only queued; it runs at the ExecuteQuery below.
                    fileToDelete.DeleteObject()
                    _ClientContext.ExecuteQuery()
                End If

                ' Upload branch: if the local file is missing, nothing is uploaded and the method
                ' still returns Result "True".
                If System.IO.File.Exists(path) Then
                    Dim br As BinaryReader
                    Dim fileInBytes() As Byte
                    br = New BinaryReader(System.IO.File.OpenRead(path))
                    ' Reads the whole local file into memory; a length above Int32.MaxValue
                    ' overflows CInt and lands in the catch.
                    fileInBytes = br.ReadBytes(CInt(br.BaseStream.Length))
                    Dim memoryStream As New MemoryStream(fileInBytes, 0, fileInBytes.Length)


                    ' Overwrite True replaces a file of the same name; Url is the bare file name
                    ' from folderUri, and the target folder is folderUri's directory part.
                    Dim fci As New FileCreationInformation With {
                        .ContentStream = memoryStream,
                        .Overwrite = True,
                        .Url = System.IO.Path.GetFileName(folderUri)
                    }

                    Dim dir As String = System.IO.Path.GetDirectoryName(folderUri)

                    Dim file As Microsoft.SharePoint.Client.File = _ClientContext.Web.GetFolderByServerRelativeUrl(System.IO.Path.GetDirectoryName(folderUri)).Files.Add(fci)
                    _ClientContext.Load(file)
                    _ClientContext.ExecuteQuery()


                    br.Close()
                    br.Dispose()
                End If

                operationalResult.Result = CStr(True)
                operationalResult.Success = True

                ' The shared context is disposed on this path, so methods that use _ClientContext
                ' need a new instance afterwards.
                _ClientContext.Dispose()
            Catch ex As Exception
                operationalResult.ResultMessage = ex.Message
                operationalResult.Exception = ex
                operationalResult.HasException = True
                operationalResult.HasError = True
                operationalResult.Result = CStr(False)
            End Try

            Return operationalResult

        End Function

        ''' <summary>
        ''' hole WebObject aus Sharepoint
        ''' </summary>
        ''' <param name="web">Sharepointsite welcher durchsucht wird.</param>
        ''' <param name="spListName">Sharepointliste auf Webseitenebene</param>
        ''' <param name="serverRelativeUrlToFolder">Serverurl ohne Servername, dafür mit / am Beginn</param>
        Private Overloads Shared Function GetFolderByPath(web As Web, spListName As String, serverRelativeUrlToFolder As String) As Folder
            ' An empty relative path is rejected before any server work; CreateFoldersWithChildern
            ' catches this exception into its result.
            If String.IsNullOrEmpty(serverRelativeUrlToFolder) Then
                Throw New ArgumentNullException(NameOf(serverRelativeUrlToFolder))
            End If

            ' GetByTitle finds the library by its display title, and its RootFolder is where the
            ' walk starts.
            Dim spList As List = web.Lists.GetByTitle(spListName)

            Return GetFolderByPath(web, spList.RootFolder, serverRelativeUrlToFolder)
        End Function

        ''' <summary>
        ''' hole WebObject aus Sharepoint
        ''' </summary>
        ''' <param name="web">Sharepointsite welcher durchsucht wird.</param>
        ''' <param name="currentFolder">Eigenschaft aus Folder welcher die zukünftige Ordnerposition aus root bestimmt. </param>
        ''' <param name="serverRelativeUrlToFolder">Serverurl ohne Servername, dafür mit / am Beginn</param>
        Private Overloads Shared Function GetFolderByPath(web As Web, currentFolder As Folder, serverRelativeUrlToFolder As String) As Folder
            ' Example: "SPRoot/A/B/" splits into SPRoot, A and B; SPRoot is added under the
            ' current folder, then the call recurses with "A/B", then with "B", and returns B's
            ' folder.
            Dim folderNames As String() =
                    serverRelativeUrlToFolder.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)

            Dim folderName As String = folderNames(0)

            ' Folders.Add is called for each segment whether or not it exists yet, and each level
            ' costs one ExecuteQuery round trip.
            Dim expectedFolder As Folder = currentFolder.Folders.Add(folderName)
            web.Context.Load(expectedFolder)
            web.Context.ExecuteQuery()

            If folderNames.Length > 1 Then
                ' String.Join from index 1 rebuilds the remaining path without the segment just
                ' handled.
                Dim subFolderPath As String = String.Join("/", folderNames, 1, folderNames.Length - 1)

                Return GetFolderByPath(web, expectedFolder, subFolderPath)
            Else
                Return expectedFolder
            End If
        End Function

        ''' <summary>
        ''' Created SharePoint-Context und gibt true oder false zurück, je nach Erfolg.
        ''' </summary>
        ''' <returns></returns>
        Private Function GetContext() As OperationalResult(Of Boolean)

            Dim result As OperationalResult(Of Boolean)

            Try
                ' The ClientContext constructor takes _domain as the site URL; no request is sent
                ' until a later ExecuteQuery.
                _ClientContext = New ClientContext(_domain)
                _ClientContext.Credentials = New NetworkCredential(_login, _password, _domain)
                result = New OperationalResult(Of Boolean) With {
                    .Result = True
                }
            Catch ex As Exception
                result = New OperationalResult(Of Boolean) With {
                    .Exception = ex,
                    .HasError = True,
                    .HasException = True,
                    .ExceptionMessage = ex.Message,
                    .Result = False}
            End Try

            Return result

        End Function

        Private Function FolderFound(folder As String) As Boolean
            Try
                ' Any ServerException, such as a missing folder, counts as not found; other
                ' exceptions propagate to CreateFolder's caller, because that call sits outside
                ' CreateFolder's Try.
                Dim _folder As Folder = _ClientContext.Web.GetFolderByServerRelativeUrl(folder)
                _ClientContext.Load(_folder)
                _ClientContext.ExecuteQuery()

            Catch ex As ServerException
                Dim test As String = ex.ServerErrorTypeName
                Return False
                ' Server-Version kann exception.ServerErrorTypeName = "System.IO.FileNotFoundException" sein.
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Server-relative URL of the last folder found or created; FileInDriveExist and
        ''' UploadFileToFolder read it to locate files.
        ''' </summary>
        Public Property ServerPath As String
    End Class

End Namespace
