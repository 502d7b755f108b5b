' Runs a polling worker that repeatedly claims one queued file entry from IpaApi, filters it, and
' hands it to INWORKDATA_v6 for processing. Each pass sleeps, skips itself if a file for this
' ThreadID sits in TempPath, then claims an entry under a fresh GUID. Entries past the retry limit
' are written to a log file under AppPath and deleted. PDFs already marked finished are also
' deleted unless IgnorePDFfinishedFlag is set. Files still in use are pushed back ten seconds
' instead of processed, and the loop stops only when the shared EndAllLoops becomes True.
Imports System.IO
Imports System.Threading
Imports System.ServiceProcess
Imports ipa_api.sellenex.ipadbconnect

Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' Every exception raised inside a pass is caught at the bottom of the loop, so polling
    ''' continues after a failure.
    ''' </summary>
    Sub ReadINWORKDATA_v6()
        Logging(StringDecoder.DecodeString("Read INWORKDATA started", 60788), StringDecoder.DecodeString("", 63425), Reflection.MethodBase.GetCurrentMethod().Name)
        ' Stays True until the first exception, so only that first error is ever logged and later
        ' errors pass silently.
        Dim firstloop As Boolean = True
        Do Until EndAllLoops = True
            Try
                ' Cloud mode polls every 5000 ms, otherwise every 1000 ms; the sleep comes first,
                ' so even passes that end early are throttled.
                If isCloud > 0 Then
                    Thread.Sleep(5000)
                Else
                    Thread.Sleep(1000)
                End If
                Dim ProcessDir As New DirectoryInfo(TempPath)
                Dim cont As Boolean
                For Each FN As FileInfo In ProcessDir.GetFiles
                    ' Any file in TempPath whose name begins with ThreadID ends this pass before
                    ' an entry is claimed; Continue Do jumps to the next pass, which sleeps again.
                    If FN.Name.StartsWith(ThreadID) Then
                        Continue Do
                    End If
                Next

                cont = True
                'bring in all the files for processing 
                Dim fileGuid = System.Guid.NewGuid.ToString()
                ' A new GUID is passed with each claim; an ID of -1 means no entry was returned
                ' and the pass does nothing more.
                Dim ProcessFile As objects.File_AltObject = IpaApi.GetUniqueFileForSlave(fileGuid)

                If ProcessFile.ID <> -1 Then
                    ' Tries of 4 or more removes the entry: an entry with Tries 3 is still
                    ' processed, one with Tries 4 is logged and deleted. Setting cont to False
                    ' then blocks every later step.
                    If ProcessFile.Tries > 3 Then
                        Logging(StringDecoder.DecodeString("Too many tries - Updating Import Log for this file: ", 60293) & "" & ProcessFile.OriginalFile & StringDecoder.DecodeString(". Attempt: ", 57628) & "" & ProcessFile.Tries & StringDecoder.DecodeString(". Removing file from column", 61545), StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                        If System.IO.File.Exists(AppPath & StringDecoder.DecodeString("LogFile.Txt", 59959)) Then
                            ComputerAccess.Computer.FileSystem.WriteAllText(AppPath & StringDecoder.DecodeString("LogFile.Txt", 59959), StringDecoder.DecodeString("", 59778) & "" & ProcessFile.OriginalFile & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.Processname & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.ScanDateTime & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.Tries & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.NextTry & StringDecoder.DecodeString(";" & vbCrLf, 62592), True)
                        Else
                            ' When the log file does not exist yet, the header is written with
                            ' append False to create it, then the record is appended after it.
                            ComputerAccess.Computer.FileSystem.WriteAllText(AppPath & StringDecoder.DecodeString("LogFile.Txt", 59959), StringDecoder.DecodeString("f.FilePath;f.ProcessName;f.ScanDateTime;f.[Tries];f.NextTry;f.Priority" & vbCrLf, 60014), False)
                            ComputerAccess.Computer.FileSystem.WriteAllText(AppPath & StringDecoder.DecodeString("LogFile.Txt", 59959), StringDecoder.DecodeString("", 59778) & "" & ProcessFile.OriginalFile & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.Processname & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.ScanDateTime & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.Tries & StringDecoder.DecodeString(";", 58872) & "" & ProcessFile.NextTry & StringDecoder.DecodeString(";" & vbCrLf, 62592), True)
                        End If
                        Logging(StringDecoder.DecodeString("Removing File from INWORKDATA: ", 57741) & "" & ProcessFile.OriginalFile, StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                        IpaApi.DeleteProcessFile(ProcessFile.ID)
                        cont = False
                    End If

                    ' And, unlike AndAlso, evaluates both sides; the extension is lower-cased
                    ' first, so an upper-case extension also matches.
                    If System.IO.Path.GetExtension(ProcessFile.OriginalFile).ToLower = StringDecoder.DecodeString(".pdf", 62330) And cont = True Then
                        Logging(StringDecoder.DecodeString("  Checking Flag  ", 63341) & ProcessFile.OriginalFile, StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                        If PDFAlreadyFinished(ProcessFile.OriginalFile) = True Then
                            ' A finished PDF is deleted from the queue only when
                            ' IgnorePDFfinishedFlag is False; otherwise a warning is logged and
                            ' processing continues.
                            If IgnorePDFfinishedFlag = False Then
                                Logging(StringDecoder.DecodeString("  Flag shown, file already finished", 63387), StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                                cont = False
                                Logging(StringDecoder.DecodeString("removing file from INWORKDATA: ", 63301) & "" & ProcessFile.OriginalFile, StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                                IpaApi.DeleteProcessFile(ProcessFile.ID)
                            Else
                                Logging(StringDecoder.DecodeString("WARNING: Ignoring PDF Flag", 61405), StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                        End If
                    End If

                    ' This text check only logs; its result never changes cont.
                    If System.IO.Path.GetExtension(ProcessFile.OriginalFile).ToLower = StringDecoder.DecodeString(".pdf", 62330) And cont = True Then
                        Logging(StringDecoder.DecodeString("  Checking PDF text  ", 61048) & ProcessFile.OriginalFile, StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                        If PDFWithText(ProcessFile.OriginalFile) = True Then
                            Logging(StringDecoder.DecodeString("  File has text, continue processing", 63427), StringDecoder.DecodeString("Caption", 62447), Reflection.MethodBase.GetCurrentMethod().Name)
                        End If
                    End If

                    If cont = True Then
                        ' AddFlag runs before INWORKDATA_v6 and only for a PDF that exists on
                        ' disk. The entry is deleted only after INWORKDATA_v6 returns, so an
                        ' exception there skips the deletion.
                        If Not fileinuse(ProcessFile.OriginalFile, 1) Then
                            If File.Exists(ProcessFile.OriginalFile) AndAlso
                                Path.GetExtension(ProcessFile.OriginalFile).ToLower() = StringDecoder.DecodeString(".pdf", 62330) Then
                                AddFlag(ProcessFile.OriginalFile)
                            End If
                            INWORKDATA_v6(ProcessFile.OriginalFile, ProcessFile.Processname, ProcessFile.ScanDateTime, ProcessFile.Tries, ProcessFile.NextTry, ProcessFile.Priority)
                            IpaApi.DeleteProcessFile(ProcessFile.ID)
                        Else
                            ' A busy file is rescheduled instead of dropped: found in use at
                            ' 12:00:00, it gets NextTry 12:00:10 and is saved back through
                            ' SetProcessFile without being deleted.
                            ProcessFile.NextTry = Now.AddSeconds(10)
                            IpaApi.SetProcessFile(ProcessFile)
                        End If
                    End If
                End If
            Catch ex As Exception
                If firstloop = True Then
                    Logging(StringDecoder.DecodeString("Error while reading INWORKDATA: ", 59845) & "" & ex.Message, StringDecoder.DecodeString("", 62599), Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                firstloop = False
            End Try
        Loop
    End Sub

End Class
