' Stages incoming files for processing and polls configured mailboxes, as methods of the Service1
' Windows service. INWORKDATA_v6 takes a source file and derives a thread-prefixed process name.
' It writes a text marker in TempPath holding the source path, moves same-named companion files
' beside it and copies the source into TempPath; if the marker cannot be written it requeues the
' file through IpaApi instead. ReadMailDATA_v6 runs until EndAllLoops is set, visiting each
' mailbox in EmailboxenListe whose next run time has passed and passing it to a reader chosen by
' its type. Both use shared instance state such as ThreadID, TempPath and IpaApi, and report
' through Logging.
#Region "Imports"

Imports System
Imports System.IO
Imports System.Net.Mail
Imports System.Xml.XPath
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Threading
Imports Newtonsoft.Json
Imports System.ServiceProcess

Imports GdPicture14
Imports pelvozo.logging

#End Region

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


#Region "Copy old versions"

    ''' <summary>
    ''' Copies one source file into TempPath under a new process name. Tries and Priority only
    ''' matter when the file is requeued, and ScanDateTime must parse with CDate at that point or
    ''' the outer Catch logs the failure. When the source file is missing nothing is staged and only
    ''' a log entry is written.
    ''' </summary>
    Public Sub INWORKDATA_v6(OriginalFilename As String, ProcessFilename As String, ScanDateTime As String, Tries As Integer, ProcessTime As Date, Priority As Integer)
        Try
            Dim c As String
            Logging(StringDecoder.DecodeString("", 58171), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
            Logging(StringDecoder.DecodeString("", 63128) + OriginalFilename, StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
            If System.IO.File.Exists(OriginalFilename) Then
                ' The process name is always prefixed with ThreadID. When CloudThreadID differs
                ' from the decoded comparison value, CloudThreadID and a decoded separator follow
                ' it, so files staged by different threads or cloud instances get distinct names
                ' in the shared TempPath.
                If CloudThreadID = StringDecoder.DecodeString("", 58030) Then
                    ProcessFilename = ThreadID & ProcessFilename
                Else
                    ProcessFilename = ThreadID & CloudThreadID & StringDecoder.DecodeString("", 57868) & ProcessFilename
                End If


                c = OriginalFilename


                ' The marker file is named from the lowercased process name without its extension
                ' plus a decoded suffix, and its only content is the full source path held in c.
                System.IO.File.WriteAllText(TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 61828), c)

                ' If the first write left no marker, a second write through My.Computer.FileSystem
                ' is tried before giving up.
                If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 61828)) = True Then
                    Logging(StringDecoder.DecodeString("", 58272) & TempPath & StringDecoder.DecodeString("", 59648) & Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 58225) & c & StringDecoder.DecodeString("", 57396), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                Else
                    My.Computer.FileSystem.WriteAllText(TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 61828), c, False)
                    If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 61828)) = False Then
                        Logging(StringDecoder.DecodeString("", 58841), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                        ' When the marker still does not exist, the file is handed back to the
                        ' queue instead of being staged without it.
                        Dim AddFileObject As New ipa_api.sellenex.ipadbconnect.objects.File_AltObject
                        AddFileObject.OriginalFile = OriginalFilename
                        AddFileObject.Processname = ProcessFilename
                        AddFileObject.ScanDateTime = CDate(ScanDateTime)
                        ' The retry count grows by one and the next attempt is set one minute
                        ' ahead, so a file that keeps failing is retried at most once a minute
                        ' with its original priority.
                        AddFileObject.Tries = Tries + 1
                        AddFileObject.NextTry = (Now.AddMinutes(1))
                        AddFileObject.Priority = Priority
                        IpaApi.AddProcessFile(AddFileObject)

                        ' Leaving here skips the companion moves and the final copy, so nothing of
                        ' this file lands in TempPath on this attempt.
                        Exit Sub
                    End If
                End If


                'Wenn EML existiert schon kopiert worden
                If System.IO.File.Exists((Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 58586) & System.IO.Path.GetFileNameWithoutExtension(OriginalFilename) & StringDecoder.DecodeString("", 60734)).ToLower) Then
                    ' Companion files are moved, not copied, and overwrite any file of the same
                    ' target name, so they leave the source directory once staged under the
                    ' process name.
                    My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 58586) & System.IO.Path.GetFileNameWithoutExtension(OriginalFilename) & StringDecoder.DecodeString("", 60734), TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 60734), True)
                    Logging(StringDecoder.DecodeString("", 60080) & TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 60734), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                Else
                    Logging(StringDecoder.DecodeString("", 57403), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                End If


                'Wenn MSG existiert schon kopiert worden
                Try
                    ' Dir resolves a name pattern in the source directory and returns the first
                    ' match. When nothing matches it returns an empty name, the existence check
                    ' below fails and only the else branch logs.
                    Dim fileMSG As String = Dir(Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 57852) & System.IO.Path.GetFileNameWithoutExtension(OriginalFilename) & StringDecoder.DecodeString("", 63141), FileAttribute.Normal).ToLower
                    If System.IO.File.Exists(Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 58586) & fileMSG) Then
                        My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 58586) & fileMSG, TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 63141), True)
                        Logging(StringDecoder.DecodeString("", 59272) & TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 63141), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                    Else
                        Logging(StringDecoder.DecodeString("", 61195), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                    End If
                Catch ex As Exception
                    ' A failure while locating or moving the MSG companion is logged here and does
                    ' not stop the HTM move or the main copy.
                    Logging(StringDecoder.DecodeString("", 61797) + ex.Message, StringDecoder.DecodeString("", 61616), MethodBase.GetCurrentMethod().Name)
                End Try


                'Wenn HTM existiert schon kopiert worden
                If System.IO.File.Exists((Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 58586) & System.IO.Path.GetFileNameWithoutExtension(OriginalFilename) & StringDecoder.DecodeString("", 62350)).ToLower) Then
                    My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(OriginalFilename) & StringDecoder.DecodeString("", 58586) & System.IO.Path.GetFileNameWithoutExtension(OriginalFilename) & StringDecoder.DecodeString("", 62350), TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 62350), True)
                    Logging(StringDecoder.DecodeString("", 62654) & TempPath & StringDecoder.DecodeString("", 59648) & System.IO.Path.GetFileNameWithoutExtension(ProcessFilename).ToLower & StringDecoder.DecodeString("", 62350), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                End If

                Logging(StringDecoder.DecodeString("", 57565) & OriginalFilename.ToLower & StringDecoder.DecodeString("", 61371) & TempPath & ProcessFilename, StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
                ' The main file is copied last, overwriting any earlier copy. The source stays in
                ' place, unlike the companions that are moved above.
                My.Computer.FileSystem.CopyFile(OriginalFilename.ToLower, TempPath & ProcessFilename, True)

                Logging((OriginalFilename.ToLower & StringDecoder.DecodeString("", 59640)), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
            Else
                Logging(StringDecoder.DecodeString("", 62561) & OriginalFilename & StringDecoder.DecodeString("", 61617), StringDecoder.DecodeString("", 62198), MethodBase.GetCurrentMethod().Name)
            End If

        Catch ex As Exception
            ' Any other exception, including a failed CDate or a failed copy, ends the call after
            ' this log entry, with no requeue.
            Logging(StringDecoder.DecodeString("", 62098) + ex.Message, StringDecoder.DecodeString("", 61616), MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

#End Region



    ''' <summary>
    ''' Polling loop for all mailboxes, meant to run on its own thread until EndAllLoops becomes
    ''' True.
    ''' </summary>
    Public Sub ReadMailDATA_v6()
        Dim ErrorCount As Integer = 0

        Try
            ' The loop starts only after a ten-second delay and a first refresh of the
            ' configuration and mailbox lists.
            Thread.Sleep(10000)
            AktualisiereConfiglisteUndEmailboxenliste()

            ' Counts finished passes so the lists are refreshed periodically. After 30 full
            ' passes, the 31st pass refreshes the lists instead of reading mail, then resets the
            ' counter.
            Dim AktualisiereNaechstesAusleseMax2 = 0
            While EndAllLoops = False

                Try
                    ' While another mail read is in progress the pass is skipped entirely,
                    ' including the sleep and the counter increment.
                    If ReadEmailInProgress = True Then Continue While

                    Thread.Sleep(waittimeMailRequest)
                    Logging(StringDecoder.DecodeString("", 60440) & waittimeMailRequest, StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)
                    ' The periodic refresh happens only when isCloud is 0. The pass then waits
                    ' five more seconds and starts over without touching any mailbox.
                    If isCloud = 0 AndAlso AktualisiereNaechstesAusleseMax2 = 30 Then
                        AktualisiereConfiglisteUndEmailboxenliste()
                        AktualisiereNaechstesAusleseMax2 = 0
                        Thread.Sleep(5000)

                        Continue While
                    End If
                    Logging(StringDecoder.DecodeString("", 62543) & EmailboxenListe.count, StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)

                    For Each E As ipa_api.sellenex.ipadbconnect.objects.Email_AltObject In EmailboxenListe
                        ' A mailbox is read only once its next run time has passed.
                        If E.nextprocess <= Now Then

                            ' The new schedule of now plus sleeptime seconds is stored before
                            ' reading. A failure to persist it is ignored, so the mailbox is still
                            ' read and its in-memory schedule is already advanced.
                            Try
                                E.lastprocess = Now
                                E.nextprocess = Now.AddSeconds(E.sleeptime)
                                IpaApi.SetEmailNextProcess_Alt(E)
                            Catch ex As Exception

                            End Try

                            Dim readEmailResult As New OperationalResult(Of String)
                            If E.emailtyp = StringDecoder.DecodeString("", 61137) Then
                                ' A file under AppPath named from a decoded prefix and the mailbox
                                ' user name switches this mailbox from the async reader to
                                ' ProcessMailbox.
                                If Not File.Exists(AppPath & StringDecoder.DecodeString("", 59521) & E.username) Then
                                    ' Reading .Result blocks this polling thread until the async
                                    ' read finishes, so mailboxes are processed one after another.
                                    readEmailResult = ProcessEmailAsync(E).Result

                                    Logging(StringDecoder.DecodeString("", 62077) & readEmailResult.Success, StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)
                                    If Not readEmailResult.Success Or readEmailResult.HasException Or readEmailResult.HasError Then
                                        Logging(StringDecoder.DecodeString("", 62077) & readEmailResult.ExceptionMessage, StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)
                                        For Each r In readEmailResult.ResultMessages
                                            Logging(StringDecoder.DecodeString("", 62077) & r, StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)
                                        Next
                                    End If
                                Else
                                    readEmailResult = ProcessMailbox(E)
                                End If

                                ' ErrorCount is shared by all mailboxes and counts failed results
                                ' in a row. Any success resets it to 0, and messages are logged
                                ' only for the first five consecutive failures, e.g. a sixth
                                ' failure in a row logs nothing.
                                If readEmailResult.HasError Or readEmailResult.HasException Then
                                    ErrorCount += 1
                                    If ErrorCount <= 5 Then
                                        For Each r In readEmailResult.ResultMessages
                                            Logging(r + StringDecoder.DecodeString("", 61907) & ErrorCount & StringDecoder.DecodeString("", 62987), StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)
                                        Next

                                    End If
                                Else
                                    ErrorCount = 0
                                End If

                            End If


                            ' The second mailbox type is tested on its own and uses
                            ' ProcessMailbox2, with the same shared error counting.
                            If E.emailtyp = StringDecoder.DecodeString("", 57639) Then

                                Dim mailbox2Result As OperationalResult(Of String) = ProcessMailbox2(E)

                                If mailbox2Result.HasError Or mailbox2Result.HasException Then
                                    ErrorCount += 1
                                    If ErrorCount <= 5 Then
                                        For Each r In mailbox2Result.ResultMessages
                                            Logging(r + StringDecoder.DecodeString("", 61907) & ErrorCount & StringDecoder.DecodeString("", 62987), StringDecoder.DecodeString("", 57387), MethodBase.GetCurrentMethod().Name)
                                        Next

                                    End If
                                Else
                                    ErrorCount = 0
                                End If

                            End If

                        End If
                    Next

                Catch ex As Exception
                End Try

                ' The counter grows only for passes that reach the end of the loop body, including
                ' passes whose body threw an exception that was swallowed above.
                AktualisiereNaechstesAusleseMax2 += 1
            End While

        Catch ex As Exception
            ' Reached only by exceptions outside the inner Try, such as a failing first list
            ' refresh, and ends polling for good.
            Logging(StringDecoder.DecodeString("", 59053) + ex.Message, StringDecoder.DecodeString("", 60809), MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub


End Class
