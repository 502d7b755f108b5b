' Runs a background loop in the Windows service that fills empty metadata fields of documents from
' their matched templates and then moves each document to a completion status. Each pass asks
' _ipaApi for documents in two status values, picks the template match that sorts first for each
' document, and for every still-empty metadata field of a supported type applies that template's
' rules: regular expressions over the document text, OCR key-value extraction on a downloaded copy
' of the file, or a fixed default value. Afterwards it rechecks all values and writes status
' 1222990 or 1222950 when the status changed. After the first pass, a pass runs only when the
' shared AllDocTypeTemplateCount field sees the template count grow.
Imports System.IO
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.ServiceProcess
Imports ipa_api
Imports pelvozo
Imports pelvozo.configuration
Imports pelvozo.logging
Imports pelvozo.mail_sendMail
Imports pelvozo.objects
Imports Microsoft.Identity.Client
Imports Newtonsoft
Imports NLog
Imports SendGrid
Imports System.Text.RegularExpressions
Imports ipa_api.sellenex.ipadbconnect.objects
Imports zalratec
Imports GdPicture
Imports Microsoft.Win32
Imports System.Threading
Imports ipa_api.sellenex.db.my_data


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Never returns on its own: the Do While True loop only ends if an exception escapes the inner
    ''' handler, which the outer handler then logs together with the last document ID.
    ''' </summary>
    Private Sub RunDocumentSyncLoop()
        ' Milliseconds to wait between passes, and also after a pass that is skipped because the
        ' template count did not grow.
        Dim meta_pause As Integer = 30000
        ' Holds the ID of the document being handled so that exception logs can name it; it keeps
        ' the last value after a pass ends.
        Dim current_doc As Integer = 0
        Try

            Logger.Debug("LG_SERV_FILE_UPLOAD_PAUSE" & meta_pause.ToString)
            Dim retry As Boolean = True
            ' Waits ten seconds once before the first pass.
            Thread.Sleep(10000)
            Do While True
                Try
                    ' From the second pass on, the current template count is compared with the
                    ' shared AllDocTypeTemplateCount, and documents are only processed again when
                    ' the count has risen.
                    If Not retry Then
                        Logger.Trace("TR_SERV_DOCS_NO_NEW_DOCTYPESSSSS")
                        Dim current_count As Integer = _ipaApi.GetAllDocTypeTemplateCount()
                        Select Case current_count

                            ' Same count as last time: nothing is processed and the loop sleeps
                            ' and starts the next pass.
                            Case AllDocTypeTemplateCount
                                Logger.Trace("TR_SERV_NO_NEW_DOCTYPES_NOTHING_DOEN")
                                Thread.Sleep(meta_pause)
                                Continue Do

                            ' Fewer templates: the stored count is lowered so that a later rise is
                            ' detected, but no documents are processed in this pass.
                            Case Is < AllDocTypeTemplateCount
                                Logger.Trace("TR_SERV_LESS_DOCTYEPES")
                                AllDocTypeTemplateCount = current_count

                                Thread.Sleep(meta_pause)
                                Continue Do

                            ' More templates: the stored count is raised and control falls through
                            ' to process documents, for example when the count goes from 12 to 13.
                            Case Is > AllDocTypeTemplateCount
                                Logger.Trace("TR_SERV_MORE_DOCTYEPES")
                                AllDocTypeTemplateCount = current_count


                        End Select
                    End If

                    Logger.Trace("TR_SERV_RETRY")


                    Dim allDocs As New List(Of Integer)
                    ' Loads the IDs of the documents to handle, passing the two status values that
                    ' the loop also writes later on.
                    allDocs = _ipaApi.GetAllDocsWithStatus(1222910, 1222990)

                    Logger.Trace("TR_SERV_DOC_TO_BE_PROCESSED_META" & allDocs.Count)
                    ' Any document that is skipped with Continue For keeps its current status and
                    ' is fetched again the next time a pass runs.
                    For Each doc In allDocs
                        current_doc = doc
                        Dim result As Integer = -1
                        ' Gets the template matches for this document; each match names a template
                        ' through templateID.
                        Dim gut As OperationalResult(Of String) = _ipaApi.GetTemplateJoins(doc)


                        ' Sorting by Stringfinding in descending order makes the match with the
                        ' highest Stringfinding value come first.
                        gut.ResultObjectList = gut.ResultObjectList.OrderByDescending(Function(x) x.Stringfinding).ToList
                        Dim single_doc As DocObject
                        Dim result2 As OperationalResult(Of String)
                        Dim fullDocText As DocTextObject
                        Dim result_cted As OperationalResult(Of String)
                        Dim dtt As List(Of DocTypeTemplates_Object)
                        Dim dttset As Boolean
                        Dim fullDoc As String
                        Dim allWerteForDoc As OperationalResult(Of String)
                        Dim complete As Boolean
                        Dim status_temp As Integer
                        If gut.ResultObjectList.Count > 0 Then
                            Dim first As Boolean = True
                            For Each tmo As TemplateMatch_Object In gut.ResultObjectList
                                ' Template details are looked up for every match, but only the ID
                                ' of the first match in sorted order is kept in result.
                                Dim tmpl_up As Template_Object = CType(_ipaApi.GetTemplateDetails(tmo.templateID).ResultObjectList.Item(0), Template_Object)
                                If first Then
                                    result = tmpl_up.ID
                                    first = False

                                End If

                            Next
                        End If
                        ' With no match, result stays -1 and the document is skipped.
                        If result = -1 Then
                            retry = False
                            Continue For
                        Else
                            single_doc = _ipaApi.GetDocInfo(doc)

                            ' Documents in the locked list are skipped for this pass.
                            Dim lockedDOcs = _ipaApi.GetAllLockedDocs().ResultList
                            If lockedDOcs.Contains(single_doc.ID) Then
                                retry = False
                                Continue For
                            End If
                            ' Loads the metadata fields defined for the document's doctype; this
                            ' list is reused below to find each field's data type.
                            result2 = _ipaApi.GetAllMetadataFromDoctype(single_doc.doctypesID)
                            fullDocText = New DocTextObject
                            If result2.ResultObjectList.Count = 0 Then
                                fullDocText = _ipaApi.GetDocText(doc)
                                status_temp = single_doc.status
                                complete = True
                            Else
                                ' Loads the rules that link the chosen template to the doctype's
                                ' metadata fields; each rule carries MetadataID, Before, After,
                                ' RegexDescription and Weight.
                                result_cted = _ipaApi.GetTemplateDoctypHit(single_doc.doctypesID, result)
                                dtt = New List(Of DocTypeTemplates_Object)
                                dttset = True
                                ' When the template has no rules for this doctype, the document is
                                ' set to status 1222910 together with its text and skipped, so
                                ' metadata extraction is not tried.
                                If result_cted.ResultObjectList.Count = 0 Then
                                    dttset = True

                                    If dttset Then


                                        single_doc.status = 1222910
                                        fullDocText = _ipaApi.GetDocText(doc)

                                        ' EditDoc sends the whole DocObject with the new status
                                        ' and the document text; the result is only logged, and
                                        ' failure does not stop the loop.
                                        Dim editResult = _ipaApi.EditDoc(single_doc.ID, single_doc, fullDocText)

                                        If editResult.Success Then
                                            Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.Success)
                                        Else
                                            Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM_ERROR" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.HasError)
                                            Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM_EXCEPTION" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.HasException)
                                            Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM_EXCEPTION_MESSAGE" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.ExceptionMessage)

                                        End If
                                    End If
                                    Continue For
                                End If
                                For Each dttask As Object In result_cted.ResultObjectList
                                    dtt.Add(dttask)
                                Next
                                If result_cted.ResultObjectList.Count = 0 Then
                                    retry = False
                                    Continue For
                                End If

                                ' The text is fetched only after the checks above, so documents
                                ' that are skipped earlier do not load their text.
                                fullDocText = _ipaApi.GetDocText(doc)

                                fullDoc = fullDocText.text

                                ' A document without text is skipped with its status unchanged.
                                If String.IsNullOrEmpty(fullDoc) Then
                                    retry = False
                                    Continue For
                                End If
                                ' Turns every comma into a dot and then collapses double dots
                                ' once, so "1,50" becomes "1.50" and "a,." becomes "a."; because
                                ' Replace makes a single pass, "..." becomes ".." and not ".". All
                                ' regular expressions below run against this changed text.
                                fullDoc = fullDoc.Replace(",", ".").Replace("..", ".")
                                ' Existing values are read once, before any field is written, and
                                ' are used only to skip fields that already hold a value.
                                allWerteForDoc = _ipaApi.GetAllWerteForDocID(doc)
                                For Each metafieldresult As Object In result2.ResultObjectList

                                    ' Only fields whose datentyp is 3 or lower, or exactly 5, are
                                    ' filled; every other field is skipped. The members of
                                    ' metafieldresult are reached through late binding on Object.
                                    If metafieldresult.datentyp <= 3 Or metafieldresult.datentyp = 5 Then
                                    Else
                                        retry = False
                                        Continue For
                                    End If
                                    ' A field counts as filled when any stored value with its
                                    ' metadatumID is not empty; such a field is never overwritten.
                                    Dim nonEmtpy As Boolean = False
                                    For Each metafieldWert As Object In allWerteForDoc.ResultObjectList
                                        If metafieldWert.metadatumID = metafieldresult.ID Then
                                            If Not String.IsNullOrEmpty(metafieldWert.wert) Then
                                                nonEmtpy = True
                                                Exit For
                                            End If

                                        End If
                                    Next
                                    If nonEmtpy Then
                                        Continue For
                                    End If
                                    Dim noPos As Boolean = False
                                    Dim noPosWarn As Boolean = False
                                    ' Chooses how the field is filled. Rules with plain Before and
                                    ' After texts are all collected as regular-expression rules. A
                                    ' rule with Before and After both "-1" sets default mode, and
                                    ' a rule whose Before or After starts with "warn" sets OCR
                                    ' mode; either one becomes the only rule, replacing rules
                                    ' collected earlier, and ends the scan.
                                    Dim relevantMetas As New List(Of DocTypeTemplates_Object)
                                    For Each dttask As DocTypeTemplates_Object In dtt

                                        If metafieldresult.ID = dttask.MetadataID Then
                                            If dttask.Before = "-1" AndAlso dttask.After = "-1" Then
                                                noPos = False
                                                noPosWarn = True

                                                relevantMetas.Clear()
                                                relevantMetas.Add(dttask)
                                                Exit For
                                            Else
                                                If Not dttask.Before.StartsWith("warn") AndAlso Not dttask.After.StartsWith("warn") Then
                                                    relevantMetas.Add(dttask)
                                                Else
                                                    noPosWarn = False
                                                    noPos = True

                                                    relevantMetas.Clear()
                                                    relevantMetas.Add(dttask)
                                                    Exit For
                                                End If

                                            End If

                                        End If
                                    Next

                                    ' Higher Weight first: in regular-expression mode, the first
                                    ' rule that yields a value and reaches a write leaves the
                                    ' loop, so its result wins.
                                    relevantMetas = relevantMetas.OrderByDescending(Function(x) x.Weight).ToList()
                                    ' Local temp path for the downloaded file, named after the
                                    ' document's original file name; it is only used in OCR mode.
                                    Dim destp As String = IO.Path.GetTempPath() & IO.Path.GetFileName(single_doc.originalname)
                                    For Each dttask As DocTypeTemplates_Object In relevantMetas
                                        ' Regular-expression mode: RegexDescription is the
                                        ' pattern, and group 2 or group 5 holds the value.
                                        If noPos = False AndAlso noPosWarn = False Then
                                            Dim match As Match = Regex.Match(fullDoc, dttask.RegexDescription)

                                            Try
                                                ' Groups 1 to 3, or 4 to 6 when group 2 is empty and
                                                ' the pattern has exactly seven groups, are only
                                                ' read for the debug log and are not written.
                                                Dim whole_string As String = match.Groups(0).Value
                                                Dim name1 As String = match.Groups(1).Value
                                                Dim wer1 As String = match.Groups(2).Value
                                                Dim name2 As String = match.Groups(3).Value

                                                If (String.IsNullOrEmpty(wer1) AndAlso match.Groups.Count = 7) Then
                                                    name1 = match.Groups(4).Value
                                                    wer1 = match.Groups(5).Value
                                                    name2 = match.Groups(6).Value
                                                End If


                                                Logger.Debug("LG_SERV_META_META_EVAL_moglich" & whole_string)
                                                Logger.Debug("LG_SERV_META_META_SEARCHVALUE" & name1)
                                                Logger.Debug("LG_SERV_META_META_WERT" & wer1)
                                                Logger.Debug("LG_SERV_META_META_SEARCHVALUE2" & name2)

                                            Catch ex As Exception
                                                Logger.Debug("LG_SERV_EXEP_FILE" & ex.Message)
                                            End Try
                                            ' A match counts when group 2 or group 5 is non-empty;
                                            ' otherwise the next rule with lower Weight is tried.
                                            If (match.Success AndAlso Not String.IsNullOrEmpty(match.Groups(2).Value)) Or (match.Success AndAlso Not String.IsNullOrEmpty(match.Groups(5).Value)) Then
                                                ' Group 2 is checked first; when it is written, the
                                                ' Exit For below leaves the rule loop, so group 5 is
                                                ' only used when group 2 is empty.
                                                If Not String.IsNullOrEmpty(match.Groups(2).Value) Then
                                                    metafieldresult.wert = match.Groups(2).Value

                                                    ' The data type is taken from the doctype's field
                                                    ' list; if no field has this MetadataID, the value
                                                    ' is treated as Datum.
                                                    Dim meta_type As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                    For Each residicator As Object In result2.ResultObjectList
                                                        If residicator.ID = dttask.MetadataID Then
                                                            meta_type = CType(residicator.datentyp, DocTypeMetadataObject.Datentyp)

                                                            Exit For
                                                        End If
                                                    Next

                                                    Dim edit_result As New OperationalResult(Of String) With {.Success = False}
                                                    Try
                                                        ' Only Zahlenwert values are formatted, by the
                                                        ' Visual Basic FormatNumber with the current
                                                        ' culture's settings; Zeichenkette, Waehrung and
                                                        ' Datum are stored as captured. A type outside these
                                                        ' cases writes nothing but still ends the rule loop.
                                                        Select Case meta_type
                                                            Case DocTypeMetadataObject.Datentyp.Zahlenwert

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, FormatNumber(match.Groups(2).Value))
                                                            Case DocTypeMetadataObject.Datentyp.Zeichenkette

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, match.Groups(2).Value)
                                                            Case DocTypeMetadataObject.Datentyp.Waehrung

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, match.Groups(2).Value)


                                                            Case DocTypeMetadataObject.Datentyp.Datum

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, match.Groups(2).Value)

                                                        End Select
                                                        ' Leaves the rule loop after the write attempt,
                                                        ' whatever the result of the write.
                                                        Exit For
                                                    Catch ex As Exception
                                                        Logger.Error("LG_SERV_EDIT_META_WAS_NOT_POSSIBLE")
                                                        Exit For
                                                    End Try

                                                End If
                                                ' Same write path as for group 2, but using group 5,
                                                ' which is reached only when group 2 was empty.
                                                If Not String.IsNullOrEmpty(match.Groups(5).Value) Then
                                                    metafieldresult.wert = match.Groups(5).Value

                                                    Dim meta_type As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                    For Each residicator As Object In result2.ResultObjectList
                                                        If residicator.ID = dttask.MetadataID Then
                                                            meta_type = CType(residicator.datentyp, DocTypeMetadataObject.Datentyp)

                                                            Exit For
                                                        End If
                                                    Next


                                                    Dim edit_result As New OperationalResult(Of String) With {.Success = False}
                                                    Try
                                                        Select Case meta_type
                                                            Case DocTypeMetadataObject.Datentyp.Zahlenwert

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, FormatNumber(match.Groups(5).Value))
                                                            Case DocTypeMetadataObject.Datentyp.Zeichenkette

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, match.Groups(5).Value)
                                                            Case DocTypeMetadataObject.Datentyp.Waehrung

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, match.Groups(5).Value)


                                                            Case DocTypeMetadataObject.Datentyp.Datum

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, match.Groups(5).Value)

                                                        End Select
                                                        Exit For
                                                    Catch ex As Exception
                                                        Logger.Error("LG_SERV_EDIT_META_WAS_NOT_POSSIBLE")
                                                        Exit For
                                                    End Try

                                                End If
                                            End If
                                        ElseIf noPos = True AndAlso noPosWarn = False Then
                                            ' OCR mode: the file is downloaded only if it is not
                                            ' already in the temp folder; it is deleted again
                                            ' after each field, so each field in OCR mode
                                            ' downloads it once more.
                                            If Not IO.File.Exists(destp) Then
                                                _ipaApi.GetFileFromCloudDocStore(doc, destp)

                                            End If

                                            ' Extracts key-value pairs from the downloaded file;
                                            ' the pattern file path is AppPath joined with the
                                            ' literal text, and the second argument is passed as
                                            ' given.
                                            Dim cvd As OperationalResult(Of String) = OCR_routines.GetKeyValuePairs(destp, AppPath & "OCR_METADATA_PATTERN_FILE_NAME", "OCR_METADATA_PATTERN_KEY")

                                            If cvd.Success Then
                                                Dim metaListInfo As New ExtractedField
                                                For Each datedetail As Object In cvd.ResultObjectList
                                                    Dim metakeys As New ExtractedField
                                                    metakeys.name = datedetail.name
                                                    metakeys.value = datedetail.value
                                                    metakeys.type = datedetail.type
                                                    metakeys.publicName = datedetail.publicName
                                                    metakeys.accuracy = datedetail.accuracy
                                                    metakeys.isStrong = datedetail.isStrong

                                                    ' RegexDescription holds the key name here; the
                                                    ' first extracted pair with exactly that name
                                                    ' supplies the value.
                                                    If metakeys.name = dttask.RegexDescription Then
                                                        metaListInfo.name = metakeys.name
                                                        metaListInfo.value = metakeys.value
                                                        Exit For
                                                    End If

                                                Next
                                                ' A value is written only when the found pair has
                                                ' both a name and a value; otherwise the field stays
                                                ' empty.
                                                If Not String.IsNullOrEmpty(metaListInfo.name) AndAlso Not String.IsNullOrEmpty(metaListInfo.value) Then
                                                    metafieldresult.wert = metaListInfo.value

                                                    Dim meta_type As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                    For Each residicator As Object In result2.ResultObjectList
                                                        If residicator.ID = dttask.MetadataID Then
                                                            meta_type = CType(residicator.datentyp, DocTypeMetadataObject.Datentyp)

                                                            Exit For
                                                        End If
                                                    Next


                                                    Dim edit_result As New OperationalResult(Of String) With {.Success = False}
                                                    Try
                                                        Select Case meta_type
                                                            Case DocTypeMetadataObject.Datentyp.Zahlenwert

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, FormatNumber(metaListInfo.value))
                                                            Case DocTypeMetadataObject.Datentyp.Waehrung
                                                                ' Waehrung values keep only digits, commas and dots,
                                                                ' and are then formatted with two decimals, a
                                                                ' leading zero and digit grouping, so "EUR 1234.5"
                                                                ' becomes "1,234.50" in a culture with dot decimals.
                                                                Dim sinCovResult As String = Regex.Replace(metaListInfo.value, "[^0-9,.]", "")
                                                                sinCovResult = FormatNumber(sinCovResult, 2, TriState.True, TriState.UseDefault, TriState.True)
                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, sinCovResult)
                                                            Case DocTypeMetadataObject.Datentyp.Zeichenkette

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, metaListInfo.value)


                                                            Case DocTypeMetadataObject.Datentyp.Datum

                                                                edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, metaListInfo.value)

                                                        End Select
                                                        Exit For
                                                    Catch ex As Exception
                                                        Logger.Error("LG_SERV_EDIT_META_WAS_NOT_POSSIBLE")
                                                        Exit For
                                                    End Try
                                                End If
                                            End If
                                        ElseIf noPosWarn = True AndAlso noPos = False Then
                                            ' Default mode: the text in RegexDescription is itself
                                            ' stored as the field's value, without searching the
                                            ' document.
                                            metafieldresult.wert = dttask.RegexDescription
                                            Dim meta_type As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                            For Each residicator As Object In result2.ResultObjectList
                                                If residicator.ID = dttask.MetadataID Then
                                                    meta_type = CType(residicator.datentyp, DocTypeMetadataObject.Datentyp)

                                                    Exit For
                                                End If
                                            Next


                                            Dim edit_result As New OperationalResult(Of String) With {.Success = False}
                                            Try
                                                Select Case meta_type
                                                    Case DocTypeMetadataObject.Datentyp.Zahlenwert

                                                        edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, FormatNumber(metafieldresult.wert))
                                                    Case DocTypeMetadataObject.Datentyp.Zeichenkette

                                                        edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, metafieldresult.wert)
                                                    Case DocTypeMetadataObject.Datentyp.Waehrung

                                                        edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, metafieldresult.wert)


                                                    Case DocTypeMetadataObject.Datentyp.Datum

                                                        edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, metafieldresult.wert)

                                                    ' DATE_WITHOUT_CHECK is handled only in default
                                                    ' mode; in the other two modes this type has no case
                                                    ' and writes nothing.
                                                    Case DocTypeMetadataObject.Datentyp.DATE_WITHOUT_CHECK
                                                        edit_result = _ipaApi.EditWertForMetadataAndDoc(dttask.MetadataID, doc, metafieldresult.wert)

                                                End Select
                                            Catch ex As Exception
                                                Logger.Error("LG_SERV_NO_DEFAULT_FOUND")
                                            End Try


                                        End If

                                    Next
                                    ' Removes the temp copy after every field so the next field or
                                    ' document starts without it.
                                    If IO.File.Exists(destp) Then
                                        IO.File.Delete(destp)

                                    End If
                                Next
                                ' Values are reloaded after all writes so that the completeness
                                ' check sees the new values.
                                allWerteForDoc = _ipaApi.GetAllWerteForDocID(doc)

                                complete = True

                                ' The document is complete only if no value with datentyp 3 or
                                ' lower is empty; values with other types do not count.
                                For Each Wert In allWerteForDoc.ResultObjectList
                                    If Wert.datentyp <= 3 AndAlso String.IsNullOrEmpty(Wert.wert) Then
                                        complete = False
                                        Exit For
                                    End If
                                Next
                                ' Keeps the status before the change so that EditDoc is called
                                ' only when the status really changes.
                                status_temp = single_doc.status
                            End If
                            ' Complete documents get status 1222990, the others get 1222950.
                            If complete = True Then
                                single_doc.status = 1222990
                            Else
                                single_doc.status = 1222950
                            End If

                            If single_doc.status <> status_temp Then
                                Dim editResult = _ipaApi.EditDoc(single_doc.ID, single_doc, fullDocText)
                                If editResult.Success Then
                                    Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.Success)
                                Else
                                    Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM_ERROR" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.HasError)
                                    Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM_EXCEPTION" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.HasException)
                                    Logger.Trace("LG_SERV_DOC_STATUS_CHANGE_FROM_EXCEPTION_MESSAGE" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & editResult.ExceptionMessage)

                                End If
                            End If
                            retry = False
                            Continue For
                        End If

                    Next

                Catch ex As Exception

                    ' An exception here ends the rest of the current pass; the documents not yet
                    ' handled are only fetched again when a later pass runs, that is, after the
                    ' template count has grown.
                    Logger.Error(ex, "LG_SERV_EXCEP_AT_FILE" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO")


                End Try
                ' From here on, every pass first checks the template count, even after a pass that
                ' stopped on an exception.
                retry = False
                Thread.Sleep(meta_pause)
            Loop

        Catch ex As Exception

            ' Reached only if an exception escapes the inner handler, for example from the sleep
            ' or the logger; the method then returns and the loop stops.
            Logger.Error(ex, "LG_SERV_EXCEP_AT_FILE" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO")
            Logger.Trace(ex, "LG_SERV_EXCEP_AT_MSG" & current_doc & "LG_SERV_DOC_STATUS_CHANGE_TO" & ex.Message)
        End Try

    End Sub

End Class
