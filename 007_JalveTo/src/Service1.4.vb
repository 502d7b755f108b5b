' Runs an endless polling loop that fetches documents in three status ranges, downloads each
' unlocked one to a temporary file, extracts its text, saves that text back with an advanced
' status and adds a report entry. Plain-text and XML files are read directly; any other extension
' goes through the OCR routine. Messages for each round collect in OutputLog and DebugLog and are
' written to NLog at Debug and Trace level once the round ends or fails. The temp file names and
' docid live outside both loops, so the exception handlers can clean up and name the last document
' read.
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.sellenex.ipadbconnect.routines
Imports NLog

Imports System.IO
Imports System.Threading
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports pelvozo.logging
Imports pelvozo.security

Imports Newtonsoft.Json
Imports zalratec

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The method never returns: both loops are While True, and each level catches every Exception,
    ''' so an error ends at most the current round.
    ''' </summary>
    Private Sub ProcessDocumentQueue()
        ' Milliseconds to sleep before each polling round, including the first one, so the first
        ' round starts about 20 seconds after the call.
        Dim waittime = 20000
        Dim filenameTemp As String = Nothing, filenameFit As String = Nothing
        Dim docid As Integer = 0

        Dim OutputLog As New List(Of String)
        Dim DebugLog As New List(Of String)

        ' The outer loop exists only to re-enter the polling loop after an exception escapes the
        ' inner Try, logging the start message again each time.
        While True
            Try

                Logger.Info("Starting ProcessDoc - waittime " & waittime.ToString())

                While True
                    Thread.Sleep(waittime)

                    ' The logs are reset per round, so each flush shows only the current round's
                    ' messages.
                    OutputLog.Clear()
                    DebugLog.Clear()
                    OutputLog.Add("Starting new round")
                    DebugLog.Add("Starting new round")
                    DebugLog.Add("Starting file convert")

                    Try
                        Dim allDocs1 As New List(Of Integer)
                        ' The three ranges are merged into allDocs1 in order, so documents from
                        ' the first range are processed before the second and third.
                        allDocs1 = _ipaApi.GetAllDocsWithStatus(1000000, 1219999)
                        Dim allDocs2 As New List(Of Integer)
                        allDocs2 = _ipaApi.GetAllDocsWithStatus(2000000, 2219999)
                        allDocs1.AddRange(allDocs2)
                        Dim allDocs3 As New List(Of Integer)
                        allDocs3 = _ipaApi.GetAllDocsWithStatus(3000000, 3219999)
                        allDocs1.AddRange(allDocs3)
                        DebugLog.Add("Found Docs: " & allDocs1.Count)
                        For Each id As Integer In allDocs1
                            Dim docInfo As New DocObject
                            docInfo = _ipaApi.GetDocInfo(id)
                            docid = docInfo.ID
                            ' The lock list is fetched again for every document, so a lock taken
                            ' partway through a round is still seen before that document is
                            ' touched.
                            If _ipaApi.GetAllLockedDocs().ResultList.Contains(docInfo.ID) Then
                                OutputLog.Add("docid " & docInfo.ID & " Not Success - Doc is Locked")
                                OutputLog.Add("next doc")
                                DebugLog.Add("next doc")
                            Else
                                DebugLog.Add("set Doc " & docInfo.ID & "  to in progress: " & docInfo.originalname)
                                ' GetTempFileName creates an empty file; it is renamed so it
                                ' carries the original extension, which later selects text reading
                                ' or OCR.
                                filenameTemp = My.Computer.FileSystem.GetTempFileName()
                                ' For example, a temp file tmp1A2B.tmp and an originalname of
                                ' scan.pdf give tmp1A2B.pdf in the same folder.
                                filenameFit = Path.ChangeExtension(filenameTemp, Path.GetExtension(docInfo.originalname))
                                File.Move(filenameTemp, filenameFit)
                                ' Declared As Object, so Message, Success and HasError are
                                ' resolved by late binding at run time.
                                Dim fileresult As Object
                                If _globalAccountSettings.DocStoreInDB Then
                                    fileresult = _ipaApi.GetFileFromCloudDocStore(id, filenameFit)
                                Else
                                    fileresult = _ipaApi.GetFileFromDocStore(id, filenameFit)
                                End If

                                OutputLog.Add("GetFileFromDocStore " & fileresult.Message)
                                OutputLog.Add("Succuess =  " & fileresult.Success)
                                OutputLog.Add("Error =  " & fileresult.HasError)

                                ' A failed download gets one retry after four seconds; if that
                                ' also fails the document is skipped with its status unchanged.
                                If Not fileresult.Success Then
                                    Thread.Sleep(4000)
                                    If _globalAccountSettings.DocStoreInDB Then
                                        fileresult = _ipaApi.GetFileFromCloudDocStore(id, filenameFit)
                                    Else
                                        fileresult = _ipaApi.GetFileFromDocStore(id, filenameFit)
                                    End If

                                    OutputLog.Add("GetFileFromDocStore after 4 sec " & fileresult.Message)
                                    DebugLog.Add("Success =  " & fileresult.Success)
                                    DebugLog.Add("Error =  " & fileresult.HasError)

                                    If Not fileresult.Success Then
                                        DebugLog.Add("GetFileFromDocStore not Success " & docInfo.ID & " " & fileresult.Success)
                                        OutputLog.Add("next doc")
                                        DebugLog.Add("next doc")
                                        Continue For
                                    End If
                                End If


                                Dim FI As New FileInfo(filenameFit)
                                Dim length As Long
                                length = FI.Length


                                OutputLog.Add("length = " & length)
                                ' An empty download is deleted and skipped without editing the
                                ' document, so its status stays in range and the next round picks
                                ' it up again.
                                If length <= 0 Then
                                    OutputLog.Add("File length is Null")

                                    If File.Exists(filenameFit) Then File.Delete(filenameFit)

                                    OutputLog.Add("next doc")
                                    DebugLog.Add("next doc")
                                    Continue For
                                End If

                                If File.Exists(filenameFit) Then

                                    Dim OCRResultTemp As OperationalResult(Of String)
                                    OCRResultTemp = New OperationalResult(Of String)
                                    ' The content is added twice so the count is 2 below, which
                                    ' puts the same text into both text and headertext.
                                    If Path.GetExtension(filenameFit).ToLower() = ".txt" Then
                                        Dim filetext As String
                                        filetext = File.ReadAllText(filenameFit)
                                        OCRResultTemp.ResultMessages.Add(filetext)
                                        OCRResultTemp.ResultMessages.Add(filetext)
                                    ElseIf Path.GetExtension(filenameFit).ToLower() = ".xml" Then
                                        Dim filetext As String
                                        filetext = File.ReadAllText(filenameFit)

                                        OCRResultTemp.ResultMessages.Add(filetext)
                                        OCRResultTemp.ResultMessages.Add(filetext)
                                    Else
                                        ' The pending output is flushed and cleared before OCR
                                        ' runs, independent of the functionToLog filter applied at
                                        ' the end of the round.
                                        For Each Item In OutputLog
                                            Logger.Debug(Item)
                                        Next
                                        OutputLog.Clear()
                                        OCRResultTemp = OCR_routines.GetFileTextBackground1Thread(filenameFit, AppPath & "/temp", "", "", 300, True, "", 3, 1.0, 1.0, 1.0)
                                    End If

                                    DebugLog.Add("Success " & OCRResultTemp.Success)
                                    If (OCRResultTemp.Success = False) Then
                                        DebugLog.Add("HasError " & OCRResultTemp.HasError)
                                        DebugLog.Add("Result " & OCRResultTemp.Result)
                                        DebugLog.Add("ResultMessage " & OCRResultTemp.ResultMessage)

                                        DebugLog.Add("HasException " & OCRResultTemp.HasException)
                                        DebugLog.Add("ExceptionMessage " & OCRResultTemp.ExceptionMessage)

                                    End If

                                    Dim DocTextData As New DocTextObject
                                    ' Two messages mean body text plus header text, and one means
                                    ' body text only. Any other count stores empty text, and the
                                    ' document still moves on to the new status even when OCR
                                    ' failed.
                                    If OCRResultTemp.ResultMessages.Count = 2 Then
                                        DocTextData.text = OCRResultTemp.ResultMessages(0)
                                        DocTextData.headertext = OCRResultTemp.ResultMessages(1)
                                        DebugLog.Add("Text found")
                                        DebugLog.Add("next doc")
                                    ElseIf OCRResultTemp.ResultMessages.Count = 1 Then
                                        DocTextData.text = OCRResultTemp.ResultMessages(0)
                                        DocTextData.headertext = ""
                                        DebugLog.Add("Text found")
                                        OutputLog.Add("empty page")
                                    Else
                                        DocTextData.text = ""
                                        DocTextData.headertext = ""
                                        OutputLog.Add("No Text found")
                                        OutputLog.Add("empty page")
                                    End If

                                    Dim newstatus As String, newstatus1 As String
                                    ' The first digit is kept, the second and third are replaced
                                    ' with 22 and the rest from index 3 is kept. For example,
                                    ' 1000000 becomes 1 & 22 & 0000 = 1220000, which lies above
                                    ' the 1219999 upper bound, so the document is not fetched
                                    ' again. A status string shorter than three characters makes
                                    ' Substring throw, and the round's catch then ends the round.
                                    newstatus = docInfo.status.ToString().Substring(0, 1)
                                    newstatus1 = docInfo.status.ToString().Substring(3)
                                    docInfo.status = newstatus & "22" & newstatus1

                                    ' The edit result is only logged; the report below is added
                                    ' whether or not the edit succeeded.
                                    Dim EditReturn As OperationalResult(Of String) = _ipaApi.EditDoc(id, docInfo, DocTextData)

                                    DebugLog.Add("Next status " & EditReturn.Success)

                                    Dim reportreturn = _ipaApi.AddReportForDocID(id, 103, False, "")
                                    DebugLog.Add("AddReportForDocID id true " & reportreturn.Success)

                                End If

                                ' After File.Move the original temp name normally no longer
                                ' exists, so in practice only filenameFit is removed here.
                                If File.Exists(filenameTemp) Then File.Delete(filenameTemp)
                                If File.Exists(filenameFit) Then File.Delete(filenameFit)
                                DebugLog.Add("next doc " & id)
                            End If
                        Next
                        DebugLog.Add("end of list")
                    Catch ex As Exception
                        Logger.Error(ex, "error in doc processing of id " & docid & " ")
                        DebugLog.Add(ex.Message & " error in doc processing of id " & docid & " ")
                    End Try

                    OutputLog.Add("next doc")
                    DebugLog.Add("next doc")
                    ' Round logs are written only when functionToLog is empty or contains "doc" in
                    ' any case, and only at the NLog levels that are enabled.
                    If String.IsNullOrEmpty(functionToLog) OrElse functionToLog.ToLower().Contains("doc") Then
                        If (Logger.IsDebugEnabled) Then
                            For Each Item In OutputLog
                                Logger.Debug(Item)
                            Next
                        End If
                        If (Logger.IsTraceEnabled) Then
                            For Each Item In DebugLog
                                Logger.Trace(Item)
                            Next
                        End If
                    End If
                End While
            Catch ex As Exception

                ' This handler runs only for exceptions raised outside the inner Try, such as in
                ' Thread.Sleep or while flushing the logs. It removes any temp file left behind
                ' and writes both logs without the functionToLog filter before the outer loop
                ' restarts.
                If File.Exists(filenameTemp) Then File.Delete(filenameTemp)
                If File.Exists(filenameFit) Then File.Delete(filenameFit)
                Logger.Error(ex, "error in doc processing of id " & docid & " ")
                DebugLog.Add(ex.Message & " error in doc processing of id " & docid & " ")
                If (Logger.IsDebugEnabled) Then
                    For Each Item In OutputLog
                        Logger.Debug(Item)
                    Next
                End If
                If (Logger.IsTraceEnabled) Then
                    For Each Item In DebugLog
                        Logger.Trace(Item)
                    Next
                End If
            End Try
        End While

    End Sub

End Class
