' Two polling loops run on background threads to move files from watched source folders into
' destination folders. The shared ListOfFolderToWatch entries read as "x|source|destination" and
' drive both loops. ProcessListFolders handles local folders: it gates each pass on service status
' and queue depth, then copies stable files oldest first and deletes the originals.
' ProcessWebdavFolders hands source paths with a particular prefix to WebdavFileHandler. The
' running flags keep the two loops from working a pass at the same time, and both stand down while
' UpdateListFolderWatcherRunning is set; IsFileLocked backs the local loop's stability check.
Imports System.ServiceProcess
Imports System.Threading
Imports System.IO
Imports System.Reflection
Imports pelvozo.logging

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "File manipulation"

    ''' <summary>
    ''' Loops until EndAllLoops is set, making one pass every 7 seconds. A pass is skipped while the
    ''' folder list is being updated or the WebDAV loop is mid-pass.
    ''' </summary>
    Private Sub ProcessListFolders()
        ' Makes sure only the first pass-level failure in the thread's lifetime is logged, so a
        ' recurring fault does not flood the log every 7 seconds.
        Dim firstError As Boolean = True
        While Not EndAllLoops
            Thread.Sleep(7000)
            If Not UpdateListFolderWatcherRunning Then
                If Not ListFolderWatcherWebdavRunning Then
                    Try
                        ' Each busy flag marks one processing channel as unavailable. Flags 2 to 4
                        ' start from service status and all four can later be raised by queue
                        ' depth. They are never cleared during a pass, so once set they hold for
                        ' every remaining file and folder in it.
                        Dim busy1 As Boolean = False
                        Dim busy2 As Boolean = False
                        Dim busy3 As Boolean = False
                        Dim busy4 As Boolean = False
                        Try
                            Dim controller1 As New ServiceController(StringDecoder.DecodeString("", 62053))
                            If Not controller1.Status.Equals(ServiceControllerStatus.Running) Then
                                busy2 = True
                            End If
                            Dim controller2 As New ServiceController(StringDecoder.DecodeString("", 62834))
                            If Not controller2.Status.Equals(ServiceControllerStatus.Running) Then
                                busy3 = True
                            End If
                            Dim controller3 As New ServiceController(StringDecoder.DecodeString("", 61417))
                            If Not controller3.Status.Equals(ServiceControllerStatus.Running) Then
                                busy4 = True
                            End If
                        Catch ex As Exception
                            busy2 = True
                            busy3 = True
                            busy4 = True
                        End Try
                        ' Raised before the folder loop so ProcessWebdavFolders skips its passes
                        ' while this one is working.
                        ListFolderWatcherRunning = True
                        ' Sorts the shared list in place, so folders are visited in ordinal string
                        ' order of the whole entry, first field included.
                        ListOfFolderToWatch.Sort()
                        For Each entry As String In ListOfFolderToWatch
                            Dim parts As String() = entry.Split("|"c)
                            Dim sourcePath As String = ""
                            Dim destPath As String = ""
                            ' Only entries splitting into exactly three fields are used; the first
                            ' field is ignored here. Both folders must exist or the entry is
                            ' skipped silently.
                            If parts.Count() = 3 Then
                                sourcePath = parts(1)
                                destPath = parts(2)
                                If Directory.Exists(destPath) AndAlso Directory.Exists(sourcePath) Then
                                    If Not destPath.EndsWith(StringDecoder.DecodeString("", 62214)) Then
                                        destPath &= StringDecoder.DecodeString("", 62214)
                                    End If
                                    ' Takes only the top level of the source folder; subfolders
                                    ' are not searched.
                                    Dim files As String() = Directory.GetFiles(sourcePath)
                                    Dim fileList As New List(Of _fileobject)
                                    For Each filePath As String In files
                                        Dim fileObj As _fileobject
                                        Dim info As FileInfo
                                        Try
                                            ' A file with the checked extension is left alone once
                                            ' PDFAlreadyFinished reports it done, unless
                                            ' IgnorePDFfinishedFlag overrides that. If the check
                                            ' throws, the error is logged and the file is still
                                            ' queued.
                                            If Path.GetExtension(filePath.ToLower()) = StringDecoder.DecodeString("", 57903) AndAlso PDFAlreadyFinished(filePath) = True AndAlso Not IgnorePDFfinishedFlag Then
                                                Continue For
                                            End If
                                        Catch ex As Exception
                                            Logging(StringDecoder.DecodeString("", 61851) & ex.Message.ToString(), StringDecoder.DecodeString("", 61297), MethodBase.GetCurrentMethod().Name)
                                        End Try
                                        fileObj = New _fileobject()
                                        fileObj._filename = filePath
                                        info = New FileInfo(filePath)
                                        fileObj._createdate = info.CreationTime
                                        fileList.Add(fileObj)
                                    Next
                                    ' Oldest creation time first, so files are handed on in
                                    ' roughly the order they arrived.
                                    fileList = fileList.OrderBy(Function(x) x._createdate).ToList()
                                    Try
                                        For Each fileItem As _fileobject In fileList
                                            ' The per-extension cap applies only when the limit
                                            ' file exists in AppPath. If its text does not parse
                                            ' as an integer, the cap stays at 10.
                                            If File.Exists(AppPath & StringDecoder.DecodeString("", 61222)) Then
                                                Dim maxFiles As Integer = 10
                                                Dim maxFilesText As String = File.ReadAllText(AppPath & StringDecoder.DecodeString("", 61222))
                                                Try
                                                    maxFiles = CInt(maxFilesText.Trim())
                                                Catch ex As Exception
                                                End Try
                                                IpaApi.GetAllDocsWithIpaServerProcess()
                                                ' Counts files in the destination sharing the
                                                ' candidate's extension, case-insensitively. With a
                                                ' limit of 10 and ten matching files already there,
                                                ' the file waits for a later pass while files of
                                                ' other extensions can still move.
                                                If Directory.GetFiles(destPath).Count(Function(x) Path.GetExtension(x).ToLower() = Path.GetExtension(fileItem._filename).ToLower()) >= maxFiles Then
                                                    Continue For
                                                End If
                                            End If
                                            Dim currentFile As String = fileItem._filename
                                            Dim count1 As Integer = 0
                                            Dim count2 As Integer = 0
                                            Dim count3 As Integer = 0
                                            Dim count4 As Integer = 0
                                            ' Tallies the queue folder under AppPath by file-name
                                            ' prefix. Select Case True stops at the first prefix
                                            ' that matches, so each file counts toward at most one
                                            ' channel.
                                            For Each queueFile As String In Directory.GetFiles(AppPath & StringDecoder.DecodeString("", 63570))
                                                Dim queueName As String = Path.GetFileName(queueFile)
                                                Select Case True
                                                    Case queueName.StartsWith(StringDecoder.DecodeString("", 57935))
                                                        count1 += 1
                                                    Case queueName.StartsWith(StringDecoder.DecodeString("", 63576))
                                                        count2 += 1
                                                    Case queueName.StartsWith(StringDecoder.DecodeString("", 59325))
                                                        count3 += 1
                                                    Case queueName.StartsWith(StringDecoder.DecodeString("", 59092))
                                                        count4 += 1
                                                End Select
                                            Next
                                            ' More than five queued files marks a channel busy:
                                            ' five still allow more work, six do not.
                                            If count1 > 5 Then
                                                busy1 = True
                                            End If
                                            If count2 > 5 Then
                                                busy2 = True
                                            End If
                                            If count3 > 5 Then
                                                busy3 = True
                                            End If
                                            If count4 > 5 Then
                                                busy4 = True
                                            End If
                                            ' Once all four channels are busy, the rest of the
                                            ' pass is abandoned, including the remaining files and
                                            ' folders, until the next cycle.
                                            If busy1 AndAlso busy2 AndAlso busy3 AndAlso busy4 Then
                                                Continue While
                                            End If
                                            Try
                                                ' A file another process holds open is skipped and
                                                ' retried on a later pass.
                                                If IsFileLocked(currentFile) Then
                                                    Continue For
                                                End If
                                                Dim fileInfo As New FileInfo(currentFile)
                                                Dim fileSize As Long = fileInfo.Length
                                                ' Hashes the file before and after waiting
                                                ' WaitForFilesInUseTime. A changed hash means it is
                                                ' still being written. An empty file is treated the
                                                ' same way, logged and left for a later pass.
                                                Dim hashBefore As String = pelvozo.FilesystemFunctions.MD5FileHash(currentFile)
                                                Thread.Sleep(WaitForFilesInUseTime)
                                                Dim hashAfter As String = pelvozo.FilesystemFunctions.MD5FileHash(currentFile)
                                                If hashBefore <> hashAfter Or fileSize = 0 Then
                                                    Logging(StringDecoder.DecodeString("", 62454) & currentFile, StringDecoder.DecodeString("", 61218), MethodBase.GetCurrentMethod().Name)
                                                    Continue For
                                                End If
                                                ' Nothing is done if a file of the same name is
                                                ' already in the destination, so the source stays in
                                                ' place until that name is freed.
                                                If Not File.Exists(destPath & Path.GetFileName(currentFile)) Then
                                                    ' Companion files sharing the base name under two
                                                    ' other extensions are moved ahead of the main file.
                                                    ' They therefore reach the destination no later than
                                                    ' it does, and they go even if the copy below then
                                                    ' fails.
                                                    If File.Exists(Path.ChangeExtension(currentFile, StringDecoder.DecodeString("", 59129))) Then
                                                        File.Move(Path.ChangeExtension(currentFile, StringDecoder.DecodeString("", 59129)), destPath & Path.GetFileName(Path.ChangeExtension(currentFile, StringDecoder.DecodeString("", 59129))))
                                                    End If
                                                    If File.Exists(Path.ChangeExtension(currentFile, StringDecoder.DecodeString("", 60271))) Then
                                                        File.Move(Path.ChangeExtension(currentFile, StringDecoder.DecodeString("", 60271)), destPath & Path.GetFileName(Path.ChangeExtension(currentFile, StringDecoder.DecodeString("", 60271))))
                                                    End If
                                                    ' Copy, then delete only after the copy is confirmed
                                                    ' present, so a failed copy leaves the original
                                                    ' where it is. Any exception here is swallowed and
                                                    ' the file is simply retried next pass.
                                                    File.Copy(currentFile, destPath & Path.GetFileName(currentFile))
                                                    If File.Exists(destPath & Path.GetFileName(currentFile)) Then
                                                        File.Delete(currentFile)
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        Next
                                    Catch ex As Exception
                                    End Try
                                    fileList = Nothing
                                End If
                            End If
                        Next
                        ' Cleared on both the normal and the failing path, so the WebDAV loop can
                        ' resume.
                        ListFolderWatcherRunning = False
                    Catch ex As Exception
                        If firstError Then
                            Logging(StringDecoder.DecodeString("", 62270) & ex.Message, StringDecoder.DecodeString("", 61218), MethodBase.GetCurrentMethod().Name)
                        End If
                        ListFolderWatcherRunning = False
                        firstError = False
                    End Try
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Loops until EndAllLoops is set, making one pass every 40 seconds. A pass is skipped while
    ''' the folder list is being updated or the local loop is mid-pass; it shares the same folder
    ''' list.
    ''' </summary>
    Private Sub ProcessWebdavFolders()
        Dim firstError As Boolean = True
        While Not EndAllLoops
            Thread.Sleep(40000)
            If Not UpdateListFolderWatcherRunning Then
                If Not ListFolderWatcherRunning Then
                    Try
                        Try
                            Dim controller1 As New ServiceController(StringDecoder.DecodeString("", 58966))
                            controller1.Status.Equals(ServiceControllerStatus.Running)
                            Dim controller2 As New ServiceController(StringDecoder.DecodeString("", 62594))
                            controller2.Status.Equals(ServiceControllerStatus.Running)
                            Dim controller3 As New ServiceController(StringDecoder.DecodeString("", 58986))
                            controller3.Status.Equals(ServiceControllerStatus.Running)
                        Catch ex As Exception
                        End Try
                        ' Raised for the length of the pass so ProcessListFolders skips its passes
                        ' meanwhile.
                        ListFolderWatcherWebdavRunning = True
                        ListOfFolderToWatch.Sort()
                        For Each entry As String In ListOfFolderToWatch
                            Dim parts As String() = entry.Split("|"c)
                            Dim sourcePath As String = ""
                            Dim destPath As String = ""
                            ' Uses the same three-field entry layout as the local loop. Only the
                            ' destination is checked with Directory.Exists here; the source is not
                            ' a local path and is not probed.
                            If parts.Count() = 3 Then
                                sourcePath = parts(1)
                                destPath = parts(2)
                                If Directory.Exists(destPath) Then
                                    If Not destPath.EndsWith(StringDecoder.DecodeString("", 59441)) Then
                                        destPath &= StringDecoder.DecodeString("", 59441)
                                    End If
                                    ' Only sources whose lower-cased text starts with the
                                    ' recognised prefix are handled; others belong to the local
                                    ' loop.
                                    If sourcePath.ToLower().StartsWith(StringDecoder.DecodeString("", 57660)) Then
                                        Try
                                            ' The source must split into exactly five pieces on
                                            ' the separator, which are passed positionally to the
                                            ' handler. Any other count skips the entry without
                                            ' logging.
                                            Dim webdavParts As String() = sourcePath.Split(New String() {StringDecoder.DecodeString("", 61324)}, StringSplitOptions.None)
                                            If webdavParts.Length <> 5 Then
                                                Continue For
                                            End If
                                            Dim webdavValue1 As String = webdavParts(0)
                                            Dim webdavValue2 As String = webdavParts(1)
                                            Dim webdavValue3 As String = webdavParts(2)
                                            Dim webdavValue4 As String = webdavParts(3)
                                            Dim webdavValue5 As String = webdavParts(4)
                                            Dim handler As New WebdavFileHandler()
                                            ' Copying and deleting happen inside the handler. Each
                                            ' message it returns is logged; a failure for one
                                            ' entry is logged and does not stop the others.
                                            Dim result As OperationalResult(Of String) = handler.CopyAndDeleteWebDavFiles(webdavValue1, webdavValue2, webdavValue3, webdavValue4, webdavValue5)
                                            For Each message As String In result.ResultMessages
                                                Logging(StringDecoder.DecodeString("", 60516) & message, StringDecoder.DecodeString("", 62965), MethodBase.GetCurrentMethod().Name)
                                            Next
                                        Catch ex As Exception
                                            Logging(StringDecoder.DecodeString("", 58326) & ex.Message, StringDecoder.DecodeString("", 61987), MethodBase.GetCurrentMethod().Name)
                                        End Try
                                    End If
                                End If
                            End If
                        Next
                        ListFolderWatcherWebdavRunning = False
                    Catch ex As Exception
                        ' As in the local loop, only the first pass-level failure of this thread
                        ' is logged.
                        If firstError Then
                            Logging(StringDecoder.DecodeString("", 60311) & ex.Message, StringDecoder.DecodeString("", 62965), MethodBase.GetCurrentMethod().Name)
                        End If
                        firstError = False
                        ListFolderWatcherWebdavRunning = False
                    End Try
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Treats a file as locked when it cannot be opened for exclusive read/write. Any failure
    ''' counts, so a missing file or denied access also returns True.
    ''' </summary>
    Private Function IsFileLocked(ByVal filePath As String) As Boolean
        Dim stream As FileStream = Nothing
        Try
            stream = New FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If stream IsNot Nothing Then
                stream.Close()
                stream.Dispose()
            End If
        End Try
    End Function

#End Region

End Class
