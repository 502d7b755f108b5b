' Reads and writes two account-scoped tables through ExecuteSql: template rows, and matching rows
' that link a document ID to a template ID with a confidence. Each reader builds one SQL string
' containing the current AccountID and sends it with the argument 1. It then cuts the flat string
' list in ResultList into fixed-width rows, turning each row into a Template_Object (9 columns) or
' a TemplateMatch_Object (5 columns) that is added to ResultObjectList. Writers send INSERT,
' UPDATE or DELETE with the argument 2 and return ExecuteSql's result unchanged. Readers clear
' ResultList before their final return, so callers read objects rather than raw strings.
Imports System.Globalization
Imports pelvozo

Partial Public Class IPA_API


#Region "COVer"


    ''' <summary>
    ''' Returns templates that have no anchor regions set but do carry a reference header text. With
    ''' OnlyActive True it also requires active=1; otherwise active and inactive rows both come
    ''' back. Unlike the other template readers, it also includes rows whose inv_accountID is NULL
    ''' alongside the current account's rows.
    ''' </summary>
    Public Function GetAllTemplatesWithoutAnchorsButRefHeadertext(OnlyActive As Boolean) As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Try
            Dim returnlist As List(Of String)
            If OnlyActive = False Then
                ' A template qualifies when all six ROI columns are NULL or zero (ISNULL maps NULL
                ' to 0 before comparing) and refHeadertext is neither NULL nor empty. The same
                ' test is repeated in both the account branch and the NULL-account branch of the
                ' OR.
                ReturnOp = ExecuteSql("SELECT * FROM IPA_Templates WHERE ((inv_accountID = " & AccountID & " AND ISNULL(anchor1ROI1,0) = '0' AND ISNULL(anchor1ROI2,0) = '0' AND ISNULL(anchor2ROI1,0) = '0' AND ISNULL(anchor2ROI2,0) = '0' AND ISNULL(refHeadertextAnchorROI1,0) = '0' AND ISNULL(refHeadertextAnchorROI2,0) = '0' AND ISNULL(refHeadertext,'') <> '') OR (inv_accountID IS NULL AND ISNULL(anchor1ROI1,0) = '0' AND ISNULL(anchor1ROI2,0) = '0' AND ISNULL(anchor2ROI1,0) = '0' AND ISNULL(anchor2ROI2,0) = '0' AND ISNULL(refHeadertextAnchorROI1,0) = '0' AND ISNULL(refHeadertextAnchorROI2,0) = '0' AND ISNULL(refHeadertext,'') <> '')) ", 1)
                returnlist = ReturnOp.ResultList
            Else
                ' Same query as above, with active=1 added inside both OR branches, so the filter
                ' applies to account rows and shared rows alike.
                ReturnOp = ExecuteSql("SELECT * FROM IPA_Templates WHERE ((inv_accountID = " & AccountID & " AND ISNULL(anchor1ROI1,0) = '0' AND ISNULL(anchor1ROI2,0) = '0' AND ISNULL(anchor2ROI1,0) = '0' AND ISNULL(anchor2ROI2,0) = '0' AND ISNULL(refHeadertextAnchorROI1,0) = '0' AND ISNULL(refHeadertextAnchorROI2,0) = '0' AND ISNULL(refHeadertext,'') <> '' AND active=1) OR (inv_accountID IS NULL AND ISNULL(anchor1ROI1,0) = '0' AND ISNULL(anchor1ROI2,0) = '0' AND ISNULL(anchor2ROI1,0) = '0' AND ISNULL(anchor2ROI2,0) = '0' AND ISNULL(refHeadertextAnchorROI1,0) = '0' AND ISNULL(refHeadertextAnchorROI2,0) = '0' AND ISNULL(refHeadertext,'') <> '' AND active=1)) ", 1)
                returnlist = ReturnOp.ResultList
            End If

            ' On a failed query the result goes back as ExecuteSql built it, skipping the row
            ' parsing and the ResultList.Clear at the end.
            If ReturnOp.Success = False Then
                Return ReturnOp
            End If

            ' ResultList holds every column of every row in one flat sequence, and row k starts at
            ' index 9*k. Example: 18 strings give numobjects 2, and the second template reads
            ' indexes 9 to 17.
            If returnlist.Count > 0 Then
                ' Indexes 0 to 7 of each nine-column row are mapped and index 8 is skipped. The
                ' mapping is positional over SELECT *, so any change to the table's column order
                ' shifts every field.
                Dim numprops As Integer = 9
                ' The count is exact when the list length is a multiple of 9, as it is when every
                ' row is complete.
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.Template_Object
                    ' If an assignment throws, control jumps to the Catch. Templates already added
                    ' stay in ResultObjectList.
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.Name = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.RefHeadertext = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.RefFulltext = returnlist.Item(3 + (numprops * countobjects))
                    dbobj.anker1 = returnlist.Item(4 + (numprops * countobjects))
                    dbobj.anker2 = returnlist.Item(5 + (numprops * countobjects))
                    dbobj.active = returnlist.Item(6 + (numprops * countobjects))
                    dbobj.doctypeID = returnlist.Item(7 + (numprops * countobjects))

                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If
        Catch ex As Exception
            ' An exception anywhere in the Try marks the result as failed but keeps the objects
            ' built so far. Execution then continues to the Clear and the return below.
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try
        ' The raw strings are dropped both on success and after an exception, so callers see only
        ' ResultObjectList.
        ReturnOp.ResultList.Clear()
        Return ReturnOp
    End Function

    ''' <summary>
    ''' Returns the current account's templates whose refHeadertext occurs inside the given header
    ''' text. The LIKE is reversed: the input is the subject and '%'+refHeadertext+'%' is the
    ''' pattern.
    ''' </summary>
    Public Function GetTemplateMatchesForHeadertext(Headertext As String) As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Try
            ' The input passes through EscapeSql before it is placed between quotes. The stored
            ' refHeadertext is used as a pattern as it stands, so % or _ inside it act as
            ' wildcards, and an empty refHeadertext gives '%%', which matches any header text.
            ' Rows with a NULL inv_accountID are not returned here.
            ReturnOp = ExecuteSql("SELECT * FROM IPA_Templates WHERE inv_accountID = " & AccountID & " AND '" & EscapeSql(Headertext) & "' like '%'+refHeadertext+'%' ", 1)

            If ReturnOp.Success = False Then
                Return ReturnOp
            End If
            Dim returnlist As List(Of String) = ReturnOp.ResultList
            If returnlist.Count > 0 Then
                Dim numprops As Integer = 9
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.Template_Object
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.Name = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.RefHeadertext = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.RefFulltext = returnlist.Item(3 + (numprops * countobjects))
                    dbobj.anker1 = returnlist.Item(4 + (numprops * countobjects))
                    dbobj.anker2 = returnlist.Item(5 + (numprops * countobjects))
                    dbobj.active = returnlist.Item(6 + (numprops * countobjects))
                    dbobj.doctypeID = returnlist.Item(7 + (numprops * countobjects))

                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If
        Catch ex As Exception
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try
        ReturnOp.ResultList.Clear()
        Return ReturnOp
    End Function

    ''' <summary>
    ''' Same reversed-LIKE search as GetTemplateMatchesForHeadertext, but against refFulltext.
    ''' Example: a Fulltext of "Invoice No. 42 total" matches a template whose refFulltext is "No.
    ''' 42".
    ''' </summary>
    Public Function GetTemplateMatchesForFulltext(Fulltext As String) As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Try
            ReturnOp = ExecuteSql("SELECT * FROM IPA_Templates WHERE inv_accountID = " & AccountID & " AND '" & EscapeSql(Fulltext) & "' like '%'+refFulltext+'%' ", 1)

            If ReturnOp.Success = False Then
                Return ReturnOp
            End If
            Dim returnlist As List(Of String) = ReturnOp.ResultList
            If returnlist.Count > 0 Then
                Dim numprops As Integer = 9
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.Template_Object
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.Name = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.RefHeadertext = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.RefFulltext = returnlist.Item(3 + (numprops * countobjects))
                    dbobj.anker1 = returnlist.Item(4 + (numprops * countobjects))
                    dbobj.anker2 = returnlist.Item(5 + (numprops * countobjects))
                    dbobj.active = returnlist.Item(6 + (numprops * countobjects))
                    dbobj.doctypeID = returnlist.Item(7 + (numprops * countobjects))

                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If

        Catch ex As Exception
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try
        ReturnOp.ResultList.Clear()
        Return ReturnOp
    End Function

    ''' <summary>
    ''' Matches in two stages: SQL selects the account's templates whose two anchors both have a
    ''' position, then the loop after the Try keeps only those whose anchor texts both occur in
    ''' Fulltext.
    ''' </summary>
    Public Function GetTemplateMatchesForBothAnkers(Fulltext As String) As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Dim contendList As List(Of Object)


        Try
            ' An anchor has a position when at least one of its two ROI columns is non-NULL and
            ' non-zero. Anchor 1 and anchor 2 must each pass this test.
            ReturnOp = ExecuteSql("SELECT * FROM IPA_Templates WHERE inv_accountID = " & AccountID & " AND (not isnull(anchor1ROI1,0) = 0 OR not isnull(anchor1ROI2,0) = 0) AND (not isnull(anchor2ROI1,0) = 0 OR not isnull(anchor2ROI2,0) = 0)", 1)

            If ReturnOp.Success = False Then
                Return ReturnOp
            End If

            Dim returnlist As List(Of String) = ReturnOp.ResultList
            If returnlist.Count > 0 Then
                Dim numprops As Integer = 9
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.Template_Object
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.Name = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.RefHeadertext = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.RefFulltext = returnlist.Item(3 + (numprops * countobjects))
                    dbobj.anker1 = returnlist.Item(4 + (numprops * countobjects))
                    dbobj.anker2 = returnlist.Item(5 + (numprops * countobjects))
                    dbobj.active = returnlist.Item(6 + (numprops * countobjects))
                    dbobj.doctypeID = returnlist.Item(7 + (numprops * countobjects))

                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If

        Catch ex As Exception
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try

        ' The text filter runs after the Try, so it also runs on objects kept after an exception.
        ' It does not run after the early return on a failed query.
        ReturnOp.ResultList.Clear()
        contendList = New List(Of Object)
        For Each m As objects.Template_Object In ReturnOp.ResultObjectList
            ' Both anker1 and anker2 must be non-empty and appear in Fulltext, and String.Contains
            ' compares ordinally and case-sensitively. Example: with anker1 "IBAN" and anker2
            ' "Total", a template is kept only if Fulltext holds both words in exactly that case.
            ' If Fulltext is Nothing, Contains throws here, outside the Try, as soon as a template
            ' with both anchor texts set is reached.
            If Not String.IsNullOrEmpty(m.anker1) AndAlso Not String.IsNullOrEmpty(m.anker2) AndAlso ((Fulltext.Contains(m.anker1) And Fulltext.Contains(m.anker2))) Then
                contendList.Add(m)
                Continue For
            End If
        Next
        ReturnOp.ResultObjectList.Clear()
        ' The filtered list replaces ResultObjectList, so templates that fail the text test are
        ' not returned.
        ReturnOp.ResultObjectList = contendList

        Return ReturnOp
    End Function

    ''' <summary>
    ''' Returns every matching row of the current account, with no filter by document or template.
    ''' </summary>
    Public Function GetAllTemplateJoins() As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Try
            ReturnOp = ExecuteSql("SELECT * FROM IPA_TemplateMatching WHERE (inv_accountID = " & AccountID & ")", 1)

            If ReturnOp.Success = False Then
                Return ReturnOp
            End If
            Dim returnlist As List(Of String) = ReturnOp.ResultList
            If returnlist.Count > 0 Then
                ' Indexes 0 to 3 of each five-column row map to ID, docID, templateID and
                ' confidence, and index 4 is skipped. Example: 15 strings give three match
                ' objects.
                Dim numprops As Integer = 5
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.TemplateMatch_Object
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.docID = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.templateID = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.confidence = returnlist.Item(3 + (numprops * countobjects))
                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If
        Catch ex As Exception
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try
        ReturnOp.ResultList.Clear()
        Return ReturnOp
    End Function

    ''' <summary>
    ''' Looks up a template by ID, restricted to the current account. An ID that belongs to another
    ''' account, or to a NULL-account template, yields an empty ResultObjectList.
    ''' </summary>
    Public Function GetTemplateDetails(TemplateID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Try
            ReturnOp = ExecuteSql("SELECT * FROM IPA_Templates WHERE inv_accountID = " & AccountID & " AND ID = " & TemplateID & " ", 1)

            If ReturnOp.Success = False Then
                Return ReturnOp
            End If
            Dim returnlist As List(Of String) = ReturnOp.ResultList
            If returnlist.Count > 0 Then
                Dim numprops As Integer = 9
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.Template_Object
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.Name = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.RefHeadertext = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.RefFulltext = returnlist.Item(3 + (numprops * countobjects))
                    dbobj.anker1 = returnlist.Item(4 + (numprops * countobjects))
                    dbobj.anker2 = returnlist.Item(5 + (numprops * countobjects))
                    dbobj.active = returnlist.Item(6 + (numprops * countobjects))
                    dbobj.doctypeID = returnlist.Item(7 + (numprops * countobjects))

                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If
        Catch ex As Exception
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try
        ReturnOp.ResultList.Clear()
        Return ReturnOp
    End Function

    ''' <summary>
    ''' Inserts a matching row tagged with the current AccountID. tmatch.ID is not written.
    ''' </summary>
    Public Function AddTemplateMatch(tmatch As objects.TemplateMatch_Object) As pelvozo.logging.OperationalResult(Of String)
        ' en-GB formatting fixes the decimal separator as a point, so a confidence of 0.85 is
        ' written as 0.85 even where the thread culture would print 0,85. All values are sent as
        ' quoted literals for the database to convert.
        Dim Ci As CultureInfo = CultureInfo.CreateSpecificCulture("en-GB")
        Return ExecuteSql("INSERT INTO IPA_TemplateMatching (docID,templateID,confidence,inv_accountID) VALUES ('" & tmatch.docID & "','" & tmatch.templateID & "','" & tmatch.confidence.ToString(Ci) & "','" & AccountID & "')", 2)
    End Function
    ''' <summary>
    ''' Set obj.ID to the id number of the line to update
    ''' </summary>
    ''' <param name="tmatch"></param>
    ''' <returns></returns>
    Public Function EditTemplateMatch(tmatch As objects.TemplateMatch_Object) As pelvozo.logging.OperationalResult(Of String)
        ' Uses the same culture handling as AddTemplateMatch. The WHERE clause also requires the
        ' current AccountID, so an ID owned by another account updates no row.
        Dim Ci As CultureInfo = CultureInfo.CreateSpecificCulture("en-GB")
        Return ExecuteSql("UPDATE IPA_TemplateMatching SET docID = '" & tmatch.docID & "', templateID = '" & tmatch.templateID & "', confidence = '" & tmatch.confidence.ToString(Ci) & "' WHERE inv_accountID = " & AccountID & " AND ID = " & tmatch.ID & "", 2)
    End Function

    ''' <summary>
    ''' Deletes only within the current account, so an unknown or foreign ID deletes nothing.
    ''' </summary>
    Public Function DeleteTemplateMatch(MatchID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Return ExecuteSql("DELETE FROM IPA_TemplateMatching WHERE inv_accountID = " & AccountID & " AND ID = " & MatchID & "", 2)
    End Function

    Public Function GetTemplateJoins(docID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Dim ReturnOp As New logging.OperationalResult(Of String)
        Try
            ' ORDER BY confidence DESC puts the highest-confidence template first in
            ' ResultObjectList, so item 0 is the best match for the document.
            ReturnOp = ExecuteSql("SELECT * FROM IPA_TemplateMatching WHERE (inv_accountID = " & AccountID & " AND docID = " & docID & ") ORDER BY confidence DESC", 1)

            If ReturnOp.Success = False Then
                Return ReturnOp
            End If
            Dim returnlist As List(Of String) = ReturnOp.ResultList
            If returnlist.Count > 0 Then
                Dim numprops As Integer = 5
                Dim numobjects As Integer = returnlist.Count / numprops
                Dim countobjects As Integer = 0
                For xu As Integer = 1 To numobjects
                    Dim dbobj As New Global.ipa_api.sellenex.ipadbconnect.objects.TemplateMatch_Object
                    dbobj.ID = returnlist.Item(0 + (numprops * countobjects))
                    dbobj.docID = returnlist.Item(1 + (numprops * countobjects))
                    dbobj.templateID = returnlist.Item(2 + (numprops * countobjects))
                    dbobj.confidence = returnlist.Item(3 + (numprops * countobjects))
                    ReturnOp.ResultObjectList.Add(dbobj)
                    countobjects = countobjects + 1
                Next
            End If
        Catch ex As Exception
            ReturnOp.HasError = True
            ReturnOp.Success = False
            ReturnOp.HasException = True
            ReturnOp.ResultMessage = ex.Message
        End Try
        ' The early return on a failed query skips this Clear and leaves ResultList as ExecuteSql
        ' filled it.
        ReturnOp.ResultList.Clear()
        Return ReturnOp
    End Function

#End Region

End Class
