' Runs a background polling loop that wakes at a fixed interval and scans documents only when the
' total template count has grown since the last pass. Each scan gathers documents from three
' status ranges, skips locked ones and matches each document's text against templates of its own
' document type. For a match it creates or updates the template link and rewrites the document
' status to skip the qualification step. The last known count lives in the shared AllTemplateCount
' member, so the first pass only records a baseline. Errors inside a pass are logged and polling
' goes on; errors outside a pass are logged with the last document ID and the loop restarts.
Imports System.ServiceProcess
Imports itscom.ipacore
Imports itscom.ipadbconnect
Imports NLog
Imports GdPicture

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "Private Attributes"

#End Region

#Region "Startup definitions"

#End Region

    ''' <summary>
    ''' Never returns: the outer While restarts the inner loop after any exception that escapes a
    ''' pass, so it must run on its own thread.
    ''' </summary>
    Private Sub SyncDocuments()
        ' Pause before each pass, in milliseconds: 20000 gives one pass every 20 seconds.
        Dim timeout As Integer = 20000
        ' Holds the last document read, so the outer error log can name the document being worked
        ' on when a failure escapes.
        Dim docid As Integer = 0
        ' True only until the first pass has stored the baseline template count.
        Dim firstrun As Boolean = True


        While True
            Try
                Logger.Debug(StringDecoder.Decrypt("", 58150) & timeout.ToString)
                ' The condition is never met, so this loop ends only when an exception is thrown
                ' outside the inner Try, such as from the Sleep call.
                Do Until True = False
                    System.Threading.Thread.Sleep(timeout)

                    Try
                        If firstrun = False Then
                            Logger.Trace(StringDecoder.Decrypt("", 58858))
                            Dim newCount As Integer = _ipaApi.GetAllTemplateCount

                            ' With a stored count of 10: a new count of 10 skips the pass, 8
                            ' stores 8 and skips, so a later rise to 9 still triggers a scan, and
                            ' 12 stores 12 and falls through to the scan.
                            Select Case newCount
                                Case AllTemplateCount
                                    Logger.Trace(StringDecoder.Decrypt("", 59531))
                                    Continue Do
                                Case Is < AllTemplateCount
                                    Logger.Trace(StringDecoder.Decrypt("", 63392))
                                    AllTemplateCount = newCount
                                    Continue Do
                                Case Is > AllTemplateCount
                                    Logger.Trace(StringDecoder.Decrypt("", 59412))
                                    AllTemplateCount = newCount
                            End Select
                        Else
                            'initialize alltemplate count on the very first run
                            AllTemplateCount = _ipaApi.GetAllTemplateCount
                            firstrun = False
                            Continue Do
                        End If

                        Logger.Trace(StringDecoder.Decrypt("", 63742))
                        Dim alldocsreadytorecognize As New Generic.List(Of Integer)
                        ' Documents are collected from three status ranges, 1222100 to 1222299,
                        ' 2222100 to 2222299 and 3222100 to 3222299, and merged into one list in
                        ' that order.
                        alldocsreadytorecognize = _ipaApi.GetAllDocsWithStatus(1222100, 1222299)
                        Dim alldocsreadytorecognize2 As New Generic.List(Of Integer)
                        alldocsreadytorecognize2 = _ipaApi.GetAllDocsWithStatus(2222100, 2222299)
                        alldocsreadytorecognize.AddRange(alldocsreadytorecognize2)
                        Dim alldocsreadytorecognize3 As New Generic.List(Of Integer)
                        alldocsreadytorecognize3 = _ipaApi.GetAllDocsWithStatus(3222100, 3222299)
                        alldocsreadytorecognize.AddRange(alldocsreadytorecognize3)

                        Logger.Trace(StringDecoder.Decrypt("", 60174) & alldocsreadytorecognize.Count)
                        Dim allmatchedtemplates As New Generic.List(Of DocumentPair)

                        ' The locked list is read once per pass, so a document locked after this
                        ' point is still processed in this pass.
                        Dim lockedDocsList = _ipaApi.GetAllLockedDocs

                        For Each doc In alldocsreadytorecognize
                            ' A 100 ms pause between documents spaces out the calls to _ipaApi.
                            Threading.Thread.Sleep(100)
                            Dim doco As New ipa_api.sellenex.ipadbconnect.objects.DocObject
                            doco = _ipaApi.GetDocInfo(doc)
                            docid = doco.ID
                            'Check if document is locked, if yes then we continue to next one.
                            If lockedDocsList.ResultList.Contains(CStr(doco.ID)) Then
                                firstrun = False
                                Continue For
                            End If

                            Logger.Trace(StringDecoder.Decrypt("", 61660) & doco.ID & StringDecoder.Decrypt("", 58319) & doco.originalname)


                            Dim docTextObj = _ipaApi.GetDocText(doco.ID)

                            Dim matchInfo As New pelvozo.logging.OperationalResult(Of String)
                            ' Template matching is skipped for a document without text; matchInfo
                            ' then stays a freshly created result.
                            If Not String.IsNullOrEmpty(docTextObj.text) Then
                                matchInfo = _ipaApi.GetTemplateMatchesForBothAnkers(docTextObj.text)
                            End If

                            'Only use templates that have the same docType reference as the document
                            Dim searchTemplateIndex As Integer = -1
                            ' Every candidate is checked and the index is overwritten on each hit,
                            ' so the last template with the document's own type wins.
                            For i = 0 To CType(matchInfo.ResultObjectList, Generic.List(Of Object)).Count - 1
                                If CType(matchInfo.ResultObjectList, Generic.List(Of Object))(i).Type = doco.doctypesID Then
                                    searchTemplateIndex = i
                                End If
                            Next

                            ' Both tests are needed: candidates may exist while none shares the
                            ' document type, leaving the index at -1.
                            If CType(matchInfo.ResultObjectList, Generic.List(Of Object)).Count > 0 AndAlso searchTemplateIndex <> -1 Then
                                Logger.Trace(StringDecoder.Decrypt("", 63528) & CType(matchInfo.ResultObjectList, Generic.List(Of Object))(searchTemplateIndex).templateID)

                                'Setup Template_Match
                                Dim templatematchtoadd As New ipa_api.sellenex.ipadbconnect.objects.TemplateMatch_Object
                                templatematchtoadd.templateID = CType(matchInfo.ResultObjectList, Generic.List(Of Object))(searchTemplateIndex).templateID
                                ' The confidence is fixed at 1.0, which records the match as if it
                                ' had been made by hand.
                                templatematchtoadd.confidence = 1.0
                                templatematchtoadd.docID = doco.ID

                                'Now check if a template match link already exists; in this case it means the user trained and then reset the docstatus to force the rescan

                                Dim templateMatchExistsList = _ipaApi.GetTemplateJoins(doco.ID)

                                'If a template match does not exist, we save the template match link and modify docstatus to simulate a manual match
                                If CType(templateMatchExistsList.ResultObjectList, Generic.List(Of Object)).Count = 0 Then
                                    ' A new link is added only when the document has no template
                                    ' join yet.
                                    Dim matchOp = _ipaApi.AddTemplateMatch(templatematchtoadd)

                                    If matchOp.Success Then
                                        Logger.Trace(StringDecoder.Decrypt("", 60698) & matchOp.Success)
                                        ' The report entry is written as soon as the link is
                                        ' saved, before the status edit, so it stays even when
                                        ' that edit fails.
                                        _ipaApi.AddReportForDocID(doco.ID, VCPReportDescription.REP_TMPLTID_SETTED_RECLASSIFIED, False, "")


                                        'Regulate docstatus
                                        'Following matching we set docstatus to "matched>ready" basically skipping the qualification step.
                                        Dim firstpart = doco.status.ToString.Substring(0, 4)
                                        ' With status 1222150, firstpart is "1222" and secondpart
                                        ' is "150"; the character at index 4 is dropped and
                                        ' replaced by the StringDecoder.Decrypt text. A status
                                        ' shorter than five characters makes Substring throw,
                                        ' which ends the pass through the inner Catch.
                                        Dim secondpart = doco.status.ToString.Substring(5)
                                        doco.status = firstpart & StringDecoder.Decrypt("", 59234) & secondpart

                                        ' EditDoc gets the text object along with the changed
                                        ' document, so the existing text is saved with the new
                                        ' status.
                                        Dim doEditResult = _ipaApi.EditDoc(doco.ID, doco, docTextObj)

                                        If doEditResult.Success Then
                                            Logger.Trace(StringDecoder.Decrypt("", 60628) & doEditResult.Success)
                                        Else
                                            Logger.Trace(StringDecoder.Decrypt("", 58282) & doEditResult.HasError)
                                            Logger.Trace(StringDecoder.Decrypt("", 58109) & doEditResult.HasException)
                                            Logger.Trace(StringDecoder.Decrypt("", 60593) & doEditResult.ExceptionMessage)
                                        End If
                                    End If
                                Else
                                    'Template exists, mod docstatus only
                                    templatematchtoadd.ID = CType(templateMatchExistsList.ResultObjectList, Generic.List(Of Object))(0).ID
                                    ' The ID of the first existing join is copied into the new
                                    ' match, so this call updates that join to the newly found
                                    ' template rather than adding another.
                                    Dim template_match = _ipaApi.EditTemplateMatch(templatematchtoadd)

                                    Logger.Trace(StringDecoder.Decrypt("", 60861) & template_match.Success)

                                    'Regulate docstatus
                                    'Following matching we set docstatus to "matched>ready" basically skipping the qualification step.
                                    Dim currentstatus As Integer = doco.status

                                    ' Same status rewrite as for a new link: the character at
                                    ' index 4 is replaced and the rest is kept.
                                    Dim firstpart = doco.status.ToString.Substring(0, 4)
                                    Dim secondpart = doco.status.ToString.Substring(5)
                                    doco.status = firstpart & StringDecoder.Decrypt("", 59234) & secondpart

                                    ' The document is saved only when the rewrite changed the
                                    ' status, so one already in the target state is not written
                                    ' again.
                                    If doco.status <> currentstatus Then
                                        Dim doEditResult = _ipaApi.EditDoc(doco.ID, doco, docTextObj)

                                        If doEditResult.Success Then
                                            Logger.Trace(StringDecoder.Decrypt("", 60628) & doEditResult.Success)
                                        Else
                                            Logger.Trace(StringDecoder.Decrypt("", 58282) & doEditResult.HasError)
                                            Logger.Trace(StringDecoder.Decrypt("", 58109) & doEditResult.HasException)
                                            Logger.Trace(StringDecoder.Decrypt("", 60593) & doEditResult.ExceptionMessage)
                                        End If
                                    End If
                                End If
                            Else
                                'no matches, Ignore document: only reenqueue it following an action
                                'to avoid continuous cycling
                                If String.IsNullOrEmpty(docTextObj.text) Then
                                    ' A document without text is skipped until some outside action
                                    ' changes it; one with text but no matching template falls
                                    ' through to the log line below.
                                    firstrun = False

                                    Logger.Trace(StringDecoder.Decrypt("", 60767) & doc)
                                    Continue For
                                End If
                            End If
                            Logger.Trace(StringDecoder.Decrypt("", 57848) & doc)
                        Next

                        Logger.Trace(StringDecoder.Decrypt("", 60583))
                    Catch ex As Exception
                        ' A failure in one pass is logged and the loop goes on to the next sleep,
                        ' so one bad document stops only the rest of that pass.
                        Logger.Error(ex, StringDecoder.Decrypt("", 58672))
                    End Try
                    ' Cleared after every pass, so even a first pass that failed is not treated as
                    ' the first one again.
                    firstrun = False
                Loop
            Catch ex As Exception
                ' docid still holds the last document read, which may not be the one that caused
                ' the failure.
                Logger.Error(ex, StringDecoder.Decrypt("", 59321) & docid & StringDecoder.Decrypt("", 60634))
                Logger.Trace(ex, StringDecoder.Decrypt("", 58028) & docid & StringDecoder.Decrypt("", 60634) & ex.Message)
            End Try

        End While
    End Sub

End Class
