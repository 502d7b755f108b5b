' Members of Service1 that its other parts call and that stood nowhere: the NLog name, the log texts
' (LNG_*), the Wiederkehr values of an appointment, the report id of a re-classification, and the
' three loops OnStart queues (StartAsyncLoop, StartDocSyncStateMachine, StartBoxSyncStateMachine),
' written from their names and the loops beside them.
Imports System.Threading
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private Const nlogName As String = "DocStoreService"

    Private Const LNG_SvcStarted As String = "Document type recognition started - waittime "
    Private Const LNG_StateAlive As String = "Document type recognition alive"
    Private Const LNG_Found As String = "Document type recognition - docs found: "
    Private Const LNG_StartProcesssingDoc As String = "Document type recognition - processing doc "
    Private Const LNG_match_found_2a As String = "Document type recognition - anchor match found, template "
    Private Const LNG_StateGoesSleep As String = "Document type recognition goes to sleep"

    ' Appointments_Object.Wiederkehr
    Private Enum Wiederkehr
        nur_einmal = 0
        jeden_tag = 1
        jede_Woche = 2
        jeden_monat = 3
        jedes_Jahr = 4
    End Enum

    Private NotInheritable Class VCPReportDescription
        ' The document's template was set again after new templates came in (SyncDocuments).
        Public Const REP_TMPLTID_SETTED_RECLASSIFIED As Integer = 305
    End Class

    ' Keeps the O365 SMTP token of the mail notification fresh (AuthorizeO365SMTP) every 30 minutes.
    Private Sub StartAsyncLoop()
        Do
            Try
                AuthorizeO365SMTP().Wait()
            Catch ex As Exception
                Logger.Error(ex, "StartAsyncLoop")
            End Try
            Thread.Sleep(1800000)
        Loop
    End Sub

    ' Hands documents on between the stages of the other loops, where none of them does: a document whose
    ' text the OCR queue stored (status x220xxx, awaiting) goes to the template matching (x222000), and a
    ' document whose template the matching set (status 12224xx, "with template name") goes to the metadata
    ' extraction (1222900).
    Private Sub StartDocSyncStateMachine()
        Do
            Thread.Sleep(10000)
            Try
                Dim awaiting As New List(Of Integer)
                For Each first As Integer In {1, 2, 3}
                    awaiting.AddRange(_ipaApi.GetAllDocsWithStatus(first * 1000000 + 220000, first * 1000000 + 220999))
                Next
                For Each docID As Integer In awaiting
                    MoveDocToStatus(docID, (CInt(_ipaApi.GetDocInfo(docID).status) \ 1000000) * 1000000 + 222000)
                Next
                For Each docID As Integer In _ipaApi.GetAllDocsWithStatus(1222400, 1222499)
                    If _ipaApi.GetTemplateJoins(docID).ResultObjectList.Count = 0 Then Continue For
                    MoveDocToStatus(docID, 1222900)
                Next
            Catch ex As Exception
                Logger.Error(ex, "StartDocSyncStateMachine")
            End Try
        Loop
    End Sub

    Private Sub MoveDocToStatus(docID As Integer, newStatus As Integer)
        If _ipaApi.GetAllLockedDocs().ResultList.Contains(docID) Then Return
        Dim doc As DocObject = _ipaApi.GetDocInfo(docID)
        doc.status = newStatus
        Dim result = _ipaApi.EditDoc(docID, doc, New DocTextObject) ' no text: EditDoc changes the status only
        Logger.Debug("DocSyncStateMachine: doc " & docID & " -> " & newStatus & ": " & result.Success)
    End Sub

    ' Takes the files found in the input folder of each box into the DocStore, in that box, as new
    ' documents (status 1000000, picked up by the OCR queue); a stored file is removed from the folder.
    Private Sub StartBoxSyncStateMachine()
        Do
            Thread.Sleep(10000)
            Try
                For Each boxID As Integer In _ipaApi.GetAllBoxesOfAccount()
                    Dim box As BoxObject = _ipaApi.GetBoxInfo(boxID)
                    If String.IsNullOrEmpty(box.inputpath) OrElse Not Directory.Exists(box.inputpath) Then Continue For
                    For Each file As String In Directory.GetFiles(box.inputpath)
                        Dim result As OperationalResult(Of String)
                        If _globalAccountSettings.DocStoreInDB Then
                            result = _ipaApi.AddFileToCloudDocStore(file, boxID, 0, 0, 1000000, "", "")
                        Else
                            result = _ipaApi.AddFileToDocStore(file, boxID, 0, 0, 1000000, "", "")
                        End If
                        Logger.Debug("BoxSyncStateMachine: " & file & " -> box " & boxID & ": " & result.Success & " " & result.ResultMessage)
                        If result.Success Then IO.File.Delete(file)
                    Next
                Next
            Catch ex As Exception
                Logger.Error(ex, "StartBoxSyncStateMachine")
            End Try
        Loop
    End Sub

End Class
