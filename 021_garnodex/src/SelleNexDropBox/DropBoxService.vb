' Wraps a Dropbox client so that Windows-style local paths can be checked, created and uploaded to
' as Dropbox paths. One of the two CreateDropBoxService methods must run first, because every
' other method uses the shared client they assign. Most path methods repeat the same conversion:
' they drop a leading drive prefix, split on backslashes, skip empty segments and join the rest
' with forward slashes under a leading slash. Results come back as OperationalResult objects,
' plain strings or Booleans, and most exceptions are caught and turned into a failure value.
' ServerPath is shared state that some folder methods set once a folder is found or created.
Imports DotNetBox
Imports pelvozo.logging

Namespace SelleNexDropBox
Public Class DropBoxService
    Private _AccessToken As String
    ''' <summary>
    ''' Shared, so every instance uses the same client, and calling either CreateDropBoxService
    ''' method on any instance replaces it for all of them.
    ''' </summary>
    Public Shared _Client As DropboxClient
    Private _companyName As String
    Public Property ServerPath As String

    Public Sub New(accessToken As String)
        Dim currentMethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        Dim versionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' Reads the product name from the version resource of the executing assembly file.
        _companyName = versionInfo.ProductName
        _AccessToken = accessToken
        ServerPath = String.Empty

    End Sub

    ''' <summary>
    ''' Has no Try block, so connection or constructor exceptions reach the caller instead of
    ''' becoming False.
    ''' </summary>
    Public Async Function CreateDropBoxServiceAsyn() As Task(Of Boolean)
        _Client = New DropboxClient(_AccessToken)
        Return Await _Client.CheckConnection()
    End Function
    Public Function CreateDropBoxService() As Boolean
        Dim currentMethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        Try

            _Client = New DropboxClient(_AccessToken)
            ' Blocks on the async check through Result; any exception it raises is caught below
            ' and reported as False.
            Dim dropBoxConnectOk As Boolean = (_Client.CheckConnection()).Result
            Return dropBoxConnectOk

        Catch ex As Exception

            Return False
        End Try
    End Function

    Public Async Function GetMyDriveFolderAsyn() As Task(Of OperationalResult(Of List(Of String)))

        Dim response As OperationalResult(Of List(Of String)) = New OperationalResult(Of List(Of String))()
        Try
            Dim folders = New List(Of String)()

            ' Return my drive result as Metadata(all Items and sub folder)
            Dim resultt = Await _Client.Files.ListFolder(String.Empty)

            ' An empty root yields Success with Result set to Nothing rather than an empty list,
            ' so callers must check for Nothing.
            If resultt.Entries Is Nothing OrElse resultt.Entries.Length = 0 Then
                response.Result = Nothing
                response.Success = True
                response.HasError = False
                response.HasException = False
                response.ResultMessage = ""
                Return Await TaskEx.FromResult(response)
            End If

            ' Get names of the folders
            For Each Item In resultt.Entries
                ' Files are skipped; only folder names, not full paths, are collected.
                If (Item.IsFolder) Then
                    folders.Add(Item.Name)
                End If
            Next

            ' fill response
            Return Await TaskEx.FromResult(New OperationalResult(Of List(Of String)) With
                {
                    .Result = folders,
                    .Success = True,
                    .HasError = False,
                    .HasException = False
                })

        Catch ex As Exception

            ' Any failure, including a client that was never created, lands here with the
            ' exception kept on the response.
            response.Result = Nothing
            response.Success = False
            response.HasError = True
            response.HasException = True
            response.ResultMessage = ex.Message
            response.Exception = ex
            response.ExceptionMessage = ex.ToString()
        End Try


        Return Await TaskEx.FromResult(response)

    End Function
    ''' <summary>
    ''' Treats the whole argument as a folder path, including its last segment, and sets ServerPath
    ''' only when that folder exists.
    ''' </summary>
    Public Function FolderExist(path As String) As OperationalResult(Of String)
        Dim response As OperationalResult(Of String)
        Try
            ' Remove(0, 3) drops the first three characters, so the drive text is expected at the
            ' very start as in "C:\".
            If (path.Contains("C:")) Then
                ' Remove C:
                path = path.Remove(0, 3)
            End If

            Dim parts = path.Split("\"c)
            Dim currentPath As String = String.Empty
            For i = 0 To parts.Length - 1
                If (String.IsNullOrEmpty(parts(i)) = False) Then
                    currentPath += parts(i) + "/"
                End If

            Next


            ' Example: "C:\Data\Sales" becomes "Data\Sales", then "Data/Sales/", then
            ' "/Data/Sales/", and the Remove on the next line trims the trailing slash to give
            ' "/Data/Sales".
            currentPath = "/" + currentPath
            currentPath = currentPath.Remove(currentPath.Length - 1)
            ' Blocks on the async existence check through Result.
            If (_Client.Files.FolderExists(currentPath).Result) Then
                ServerPath = currentPath
                response = New OperationalResult(Of String) With
                    {
                    .HasError = False,
                    .ResultMessage = String.Format("Dropbox folder exist for ""{0}""", path),
                    .HasException = False,
                    .Result = currentPath
                    }
            Else
                ' A missing folder is not an error: HasError stays False and the message is the
                ' same, so callers tell the cases apart by an empty Result. Success is left unset
                ' in every branch of this method.
                response = New OperationalResult(Of String) With
                    {
                    .HasError = False,
                    .ResultMessage = String.Format("Dropbox folder exist for ""{0}""", path),
                    .HasException = False,
                    .Result = String.Empty
                    }
            End If

        Catch ex As Exception
            response = New OperationalResult(Of String) With
                {
                .HasError = True,
                .ResultMessage = ex.Message,
                .HasException = True,
                .Result = String.Empty,
                .Exception = ex
                }
        End Try

        Return response

    End Function
    ''' <summary>
    ''' Unlike FolderExist, the argument is treated as a file path, so its last segment is dropped,
    ''' and ServerPath is never changed.
    ''' </summary>
    Public Async Function FolderExistAsyn(path As String) As Task(Of OperationalResult(Of String))
        Dim response As OperationalResult(Of String) = New OperationalResult(Of String)()
        Try
            ' Example: "C:\Data\Sales\report.pdf" becomes "C:\Data\Sales" here and "/Data/Sales"
            ' after the conversion. A path with no directory part becomes an empty string.
            path = System.IO.Path.GetDirectoryName(path)
            If (path.Contains("C:")) Then
                ' Remove C:
                path = path.Remove(0, 3)
            End If

            Dim pathParts As String() = path.Split("\"c)
            Dim currentPath As String = String.Empty
            For i = 0 To pathParts.Length - 1
                If (String.IsNullOrEmpty(pathParts(i)) = False) Then
                    currentPath += pathParts(i) + "/"
                End If

            Next

            currentPath = "/" + currentPath
            currentPath = currentPath.Remove(currentPath.Length - 1)

            ' An empty result means the file sits at the root, for example "C:\report.pdf" gives
            ' "C:\", then "", then "/", then "". Both this case and a missing folder return an
            ' empty Result with Success True, and only ResultMessage differs.
            If (String.IsNullOrEmpty(currentPath)) Then

                Return Await TaskEx.FromResult(New OperationalResult(Of String) With
                        {
                        .HasError = False,
                        .ResultMessage = "Dropbox root is '/'",
                        .HasException = False,
                        .Result = "",
                        .Success = True
                        })

            End If

            If ((Await _Client.Files.FolderExists(currentPath))) Then

                Return Await TaskEx.FromResult(New OperationalResult(Of String) With
                    {
                    .HasError = False,
                    .ResultMessage = String.Format("Dropbox folder exist for ""{0}""", path),
                    .HasException = False,
                    .Result = currentPath,
                    .Success = True
                    })
            Else
                Return Await TaskEx.FromResult(New OperationalResult(Of String) With
                    {
                    .HasError = False,
                    .ResultMessage = String.Format("Dropbox folder exist for ""{0}""", path),
                    .HasException = False,
                    .Result = String.Empty,
                    .Success = True
                    })
            End If

        Catch ex As Exception
            ' Reached, for example, when a null argument or a null result from GetDirectoryName
            ' makes Contains throw.
            response.HasError = True
            response.ResultMessage = ex.Message
            response.HasException = True
            response.Result = String.Empty
            response.Exception = ex
            response.Success = False

        End Try

        Return (Await TaskEx.FromResult(response))

    End Function

    ''' <summary>
    ''' Creates a single folder directly under the root and returns the name it was given, not the
    ''' Dropbox path. Any exception is swallowed and yields an empty string.
    ''' </summary>
    Public Async Function CreateFolderAsyn(folderName As String) As Task(Of String)
        Dim currentMethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        Try
            ' response
            Dim result As FolderMetadata = Await _Client.Files.CreateFolder("/" + folderName)
            ' fill response
            If (result.Id IsNot Nothing) Then
                Return Await TaskEx.FromResult(folderName)
            End If
        Catch ex As Exception
        End Try

        Return Await TaskEx.FromResult(String.Empty)

    End Function
    ''' <summary>
    ''' Converts the whole argument, last segment included, and requests that full path in a single
    ''' blocking CreateFolder call. It returns the Dropbox path or an empty string and does not
    ''' update ServerPath.
    ''' </summary>
    Public Function CreateFoldersWithChildern(path As String) As String
        Dim currentMethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        Try
            If ((path.Contains("C:"))) Then
                ' Remove C:
                path = path.Remove(0, 3)
            End If

            'create folders
            Dim pathParts As String() = path.Split("\"c)
            Dim currentPath As String = String.Empty
            For i = 0 To pathParts.Length - 1
                If (String.IsNullOrEmpty(pathParts(i)) = False) Then
                    currentPath += pathParts(i) + "/"
                End If

            Next

            currentPath = "/" + currentPath
            currentPath = currentPath.Remove(currentPath.Length - 1)
            Dim result As FolderMetadata = _Client.Files.CreateFolder(currentPath).Result
            If Not (result.Id Is Nothing) Then
                Return currentPath
            End If

        Catch ex As Exception
            Return String.Empty
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Strips the drive prefix before taking the directory part, so for "C:\Data\Sales\report.pdf"
    ''' the folder requested is "/Data/Sales". ServerPath is set only when creation returns metadata
    ''' with an Id.
    ''' </summary>
    Public Async Function CreateFoldersWithChildernAsyn(path As String) As Task(Of String)
        Dim currentMethodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
        Try
            ' response
            If ((path.Contains("C:"))) Then
                ' Remove C:
                path = path.Remove(0, 3)
            End If

            'create folders
            Dim pathParts As String() = System.IO.Path.GetDirectoryName(path).Split("\"c)
            Dim currentPath As String = String.Empty
            For i = 0 To pathParts.Length - 1
                If (String.IsNullOrEmpty(pathParts(i)) = False) Then
                    currentPath += pathParts(i) + "/"
                End If

            Next

            currentPath = "/" + currentPath
            currentPath = currentPath.Remove(currentPath.Length - 1)

            ' A file at the root yields an empty path, and the method returns early without
            ' calling Dropbox.
            If (String.IsNullOrEmpty(currentPath)) Then
                Return Await TaskEx.FromResult(String.Empty)
            End If

            Dim result As FolderMetadata = Await _Client.Files.CreateFolder(currentPath)
            If Not (result.Id Is Nothing) Then
                ServerPath = currentPath
                ' fill response
                Return Await TaskEx.FromResult(currentPath)
            End If

        Catch ex As Exception
        End Try

        Return Await TaskEx.FromResult(String.Empty)

    End Function
    ''' <summary>
    ''' The full local file path is taken from dropBoxFolder: its directory is converted and its
    ''' file name appended, so "C:\Data\Sales\report.pdf" is checked as "/Data/Sales/report.pdf".
    ''' </summary>
    Public Async Function DropBoxFileExistAsyn(filePath As String, dropBoxFolder As String) As Task(Of Boolean)
        Try
            Dim folderPath As String = dropBoxFolder
            If (folderPath.Contains("C:")) Then
                ' Remove C:
                folderPath = folderPath.Remove(0, 3)
            End If

            Dim pathParts As String() = System.IO.Path.GetDirectoryName(folderPath).Split("\"c)
            Dim currentPath As String = String.Empty
            For i = 0 To pathParts.Length - 1
                If (String.IsNullOrEmpty(pathParts(i)) = False) Then
                    currentPath += pathParts(i) + "/"
                End If

            Next

            currentPath = "/" + currentPath
            currentPath = currentPath.Remove(currentPath.Length - 1)

            ' For a root-level file, currentPath is empty, so the checked path becomes
            ' "/report.pdf".
            Dim path As String = currentPath + "/" + System.IO.Path.GetFileName(dropBoxFolder)
            If ((Await _Client.Files.FileExists(path))) Then
                Return Await TaskEx.FromResult(True)

            End If
        Catch ex As Exception
        End Try
        Return Await TaskEx.FromResult(False)

    End Function

    ''' <summary>
    ''' Unlike the async variant, no conversion is done: dropBoxFolder must already be a Dropbox
    ''' folder path such as ServerPath, for example "/Data/Sales", and is joined to fileName with a
    ''' slash.
    ''' </summary>
    Public Function DropBoxFileExist(fileName As String, dropBoxFolder As String) As Boolean
        Try

            Dim path As String = dropBoxFolder + "/" + fileName
            If ((_Client.Files.FileExists(path).Result)) Then
                Return True

            End If
        Catch ex As Exception
            Return False
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Here path is the local source file. The target folder and remote file name both come from
    ''' folderUri, so "C:\Data\Sales\report.pdf" uploads to "/Data/Sales/report.pdf".
    ''' </summary>
    Public Async Function UploadFileToFolderAsyn(path As String, folderUri As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As Task(Of Boolean)
        Try
            Dim folderPath As String = System.IO.Path.GetDirectoryName(folderUri)
            If (folderPath.Contains("C:")) Then
                ' Remove C:
                folderPath = folderPath.Remove(0, 3)
            End If

            Dim pathParts As String() = folderPath.Split("\"c)
            Dim currentPath As String = String.Empty
            For i = 0 To pathParts.Length - 1
                If (String.IsNullOrEmpty(pathParts(i)) = False) Then
                    currentPath += pathParts(i) + "/"
                End If

            Next

            currentPath = "/" + currentPath
            currentPath = currentPath.Remove(currentPath.Length - 1)

            ' When newName is given, the existing remote file is first moved to that name in the
            ' same folder, before any delete or upload.
            If (String.IsNullOrEmpty(newName) = False) Then
                Await _Client.Files.Move(currentPath + "/" + System.IO.Path.GetFileName(folderUri), currentPath + "/" + newName)
            End If
            ' Move and Delete both target the original remote name. Any step that throws ends in
            ' False, and the upload is skipped.
            If (delete) Then
                Await _Client.Files.Delete(currentPath + "/" + System.IO.Path.GetFileName(folderUri))
            End If
            Await _Client.Files.Upload(path, currentPath + "/" + System.IO.Path.GetFileName(folderUri))

            Return Await TaskEx.FromResult(Of Boolean)(True)
        Catch ex As Exception
        End Try

        Return Await TaskEx.FromResult(Of Boolean)(False)

    End Function

    ''' <summary>
    ''' Blocking variant in which folderUri is used verbatim as the Dropbox folder. The remote file
    ''' name comes from the local path, so "C:\x\a.txt" with "/Data" uploads to "/Data/a.txt".
    ''' </summary>
    Public Function UploadFileToFolder(path As String, folderUri As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As Boolean
        Try
            If (String.IsNullOrEmpty(newName) = False) Then
                ' Each call blocks through Result, so an exception from any step jumps to the
                ' Catch and returns False without uploading.
                Dim result = _Client.Files.Move($"{folderUri}/{System.IO.Path.GetFileName(path)}", $"{folderUri}/{newName}").Result
            End If
            If (delete) Then
                Dim result = _Client.Files.Delete($"{folderUri}/{System.IO.Path.GetFileName(path)}").Result
            End If
            Dim uploade = _Client.Files.Upload(path, $"{folderUri}/{System.IO.Path.GetFileName(path)}").Result

            Return True
        Catch ex As Exception
            Return False

        End Try

    End Function
End Class
End Namespace
