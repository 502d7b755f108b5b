' Runs a background polling loop that assigns templates to documents waiting in three status
' ranges and then moves each document's status on. Every ten seconds it collects the waiting
' documents and skips locked ones. It first tries an anchor-based template lookup on the full text
' and accepts a match only when its document type equals the document's. Documents without such a
' match but with header text are queued and, in a second pass, scored by text similarity against
' header-text templates of the same document type. Matches are written as template joins, and the
' status is rewritten by replacing its fifth digit with 2 or 4; an exception in a cycle is logged,
' and the loop sleeps and runs again.
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Threading
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports pelvozo_api
Imports pelvozo.io
Imports pelvozo.string_handling
Imports pelvozo.mail
Imports pelvozo.GdPictureTools
Imports pelvozo.logging
Imports LicenseSpring
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports GdPicture14
Imports zalratec.api
Imports system.drawing.Color
Imports pelvozo
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports pelvozo.MachineLearning
Imports pelvozo.enums

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Never returns: the outer Do keeps the worker alive if anything escapes the inner loop's
    ''' handler, and each pass of the inner Do is one polling cycle.
    ''' </summary>
    Private Sub RunDocumentTemplateMatching()
        ' Pause in milliseconds before each cycle, so a cycle starts ten seconds after the
        ' previous one finished, not on a fixed schedule.
        Dim waittime As Integer = 10000
        ' Holds the ID of the last document visited in the first pass; only the outermost handler
        ' logs it, so it shows where processing stood when that handler fired.
        Dim clock As Integer = 0
        ' Minimum header similarity for accepting a header template in the second pass; a best
        ' score below it sends the document to digit 4 without writing a template join.
        Dim threshold As Double = 0.5 'mit banana einen wert zum testen genomen..
        ' Second cut-off above the first: an accepted header match scoring at least 0.7 gets digit
        ' 2, and one from 0.5 up to below 0.7 gets digit 4, e.g. 0.62 gives 4 and 0.81 gives 2.
        Dim threshold_textlenght As Double = 0.7

        Do
            Try
                Logger.Debug(LNG_SvcStarted & waittime.ToString)
                ' Loop While 1 converts 1 to True, so this loop only ends when an exception
                ' reaches the outer handler.
                Do
                    ' Sleeping before the work means the first cycle also waits ten seconds after
                    ' the service starts.
                    Thread.Sleep(waittime)
                    Try
                        Logger.Trace(LNG_StateAlive)
                        Dim doklistren As New List(Of Integer)
                        ' All three ranges have 222 as digits two to four and 0 as the fifth
                        ' digit, which the rewrites below change, so a document whose status was
                        ' saved drops out of these ranges in later cycles.
                        doklistren = _ipaApi.GetAllDocsWithStatus(1222000, 1222099)
                        Dim doklistren2s As New List(Of Integer)
                        doklistren2s = _ipaApi.GetAllDocsWithStatus(2222000, 2222099)
                        doklistren.AddRange(doklistren2s)
                        Dim doklistren2u As New List(Of Integer)
                        doklistren2u = _ipaApi.GetAllDocsWithStatus(3222000, 3222099)
                        doklistren.AddRange(doklistren2u)
                        Logger.Trace(LNG_Found & doklistren.Count)
                        Dim docs_to_process2 As New List(Of DocumentPair)
                        ' The first pass has no Try of its own, so an exception for one document
                        ' ends the whole cycle in the cycle handler, and the remaining documents
                        ' wait for the next cycle.
                        For Each row In doklistren 'doklist

                            Dim doc As New DocObject
                            doc = _ipaApi.GetDocInfo(row)

                            clock = doc.ID

                            'schneller
                            If _ipaApi.GetAllLockedDocs.ResultList.Contains(doc.ID) Then
                                ' The lock list is fetched again for each document, so a lock
                                ' taken during the cycle is still seen; a skipped document keeps
                                ' its status and is retried next cycle.
                                Continue For
                            Else
                                Logger.Trace(LNG_StartProcesssingDoc & doc.ID & " " & doc.originalname)
                            End If

                            Dim docText As New DocTextObject
                            ' The text is loaded once here and passed along, including to EditDoc,
                            ' so the text record is written back together with the status.
                            docText = _ipaApi.GetDocText(doc.ID)

                            Dim anchorMatches As New OperationalResult(Of String)
                            ' The anchor lookup is only called when there is body text; otherwise
                            ' anchorMatches stays the freshly created result object.
                            If Not String.IsNullOrEmpty(docText.text) Then
                                anchorMatches = _ipaApi.GetTemplateMatchesForBothAnkers(docText.text)
                            End If
                            ' Scans all anchor matches and keeps the last index whose document
                            ' type equals the document's, so with several same-type matches the
                            ' later one in the list wins; -1 means no usable match.
                            Dim passmatch As Integer = -1
                            For i = 0 To anchorMatches.ResultObjectList.Count - 1
                                If anchorMatches.ResultObjectList(i).doctypesid = doc.doctypesID Then
                                    passmatch = i
                                End If
                            Next
                            ' Matches of other document types are ignored, so a document with
                            ' anchor hits only for other types falls through to the header-text
                            ' path.
                            If anchorMatches.ResultObjectList.Count > 0 AndAlso passmatch <> -1 Then
                                Logger.Trace(LNG_match_found_2a & anchorMatches.ResultObjectList(passmatch).id)
                                Dim doktemplatematch As New TemplateMatch_Object
                                doktemplatematch.templateID = anchorMatches.ResultObjectList(passmatch).id
                                ' Anchor matches are stored with confidence 1, unlike header
                                ' matches, which store their similarity score.
                                doktemplatematch.confidence = 1
                                doktemplatematch.docID = doc.ID
                                Dim rv = _ipaApi.GetTemplateJoins(doc.ID)
                                ' With no existing join a new template match is added; otherwise
                                ' the first existing join is overwritten in the Else branch.
                                If rv.ResultObjectList.Count = 0 Then
                                    Dim tr = _ipaApi.AddTemplateMatch(doktemplatematch)
                                    ' When adding the join fails, the status stays unchanged, so
                                    ' the document is still in a polled range and returns next
                                    ' cycle.
                                    If tr.Success Then
                                        Logger.Trace("success=" & tr.Success)
                                        ' The reclassification report is written only when a new
                                        ' join was added successfully, not when an existing join
                                        ' is updated.
                                        Dim rr = _ipaApi.AddReportForDocID(doc.ID, VCPReportDescription.REP_TMPLTID_SETTED_RECLASSIFIED, False, "") 'just the affected doc

                                        ' The status is split as text: characters 0 to 3 and
                                        ' everything from index 5 are kept, so for 1222000 lhs is
                                        ' "1222", rhs is "00", and the new status becomes 1222200;
                                        ' the split needs at least five digits, and the polled
                                        ' ranges all have seven.
                                        Dim lhs = doc.status.ToString.Substring(0, 4)
                                        Dim rhs = doc.status.ToString.Substring(5)

                                        doc.status = lhs & "2" & rhs 'auf manuellem review

                                        ' EditDoc gets the whole document object and its text; a
                                        ' failed save is only logged and leaves the old status, so
                                        ' the document is polled again.
                                        Dim rt = _ipaApi.EditDoc(doc.ID, doc, docText)
                                        If rt.Success Then
                                            Logger.Trace("success=" & rt.Success)
                                        Else
                                            Logger.Trace("hasError=" & rt.HasError)
                                            Logger.Trace("hasException=" & rt.HasException)
                                            Logger.Trace(rt.ExceptionMessage)
                                        End If
                                    End If

                                Else
                                    'update only
                                    doktemplatematch.ID = rv.ResultObjectList(0).ID
                                    ' Reuses the first existing join's ID so the update replaces
                                    ' that join's template and confidence instead of adding a
                                    ' second join; the result is only logged.
                                    Dim tr = _ipaApi.EditTemplateMatch(doktemplatematch)
                                    Logger.Trace("success=" & tr.Success)

                                    ' Kept so that EditDoc is called only when the rewrite changes
                                    ' the status; a status whose fifth digit is already 2 is not
                                    ' written again.
                                    Dim olstatus = doc.status
                                    Dim lhs = doc.status.ToString.Substring(0, 4)
                                    Dim rhs = doc.status.ToString.Substring(5)


                                    doc.status = lhs & "2" & rhs 'auf manuellem review
                                    If doc.status <> olstatus Then
                                        Dim rt = _ipaApi.EditDoc(doc.ID, doc, docText)
                                        If rt.Success Then
                                            Logger.Trace("success=" & rt.Success)
                                        Else
                                            Logger.Trace("hasError=" & rt.HasError)
                                            Logger.Trace("hasException=" & rt.HasException)
                                            Logger.Trace(rt.ExceptionMessage)
                                        End If
                                    End If
                                End If
                            Else
                                ' Without an anchor match the header text decides: with no header
                                ' text there is nothing to compare, so the document goes straight
                                ' to digit 2 and leaves the cycle.
                                If String.IsNullOrEmpty(docText.headertext) Then
                                    Dim lhs = doc.status.ToString.Substring(0, 4)
                                    Dim rhs = doc.status.ToString.Substring(5)

                                    doc.status = lhs & "2" & rhs 'auf manuellem review
                                    Dim rt = _ipaApi.EditDoc(doc.ID, doc, docText)
                                    If rt.Success Then
                                        Logger.Trace("success=" & rt.Success)
                                    Else
                                        Logger.Trace("hasError=" & rt.HasError)
                                        Logger.Trace("hasException=" & rt.HasException)
                                        Logger.Trace(rt.ExceptionMessage)
                                    End If
                                    Continue For 'dann machen wir nicht weiter sondern lassionierne es
                                Else
                                    ' Documents with header text are queued together with their
                                    ' loaded text, so the second pass needs no second fetch.
                                    Dim dttp = New DocumentPair
                                    dttp.docObject = doc
                                    dttp.docObjectText = docText
                                    docs_to_process2.Add(dttp)
                                End If
                            End If
                            Logger.Trace("completed =" & row)

                        Next

                        'als nächstes für alle die, die noch nix haben.

                        Dim headerTemplates = _ipaApi.GetAllTemplatesWithoutAnchorsButRefHeadertext(True)

                        ' The header-text templates were loaded once per cycle, after the first
                        ' pass, and are shared by all queued documents.
                        For Each dtf In docs_to_process2
                            Logger.Trace("hasthis=" & dtf.docObject.ID)
                            ' Per-document handler: a failure here is logged, and the loop
                            ' continues with the next queued document.
                            Try


                                Dim doku = New DocObject
                                doku = dtf.docObject
                                Dim doktext = dtf.docObjectText

                                Dim lr As New List(Of String)

                                ' Only templates of the document's own type are scored; if there
                                ' are none, lr stays empty.
                                For Each t In headerTemplates.ResultObjectList
                                    If t.doctypesid = doku.doctypesID Then
                                        Dim resu = pelvozo.MachineLearning.DokumentenAehnlichkeitBerechnen.GetSimilarity(t.anchor, doktext.headertext)
                                        ' Each entry is "score|anchor|id" with the score fixed to
                                        ' ten decimals, so a plain string sort orders entries by
                                        ' score as long as the scores have the same number of
                                        ' digits before the separator, e.g. "0.4200000000|A|7"
                                        ' sorts before "0.6500000000|B|3".
                                        lr.Add(Math.Round(resu, 10).ToString("F10") & "|" & t.anchor & "|" & t.id)
                                        Logger.Trace(t.id & " hs " & dtf.docObject.ID)
                                    End If
                                Next
                                lr.Sort()
                                ' After sorting, the last entry has the highest score; for equal
                                ' scores the anchor text and then the id decide which entry comes
                                ' last.
                                Dim lri = lr.Count - 1
                                Logger.Trace("lri=" & lri)

                                ' lri is -1 when no same-type template was scored, which leads to
                                ' the digit 4 branch at the end.
                                If lri > -1 Then
                                    ' Splits the best entry back into score, anchor and template
                                    ' id; CDbl parses the score under the same culture that
                                    ' formatted it.
                                    Dim temparray = lr.Item(lri).ToString.Split("|"c)


                                    Dim rdoubletemplatereader As Double = CDbl(temparray(0))
                                    If rdoubletemplatereader >= threshold Then
                                        Logger.Trace("Found " & temparray(1) & " with result " & rdoubletemplatereader & " for " & dtf.docObject.ID)
                                        Dim nwtemplate As New ipa_api.sellenex.ipadbconnect.objects.TemplateMatch_Object
                                        nwtemplate.templateID = CInt(temparray(2))
                                        nwtemplate.confidence = rdoubletemplatereader
                                        nwtemplate.docID = doku.ID
                                        ' Existing joins decide between adding a new match and
                                        ' adjusting the current one.
                                        Dim rv = _ipaApi.GetTemplateJoins(doku.ID)

                                        If rv.ResultObjectList.Count = 0 Then
                                            Logger.Trace("locking new test doc " & dtf.docObject.ID)
                                            Dim tr = _ipaApi.AddTemplateMatch(nwtemplate)

                                            If tr.Success Then


                                                Logger.Trace("success=" & tr.Success & " templatematchid=" & dtf.docObject.ID)
                                                Dim rr = _ipaApi.AddReportForDocID(doku.ID, VCPReportDescription.REP_TMPLTID_SETTED_RECLASSIFIED, False, "") 'just the affected doc
                                                ' The new-join path applies both cut-offs: at least
                                                ' 0.7 gives digit 2, and 0.5 to below 0.7 gives
                                                ' digit 4, e.g. 1222000 scored 0.55 becomes 1222400.
                                                If rdoubletemplatereader >= threshold_textlenght Then
                                                    Dim lhs = doku.status.ToString.Substring(0, 4)
                                                    Dim rhs = doku.status.ToString.Substring(5)
                                                    doku.status = lhs & "2" & rhs 'auf manuellem review
                                                Else
                                                    Dim lhs = doku.status.ToString.Substring(0, 4)
                                                    Dim rhs = doku.status.ToString.Substring(5)
                                                    doku.status = lhs & "4" & rhs  'auf manuellem review aber mit templatename
                                                End If
                                                Dim rt = _ipaApi.EditDoc(doku.ID, doku, doktext)
                                                If rt.Success Then
                                                    Logger.Trace("success=" & rt.Success)
                                                Else
                                                    Logger.Trace("hasError=" & rt.HasError)
                                                    Logger.Trace("hasException=" & rt.HasException)
                                                    Logger.Trace(rt.ExceptionMessage)
                                                End If
                                            Else
                                                ' If the add fails, only errors are logged and the
                                                ' status stays, so the document remains in a polled
                                                ' range and is scored again next cycle.
                                                Logger.Trace("hasError=" & tr.HasError)
                                                Logger.Trace("hasException=" & tr.HasException)
                                                Logger.Trace(tr.ExceptionMessage)
                                            End If
                                        Else
                                            Logger.Trace("found template already " & dtf.docObject.ID & " with confidence " & rdoubletemplatereader & " " & rv.ResultObjectList(0).confidence)
                                            ' A score different from the stored confidence
                                            ' replaces the existing join's template and
                                            ' confidence; an identical score keeps the join as it
                                            ' is.
                                            If rdoubletemplatereader <> rv.ResultObjectList(0).confidence Then
                                                Logger.Trace("update template to lower confidence " & dtf.docObject.ID)
                                                ' The update runs for any change, whether the new
                                                ' score is higher or lower than the stored
                                                ' confidence.
                                                nwtemplate.ID = rv.ResultObjectList(0).id 'the join id->template best match

                                                Dim tr = _ipaApi.EditTemplateMatch(nwtemplate)
                                                Logger.Trace("success=" & tr.Success & " templatematchid=" & dtf.docObject.ID)

                                                Dim olstatus = doku.status
                                                If rdoubletemplatereader >= threshold_textlenght Then
                                                    Dim lhs = doku.status.ToString.Substring(0, 4)
                                                    Dim rhs = doku.status.ToString.Substring(5)
                                                    doku.status = lhs & "2" & rhs 'auf manuellem review
                                                Else
                                                    Dim lhs = doku.status.ToString.Substring(0, 4)
                                                    Dim rhs = doku.status.ToString.Substring(5)
                                                    doku.status = lhs & "4" & rhs  'auf manuellem review aber mit templatename
                                                End If

                                                ' Only a changed status is saved; a document that
                                                ' already carries the target digit is not written.
                                                If doku.status <> olstatus Then
                                                    Dim te = _ipaApi.EditDoc(doku.ID, doku, doktext)
                                                    If te.Success Then
                                                        Logger.Trace("success=" & te.Success)
                                                    Else
                                                        Logger.Trace("hasError=" & te.HasError)
                                                        Logger.Trace("hasException=" & te.HasException)
                                                        Logger.Trace(te.ExceptionMessage)
                                                    End If
                                                End If
                                            Else
                                                ' When the score equals the stored confidence, the
                                                ' join is kept and the status goes to digit 2,
                                                ' whatever the 0.7 cut-off would say.
                                                Logger.Trace("leave template alone and treat as all else done " & dtf.docObject.ID)
                                                Dim olstatus = doku.status
                                                Dim lhs = doku.status.ToString.Substring(0, 4)
                                                Dim rhs = doku.status.ToString.Substring(5)
                                                doku.status = lhs & "2" & rhs 'auf manuellem review
                                                If doku.status <> olstatus Then
                                                    Dim tw = _ipaApi.EditDoc(doku.ID, doku, doktext)
                                                    If tw.Success Then
                                                        Logger.Trace("success=" & tw.Success)
                                                    Else
                                                        Logger.Trace("hasError=" & tw.HasError)
                                                        Logger.Trace("hasException=" & tw.HasException)
                                                        Logger.Trace(tw.ExceptionMessage)
                                                    End If
                                                End If
                                            End If
                                            'update only
                                        End If
                                    Else
                                        ' The best score is below 0.5, so no join is written.
                                        Logger.Trace("found bad template reader " & temparray(1) & " with result " & rdoubletemplatereader & " ")
                                        'check for doctypeID
                                        If doku.status <> 1222100 Then
                                            ' Documents with status 1222100 are left as they are;
                                            ' all others get digit 4, e.g. 3222050 becomes
                                            ' 3222450.
                                            Dim lhs = doku.status.ToString.Substring(0, 4)
                                            Dim rhs = doku.status.ToString.Substring(5)
                                            doku.status = lhs & "4" & rhs 'wirft den status nach "Document Type
                                            Dim rt = _ipaApi.EditDoc(doku.ID, doku, doktext)
                                            ' These results are logged whether the save succeeded
                                            ' or not.
                                            Logger.Trace("success=" & rt.Success)
                                            Logger.Trace("hasError=" & rt.HasError)
                                            Logger.Trace("hasException=" & rt.HasException)
                                            Logger.Trace(rt.ExceptionMessage)
                                        End If
                                    End If
                                Else
                                    'auf freigeben-inst stellen
                                    'update only
                                    If doku.status <> 1222100 Then

                                        ' No header template of the document's type exists: this
                                        ' is handled like a low score, with digit 4 unless the
                                        ' status is 1222100.
                                        Dim lhs = doku.status.ToString.Substring(0, 4)
                                        Dim rhs = doku.status.ToString.Substring(5)

                                        doku.status = lhs & "4" & rhs 'awaiting documenttype

                                        Dim rt = _ipaApi.EditDoc(doku.ID, doku, doktext)
                                        Logger.Trace("success=" & rt.Success)
                                        Logger.Trace("hasError=" & rt.HasError)
                                        Logger.Trace("hasException=" & rt.HasException)
                                        Logger.Trace(rt.ExceptionMessage)
                                    End If
                                End If
                            Catch ex As Exception
                                ' The second log line repeats the error at trace level with the
                                ' message appended.
                                Logger.Error(ex, "Looking for document text")
                                Logger.Trace(ex, "DoktN8t8" & ex.Message)
                            End Try
                            ' Logged even after an exception, so the trace shows which queued
                            ' document was handled last.
                            Logger.Trace("lastdoknr=" & dtf.docObject.ID)

                        Next
                        ' Reached only when both passes finish; after an exception the cycle
                        ' handler logs instead, and the loop still sleeps and runs again.
                        Logger.Trace(LNG_StateGoesSleep)

                    Catch ex As Exception
                        ' Catches anything thrown in a cycle; the inner Do then continues, so one
                        ' bad cycle does not stop polling.
                        Logger.Error(ex, "dokumenttyperkennung n8t8n im threadcatch")
                        Logger.Trace(ex, "dokumenttyperkennung n8t8n im threadcatch" & ex.Message)
                    End Try
                Loop While 1
            Catch ex As Exception
                ' Only exceptions that escape the cycle handler reach here; clock then holds the
                ' last document ID seen in a first pass, and the outer Do logs the start message
                ' again and restarts the inner loop.
                Logger.Error(ex, "dokumenttyperkennung im Lastdoc + " & clock & ": n8t8n im catch")
                Logger.Trace(ex, "dokumenttyperkennung im Lastdoc + " & clock & ": n8t8n im catch" & ex.Message)
            End Try
        Loop While 1
    End Sub

End Class
