' Builds one of eight SQL queries for the documents in a box, runs it, and turns the flat result
' list into an observable collection of bindable dictionaries returned inside an
' OperationalResult. The three flags choose the query: the recycle-bin flag switches the
' Datatransfer join from live entries to deleted ones, filterUser narrows the transfer rows to the
' current user, and a non-empty search string adds a name LIKE filter. Each result row is read as
' a fixed block of fourteen entries. Dates are parsed against the current culture, then Slovak,
' then Czech, a numeric state code becomes a text label, and a JSON attribute list per document is
' spread into typed dictionary keys. A failed query result is returned as it is, and any exception
' is recorded on the result instead of being thrown.
Imports System.Globalization
Imports Newtonsoft.Json
Imports pelvozo.logging
Imports System.Xml.Serialization

Partial Public Class IPA_API
#Region "Boxen, Ordner, Dokumente uws"
    ''' <summary>
    ''' Gets all documents of a box as bindable dictionaries.
    ''' </summary>
    ''' <param name="boxid">The id of the box to search in</param>
    ''' <param name="SearchStringInBox">The string to search in the box</param>
    ''' <param name="GetRecycleBinItems">Whether to get all deleted but not purged documents</param>
    Public Function GetAllDocsInBox(ByVal boxid As Int32, Optional ByVal SearchStringInBox As String = "", Optional ByVal GetRecycleBinItems As Boolean = False, Optional ByVal filterUser As Boolean = False) As OperationalResult(Of String)
        ' opresult is returned only on the success and exception paths; a failed query returns the
        ' database result object instead.
        Dim opresult As New OperationalResult(Of String)
        Try
            ' Every combination of the three flags reaches exactly one of the eight assignments
            ' below, so s is always filled before the query runs.
            Dim s As String = String.Empty
            ' Live documents join Datatransfer on d.id with importance 1. The recycle-bin branch
            ' joins on d.deleted with importance 2 instead, so the two result sets come from
            ' different transfer rows.
            If Not GetRecycleBinItems Then
                ' With filterUser the join also requires dt.mid to equal UserID. That makes UserID
                ' the second format argument and moves boxid to {2}, while the unfiltered queries
                ' use only {0} and {1}.
                If filterUser Then
                    If SearchStringInBox <> "" Then
                        ' The CASE yields the DefID -227 value when the DefID -1 value is greater
                        ' than zero, and the DefID -222 value otherwise. count(k.id) counts only
                        ' visible comments, so a document without any gets 0 through the LEFT
                        ' JOIN. The search text is appended after String.Format has run, so braces
                        ' typed by the user are never read as placeholders; it passes through
                        ' dbStr before landing between the two % wildcards.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, td.datastring " +
                                "FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.id = dt.did and dt.accountid = {0} and dt.importance = 1 and dt.mid = {1} and dt.visible = 1 and dt.boxid = {2} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "WHERE d.name LIKE '%", AccountID, UserID, boxid) + dbStr(SearchStringInBox) + "%' GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring ORDER BY d.pid, d.id"
                    Else
                        ' This is the same query without the WHERE clause, so every transferred
                        ' document in the box is listed. The GROUP BY names each selected column
                        ' except the count, giving one row per document and value combination.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, td.datastring " +
                                "FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.id = dt.did and dt.accountid = {0} and dt.importance = 1 and dt.mid = {1} and dt.visible = 1 and dt.boxid = {2} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring " +
                                "ORDER BY d.pid, d.id", AccountID, UserID, boxid)
                    End If
                Else
                    ' There is no mid condition here, so transfer rows of all users in the account
                    ' and box are included.
                    If SearchStringInBox <> "" Then
                        ' This search variant takes two format arguments, and its LIKE tail is
                        ' concatenated outside String.Format exactly as in the user-filtered
                        ' search.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, " +
                                "td.datastring FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.id = dt.did and dt.accountid = {0} and dt.importance = 1 and dt.visible = 1 and dt.boxid = {1} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "WHERE d.name LIKE '%", AccountID, boxid) + dbStr(SearchStringInBox) + "%' GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring ORDER BY d.pid, d.id"
                    Else
                        ' Lists every live document of the account in the box, with no user or
                        ' name filter.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, " +
                                "td.datastring " +
                                "FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.id = dt.did and dt.accountid = {0} and dt.importance = 1 and dt.visible = 1 and dt.boxid = {1} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring " +
                                "ORDER BY d.pid, d.id", AccountID, boxid)
                    End If
                End If
            Else
                ' Recycle-bin queries match Datatransfer through d.deleted rather than d.id, while
                ' the value, attribute and comment joins still use d.id.
                If filterUser Then
                    If SearchStringInBox <> "" Then
                        ' Returns deleted documents of the current user, filtered by name.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, " +
                                "td.datastring FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.deleted = dt.did and dt.accountid = {0} and dt.importance = 2 and dt.mid = {1} and dt.visible = 1 and dt.boxid = {2} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "WHERE d.name LIKE '%", AccountID, UserID, boxid) + dbStr(SearchStringInBox) + "%' GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring ORDER BY d.pid, d.id"
                    Else
                        ' Returns deleted documents of the current user without a name filter.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, td.datastring " +
                                "FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.deleted = dt.did and dt.accountid = {0} and dt.importance = 2 and dt.mid = {1} and dt.visible = 1 and dt.boxid = {2} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring " +
                                "ORDER BY d.pid, d.id", AccountID, UserID, boxid)
                    End If
                Else
                    If SearchStringInBox <> "" Then
                        ' Returns deleted documents of any user in the account and box, filtered
                        ' by name.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, " +
                                "td.datastring FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.deleted = dt.did and dt.accountid = {0} and dt.importance = 2 and dt.visible = 1 and dt.boxid = {1} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "WHERE d.name LIKE '%", AccountID, boxid) + dbStr(SearchStringInBox) + "%' GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring ORDER BY d.pid, d.id"
                    Else
                        ' Returns all deleted documents of the account in the box.
                        s = String.Format("SELECT d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, count(k.id) as SumCount, " +
                                "case when d1.Wert > 0 THEN d4.Wert else d3.wert END as iArchiv, d6.Wert, d8.wert, " +
                                "td.datastring " +
                                "FROM Dokumente d " +
                                "INNER JOIN Datatransfer dt ON d.deleted = dt.did and dt.accountid = {0} and dt.importance = 2 and dt.visible = 1 and dt.boxid = {1} " +
                                "LEFT JOIN Dokumentenwerte d1 ON d.id = d1.DokuID and d1.DefID = -1 " +
                                "LEFT JOIN Dokumentenwerte d2 ON d.id = d2.DokuID and d2.DefID = -2 " +
                                "LEFT JOIN Dokumentenwerte d3 ON d.id = d3.DokuID AND d3.DefID = -222 " +
                                "LEFT JOIN Dokumentenwerte d4 ON d.id = d4.DokuID AND d4.DefID = -227 " +
                                "LEFT JOIN Dokumentenwerte d6 ON d.id = d6.DokuID AND d6.DefID = -213 " +
                                "LEFT JOIN Dokumentenwerte d8 ON d.id = d8.DokuID AND d8.DefID = -214 " +
                                "LEFT JOIN tblDokumentenTypesDocumentAttributes td ON d.id = td.docid " +
                                "LEFT JOIN Kommentare k ON d.id = k.pid and k.visible = 1 " +
                                "GROUP by d.id, d.pid, d.name, d.cdate, d1.wert, d2.wert, d3.wert, d4.wert, d6.wert, d8.wert, td.datastring " +
                                "ORDER BY d.pid, d.id", AccountID, boxid)
                    End If
                End If
            End If
            ' ErrorAwareRunDBQuery returns an OperationalResult whose ResultList is read below as
            ' one flat sequence of cell values.
            Dim dtout = ErrorAwareRunDBQuery(s, 1)
            ' The database result is passed back unchanged, so its error details reach the caller
            ' and nothing is added to opresult.
            If dtout.Success = False Then Return dtout
            With dtout.ResultList
                ' The collection is built completely before it is added. An exception in the
                ' middle of the loop therefore leaves ResultObjectList without a partial
                ' collection.
                Dim TempCollection As New ObjectModel.ObservableCollection(Of objects.BindableDynamicDictionary)
                ' With no rows the loop is skipped, but the empty collection is still added at the
                ' end. A successful call therefore always carries exactly one collection.
                If .Count > 0 Then
                    ' Each row takes 14 consecutive entries of the flat list, and every offset
                    ' below is relative to the start of the current block.
                    Dim step_size = 14
                    ' CInt rounds the Double quotient, so the list length is expected to be a
                    ' whole multiple of 14; for example, 42 entries give 3 rows.
                    Dim upperBound = CInt(.Count / step_size)
                    ' j is the zero-based row number and stays one below i, so each block starts
                    ' at 14 * j.
                    Dim j = 0
                    For i As Integer = 1 To upperBound
                        Dim tempBindableDictionary As New objects.BindableDynamicDictionary
                        ' For the third row j is 2, so id comes from entry 28, name from 29, pid
                        ' from 32 and the JSON attributes from 41. The keys do not follow the
                        ' offsets in order: pid is read at offset 4, while name and Typ sit at 1
                        ' and 2.
                        tempBindableDictionary("id") = .Item(0 + (step_size * j))
                        tempBindableDictionary("pid") = .Item(4 + (step_size * j))
                        tempBindableDictionary("name") = .Item(1 + (step_size * j))
                        tempBindableDictionary("Typ") = .Item(2 + (step_size * j))
                        tempBindableDictionary("Version") = .Item(5 + (step_size * j))
                        ' Parsing tries the current culture first, then sk-SK, then cs-CZ, and
                        ' keeps the first success. Because OrElse stops at the first match, a
                        ' string valid in several cultures is read with the earliest of them.
                        Try
                            Dim datum As DateTime
                            Dim datumstring As String = .Item(3 + (step_size * j))
                            If DateTime.TryParse(datumstring, CultureInfo.CurrentCulture, DateTimeStyles.None, datum) OrElse DateTime.TryParse(datumstring, New CultureInfo("sk-SK"), DateTimeStyles.None, datum) OrElse DateTime.TryParse(datumstring, New CultureInfo("cs-CZ"), DateTimeStyles.None, datum) Then
                                tempBindableDictionary("cdate") = datum
                            Else
                                tempBindableDictionary("cdate") = Nothing
                            End If
                        Catch ex As Exception
                            ' Any exception while reading or parsing the cell only blanks this
                            ' key, so one bad date does not abort the whole list.
                            tempBindableDictionary("cdate") = Nothing
                        End Try
                        ' Index01 and Index02 are copied as raw values from offsets 6 and 7
                        ' without conversion.
                        tempBindableDictionary("Index01") = .Item(6 + (step_size * j))
                        tempBindableDictionary("Index02") = .Item(7 + (step_size * j))
                        Try
                            Dim datum As DateTime
                            ' The archive date at offset 9 gets the same three-culture parsing as
                            ' cdate and falls back to Nothing on failure or exception.
                            Dim datumstring As String = .Item(9 + (step_size * j))
                            If DateTime.TryParse(datumstring, CultureInfo.CurrentCulture, DateTimeStyles.None, datum) OrElse DateTime.TryParse(datumstring, New CultureInfo("sk-SK"), DateTimeStyles.None, datum) OrElse DateTime.TryParse(datumstring, New CultureInfo("cs-CZ"), DateTimeStyles.None, datum) Then
                                tempBindableDictionary("iArchiv") = datum
                            Else
                                tempBindableDictionary("iArchiv") = Nothing
                            End If
                        Catch ex As Exception
                            tempBindableDictionary("iArchiv") = Nothing
                        End Try
                        ' An empty cell at offset 10 gives an empty label without entering the
                        ' numeric comparison.
                        If .Item(10 + (step_size * j)) = "" Then
                            tempBindableDictionary("Prozess-ID") = ""
                        Else
                            ' Non-empty values are compared against the integers 0 to 4 under late
                            ' binding, so a cell holding "2" maps to "Cancelled". Numbers outside
                            ' 0 to 4 give an empty label.
                            Select Case .Item(10 + (step_size * j))
                                Case 0
                                    tempBindableDictionary("Prozess-ID") = "New"
                                Case 1
                                    tempBindableDictionary("Prozess-ID") = "Historical"
                                Case 2
                                    tempBindableDictionary("Prozess-ID") = "Cancelled"
                                Case 3
                                    tempBindableDictionary("Prozess-ID") = "Temporary"
                                Case 4
                                    tempBindableDictionary("Prozess-ID") = "Pending"
                                Case Else
                                    tempBindableDictionary("Prozess-ID") = ""
                            End Select
                        End If
                        ' Index03 comes from offset 8. Offsets 11 and 12 fill LastUser and
                        ' LastCdate as raw values, unlike cdate and iArchiv, which are parsed.
                        tempBindableDictionary("Index03") = .Item(8 + (step_size * j))
                        tempBindableDictionary("LastCdate") = .Item(12 + (step_size * j))
                        tempBindableDictionary("LastUser") = .Item(11 + (step_size * j))
                        ' String.Format with "{0}" hands the deserializer a string even when the
                        ' cell holds another type, and a null cell becomes an empty string. Each
                        ' RoomItemValue carries a name, a typ code and a wert.
                        Dim tempStringList As List(Of RoomItemValue) = JsonConvert.DeserializeObject(Of List(Of RoomItemValue))(String.Format("{0}", .Item(13 + (step_size * j))))
                        For Each item As RoomItemValue In tempStringList
                            ' Entries without a name are skipped, because the key is built from
                            ' the name plus a type suffix.
                            If Not IsNothing(item.name) Then
                                ' The suffix depends on typ, so the same name stored as a number
                                ' and as text yields two separate keys. Any typ value other than
                                ' 0, 1, 2, 3 or 5 adds no key at all.
                                Select Case item.typ
                                    Case 0, 1 'integer or decimal
                                        Dim outputfloat As Decimal
                                        ' NumberStyles.Any accepts signs, currency symbols,
                                        ' thousands separators and exponents. A wert of Nothing
                                        ' becomes an empty string, which fails in all three
                                        ' cultures.
                                        If Decimal.TryParse(If(item.wert IsNot Nothing, item.wert.ToString, ""), NumberStyles.Any, CultureInfo.CurrentCulture, outputfloat) OrElse Decimal.TryParse(If(item.wert IsNot Nothing, item.wert.ToString, ""), NumberStyles.Any, New CultureInfo("sk-SK"), outputfloat) OrElse Decimal.TryParse(If(item.wert IsNot Nothing, item.wert.ToString, ""), NumberStyles.Any, New CultureInfo("cs-CZ"), outputfloat) Then
                                            tempBindableDictionary(item.name & "Zahl") = outputfloat
                                        Else
                                            ' Unparsable or missing numbers become 0D rather than
                                            ' Nothing; for example, a name "Betrag" whose wert is
                                            ' Nothing ends up as BetragZahl = 0.
                                            tempBindableDictionary(item.name & "Zahl") = 0D
                                        End If
                                    Case 2 'datetime
                                        ' Missing dates become Nothing, unlike numbers, which
                                        ' default to zero.
                                        If item.wert IsNot Nothing Then
                                            Dim datum As DateTime
                                            Dim datumstring As String = item.wert.ToString
                                            ' Uses the same culture order as for cdate: current
                                            ' culture, then sk-SK, then cs-CZ.
                                            If DateTime.TryParse(datumstring, CultureInfo.CurrentCulture, DateTimeStyles.None, datum) OrElse DateTime.TryParse(datumstring, New CultureInfo("sk-SK"), DateTimeStyles.None, datum) OrElse DateTime.TryParse(datumstring, New CultureInfo("cs-CZ"), DateTimeStyles.None, datum) Then
                                                tempBindableDictionary(item.name & "Datetime") = datum
                                            Else
                                                tempBindableDictionary(item.name & "Datetime") = Nothing
                                            End If
                                        Else
                                            tempBindableDictionary(item.name & "Datetime") = Nothing
                                        End If
                                    Case 3, 5 'string
                                        If item.wert IsNot Nothing Then
                                            ' Text values are stored as the wert object itself,
                                            ' not through ToString, and a missing value becomes an
                                            ' empty string.
                                            tempBindableDictionary(item.name & "String") = item.wert
                                        Else
                                            tempBindableDictionary(item.name & "String") = ""
                                        End If
                                End Select
                            End If
                        Next
                        ' The dictionary is added only after all its keys are set, and rows keep
                        ' the order of the flat list, which the query sorts by pid and then id.
                        TempCollection.Add(tempBindableDictionary)
                        ' Incrementing j moves the next read to the following 14-entry block.
                        j = j + 1
                    Next
                End If
                ' The whole collection is stored as a single element of ResultObjectList, not as
                ' one element per document.
                opresult.ResultObjectList.Add(TempCollection)
            End With
        Catch ex As Exception
            ' The exception is not rethrown. Callers learn of it through Success, HasException and
            ' the stored Exception, and ResultObjectList gets no collection in this case.
            opresult.HasError = True
            opresult.HasException = True
            opresult.Exception = ex
            opresult.ExceptionMessage = ex.Message
            opresult.Success = False
        End Try
        ' Reached both on success and after a caught exception; only the failed-query path returns
        ' earlier.
        Return opresult
    End Function
#End Region
End Class
