' Loads the documents of one room for the current account and user, and turns them into bindable
' dictionaries that a UI can show as rows. GetAllDocsInRoom picks one of four SQL texts: recycle
' bin or not, and with or without a name filter. It runs the SQL through GetAnyDataList and then
' cuts the flat result list into 14-value rows. For each row it parses dates in several cultures
' and maps a numeric status to a German label. It also expands a JSON array of RoomItemValue
' entries into extra keys that carry a type suffix. Success, failure and exceptions are all
' reported through one OperationalResult(Of String).
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports pelvozo.logging
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class IPA_API
    ''' <summary>
    ''' Returns an OperationalResult whose ResultObjectList gets a single ObservableCollection of
    ''' BindableDynamicDictionary, one entry per document row. The list is ordered by descending ID.
    ''' Only documents for which USER_PERMISSION with the current UserID is above zero are included,
    ''' and a document must match every inner join to appear.
    ''' </summary>
    Public Function GetAllDocsInRoom(ByVal roomid As Integer, Optional ByVal SearchStringInBox As String = "", Optional GetRecycleBinItems As Boolean = False) As OperationalResult(Of String)
        Dim returnValue As New OperationalResult(Of String)
        Try
            Dim stmt As String = ""
            ' The normal view and the recycle bin view differ in one condition only: the recycle
            ' bin SQL also requires d.doctype_id = 26000.
            If Not GetRecycleBinItems Then
                ' A filter is added only for non-empty text; an empty string returns the whole
                ' room.
                If Not SearchStringInBox = "" Then
                    ' AccountID, UserID and roomid go in through String.Format. The free search
                    ' text is concatenated after that call through EscapeSqlString, inside a like
                    ' '%...%' pattern that matches the text anywhere in d.name.
                    stmt = String.Format("Select distinct d.ID, d.NAME, d.RENEWAL_DATE, da.DATUM, d.VENDOR_ID, d.TTIP, d.ROOM_ID, d.JTL_NUMBER_1, coalesce(jtl.status, '') as xstatus, jtl.available_until, d.lock_status, d.tag, d.Pos_X, d.Pos_Y from DOCS " + vbCrLf +
                                         "join DOCUMENTTYPEGROUPS_DOCUMENTTYPES gbvn on gbvn.ATTRIBUTEVALUE = d.DOCTYPE_ID " + vbCrLf +
                                         "join DOCUMENTTYPECATEGORIES_DOCUMENTTYPES kbvn on kbvn.DOCTYPE_ID = d.DOCTYPE_ID " + vbCrLf +
                                         "join DOCUMENTTYPES_ATTRIBUTES da on da.DOCTYPE_ID = d.DOCTYPE_ID" + vbCrLf +
                                         "left outer join JTL_INFO jtl on jtl.DOCUMENT_ID = d.ID" + vbCrLf +
                                         "where d.Account_id={0} and USER_PERMISSION ( d.ID, {1} ) > 0 and da.LABEL = 'Dateibezeichnung' and d.ROOM_ID = {2} and (d.name like '%", AccountID, UserID, roomid) & EscapeSqlString(SearchStringInBox) & "%') order by d.ID Desc"
                Else
                    stmt = String.Format("Select distinct d.ID, d.NAME, d.RENEWAL_DATE, da.DATUM, d.VENDOR_ID, d.TTIP, d.ROOM_ID, d.JTL_NUMBER_1, coalesce(jtl.status, '') as xstatus, jtl.available_until, d.lock_status, d.tag, d.Pos_X, d.Pos_Y from DOCS " + vbCrLf +
                              "join DOCUMENTTYPEGROUPS_DOCUMENTTYPES gbvn on gbvn.ATTRIBUTEVALUE = d.DOCTYPE_ID " + vbCrLf +
                              "join DOCUMENTTYPECATEGORIES_DOCUMENTTYPES kbvn on kbvn.DOCTYPE_ID = d.DOCTYPE_ID " + vbCrLf +
                              "join DOCUMENTTYPES_ATTRIBUTES da on da.DOCTYPE_ID = d.DOCTYPE_ID" + vbCrLf +
                              "left outer join JTL_INFO jtl on jtl.DOCUMENT_ID = d.ID" + vbCrLf +
                              "where d.Account_id={0} and USER_PERMISSION ( d.ID, {1} ) > 0 and da.LABEL = 'Dateibezeichnung' and d.ROOM_ID = {2} order by d.ID Desc", AccountID, UserID, roomid)
                End If
            Else
                If Not SearchStringInBox = "" Then
                    ' This is the same search pattern as the normal view, limited to doctype_id
                    ' 26000.
                    stmt = String.Format("Select distinct d.ID, d.NAME, d.RENEWAL_DATE, da.DATUM, d.VENDOR_ID, d.TTIP, d.ROOM_ID, d.JTL_NUMBER_1, coalesce(jtl.status, '') as xstatus, jtl.available_until, d.lock_status, d.tag, d.Pos_X, d.Pos_Y from DOCS " + vbCrLf +
                        "join DOCUMENTTYPEGROUPS_DOCUMENTTYPES gbvn on gbvn.ATTRIBUTEVALUE = d.DOCTYPE_ID " + vbCrLf +
                        "join DOCUMENTTYPECATEGORIES_DOCUMENTTYPES kbvn on kbvn.DOCTYPE_ID = d.DOCTYPE_ID " + vbCrLf +
                        "join DOCUMENTTYPES_ATTRIBUTES da on da.DOCTYPE_ID = d.DOCTYPE_ID" + vbCrLf +
                        "left outer join JTL_INFO jtl on jtl.DOCUMENT_ID = d.ID" + vbCrLf +
                        "where d.Account_id={0} and USER_PERMISSION ( d.ID, {1} ) > 0 and da.LABEL = 'Dateibezeichnung' and d.ROOM_ID = {2} and d.doctype_id = 26000 and (d.name like '%", AccountID, UserID, roomid) & EscapeSqlString(SearchStringInBox) & "%') order by d.ID Desc"
                Else
                    stmt = String.Format("Select distinct d.ID, d.NAME, d.RENEWAL_DATE, da.DATUM, d.VENDOR_ID, d.TTIP, d.ROOM_ID, d.JTL_NUMBER_1, coalesce(jtl.status, '') as xstatus, jtl.available_until, d.lock_status, d.tag, d.Pos_X, d.Pos_Y from DOCS " + vbCrLf +
                        "join DOCUMENTTYPEGROUPS_DOCUMENTTYPES gbvn on gbvn.ATTRIBUTEVALUE = d.DOCTYPE_ID " + vbCrLf +
                        "join DOCUMENTTYPECATEGORIES_DOCUMENTTYPES kbvn on kbvn.DOCTYPE_ID = d.DOCTYPE_ID " + vbCrLf +
                        "join DOCUMENTTYPES_ATTRIBUTES da on da.DOCTYPE_ID = d.DOCTYPE_ID" + vbCrLf +
                        "left outer join JTL_INFO jtl on jtl.DOCUMENT_ID = d.ID" + vbCrLf +
                        "where d.Account_id={0} and USER_PERMISSION ( d.ID, {1} ) > 0 and da.LABEL = 'Dateibezeichnung' and d.ROOM_ID = {2} and d.doctype_id = 26000 order by d.ID Desc", AccountID, UserID, roomid)
                End If
            End If
            ' The row loop below reads ResultList as one flat list that holds 14 values per row,
            ' in SELECT column order.
            Dim ret = GetAnyDataList(stmt, 1)
            ' A failed query result is returned as it is, so the caller sees the flags and
            ' messages set by GetAnyDataList and no collection is added.
            If Not ret.Success Then
                Return ret
            Else
                Dim result As List(Of String) = ret.ResultList
                ' This collection is created even when no rows come back, so a successful call
                ' always adds exactly one collection to ResultObjectList.
                Dim returnList As New ObservableCollection(Of Global.ipa_api.sellenex.ipadbconnect.objects.BindableDynamicDictionary)
                If result.Count > 0 Then
                    ' Each row takes 14 consecutive values, so the row count is the number of
                    ' values divided by 14; for example, 28 values give 2 rows. The offset of
                    ' value k in row zn is k + 14 * zn, so in the third row (zn = 2) the ID sits
                    ' at index 28.
                    Dim skip As Integer = 14
                    Dim ent As Integer = CInt(result.Count / skip)
                    Dim zn As Integer = 0
                    For i As Integer = 1 To (ent)
                        Dim currentItem As New Global.ipa_api.sellenex.ipadbconnect.objects.BindableDynamicDictionary
                        ' The keys are the names the UI binds to, and the value indexes follow the
                        ' column order of the SELECT list.
                        currentItem("Id") = result(0 + (skip * zn))
                        currentItem("Vendor_Id") = result(4 + (skip * zn))
                        currentItem("NAME") = result(1 + (skip * zn))
                        currentItem("RENEWAL_DATE") = result(2 + (skip * zn))
                        currentItem("OrdnerKategorie") = result(5 + (skip * zn))
                        Try
                            Dim dateValue As DateTime
                            Dim dateString As String = result(3 + (skip * zn))
                            ' Parsing tries the current culture, then de-DE, then en-US, and the
                            ' first culture that succeeds wins. A value that none of them can read
                            ' is stored as Nothing, not as a default date.
                            If DateTime.TryParse(dateString, CultureInfo.CurrentCulture, DateTimeStyles.None, dateValue) OrElse
                                   DateTime.TryParse(dateString, New CultureInfo("de-DE"), DateTimeStyles.None, dateValue) OrElse
                                   DateTime.TryParse(dateString, New CultureInfo("en-US"), DateTimeStyles.None, dateValue) Then
                                currentItem("Dateibezeichnung") = dateValue
                            Else
                                currentItem("Dateibezeichnung") = Nothing
                            End If
                        Catch parseEx As Exception
                            currentItem("Dateibezeichnung") = Nothing
                        End Try
                        currentItem("Dateityp") = result(6 + (skip * zn))
                        currentItem("Jobnummer") = result(7 + (skip * zn))
                        Try
                            Dim dateValue2 As DateTime
                            ' The available_until column comes from a left outer join, so it can
                            ' be empty for documents without JTL_INFO. In that case every parse
                            ' fails and the key is Nothing.
                            Dim dateString2 As String = result(9 + (skip * zn))
                            If DateTime.TryParse(dateString2, CultureInfo.CurrentCulture, DateTimeStyles.None, dateValue2) OrElse
                                   DateTime.TryParse(dateString2, New CultureInfo("de-DE"), DateTimeStyles.None, dateValue2) OrElse
                                   DateTime.TryParse(dateString2, New CultureInfo("en-US"), DateTimeStyles.None, dateValue2) Then
                                currentItem("Available_until") = dateValue2
                            Else
                                currentItem("Available_until") = Nothing
                            End If
                        Catch parseEx As Exception
                            currentItem("Available_until") = Nothing
                        End Try
                        ' An empty value gives an empty status. Otherwise the numbers 0 to 4 map
                        ' to fixed German labels, and any other number also leaves the status
                        ' empty.
                        If result(10 + (skip * zn)) = "" Then
                            currentItem("Status") = ""
                        Else
                            Select Case result(10 + (skip * zn))
                                Case 0
                                    currentItem("Status") = "unbearbeitet"
                                Case 1
                                    currentItem("Status") = "in Bearbeitung"
                                Case 2
                                    currentItem("Status") = "Warten auf Dritte"
                                Case 3
                                    currentItem("Status") = "wiedervorlegen"
                                Case 4
                                    currentItem("Status") = "erledigt"
                                Case Else
                                    currentItem("Status") = ""
                            End Select
                        End If
                        currentItem("Documenttype_id") = result(8 + (skip * zn))
                        currentItem("LockStatus") = result(12 + (skip * zn))
                        currentItem("Tag") = result(11 + (skip * zn))
                        ' The last value of the row is read as a JSON array of RoomItemValue. Each
                        ' entry adds one dynamic key to the dictionary, named after the entry with
                        ' a suffix for its type, so several typed values can sit beside the fixed
                        ' columns.
                        Dim RoomRelatedItemsCosts As List(Of RoomItemValue) = JsonConvert.DeserializeObject(Of List(Of RoomItemValue))(String.Format("{0}", result(13 + (skip * zn))))
                        For Each RoomRelatedItem As RoomItemValue In RoomRelatedItemsCosts
                            ' Entries without a name are skipped, because the name is needed to
                            ' build the key.
                            If Not IsNothing(RoomRelatedItem.name) Then
                                ' Types 0 and 1 are numeric and are stored under name_decimal.
                                ' Type 2 is stored under name_timestamp, types 3 and 5 under
                                ' name_string, and any other typ adds no key.
                                If RoomRelatedItem.typ = 0 OrElse RoomRelatedItem.typ = 1 Then
                                    Dim valueDecimal As Decimal
                                    Dim valueString As String = If(RoomRelatedItem.wert IsNot Nothing, RoomRelatedItem.wert.ToString(), "")

                                    ' With NumberStyles.Any the same three cultures are tried in
                                    ' turn. For example, if the current culture is en-US,
                                    ' "1.234,56" fails there and de-DE then reads it as 1234.56.
                                    If Decimal.TryParse(valueString, NumberStyles.Any, CultureInfo.CurrentCulture, valueDecimal) OrElse
                                       Decimal.TryParse(valueString, NumberStyles.Any, New CultureInfo("de-DE"), valueDecimal) OrElse
                                       Decimal.TryParse(valueString, NumberStyles.Any, New CultureInfo("en-US"), valueDecimal) Then
                                        currentItem(RoomRelatedItem.name & "_decimal") = valueDecimal
                                    Else
                                        currentItem(RoomRelatedItem.name & "_decimal") = 0D 'Default value if all parsing attempts fail
                                    End If

                                ElseIf RoomRelatedItem.typ = 2 Then
                                    ' A missing type-2 value gives Nothing, just like an
                                    ' unparsable one, so the UI cannot tell the two cases apart.
                                    If Not RoomRelatedItem.wert Is Nothing Then
                                        Dim valueDate As DateTime
                                        Dim valueString = RoomRelatedItem.wert.ToString()

                                        If DateTime.TryParse(valueString, CultureInfo.CurrentCulture, DateTimeStyles.None, valueDate) OrElse
                                           DateTime.TryParse(valueString, New CultureInfo("de-DE"), DateTimeStyles.None, valueDate) OrElse
                                           DateTime.TryParse(valueString, New CultureInfo("en-US"), DateTimeStyles.None, valueDate) Then
                                            currentItem(RoomRelatedItem.name & "_timestamp") = valueDate
                                        Else
                                            currentItem(RoomRelatedItem.name & "_timestamp") = Nothing 'Default value if all parsing attempts fail
                                        End If

                                    Else
                                        currentItem(RoomRelatedItem.name & "_timestamp") = Nothing
                                    End If

                                ElseIf RoomRelatedItem.typ = 3 OrElse RoomRelatedItem.typ = 5 Then
                                    If Not RoomRelatedItem.wert Is Nothing Then
                                        ' The raw wert object is stored as it is, without
                                        ' conversion, and a missing value becomes an empty string.
                                        currentItem(RoomRelatedItem.name & "_string") = RoomRelatedItem.wert
                                    Else
                                        currentItem(RoomRelatedItem.name & "_string") = ""
                                    End If
                                End If
                            End If
                        Next
                        ' zn advances only after the row is added, so the offsets of the next pass
                        ' point at the next block of 14 values.
                        returnList.Add(currentItem)
                        zn += 1
                    Next
                End If
                ' The collection is wrapped as one element of ResultObjectList, and callers read
                ' it from there.
                returnValue.ResultObjectList.Add(returnList)
            End If
        Catch ex As Exception
            ' Any exception, including a failed JSON deserialization, marks the whole call as
            ' failed, and no partial list is returned.
            returnValue.HasError = True
            returnValue.HasException = True
            returnValue.Exception = ex
            returnValue.ExceptionMessage = ex.Message
            returnValue.Success = False
        End Try
        Return returnValue
    End Function
End Class
