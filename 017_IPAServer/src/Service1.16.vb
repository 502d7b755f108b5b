' Provides the Windows service's shared logging, GdPicture licensing and two background loops that
' run while EndAllLoops stays False. Logging is the hub: the other methods report failures through
' it. It filters by the configured loglevel, drops a message repeated five times in a row, writes
' to Logfile and a per-thread file, and throttles alert e-mails sent through SendAlertOverFlow.
' TimerDeleteLogfileDaily removes Logfile at midnight, and the next appended write starts a new
' file. DailyConfigBackupThread packs configurations into AppPath\Support once a day, and state
' shared across calls lives in fields such as LogLastMSG, LogSameMessage and lastmsg.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports pelvozo
Imports GdPicture14
Imports System.IO
Imports system.xml
Imports zalratec
Imports System.Security.Cryptography.X509Certificates
Imports ipa_api.sellenex.ipadbconnect
Imports System.Management
Imports System.Security.Principal
Imports System.Threading
Imports System.Security.AccessControl
Imports System.Reflection
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Net.Http



Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' The global loglevel decides what the per-call level does. With "debug", every message is
    ''' written and no mail is sent. With "error", only info and error are written. With "info",
    ''' info, error and debug are written. Any other loglevel writes nothing. Mail can go out only
    ''' for level "error" under loglevel "error" or "info". Every exception is swallowed, so a
    ''' failed write never reaches the caller.
    ''' </summary>
    Sub Logging(msg As String, Optional level As String = "", Optional processname As String = "")
        Try
            Dim timestamp As Date = Now
            Dim sendEmail As Boolean = False
            ' The repeat counter only tracks consecutive identical text. Any different message
            ' resets it to 1.
            If msg = LogLastMSG Then
                LogSameMessage += 1
                sendEmail = False
            Else
                LogLastMSG = msg
                LogSameMessage = 1
                ' This is the mail throttle, and it only opens for a new message after more than
                ' 30 seconds. For example, a mail at 10:00:00 blocks a different message at
                ' 10:00:20, because lastmsg stays 10:00:00. Another message at 10:00:31 can mail
                ' again.
                If DateDiff(DateInterval.Second, lastmsg, timestamp) > 30 Then
                    sendEmail = True
                    lastmsg = timestamp
                Else
                    sendEmail = False
                End If

            End If
            ' Outside debug, successful "PDF converted to" messages are dropped. This happens
            ' after the counter update, so they still count as the last message for repeat
            ' tracking.
            If Not loglevel = "debug" Then
                If (msg.Contains("Success") Or msg.Contains("Erfolgreich")) And msg.Contains("PDF converted to") Then
                    Exit Sub
                End If
            End If

            ' Counts 1 to 4 are written normally. For example, the fifth identical call only
            ' writes the notice below, and from the sixth on nothing is written until a different
            ' message resets the counter.
            If LogSameMessage < 5 Then
                If loglevel = "debug" Then
                    My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                    ' When CloudThreadID is set, each written line is also appended to a
                    ' per-thread file under AppPath\logs, so that thread's output can be read on
                    ' its own.
                    If CloudThreadID <> "NaN" Then
                        My.Computer.FileSystem.WriteAllText(AppPath & "\logs\log" & CloudThreadID & ".txt", My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                    End If
                End If
                ' Under loglevel "error", level "debug" and unknown levels fall through to empty
                ' cases and are discarded.
                If loglevel = "error" Then
                    Dim target As String
                    target = level
                    Select Case target
                        Case "info"
                            My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            If CloudThreadID <> "NaN" Then
                                My.Computer.FileSystem.WriteAllText(AppPath & "\logs\log" & CloudThreadID & ".txt", My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            End If
                        Case "error"
                            My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            If CloudThreadID <> "NaN" Then
                                My.Computer.FileSystem.WriteAllText(AppPath & "\logs\log" & CloudThreadID & ".txt", My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            End If
                            If sendEmail = True Then
                                ' Messages containing this German "could not be resolved from this
                                ' network alias" text are still logged but never mailed.
                                If Not msg.ToLower.Contains("konnte nicht von diesem netzwerkalias aufgelöst werden") Then
                                    ' An empty recipient is passed on when notificationErrorTo is
                                    ' blank. SendAlertOverFlow then decides the target.
                                    If notificationErrorTo <> "" Then
                                        SendAlertOverFlow(My.Application.Info.ProductName & " " & Now & " " & msg & vbCrLf, notificationErrorTo)
                                    Else
                                        SendAlertOverFlow(My.Application.Info.ProductName & " " & Now & " " & msg & vbCrLf, "")
                                    End If
                                End If
                            End If
                        Case "debug"

                        Case Else

                    End Select
                ElseIf loglevel = "info" Then
                    ' Same handling as the "error" branch, except that level "debug" is also
                    ' written here.
                    Dim target As String
                    target = level
                    Select Case target
                        Case "info"
                            My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            If CloudThreadID <> "NaN" Then
                                My.Computer.FileSystem.WriteAllText(AppPath & "\logs\log" & CloudThreadID & ".txt", My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            End If
                        Case "error"
                            My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            If CloudThreadID <> "NaN" Then
                                My.Computer.FileSystem.WriteAllText(AppPath & "\logs\log" & CloudThreadID & ".txt", My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            End If
                            If sendEmail = True Then
                                If Not msg.ToLower.Contains("konnte nicht von diesem netzwerkalias aufgelöst werden") Then
                                    If notificationErrorTo <> "" Then
                                        SendAlertOverFlow(My.Application.Info.ProductName & " " & Now & " " & msg & vbCrLf, notificationErrorTo)
                                    Else
                                        SendAlertOverFlow(My.Application.Info.ProductName & " " & Now & " " & msg & vbCrLf, "")
                                    End If
                                End If
                            End If
                        Case "debug"
                            My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            If CloudThreadID <> "NaN" Then
                                My.Computer.FileSystem.WriteAllText(AppPath & "\logs\log" & CloudThreadID & ".txt", My.Application.Info.ProductName & " " & Now & " " & processname & " " & msg & vbCrLf, True)
                            End If
                        Case Else

                    End Select
                End If
            Else
                ' The notice is written only once, because the counter is pushed to 6 right after.
                ' Under loglevel "error" it is skipped, but the counter still advances.
                If LogSameMessage = 5 Then
                    If Not loglevel = "error" Then
                        My.Computer.FileSystem.WriteAllText(Logfile, My.Application.Info.ProductName & " " & Now & " " & processname & " " & "Die gleiche Fehlermeldung ist mehr als 5 mal aufgetreten, dieser Fehler wird nun für eine Stunde unterdrückt!" & vbNewLine & "Die gleiche Logmeldung ist mehr als 5 mal aufgetreten, diese Meldung wird nun für eine Stunde unterdrückt!" & vbCrLf, True)
                    End If
                    LogSameMessage += 1
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Registers the key with GdPicture's LicenseManager. A failure is ignored silently and is not
    ''' even logged.
    ''' </summary>
    Sub LicenseGD()
        Try
            Dim gdLicenseManager As New LicenseManager()
            gdLicenseManager.RegisterKEY("GDPICTURE_LICENSE_KEY")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Does nothing unless DeleteLogfileDaily is set. Otherwise it blocks the calling thread,
    ''' polling once per second until EndAllLoops turns True.
    ''' </summary>
    Sub TimerDeleteLogfileDaily()
        Try
            If DeleteLogfileDaily = True Then
                While EndAllLoops = False
                    Thread.Sleep(1000)
                    ' The clock string is compared to the exact second, so deletion depends on a
                    ' poll landing within 00:00:00. Only the main Logfile is removed, and the
                    ' per-thread files are kept.
                    If TimeString = "00:00:00" Then
                        If File.Exists(Logfile) Then
                            File.Delete(Logfile)
                        End If
                    End If
                End While


            End If
        Catch ex As Exception
            Logging("TimerDeleteLogfileDaily failed with Error " & ex.Message.ToString, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only when DailyConfigBackupCreate is set, and blocks its thread polling every second
    ''' until EndAllLoops is True.
    ''' </summary>
    Sub DailyConfigBackupThread()
        Try
            If DailyConfigBackupCreate = True Then
                While EndAllLoops = False
                    Try
                        Thread.Sleep(1000)

                        ' The same exact-second check as the midnight timer fires the backup at
                        ' 23:02:00.
                        If TimeString = "23:02:00" Then
                            If Not Directory.Exists(AppPath & "\Support") Then Directory.CreateDirectory(AppPath & "\Support")
                            Dim configobj = IpaApi.GetAllConfigs_alt()

                            For Each konfig In configobj
                                Dim konfigPath = konfig.FolderToWatch
                                ' Entries whose FolderToWatch is "am Dokument" have no folder path
                                ' and are skipped.
                                If Not konfigPath = ("am Dokument") Then
                                    ' The archive is named after the last path segment. For
                                    ' example, "C:\In\Scans" gives
                                    ' AppPath\Support\Scans.ipaconfig, and two configs ending in
                                    ' the same segment map to the same file.
                                    konfigPath = konfigPath.Substring(konfigPath.LastIndexOf("\") + 1)
                                    Dim destZIP = AppPath & "\Support\" & konfigPath & ".ipaconfig"
                                    If File.Exists(destZIP) Then
                                        File.Delete(destZIP)
                                    End If
                                    If Not Directory.Exists(Path.GetTempPath & "\ipaConfigbackup") Then Directory.CreateDirectory(Path.GetTempPath & "\ipaConfigbackup")
                                    ' The export goes into a temp folder, which is then zipped
                                    ' with only .xml and .pdf files kept. The folder is deleted
                                    ' afterwards so the next config starts from an empty one.
                                    IpaApi.ExportConfiguration(selectedConfiguration.id, Path.GetTempPath & "\ipaConfigbackup")
                                    FilesystemFunctions.ZipAndUnzip(Path.GetTempPath & "\ipaConfigbackup", ".xml;.pdf", destZIP, "")
                                    Directory.Delete(Path.GetTempPath & "\ipaConfigbackup", True)
                                End If
                            Next

                        End If

                    Catch ex As Exception
                        ' The inner catch keeps the loop alive after a failure. The rest of that
                        ' day's configs are skipped, because the For Each sits inside the same
                        ' Try.
                        Logging("Writing configuration to file failed with Error " & ex.Message.ToString, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try
                End While
            End If
        Catch ex As Exception
            Logging("DailyConfigBackupThread failed with Error " & ex.Message.ToString, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
End Class
