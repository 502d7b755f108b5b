' Runs a Windows service that starts background workers, cleans up when it stops, checks internet
' reachability, logs the process-file queue and extracts attachments from mail files.
' StartWatching queues each worker on the thread pool. The only loop shown here,
' MonitorProcessFiles, polls the shared EndAllLoops flag, which OnStop sets. For attachments,
' SaveAttachmentsUniqueFromFile picks a route by file extension. A .msg file is either converted
' to .eml first, which deletes the .msg, or read directly through MsgConverter. Both routes end in
' SaveMailAttachments, which writes each part under a sanitized name made unique by
' GetUniqueFilePath.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports Limilabs.Mail
Imports Limilabs.Mail.MIME
Imports Limilabs.Mail.MSG
Imports ipa_api.sellenex.ipadbconnect
Imports pelvozo

Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' Registers AppName as a source under LogName if it is missing, then writes the entry. Any
    ''' exception, including one from creating the source, is swallowed and reported only as False,
    ''' so callers must check the return value.
    ''' </summary>
    Public Function WriteToEventLog(Entry As String, Optional AppName As String = "IPA-Suite", Optional EventType As EventLogEntryType = EventLogEntryType.Information, Optional LogName As String = "Application") _
      As Boolean
        Dim objEventLog As New EventLog

        Try
            If Not EventLog.SourceExists(AppName) Then
                EventLog.CreateEventSource(AppName, LogName)
            End If

            objEventLog.Source = AppName
            objEventLog.WriteEntry(Entry, EventType)
            Return True
        Catch Ex As Exception
            Return False
        End Try
    End Function

    Public Function StartWatching()
        Dim result As String = ""

        ' Returns an empty string on success and "NOK" if queuing throws. The first group of
        ' workers is queued only on a non-slave server with an empty ThreadID; the workers after
        ' that group are queued in every case.
        Try
            'Starten der User Threads
            If IsSlaveServer = False AndAlso ThreadID = "" Then
                'Starten der automatischen Übertragung 
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf WatchForPictures))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ReadMailDATA_v6))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ProcessListFolders))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ProcessWebdavFolders))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf TimerDeleteLogfileDaily))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf DailyConfigBackupThread))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf WatchFolders))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf MonitorProcessFiles))
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf RunBackgroundWorkAsync))

            End If

            'gemeinsam genutzte Threads
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf CheckInternetConnection))
            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ReadINWORKDATA_v6))
            ' Blocks StartWatching for two seconds after the two shared workers are queued, so
            ' WatchTemp is queued later than they are.
            Thread.Sleep(2000)

            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf WatchTemp))


        Catch ex As Exception
            Logging("Fehler in StartUserThreads: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return "NOK"
        End Try

        Return result
    End Function

    Protected Overrides Sub OnStop()
        Try
            ' Temp-file deletion has its own empty Catch, so a locked or missing file cannot stop
            ' the shutdown steps that follow.
            Try
                'Löschen der Temp-Dateien
                For Each item As String In GlobalSettings.AllTempDocsToDeleteAfterProgramEnd
                    If File.Exists(item) Then
                        File.Delete(item)
                    End If
                Next

            Catch
            End Try

            ' Loops that poll this flag see it only between iterations, so they may keep running
            ' for a while after it is set.
            EndAllLoops = True

            ' The alert is sent only when no EndAllLoops.txt marker exists in AppPath.
            If Not File.Exists(AppPath & "\EndAllLoops.txt") Then
                SendAlertOverFlow("EndAllLoops", String.Empty)
            End If
            ' Deletes the whole temp folder recursively, including anything still being written
            ' there.
            If System.IO.Directory.Exists("C:\IPA-Temp") Then Directory.Delete("C:\IPA-Temp", True)
            clsWorkerThread.files.Clear()
            ' Keeps OnStop from returning for three seconds after EndAllLoops is set.
            Thread.Sleep(3000)
        Catch ex As Exception
            Logging("Fehler in OnStop: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' On any failure above, the alert is sent whether or not the marker file exists.
            SendAlertOverFlow("EndAllLoops", String.Empty)
        End Try

    End Sub


    ''' <summary>
    ''' Runs a single check, not a loop: one HTTP request to a public site. Any failure, whether
    ''' creating the request or getting the response, leaves InternetConnectionAvailable False, and
    ''' the result is always logged.
    ''' </summary>
    Private Sub CheckInternetConnection()
        Try
            Dim myRequest As System.Net.WebRequest =
            System.Net.WebRequest.Create(New Uri("http://www.google.com"))
            Try
                Dim myResponse As System.Net.WebResponse =
            myRequest.GetResponse
                ' Closing the response releases the connection, since the response body itself is
                ' never read.
                myResponse.Close()
                myResponse = Nothing
                InternetConnectionAvailable = True
            Catch ex As Exception
                myRequest = Nothing
                InternetConnectionAvailable = False
            End Try
        Catch ex As Exception
            InternetConnectionAvailable = False
        End Try

        Logging("Internetverbdinung: " & InternetConnectionAvailable, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)

    End Sub

    Private Sub MonitorProcessFiles()
        ' Waits three seconds before the first query of the process-file queue.
        Threading.Thread.Sleep(3000)

        Dim Count = 0
        Dim _oldoutput = ""

        Do Until EndAllLoops = True
            Try
                Dim processFiles As List(Of ipa_api.sellenex.ipadbconnect.objects.File_AltObject) = IpaApi.GetProcessFiles

                Dim output = processFiles.Count

                ' Builds a text signature of the queue from each entry's ID, original file, next
                ' try and reserving server, so two polls can be compared as strings.
                Dim altoutput = ""

                ' An empty queue leaves _oldoutput unchanged, so a later non-empty result is
                ' compared with the last non-empty one.
                If output > 0 Then
                    For Each FileObj In processFiles
                        altoutput = altoutput & "-----ID: " & FileObj.ID.ToString & ";OriginalFile: " & FileObj.OriginalFile.ToString & ";NexTry: " & FileObj.NextTry.ToString & ";ResIDByServer: " & FileObj.ReservedByServer.ToString
                    Next
                    ' An identical signature means no entry changed since the previous poll, and
                    ' the entry count is logged.
                    If _oldoutput = altoutput Then
                        Logging("Keine Veränderung der Ergebnisse in der Qeue. Es werden weiterhin " & output, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Else
                        _oldoutput = altoutput
                    End If
                End If


                Count = Count + 1

                ' Count is 1 after the first pass and 2 after the second, so the first two polls
                ' run back to back. After that the loop sleeps one hour (3600000 ms), and
                ' EndAllLoops is seen up to an hour late.
                If Count > 1 Then
                    Thread.Sleep(3600000)
                End If
            Catch ex As Exception

            End Try

        Loop

    End Sub


#Region "User functions"

    Public Sub WatchForPictures()
        Try
            'this thread is for watch the folder of item in which the inbox-script is saving inboxed documents 
            'für Originaldokumente
            Dim FileSystemWatcher_original As New FileSystemWatcher With {.NotifyFilter = NotifyFilters.FileName, .InternalBufferSize = 65536, .Path = RootFolderToWatch, .IncludeSubdirectories = True}

            ' Both new and renamed files go to OnCreated_v6, so a file moved in by renaming is
            ' handled like a new one.
            AddHandler FileSystemWatcher_original.Created, AddressOf OnCreated_v6
            AddHandler FileSystemWatcher_original.Renamed, AddressOf OnCreated_v6

            FileSystemWatcher_original.EnableRaisingEvents = True
            Logging("Watching for new pictures established on Folder:" & FolderToWatch & "; single thread is running", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging("Watching for new pictures:" & ex.Message.ToString, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Throws FileNotFoundException for a blank or missing path and NotSupportedException for any
    ''' extension other than .eml or .msg.
    ''' </summary>
    Public Function SaveAttachmentsUniqueFromFile(mailPath As String,
                                              outputDir As String,
                                              Optional includeInline As Boolean = False,
                                              Optional convertBeforeExtract As Boolean = True) As List(Of String)

        If String.IsNullOrWhiteSpace(mailPath) OrElse Not File.Exists(mailPath) Then
            Throw New FileNotFoundException("E-Mail Datei nicht gefunden.", mailPath)
        End If

        ' The extension is lower-cased, so ".EML" and ".Msg" are accepted too.
        Dim ext = Path.GetExtension(mailPath).ToLowerInvariant()
        Select Case ext
            Case ".eml"
                Return SaveAttachmentsUniqueFromEml_Limilabs(mailPath, outputDir, includeInline)
            Case ".msg"
                If convertBeforeExtract Then
                    ' This route deletes the source .msg and reads the .eml written next to it.
                    Dim convertedEml = ConvertMsgToEml(mailPath)
                    Return SaveAttachmentsUniqueFromEml_Limilabs(convertedEml, outputDir, includeInline)
                Else
                    Return SaveAttachmentsUniqueFromMsg_Limilabs(mailPath, outputDir, includeInline)
                End If
            Case Else
                Throw New NotSupportedException("Dateiendung nicht unterstützt. Bitte .eml oder .msg verwenden.")
        End Select
    End Function

    Public Function SaveAttachmentsUniqueFromEml_Limilabs(emlPath As String,
                                                      outputDir As String,
                                                      Optional includeInline As Boolean = False) As List(Of String)

        If Not File.Exists(emlPath) Then Throw New FileNotFoundException("EML Datei nicht gefunden.", emlPath)

        ' The whole file is read into memory and parsed as MIME before any attachment is saved.
        Dim builder As New MailBuilder()
        Dim bytes = File.ReadAllBytes(emlPath)
        Dim msg As IMail = builder.CreateFromEml(bytes)

        Return SaveMailAttachments(msg, outputDir, includeInline)
    End Function

    Function SaveAttachmentsUniqueFromMsg_Limilabs(msgPath As String,
                                               outputDir As String,
                                               Optional includeInline As Boolean = False) As List(Of String)

        If Not File.Exists(msgPath) Then Throw New FileNotFoundException("MSG Datei nicht gefunden.", msgPath)

        ' The Using block disposes the converter only after SaveMailAttachments returns, because
        ' the message is built from it inside the block.
        Using mtom As New MsgConverter(msgPath)
            'Wenn es wirklich ein Outlook-Dokument ist, also kein enthaltener TIFF.
            If Not mtom.IsMessage Then
                Throw New NotSupportedException($"Nicht unterstützter Typ (Limilabs.Mail.MSG.MsgType): {mtom.Type}. Das Objekt ist kein Outlook-Dokument.")
            End If

            Dim msg As IMail = mtom.CreateMessage()
            Return SaveMailAttachments(msg, outputDir, includeInline)

        End Using

    End Function

    ''' <summary>
    ''' Returns the full paths of the files written, in save order. NonVisuals come first, then
    ''' Visuals if includeInline is True.
    ''' </summary>
    Private Function SaveMailAttachments(msg As IMail, outputDir As String, includeInline As Boolean) As List(Of String)

        ' Succeeds when the folder already exists, so repeated calls may share one output folder.
        Directory.CreateDirectory(outputDir)

        Dim saved As New List(Of String)

        'Enthält die zu speichernden Einträge
        Dim items As New List(Of MimeData)
        items.AddRange(msg.NonVisuals) 'NonVisuals sind verborgene Mime-Inhalte wie Anhänge
        If includeInline Then items.AddRange(msg.Visuals)    'Inline

        Dim cnt As Integer = 0
        For Each part As MimeData In items
            ' cnt counts every part, named or not, so a fallback name reflects the part's
            ' position. For example, an unnamed third part becomes Anhang_03 plus the extension
            ' for its content type.
            cnt += 1
            Dim fileName = part.SafeFileName
            If String.IsNullOrWhiteSpace(fileName) Then
                ' A missing content type is passed on as Nothing rather than calling ToString on
                ' it.
                Dim ct = If(part.ContentType Is Nothing, Nothing, part.ContentType.ToString())
                fileName = $"Anhang_{cnt:D2}{GetExtensionForContentType(ct)}"
            End If

            Dim sanitized As String = GetSafeFileName(fileName)
            ' Existing files are never overwritten: a clashing name gets a numbered suffix.
            Dim target = GetUniqueFilePath(outputDir, sanitized)
            part.Save(target)
            saved.Add(target)
        Next

        Return saved
    End Function

    ''' <summary>
    ''' Only a Note-type .msg is accepted. With no emlPath given, the .eml is written beside the
    ''' .msg with the same base name.
    ''' </summary>
    Private Function ConvertMsgToEml(msgPath As String,
                                          Optional emlPath As String = Nothing,
                                          Optional overwrite As Boolean = True) As String

        If String.IsNullOrWhiteSpace(msgPath) OrElse Not File.Exists(msgPath) Then
            Throw New FileNotFoundException("MSG Datei nicht gefunden.", msgPath)
        End If

        Using mtom As New MsgConverter(msgPath)
            'Wenn es wirklich eine Outlook-Nachricht ist, also kein enthaltener TIFF.
            If mtom.Type <> MsgType.Note Then
                Throw New NotSupportedException($"Nicht unterstützter Typ (Limilabs.Mail.MSG.MsgType): {mtom.Type}. Das Objekt ist kein Outlook-Dokument.")
            End If

            Dim msg As IMail = mtom.CreateMessage()

            If String.IsNullOrWhiteSpace(emlPath) Then
                emlPath = Path.ChangeExtension(msgPath, ".eml")
            End If

            ' Unique falls bestehend und overwrite=False
            If File.Exists(emlPath) AndAlso Not overwrite Then
                Dim dir = Path.GetDirectoryName(emlPath)
                Dim name = Path.GetFileName(emlPath)
                emlPath = GetUniqueFilePath(dir, name)
            End If

            ' The .msg is deleted only after the Using block has disposed the converter. If saving
            ' throws, the .msg is kept.
            msg.Save(emlPath)
        End Using

        ' MSG löschen
        File.Delete(msgPath)
        Return emlPath

    End Function

    ''' <summary>
    ''' Tries the plain name first, then suffixes starting at 2. For example, if report.pdf and
    ''' report (2).pdf exist, it returns report (3).pdf. The file is not created here.
    ''' </summary>
    Private Function GetUniqueFilePath(baseDir As String, fileName As String) As String
        Dim name = Path.GetFileNameWithoutExtension(fileName)
        Dim ext = Path.GetExtension(fileName)
        Dim candidate = Path.Combine(baseDir, fileName)
        Dim i As Integer = 2
        While File.Exists(candidate)
            candidate = Path.Combine(baseDir, $"{name} ({i}){ext}")
            i += 1
        End While
        Return candidate
    End Function

#End Region


End Class
