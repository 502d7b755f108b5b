' Loads Akte records from the database through ExecuteQuery, which hands back each row as seven
' consecutive strings in a flat ResultList, and rebuilds AkteObject instances from each group of
' seven into ResultObjectList. GetMyAkten runs five queries one after another, stops at the first
' failure and returns that query's result, then merges the objects of all five into a fresh result
' and passes them through NormalizeList. GetAllAkten runs a single account-scoped query and
' converts its rows the same way, while GetUsersInAkte returns its query result without
' conversion. All queries are filtered by the class's UserID or AccountID values.
Imports connect
Imports pelvozo
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Newtonsoft.Json

Partial Public Class IPA_API
    Public Function GetMyAkten() As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        ' The select list names the seven columns in the exact order the conversion loop reads
        ' them (offsets 0 to 6), so adding, removing or reordering a column here means changing
        ' every offset below. This query keeps rows owned by UserID whose ID is not returned by
        ' the subquery over the AkteObjectAccount join.
        Dim ownResult = ExecuteQuery("SELECT " & NameOf(AkteObject.Member.ID) & ", " & NameOf(AkteObject.Member.OwnerID) & ", " & NameOf(AkteObject.Member.Name) & ", " & NameOf(AkteObject.Member.Kommentar) & ", " & NameOf(AkteObject.Member.IsInRoom) & ", " & NameOf(AkteObject.Member.Access) & ", " & NameOf(AkteObject.Member.ParentID) & " FROM " & AkteObject._Table & " WHERE " & NameOf(AkteObject.Member.OwnerID) & " = " & CStr(UserID) & " AND " & NameOf(AkteObject.Member.ID) & " NOT IN (SELECT " & NameOf(AkteObject.Member.ID) & " FROM " & AkteObject._Table & " INNER JOIN " & AkteObjectAccount._Table & " ON " & AkteObjectAccount._Table & "." & NameOf(AkteObjectAccount.Member.ObjectID) & " = " & AkteObject._Table & "." & NameOf(AkteObject.Member.ID) & " WHERE " & AkteObjectAccount._Table & "." & NameOf(AkteObjectAccount.Member.AccountID) & " = " & ")", 1)
        If ownResult.Success = False Then
            ' Returns the failed query's own result rather than the method's result, so the caller
            ' sees that query's outcome and none of the later queries run.
            Return ownResult
        End If
        ' An empty result list skips conversion, leaving ResultObjectList of this query with no
        ' entries to merge later.
        If ownResult.ResultList.Count > 0 Then
            ' Seven is the number of selected columns, i.e. the stride between rows in the flat
            ' ResultList.
            Dim zwisch As Integer = 7
            ' Row count is the flat count divided by seven; for example 14 entries give 14 / 7 = 2
            ' rows, read at offsets 0 to 6 and 7 to 13.
            Dim länge = CInt(Math.Round(ownResult.ResultList.Count / zwisch))
            Dim ii = 0
            ' The loop variable i only counts iterations; ii carries the zero-based row index used
            ' in every offset.
            For i = 1 To länge
                Dim _akteObject = New AkteObject
                _akteObject.ID = ownResult.ResultList(0 + zwisch * ii)
                _akteObject.OwnerID = ownResult.ResultList(1 + zwisch * ii)
                _akteObject.Name = ownResult.ResultList(2 + zwisch * ii)
                _akteObject.Kommentar = ownResult.ResultList(3 + zwisch * ii)
                _akteObject.IsInRoom = ownResult.ResultList(4 + zwisch * ii)
                ' The column selected as Access at offset 5 is stored in the Zugriff property.
                _akteObject.Zugriff = ownResult.ResultList(5 + zwisch * ii)
                ' An empty ParentID column becomes -1; any other value is assigned as it came from
                ' the result list.
                If ownResult.ResultList(6 + zwisch * ii) = "" Then
                    _akteObject.ParentID = -1
                Else
                    _akteObject.ParentID = ownResult.ResultList(6 + zwisch * ii)
                End If
                ' Objects are collected on the query's own result and copied into the combined
                ' result only after all five queries have succeeded.
                ownResult.ResultObjectList.Add(_akteObject)
                ii += 1
            Next
        End If
        ' Second query: rows not owned by UserID whose ID appears in the subquery over the
        ' AkteObjectUser join; its conversion below uses the same seven-column layout.
        Dim sharedResult = ExecuteQuery("SELECT " & NameOf(AkteObject.Member.ID) & ", " & NameOf(AkteObject.Member.OwnerID) & ", " & NameOf(AkteObject.Member.Name) & ", " & NameOf(AkteObject.Member.Kommentar) & ", " & NameOf(AkteObject.Member.IsInRoom) & ", " & NameOf(AkteObject.Member.Access) & ", " & NameOf(AkteObject.Member.ParentID) & " FROM " & AkteObject._Table & " WHERE " & NameOf(AkteObject.Member.OwnerID) & " != " & CStr(UserID) & " AND " & NameOf(AkteObject.Member.ID) & " IN (SELECT " & NameOf(AkteObject.Member.ID) & " FROM " & AkteObject._Table & " INNER JOIN " & AkteObjectUser._Table & " ON " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.ObjectID) & " = " & AkteObject._Table & "." & NameOf(AkteObject.Member.ID) & " WHERE " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.UserID) & " = " & ")", 1)
        If sharedResult.Success = False Then
            Return sharedResult
        End If
        ' Same row conversion as for the owned records, applied to the second result set.
        If sharedResult.ResultList.Count > 0 Then
            Dim zwisch As Integer = 7
            Dim länge = CInt(Math.Round(sharedResult.ResultList.Count / zwisch))
            Dim ii = 0
            For i = 1 To länge
                Dim _akteObject = New AkteObject
                _akteObject.ID = sharedResult.ResultList(0 + zwisch * ii)
                _akteObject.OwnerID = sharedResult.ResultList(1 + zwisch * ii)
                _akteObject.Name = sharedResult.ResultList(2 + zwisch * ii)
                _akteObject.Kommentar = sharedResult.ResultList(3 + zwisch * ii)
                _akteObject.IsInRoom = sharedResult.ResultList(4 + zwisch * ii)
                _akteObject.Zugriff = sharedResult.ResultList(5 + zwisch * ii)
                If sharedResult.ResultList(6 + zwisch * ii) = "" Then
                    _akteObject.ParentID = -1
                Else
                    _akteObject.ParentID = sharedResult.ResultList(6 + zwisch * ii)
                End If
                sharedResult.ResultObjectList.Add(_akteObject)
                ii += 1
            Next
        End If
        ' Third query: rows owned by UserID whose ID appears in the subquery over the
        ' AkteObjectUser join.
        Dim ownSharedResult = ExecuteQuery("SELECT " & NameOf(AkteObject.Member.ID) & ", " & NameOf(AkteObject.Member.OwnerID) & ", " & NameOf(AkteObject.Member.Name) & ", " & NameOf(AkteObject.Member.Kommentar) & ", " & NameOf(AkteObject.Member.IsInRoom) & ", " & NameOf(AkteObject.Member.Access) & ", " & NameOf(AkteObject.Member.ParentID) & " FROM " & AkteObject._Table & " WHERE " & NameOf(AkteObject.Member.OwnerID) & " = " & CStr(UserID) & " AND " & NameOf(AkteObject.Member.ID) & " IN (SELECT " & NameOf(AkteObject.Member.ID) & " FROM " & AkteObject._Table & " INNER JOIN " & AkteObjectUser._Table & " ON " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.ObjectID) & " = " & AkteObject._Table & "." & NameOf(AkteObject.Member.ID) & " WHERE " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.UserID) & " = " & ")", 1)
        If ownSharedResult.Success = False Then
            Return ownSharedResult
        End If
        ' Same seven-column conversion for the third result set.
        If ownSharedResult.ResultList.Count > 0 Then
            Dim zwisch As Integer = 7
            Dim länge = CInt(Math.Round(ownSharedResult.ResultList.Count / zwisch))
            Dim ii = 0
            For i = 1 To länge
                Dim _akteObject = New AkteObject
                _akteObject.ID = ownSharedResult.ResultList(0 + zwisch * ii)
                _akteObject.OwnerID = ownSharedResult.ResultList(1 + zwisch * ii)
                _akteObject.Name = ownSharedResult.ResultList(2 + zwisch * ii)
                _akteObject.Kommentar = ownSharedResult.ResultList(3 + zwisch * ii)
                _akteObject.IsInRoom = ownSharedResult.ResultList(4 + zwisch * ii)
                _akteObject.Zugriff = ownSharedResult.ResultList(5 + zwisch * ii)
                If ownSharedResult.ResultList(6 + zwisch * ii) = "" Then
                    _akteObject.ParentID = -1
                Else
                    _akteObject.ParentID = ownSharedResult.ResultList(6 + zwisch * ii)
                End If
                ownSharedResult.ResultObjectList.Add(_akteObject)
                ii += 1
            Next
        End If
        ' Fourth query: rows not owned by UserID whose ID is in the AkteObjectUser subquery.
        Dim foreignSharedResult = ExecuteQuery("SELECT " & NameOf(AkteObject.Member.ID) & ", " & NameOf(AkteObject.Member.OwnerID) & ", " & NameOf(AkteObject.Member.Name) & ", " & NameOf(AkteObject.Member.Kommentar) & ", " & NameOf(AkteObject.Member.IsInRoom) & ", " & NameOf(AkteObject.Member.Access) & ", " & NameOf(AkteObject.Member.ParentID) & " FROM " & AkteObject._Table & " WHERE " & NameOf(AkteObject.Member.OwnerID) & " != " & CStr(UserID) & " AND " & NameOf(AkteObject.Member.ID) & " IN (SELECT " & NameOf(AkteObject.Member.ID) & " FROM " & AkteObject._Table & " INNER JOIN " & AkteObjectUser._Table & " ON " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.ObjectID) & " = " & AkteObject._Table & "." & NameOf(AkteObject.Member.ID) & " WHERE " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.UserID) & " = " & ")", 1)
        If foreignSharedResult.Success = False Then
            Return foreignSharedResult
        End If
        ' Same seven-column conversion for the fourth result set.
        If foreignSharedResult.ResultList.Count > 0 Then
            Dim zwisch As Integer = 7
            Dim länge = CInt(Math.Round(foreignSharedResult.ResultList.Count / zwisch))
            Dim ii = 0
            For i = 1 To länge
                Dim _akteObject = New AkteObject
                _akteObject.ID = foreignSharedResult.ResultList(0 + zwisch * ii)
                _akteObject.OwnerID = foreignSharedResult.ResultList(1 + zwisch * ii)
                _akteObject.Name = foreignSharedResult.ResultList(2 + zwisch * ii)
                _akteObject.Kommentar = foreignSharedResult.ResultList(3 + zwisch * ii)
                _akteObject.IsInRoom = foreignSharedResult.ResultList(4 + zwisch * ii)
                _akteObject.Zugriff = foreignSharedResult.ResultList(5 + zwisch * ii)
                If foreignSharedResult.ResultList(6 + zwisch * ii) = "" Then
                    _akteObject.ParentID = -1
                Else
                    _akteObject.ParentID = foreignSharedResult.ResultList(6 + zwisch * ii)
                End If
                foreignSharedResult.ResultObjectList.Add(_akteObject)
                ii += 1
            Next
        End If
        ' The fifth query text is built from UserID and AccountID; its result is expected in the
        ' same seven-column layout, since the loop below reads it with the same offsets.
        Dim accountResult = ExecuteQuery("" & CStr(UserID) & "" & CStr(AccountID) & "", 1)
        If accountResult.Success = False Then
            Return accountResult
        End If
        ' Same seven-column conversion for the fifth result set.
        If accountResult.ResultList.Count > 0 Then
            Dim zwisch As Integer = 7
            Dim länge = CInt(Math.Round(accountResult.ResultList.Count / zwisch))
            Dim ii = 0
            For i = 1 To länge
                Dim _akteObject = New AkteObject
                _akteObject.ID = accountResult.ResultList(0 + zwisch * ii)
                _akteObject.OwnerID = accountResult.ResultList(1 + zwisch * ii)
                _akteObject.Name = accountResult.ResultList(2 + zwisch * ii)
                _akteObject.Kommentar = accountResult.ResultList(3 + zwisch * ii)
                _akteObject.IsInRoom = accountResult.ResultList(4 + zwisch * ii)
                _akteObject.Zugriff = accountResult.ResultList(5 + zwisch * ii)
                If accountResult.ResultList(6 + zwisch * ii) = "" Then
                    _akteObject.ParentID = -1
                Else
                    _akteObject.ParentID = accountResult.ResultList(6 + zwisch * ii)
                End If
                accountResult.ResultObjectList.Add(_akteObject)
                ii += 1
            Next
        End If
        ' The merge order is shared, own, own-shared, foreign-shared, then account results, which
        ' differs from the order the queries ran; anything that depends on list position sees this
        ' order.
        For Each _akteObject In sharedResult.ResultObjectList
            result.ResultObjectList.Add(_akteObject)
        Next
        For Each _akteObject In ownResult.ResultObjectList
            result.ResultObjectList.Add(_akteObject)
        Next
        For Each _akteObject In ownSharedResult.ResultObjectList
            result.ResultObjectList.Add(_akteObject)
        Next
        For Each _akteObject In foreignSharedResult.ResultObjectList
            result.ResultObjectList.Add(_akteObject)
        Next
        For Each _akteObject In accountResult.ResultObjectList
            result.ResultObjectList.Add(_akteObject)
        Next
        ' Success is set only here, after all five queries succeeded; only ResultObjectList is
        ' filled, and the raw string lists of the five queries are not copied into this result.
        result.Success = True
        ' The merged list is replaced by what NormalizeList returns for it.
        result.ResultObjectList = NormalizeList(Of Object)(result.ResultObjectList)
        Return result
    End Function
    '   Get all users that has access to aktenobject

    Public Function GetUsersInAkte(AkteID As Integer) As OperationalResult(Of String)

        ' Each row holds the UserID column followed by the literal text produced by
        ' NameOf(PrimaryKeys.User), so the returned ResultList has two entries per user. The
        ' filter combines the class's AccountID with the given AkteID on the joined AkteObjectUser
        ' and AkteObject tables. The result is returned without conversion into objects.
        Return ExecuteQuery("SELECT " & NameOf(AkteObjectUser.Member.UserID) &
                              ",'" & NameOf(PrimaryKeys.User) & "'" &
                             " FROM " & AkteObjectUser._Table &
                            " INNER JOIN " & AkteObject._Table & " ON " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.ObjectID) & " = " & AkteObject._Table & "." & NameOf(AkteObject.Member.ID) &
                             " WHERE " & NameOf(AkteObjectUser.Member.AccountID) & " = " & CStr(AccountID) &
                             " AND " & AkteObjectUser._Table & "." & NameOf(AkteObjectUser.Member.ObjectID) & " = " & CStr(AkteID) & "",
                             1)
    End Function
    ''' <summary>
    ''' Unlike GetMyAkten, this uses one query and returns that query's own result object, with the
    ''' converted AkteObjects added to its ResultObjectList and no NormalizeList step.
    ''' </summary>
    Public Function GetAllAkten() As OperationalResult(Of String)

        ' Joins AkteObject with AkteObjectAccount on the object ID and keeps rows whose AccountID
        ' equals the class's AccountID; the seven columns are listed in the order the loop below
        ' reads them.
        Dim _result = ExecuteQuery("SELECT " & NameOf(AkteObject.Member.ID) & ", " & NameOf(AkteObject.Member.OwnerID) &
                             ", " & NameOf(AkteObject.Member.Name) &
                              ", " & NameOf(AkteObject.Member.Kommentar) &
                              ", " & NameOf(AkteObject.Member.IsInRoom) &
                                ", " & NameOf(AkteObject.Member.Access) &
                                ", " & NameOf(AkteObject.Member.ParentID) &
                             " FROM " & AkteObject._Table &
                            " INNER JOIN " & AkteObjectAccount._Table & " ON " & AkteObjectAccount._Table & "." & NameOf(AkteObjectAccount.Member.ObjectID) & " = " & AkteObject._Table & "." & NameOf(AkteObject.Member.ID) &
                             " WHERE " & NameOf(AkteObjectAccount.Member.AccountID) & " = " & CStr(AccountID) & "", 1)

        If _result.Success = False Then
            ' On failure the query result is returned as it is, with no objects added.
            Return _result
        End If
        If _result.ResultList.Count > 0 Then
            Dim zwisch As Integer = 7
            ' Row count from the flat list; for example 21 entries give 21 / 7 = 3 rows.
            Dim länge = CInt(Math.Round(_result.ResultList.Count / zwisch))
            Dim ii As Integer = 0
            For i = 1 To länge
                Dim _akteObject = New AkteObject
                _akteObject.ID = _result.ResultList(0 + zwisch * ii)
                _akteObject.OwnerID = _result.ResultList(1 + zwisch * ii)
                _akteObject.Name = _result.ResultList(2 + zwisch * ii)
                _akteObject.Kommentar = _result.ResultList(3 + zwisch * ii)
                _akteObject.IsInRoom = _result.ResultList(4 + zwisch * ii)
                _akteObject.Zugriff = _result.ResultList(5 + zwisch * ii)
                ' As in GetMyAkten, an empty ParentID column becomes -1.
                If _result.ResultList(6 + zwisch * ii) = "" Then
                    _akteObject.ParentID = -1
                Else
                    _akteObject.ParentID = _result.ResultList(6 + zwisch * ii)
                End If
                ' Objects are appended to the same result that still carries the raw strings in
                ' ResultList, so callers receive both.
                _result.ResultObjectList.Add(_akteObject)
                ii += 1
            Next
        End If
        ' Success is whatever the query reported; it is not set again here.
        Return _result

    End Function
End Class
