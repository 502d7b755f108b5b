' Runs an endless polling loop that wakes every ten seconds and fetches the documents that have
' either of two status codes from _ipaApi. For each one it picks the highest-weighted template
' joined to it and fills the document's still-empty metadata values from that template's rules.
' Each rule's Before and After markers decide how it is applied: a regular expression run over the
' stored document text, a key lookup among OCR key/value pairs read from a downloaded copy of the
' file, or writing the rule's own text as the value. The document's status is then recomputed from
' whether every value with datentyp up to 3 is filled, and EditDoc is called only when that status
' changed. Locked documents and documents with no selected template are left untouched and are
' seen again next cycle.
Imports System.IO
Imports System.Text.RegularExpressions
Imports ipa_api.sellenex.ipadbconnect.objects
Imports zalratec
Imports pelvozo.logging

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Never returns, so it needs its own thread. The outer Do/Try restarts the inner polling loop
    ''' after any exception that escapes it. The inner Try catches failures within a cycle, so a
    ''' failing document ends only the current pass over the batch, not the method.
    ''' </summary>
    Private Sub ProcessDocumentTemplates()
        ' Pause in milliseconds before each cycle; 10000 gives one pass about every ten seconds.
        Dim unlockTimer As Integer = 10000
        ' Holds the ID of the document being worked on and is never reset, so the error logs in
        ' either Catch name the document in progress when the exception occurred, or the last one
        ' from an earlier cycle.
        Dim lastID As Integer = 0
        Do
            Try
                ' Logged each time the polling loop is entered, including after the outer Catch
                ' restarts it.
                Logger.Debug(StringDecoder.Decrypt("", 57507) & unlockTimer.ToString())

                Do
                    ' Sleeping first means even the first pass waits the full interval.
                    Threading.Thread.Sleep(unlockTimer)
                    Try
                        Logger.Trace(StringDecoder.Decrypt("", 59476))

                        Dim allDocsID As New List(Of Integer)


                        ' The two numbers are status codes passed straight to the query. Only
                        ' documents in those states are examined, and a document drops out of the
                        ' queue once its status is changed to something else below.
                        allDocsID = _ipaApi.GetAllDocsWithStatus(1222900, 1222901)

                        Logger.Trace(StringDecoder.Decrypt("", 59003) & allDocsID.Count)


                        ' Documents are handled one at a time; a Continue For anywhere below
                        ' leaves the current document as it is and moves to the next.
                        For Each doc As Integer In allDocsID
                            lastID = doc

                            Dim resTemplJoins As OperationalResult(Of String) = _ipaApi.GetTemplateJoins(doc)
                            ' Sorting by weight descending puts the best-scoring join first, and
                            ' that is the one selected just below.
                            resTemplJoins.ResultObjectList = resTemplJoins.ResultObjectList.OrderByDescending(Function(x) x.weight).ToList

                            Dim selectedTemplateID As Integer = -1

                            ' With no joins, selectedTemplateID stays -1 and the document is
                            ' skipped untouched, so it is picked up again next cycle.
                            If resTemplJoins.ResultObjectList.Count > 0 Then
                                Dim IsBestMatch As Boolean = True
                                ' Details are fetched for every join, but only the first,
                                ' highest-weight one sets selectedTemplateID. ResultObjectList(0)
                                ' throws when a template has no details; that exception lands in
                                ' the cycle-level Catch and ends the pass over the rest of the
                                ' batch.
                                For Each templ As TemplateMatch_Object In resTemplJoins.ResultObjectList
                                    Dim templDetail As Template_Object = _ipaApi.GetTemplateDetails(templ.templateID).ResultObjectList(0)
                                    If IsBestMatch Then
                                        selectedTemplateID = templDetail.ID
                                        IsBestMatch = False
                                    End If

                                Next

                            End If

                            If selectedTemplateID <> -1 Then
                                Dim doc_template_to_check As DocObject = _ipaApi.GetDocInfo(doc)

                                ' The lock list is fetched again for each document, so a lock
                                ' taken during the cycle is still honoured. Locked documents are
                                ' left for a later pass.
                                If _ipaApi.GetAllLockedDocs().ResultList.Contains(doc_template_to_check.ID) Then
                                    Continue For
                                End If

                                ' The doctype's metadata definitions drive everything that
                                ' follows; with none there is nothing to fill, so the document is
                                ' finished directly.
                                Dim metadatasOfDocType = _ipaApi.GetAllMetadataFromDoctype(doc_template_to_check.doctypesID)

                                Dim docText As New DocTextObject
                                ' oldStatus is assigned only in the extraction path. In the
                                ' no-metadata path it keeps Integer's default 0, which differs
                                ' from the status set there, so EditDoc always runs for those
                                ' documents.
                                Dim oldStatus As Integer
                                If metadatasOfDocType.ResultObjectList.Count = 0 Then
                                    ' The text is still fetched here because EditDoc at the end is
                                    ' given the document text together with the record.
                                    docText = _ipaApi.GetDocText(doc)
                                    doc_template_to_check.status = 1222990
                                Else
                                    ' Looks up the rule rows defined for this doctype together
                                    ' with the chosen template. Each row ties a MetadataID to a
                                    ' pattern in RegexDescription, plus Before, After and Weight
                                    ' fields.
                                    Dim templDoctypeHit As OperationalResult(Of String) = _ipaApi.GetTemplateDoctypHit(doc_template_to_check.doctypesID, selectedTemplateID)

                                    Dim templDoctypeMetadata As New List(Of DocTypeTemplates_Object)
                                    Dim templHitEmpty As Boolean = True
                                    ' Without rules for this doctype and template, the document
                                    ' gets status 1222910 and is saved at once with its text.
                                    ' Continue For then skips the shared status comparison at the
                                    ' end, so this is the document's only write.
                                    If templDoctypeHit.ResultObjectList.Count = 0 Then
                                        templHitEmpty = True

                                        If templHitEmpty Then
                                            doc_template_to_check.status = 1222910
                                            docText = _ipaApi.GetDocText(doc)
                                            Dim makeTemplOps As OperationalResult(Of String) = _ipaApi.EditDoc(doc_template_to_check.ID, doc_template_to_check, docText)
                                            If makeTemplOps.Success Then
                                                Logger.Trace(StringDecoder.Decrypt("", 60154) & lastID & StringDecoder.Decrypt("", 59747) & makeTemplOps.Success)
                                            Else
                                                Logger.Trace(StringDecoder.Decrypt("", 59956) & lastID & StringDecoder.Decrypt("", 59747) & makeTemplOps.HasError)
                                                Logger.Trace(StringDecoder.Decrypt("", 60008) & lastID & StringDecoder.Decrypt("", 59747) & makeTemplOps.HasException)
                                                Logger.Trace(StringDecoder.Decrypt("", 60311) & lastID & StringDecoder.Decrypt("", 59747) & makeTemplOps.ExceptionMessage)
                                            End If
                                        End If
                                        Continue For

                                    Else
                                        ' Rows are copied into a local list that the per-field
                                        ' selection below scans once for every metadata
                                        ' definition.
                                        For Each templMetadataObject In templDoctypeHit.ResultObjectList
                                            templDoctypeMetadata.Add(templMetadataObject)
                                        Next
                                        If templDoctypeHit.ResultObjectList.Count <> 0 Then
                                            docText = _ipaApi.GetDocText(doc)
                                            ' An empty or missing text leaves the document
                                            ' unchanged through the Continue For further down, so
                                            ' it stays in the queue.
                                            Dim fullText As String = docText.text
                                            If Not String.IsNullOrEmpty(fullText) Then
                                                fullText = fullText.Replace("\ ([0-9][0-9][0-9])", ".$1").Replace("\([0-9][0-9][0-9])", ".$1")

                                                ' Stored values are read once per document and used
                                                ' to skip fields that already hold a non-empty
                                                ' value. Values written during this pass are not
                                                ' seen until the re-read after the loop.
                                                Dim currentValues = _ipaApi.GetAllWerteForDocID(doc)
                                                For Each metadatapair In metadatasOfDocType.ResultObjectList
                                                    ' Only fields with datentyp up to 3, or exactly 5,
                                                    ' are filled here; the later completeness check
                                                    ' looks only at values up to 3.
                                                    If metadatapair.datentyp <= 3 Or metadatapair.datentyp = 5 Then
                                                        Dim hasItAlready As Boolean = False
                                                        For Each wert In currentValues.ResultObjectList
                                                            ' A field counts as present only if a stored row for
                                                            ' its metadata ID has non-empty text; an empty
                                                            ' stored row is treated as missing and filled again.
                                                            If wert.metadataID = metadatapair.ID AndAlso Not String.IsNullOrEmpty(wert.wert) Then
                                                                hasItAlready = True
                                                                Exit For
                                                            End If
                                                        Next

                                                        If Not hasItAlready Then

                                                            ' before and after select the mode for this field.
                                                            ' Both False means regular-expression matching over
                                                            ' every collected rule, before True means an OCR key
                                                            ' lookup, and after True means the rule's text is
                                                            ' itself the value. The code never sets both to
                                                            ' True.
                                                            Dim before As Boolean = False
                                                            Dim after As Boolean = False
                                                            Dim templDoctypeMetadataRendered As New List(Of DocTypeTemplates_Object)

                                                            ' Rules are scanned in stored order and ordinary
                                                            ' rules accumulate. The first special rule for the
                                                            ' field clears what was collected, becomes the only
                                                            ' rule and ends the scan, so a special rule always
                                                            ' replaces ordinary ones for the same field.
                                                            For Each regexToCheck In templDoctypeMetadata
                                                                If metadatapair.ID = regexToCheck.MetadataID Then
                                                                    ' Before and After both equal to "_" mark a
                                                                    ' literal-text rule.
                                                                    If regexToCheck.Before = "_" AndAlso regexToCheck.After = "_" Then
                                                                        before = False
                                                                        after = True

                                                                        templDoctypeMetadataRendered.Clear()
                                                                        templDoctypeMetadataRendered.Add(regexToCheck)
                                                                        Exit For
                                                                    Else


                                                                        ' A "#" at the start of either Before or After marks
                                                                        ' an OCR rule. Anything else is an ordinary regex
                                                                        ' rule and is kept alongside the other regex rules
                                                                        ' for this field.
                                                                        If Not regexToCheck.Before.StartsWith("#") AndAlso Not regexToCheck.After.StartsWith("#") Then
                                                                            templDoctypeMetadataRendered.Add(regexToCheck)
                                                                        Else
                                                                            after = False
                                                                            before = True
                                                                            templDoctypeMetadataRendered.Clear()
                                                                            templDoctypeMetadataRendered.Add(regexToCheck)
                                                                            Exit For
                                                                        End If

                                                                    End If
                                                                End If
                                                            Next

                                                            ' Highest weight comes first, so in regex mode the
                                                            ' first rule that matches and writes wins, because
                                                            ' each write path leaves the loop with Exit For.
                                                            templDoctypeMetadataRendered = templDoctypeMetadataRendered.OrderByDescending(Function(x) x.Weight).ToList()

                                                            ' The OCR copy goes to the temp folder under the
                                                            ' document's original file name, with any
                                                            ' directories removed. It is downloaded on first
                                                            ' need and deleted after each field, so the next OCR
                                                            ' field downloads it again.
                                                            Dim filenamePDF As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(doc_template_to_check.originalname))
                                                            For Each regexToCheck In templDoctypeMetadataRendered
                                                                If Not before AndAlso Not after Then


                                                                    ' Regex.Match returns an unsuccessful Match rather
                                                                    ' than Nothing when there is no hit. Asking for a
                                                                    ' group number the pattern lacks yields an empty
                                                                    ' group, so the reads below get empty strings
                                                                    ' instead of failing.
                                                                    Dim docHit = Regex.Match(fullText, regexToCheck.RegexDescription)

                                                                    ' This block only reads and logs the groups. The
                                                                    ' write decision below reads docHit.Groups directly,
                                                                    ' so a failure here is just logged.
                                                                    Try
                                                                        Dim complHit As String = docHit.Groups(0).Value
                                                                        Dim weight As String = docHit.Groups(1).Value
                                                                        Dim hitbefore As String = docHit.Groups(2).Value
                                                                        Dim hitafter As String = docHit.Groups(3).Value

                                                                        ' A pattern may have a second alternative whose
                                                                        ' groups are 4 to 6. With exactly seven groups
                                                                        ' (group 0 plus six) and group 2 empty, the second
                                                                        ' set is logged instead. For example,
                                                                        ' (a)(b)(c)|(d)(e)(f) matching on its right branch
                                                                        ' leaves groups 1 to 3 empty and fills 4 to 6.
                                                                        If String.IsNullOrEmpty(hitbefore) AndAlso docHit.Groups.Count = 7 Then
                                                                            weight = docHit.Groups(4).Value
                                                                            hitbefore = docHit.Groups(5).Value
                                                                            hitafter = docHit.Groups(6).Value
                                                                        End If

                                                                        Logger.Debug(StringDecoder.Decrypt("", 62546) & complHit)
                                                                        Logger.Debug(StringDecoder.Decrypt("", 58598) & weight)
                                                                        Logger.Debug(StringDecoder.Decrypt("", 60114) & hitbefore)
                                                                        Logger.Debug(StringDecoder.Decrypt("", 61189) & hitafter)
                                                                    Catch ex As Exception
                                                                        Logger.Debug(StringDecoder.Decrypt("", 61453) & ex.Message)
                                                                    End Try
                                                                    ' In VB, AndAlso binds tighter than Or, so this
                                                                    ' reads as a successful match with group 2 filled,
                                                                    ' or a successful match with group 5 filled. Group 2
                                                                    ' carries the value for the first alternative and
                                                                    ' group 5 for the second.
                                                                    If docHit.Success AndAlso Not String.IsNullOrEmpty(docHit.Groups(2).Value) Or
                                                                        docHit.Success AndAlso Not String.IsNullOrEmpty(docHit.Groups(5).Value) Then

                                                                        ' Group 2 takes precedence. When it is filled the
                                                                        ' value is written and Exit For leaves the rule
                                                                        ' loop, so the group 5 block runs only when group 2
                                                                        ' is empty.
                                                                        If Not String.IsNullOrEmpty(docHit.Groups(2).Value) Then
                                                                            metadatapair.wert = docHit.Groups(2).Value

                                                                            ' The datatype is looked up in the doctype
                                                                            ' definitions by the rule's MetadataID. If none
                                                                            ' matches, Datum is assumed, which writes the raw
                                                                            ' string.
                                                                            Dim met_datentyp As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                                            For Each metadata In metadatasOfDocType.ResultObjectList
                                                                                If metadata.ID = regexToCheck.MetadataID Then
                                                                                    met_datentyp = metadata.datentyp
                                                                                    Exit For
                                                                                End If
                                                                            Next

                                                                            Dim dummy = New OperationalResult(Of String)
                                                                            dummy.Success = False
                                                                            Try
                                                                                ' A datatype with no case here writes nothing, yet
                                                                                ' the Exit For after the Select still ends the rule
                                                                                ' loop for this field.
                                                                                Select Case met_datentyp

                                                                                    Case DocTypeMetadataObject.Datentyp.Zahlenwert
                                                                                        ' FormatNumber converts the captured text to a
                                                                                        ' number and formats it with the current culture's
                                                                                        ' defaults; under en-US, "1234.5" becomes
                                                                                        ' "1,234.50". Text that cannot be converted throws
                                                                                        ' into the Catch, which logs and stops trying
                                                                                        ' further rules for this field.
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, FormatNumber(docHit.Groups(2).Value))

                                                                                    Case DocTypeMetadataObject.Datentyp.Zeichenkette
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, docHit.Groups(2).Value)

                                                                                    Case DocTypeMetadataObject.Datentyp.Liste
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, docHit.Groups(2).Value)

                                                                                    Case DocTypeMetadataObject.Datentyp.Datum
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, docHit.Groups(2).Value)


                                                                                End Select
                                                                                Exit For
                                                                            Catch ex As Exception
                                                                                Logger.Error(StringDecoder.Decrypt("", 60798))
                                                                                Exit For
                                                                            End Try
                                                                        End If

                                                                        ' Mirrors the group 2 path for the second
                                                                        ' alternative's value in group 5, with the same
                                                                        ' datatype lookup and the same early exit.
                                                                        If Not String.IsNullOrEmpty(docHit.Groups(5).Value) Then
                                                                            metadatapair.wert = docHit.Groups(5).Value

                                                                            Dim met_datentyp As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                                            For Each metadata In metadatasOfDocType.ResultObjectList
                                                                                If metadata.ID = regexToCheck.MetadataID Then
                                                                                    met_datentyp = metadata.datentyp
                                                                                    Exit For
                                                                                End If
                                                                            Next

                                                                            Dim dummy = New OperationalResult(Of String)
                                                                            dummy.Success = False
                                                                            Try
                                                                                Select Case met_datentyp

                                                                                    Case DocTypeMetadataObject.Datentyp.Zahlenwert
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, FormatNumber(docHit.Groups(5).Value))

                                                                                    Case DocTypeMetadataObject.Datentyp.Zeichenkette
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, docHit.Groups(5).Value)

                                                                                    Case DocTypeMetadataObject.Datentyp.Liste
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, docHit.Groups(5).Value)

                                                                                    Case DocTypeMetadataObject.Datentyp.Datum
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, docHit.Groups(5).Value)

                                                                                End Select
                                                                                Exit For
                                                                            Catch ex As Exception
                                                                                Logger.Error(StringDecoder.Decrypt("", 60798))
                                                                                Exit For
                                                                            End Try
                                                                        End If

                                                                    End If

                                                                ElseIf before AndAlso Not after Then
                                                                    ' The file is downloaded only if a copy is not
                                                                    ' already in the temp folder.
                                                                    If Not File.Exists(filenamePDF) Then
                                                                        _ipaApi.GetFileFromCloudDocStore(doc, filenamePDF)
                                                                    End If

                                                                    ' The OCR routine receives the file path, the
                                                                    ' connections folder under AppPath and one further
                                                                    ' decoded string, and returns its extracted fields
                                                                    ' in ResultObjectList.
                                                                    Dim ocrPairs As OperationalResult(Of String) = OCR_routines.GetKeyValuePairs(filenamePDF, AppPath & "\connections\", StringDecoder.Decrypt("", 62546))
                                                                    If ocrPairs.Success Then
                                                                        ' foundkvp starts blank, so if no key matches, its
                                                                        ' name and value stay empty and the check below
                                                                        ' fails.
                                                                        Dim foundkvp = New ExtractedField

                                                                        For Each pair In ocrPairs.ResultObjectList
                                                                            Dim keyValuePair As New ExtractedField
                                                                            keyValuePair.name = pair.name
                                                                            keyValuePair.value = pair.value
                                                                            keyValuePair.type = pair.type
                                                                            keyValuePair.publicName = pair.publicName
                                                                            keyValuePair.accuracy = pair.accuracy
                                                                            keyValuePair.isStrong = pair.isStrong

                                                                            ' In OCR mode, RegexDescription holds a field name,
                                                                            ' compared exactly and case-sensitively; the first
                                                                            ' field with that name is taken.
                                                                            If keyValuePair.name = regexToCheck.RegexDescription Then
                                                                                foundkvp.name = keyValuePair.name
                                                                                foundkvp.value = keyValuePair.value
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        ' Both name and value must be non-empty; a key found
                                                                        ' with an empty value writes nothing.
                                                                        If Not String.IsNullOrEmpty(foundkvp.name) AndAlso Not String.IsNullOrEmpty(foundkvp.value) Then
                                                                            metadatapair.wert = foundkvp.value

                                                                            Dim met_datentyp As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                                            For Each metadata In metadatasOfDocType.ResultObjectList
                                                                                If metadata.ID = regexToCheck.MetadataID Then
                                                                                    met_datentyp = metadata.datentyp
                                                                                    Exit For
                                                                                End If
                                                                            Next

                                                                            Dim dummy = New OperationalResult(Of String)
                                                                            dummy.Success = False
                                                                            Try
                                                                                Select Case met_datentyp

                                                                                    Case DocTypeMetadataObject.Datentyp.Zahlenwert
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, FormatNumber(foundkvp.value))

                                                                                    Case DocTypeMetadataObject.Datentyp.Waehrung

                                                                                        ' Currency text is stripped to digits, dots and
                                                                                        ' commas, then formatted with two decimals, a
                                                                                        ' leading zero and digit grouping. Under en-US, "EUR
                                                                                        ' 1234.5" becomes "1234.5" and then "1,234.50".
                                                                                        Dim foundAmount As String = Regex.Replace(foundkvp.value, "[^\d.,]", "")
                                                                                        foundAmount = FormatNumber(foundAmount, 2, TriState.True, TriState.UseDefault, TriState.True)


                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, foundAmount)

                                                                                    Case DocTypeMetadataObject.Datentyp.Liste, DocTypeMetadataObject.Datentyp.Zeichenkette
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, foundkvp.value)

                                                                                    Case DocTypeMetadataObject.Datentyp.Datum
                                                                                        _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, foundkvp.value)

                                                                                End Select
                                                                                Exit For
                                                                            Catch ex As Exception
                                                                                Logger.Error(StringDecoder.Decrypt("", 61446))
                                                                                Exit For
                                                                            End Try

                                                                        End If
                                                                    End If

                                                                ElseIf Not before AndAlso after Then

                                                                    'Replace Pure Text instead of a regular Expression by your Awesome Own :D 

                                                                    metadatapair.wert = regexToCheck.RegexDescription
                                                                    ' In literal mode the rule's RegexDescription has
                                                                    ' just been copied as the value. The datatype lookup
                                                                    ' keeps the same Datum default as the other modes.
                                                                    Dim met_datentyp As DocTypeMetadataObject.Datentyp = DocTypeMetadataObject.Datentyp.Datum
                                                                    For Each metadata In metadatasOfDocType.ResultObjectList
                                                                        If metadata.ID = regexToCheck.MetadataID Then
                                                                            met_datentyp = metadata.datentyp
                                                                            Exit For
                                                                        End If
                                                                    Next

                                                                    Dim dummy = New OperationalResult(Of String)
                                                                    dummy.Success = False
                                                                    ' Unlike the other modes there is no Exit For here,
                                                                    ' but the rule list holds only this one entry, so
                                                                    ' the loop ends anyway. This Select is the only one
                                                                    ' with a Wert case, and a failure is logged without
                                                                    ' stopping anything else.
                                                                    Try
                                                                        Select Case met_datentyp

                                                                            Case DocTypeMetadataObject.Datentyp.Zahlenwert
                                                                                _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, FormatNumber(metadatapair.wert))

                                                                            Case DocTypeMetadataObject.Datentyp.Zeichenkette
                                                                                _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, CStr(metadatapair.wert))

                                                                            Case DocTypeMetadataObject.Datentyp.Liste
                                                                                _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, CStr(metadatapair.wert))

                                                                            Case DocTypeMetadataObject.Datentyp.Datum
                                                                                _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, CStr(metadatapair.wert))

                                                                            Case DocTypeMetadataObject.Datentyp.Wert
                                                                                _ipaApi.EditWertForMetadataAndDoc(regexToCheck.MetadataID, doc, CStr(metadatapair.wert))
                                                                        End Select
                                                                    Catch ex As Exception
                                                                        Logger.Error(StringDecoder.Decrypt("", 61153))
                                                                    End Try

                                                                End If
                                                            Next

                                                            ' The temp copy is removed once each field is done,
                                                            ' whichever mode ran.
                                                            If File.Exists(filenamePDF) Then
                                                                File.Delete(filenamePDF)
                                                            End If
                                                        End If

                                                    End If
                                                Next
                                                ' The values are re-read after the writes so the
                                                ' completeness check sees the values stored during
                                                ' this pass.
                                                currentValues = _ipaApi.GetAllWerteForDocID(doc)
                                                Dim allRequeredSets = True
                                                For Each curWert In currentValues.ResultObjectList
                                                    ' Only stored values with datentyp up to 3 count as
                                                    ' required. One empty value gives status 1222950;
                                                    ' otherwise the status becomes 1222990.
                                                    If curWert.datentyp <= 3 Then
                                                        If String.IsNullOrEmpty(curWert.wert) Then
                                                            allRequeredSets = False
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                                ' Captured just before the new status is set, so the
                                                ' comparison below can tell whether the status
                                                ' actually changed.
                                                oldStatus = doc_template_to_check.status
                                                If Not allRequeredSets Then
                                                    doc_template_to_check.status = 1222950
                                                Else
                                                    doc_template_to_check.status = 1222990
                                                End If
                                            Else
                                                Continue For
                                            End If
                                        Else
                                            Continue For
                                        End If
                                    End If
                                End If

                                Dim makeDocOps As OperationalResult(Of String) = Nothing

                                ' EditDoc runs only on a status change. A document whose status
                                ' ends where it started is not rewritten, although any field
                                ' values found were already saved one by one.
                                If doc_template_to_check.status <> oldStatus Then
                                    ' The document record is saved together with the text fetched
                                    ' earlier for this document.
                                    makeDocOps = _ipaApi.EditDoc(doc_template_to_check.ID, doc_template_to_check, docText)
                                    If makeDocOps.Success Then
                                        Logger.Trace(StringDecoder.Decrypt("", 60154) & lastID & StringDecoder.Decrypt("", 59747) & makeDocOps.Success)
                                    Else
                                        Logger.Trace(StringDecoder.Decrypt("", 59956) & lastID & StringDecoder.Decrypt("", 59747) & makeDocOps.HasError)
                                        Logger.Trace(StringDecoder.Decrypt("", 60008) & lastID & StringDecoder.Decrypt("", 59747) & makeDocOps.HasException)
                                        Logger.Trace(StringDecoder.Decrypt("", 60311) & lastID & StringDecoder.Decrypt("", 59747) & makeDocOps.ExceptionMessage)
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' Any exception in a cycle ends that cycle's pass through the batch; the
                        ' remaining documents are picked up again after the next sleep.
                        Logger.Error(ex, StringDecoder.Decrypt("", 62002) & lastID & StringDecoder.Decrypt("", 59747))
                    End Try

                Loop
            Catch ex As Exception
                ' Reached only for exceptions outside the inner Try, such as from the opening
                ' debug log call; the outer Do then restarts the polling loop.
                Logger.Error(ex, StringDecoder.Decrypt("", 60618) & lastID & StringDecoder.Decrypt("", 59747))
                Logger.Trace(ex, StringDecoder.Decrypt("", 59788) & lastID & StringDecoder.Decrypt("", 59747) & ex.Message)
            End Try
        Loop
    End Sub

End Class
