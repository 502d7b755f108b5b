' Runs a document search in three database passes and returns each match as a bindable dictionary.
' First it builds a FROM clause with joins and a list of WHERE conditions from every enabled
' filter, ANDs them together and collects the matching document IDs in descending ID order. Those
' IDs are then read back in chunks to build one dictionary per document from its base columns.
' Metadata rows for the same chunks are merged into those dictionaries under keys chosen by data
' type. The result holds a single ObservableCollection in the order of the first query; a failed
' query returns that query's own result, and an exception is recorded in the returned result.
Imports pelvozo

Partial Public Class IPA_API

    ''' <summary>
    ''' A filter takes part only when it is non-null and Enabled and, except for the create date,
    ''' has a non-blank SearchString. Filters that fail this test are skipped silently rather than
    ''' rejected. The metadata list is the only filter that may hold several entries.
    ''' </summary>
    Public Function IPASearchEngineV2_Optimized(
            FulltextSearch As objects.SearchFilter_Obj,
            InFileNameSearch As objects.SearchFilter_Obj,
            InCreatedate As objects.SearchFilterCreateDate_Obj,
            InDocCommentary As objects.SearchFilter_Obj,
            InRoomName As objects.SearchFilter_Obj,
            InBoxName As objects.SearchFilter_Obj,
            InAktenName As objects.SearchFilter_Obj,
            InDoctypeName As objects.SearchFilter_Obj,
            InTemplateName As objects.SearchFilter_Obj,
            InViewobjectName As objects.SearchFilter_Obj,
            InViewdatasetName As objects.SearchFilter_Obj,
            MetadataSearchList As List(Of objects.MetadataSearchFilter_Obj)) As Logging.OperationalResult(Of String)

        ' This result object is returned only on success, on an empty match or after an exception;
        ' a failing getData call returns its own result instead.
        Dim r_opres As New Logging.OperationalResult(Of String)

        Try
            '########################################################################
            '###### 0) Parameters check

            If MetadataSearchList Is Nothing Then
                ' Replacing a null list with an empty one lets the metadata loop below run zero
                ' times instead of throwing.
                MetadataSearchList = New List(Of objects.MetadataSearchFilter_Obj)
            End If

            '########################################################################

            Dim ResultList As New Collections.ObjectModel.ObservableCollection(Of objects.BindableDynamicDictionary)

            '########################################################################
            '###### 1) search document

            Dim SQL_DOCID As New System.Text.StringBuilder
            ' Joins go into SQL_DOCID and conditions into SqlDefinesList, which are later joined
            ' with AND, so every entry here must be a complete boolean expression.
            Dim SqlDefinesList As New List(Of String)
            SQL_DOCID.AppendLine("FROM")
            SQL_DOCID.AppendLine("   T_DOKUMENT")

            ' The strings addParam returns for AccountID and UserID are added as conditions in
            ' their own right, so they are part of every query.
            SqlDefinesList.Add("" & addParam(AccountID))
            SqlDefinesList.Add("" & addParam(UserID))
            ' This condition is always present, so the WHERE clause is never empty; it also
            ' excludes negative IDs.
            SqlDefinesList.Add("T_DOKUMENT.ID_DOKUMENT>-1")

            '-------------------------------------------------------------------------------
            'check for fulltext
            If (FulltextSearch IsNot Nothing) AndAlso (FulltextSearch.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(FulltextSearch.SearchString)) Then
                ' The self join exposes the document ID as ft.[Key], the column that the CONTAINS
                ' and FREETEXT predicates below refer to.
                SQL_DOCID.AppendLine(" LEFT JOIN (SELECT ID_DOKUMENT AS [Key] FROM T_DOKUMENT) ft ON ft.[Key]=T_DOKUMENT.ID_DOKUMENT")

                Dim customselect As String = FulltextSearch.SearchString.Trim

                ' Filter_ContainsTable yields a search condition string and Filter_FreeTextTable a
                ' flag; both receive the trimmed text.
                Dim containssearch As String = Filter_ContainsTable(customselect)
                Dim freetextsearch As Boolean = Filter_FreeTextTable(customselect)

                Dim SqlSearchList As New List(Of String)
                ' Each full-text predicate is added only if its helper produced one, and the two
                ' are ORed, so a match by either is enough.
                If Not String.IsNullOrWhiteSpace(containssearch) Then
                    SqlSearchList.Add("CONTAINS(ft.[Key], " & addParam(containssearch) & ")")
                End If
                If freetextsearch Then
                    ' The free-text argument is the text after RemoveSpecialChars, wrapped in
                    ' double quotes.
                    SqlSearchList.Add("FREETEXT((ft.[Key]) , " & addParam("""" & RemoveSpecialChars(customselect) & """"))
                End If
                ' If neither predicate applies, no condition is added, and the LEFT JOIN alone
                ' does not restrict the documents.
                If SqlSearchList.Count > 0 Then
                    SqlDefinesList.Add("(" & String.Join(" OR ", SqlSearchList) & ")")
                End If
            End If
            If (InDocCommentary IsNot Nothing) AndAlso (InDocCommentary.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InDocCommentary.SearchString)) Then
                ' The helper receives the table and the start of the WHERE clause as its column
                ' text, so its output completes a subquery; IN matches a comment on any file
                ' version without repeating the document once per version.
                SqlDefinesList.Add("T_DOKUMENT.ID_DOKUMENT IN (SELECT ID_DOKUMENT FROM " & addParam_sqlSearchKeyword("T_FILEVERSION WHERE T_FILEVERSION.Kommentar", InDocCommentary.SearchString, InDocCommentary.SearchType) & ")")
            End If

            '-------------------------------------------------------------------------------

            If (InRoomName IsNot Nothing) AndAlso (InRoomName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InRoomName.SearchString)) Then
                ' Room, box and document type are joined with INNER JOIN on the document's foreign
                ' key, so only documents whose referenced row matches the keyword remain.
                SQL_DOCID.AppendLine(" INNER JOIN T_ARCHIVRAUM ON T_ARCHIVRAUM.ID_ARCHIVRAUM=T_DOKUMENT.ID_ARCHIVRAUM")
                SqlDefinesList.Add(addParam_sqlSearchKeyword("T_ARCHIVRAUM.ArchivraumName", InRoomName.SearchString, InRoomName.SearchType))
            End If
            If (InBoxName IsNot Nothing) AndAlso (InBoxName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InBoxName.SearchString)) Then
                SQL_DOCID.AppendLine(" INNER JOIN T_SCHACHTEL ON T_SCHACHTEL.ID_SCHACHTEL=T_DOKUMENT.ID_SCHACHTEL")
                SqlDefinesList.Add(addParam_sqlSearchKeyword("T_SCHACHTEL.SchachtelName", InBoxName.SearchString, InBoxName.SearchType))
            End If
            If (InAktenName IsNot Nothing) AndAlso (InAktenName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InAktenName.SearchString)) Then
                ' Folder names are matched through two nested IN subqueries over the link table,
                ' so a document matches if any of its linked folders does.
                SqlDefinesList.Add("T_DOKUMENT.ID_DOKUMENT IN (SELECT ID_DOKUMENT FROM T_AKTE_TO_DOKUMENT WHERE T_AKTE_TO_DOKUMENT.ID_AKTE IN (SELECT ID_AKTE FROM " & addParam_sqlSearchKeyword("T_AKTE WHERE T_AKTE.AktenName", InAktenName.SearchString, InAktenName.SearchType) & "))")
            End If
            If (InDoctypeName IsNot Nothing) AndAlso (InDoctypeName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InDoctypeName.SearchString)) Then
                SQL_DOCID.AppendLine(" INNER JOIN T_DOKUMENTART ON T_DOKUMENTART.ID_DOKUMENTART=T_DOKUMENT.ID_DOKUMENTART")
                SqlDefinesList.Add(addParam_sqlSearchKeyword("T_DOKUMENTART.DokumentArtName", InDoctypeName.SearchString, InDoctypeName.SearchType))
            End If

            If (InTemplateName IsNot Nothing) AndAlso (InTemplateName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InTemplateName.SearchString)) Then
                ' Template names are found by joining file versions to T_OBJECT through
                ' ID_TEMPLATEOBJECT, so a match on any version's template selects the document.
                SqlDefinesList.Add("T_DOKUMENT.ID_DOKUMENT IN (SELECT ID_DOKUMENT FROM " & addParam_sqlSearchKeyword("T_FILEVERSION INNER JOIN T_OBJECT ON T_OBJECT.ID_OBJECT=T_FILEVERSION.ID_TEMPLATEOBJECT WHERE T_OBJECT.ObjectName", InTemplateName.SearchString, InTemplateName.SearchType) & ")")
            End If
            If (InViewdatasetName IsNot Nothing) AndAlso (InViewdatasetName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InViewdatasetName.SearchString)) Then
                ' A document can be linked to several view datasets, so this join may repeat a
                ' document; the DISTINCT in the final select collapses these rows.
                SQL_DOCID.AppendLine(" INNER JOIN T_VIEWDATASET_TO_DOKUMENT ON T_VIEWDATASET_TO_DOKUMENT.ID_DOKUMENT=T_DOKUMENT.ID_DOKUMENT INNER JOIN T_VIEWDATASET ON T_VIEWDATASET.ID_VIEWDATASET=T_VIEWDATASET_TO_DOKUMENT.ID_VIEWDATASET")
                SqlDefinesList.Add(addParam_sqlSearchKeyword("T_VIEWDATASET.ViewDatasetName", InViewdatasetName.SearchString, InViewdatasetName.SearchType))
            End If
            If (InViewobjectName IsNot Nothing) AndAlso (InViewobjectName.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InViewobjectName.SearchString)) Then
                ' A document can have many metadata rows, so this join also repeats rows until
                ' DISTINCT removes them.
                SQL_DOCID.AppendLine(" INNER JOIN T_DOKUMENTMETADATA ON T_DOKUMENTMETADATA.ID_DOKUMENT=T_DOKUMENT.ID_DOKUMENT")
                SQL_DOCID.AppendLine(" INNER JOIN T_OBJECT ON T_OBJECT.ID_OBJECT=T_DOKUMENTMETADATA.ID_OBJECT")
                SqlDefinesList.Add(addParam_sqlSearchKeyword("T_OBJECT.ObjectName", InViewobjectName.SearchString, InViewobjectName.SearchType))
            End If

            '-------------------------------------------------------------------------------
            ' Integration of Filename
            If (InFileNameSearch IsNot Nothing) AndAlso (InFileNameSearch.Enabled) AndAlso (Not String.IsNullOrWhiteSpace(InFileNameSearch.SearchString)) Then
                ' The file name is tested directly on T_DOKUMENT, so no join is needed.
                SqlDefinesList.Add(addParam_sqlSearchKeyword("T_DOKUMENT.Filename", InFileNameSearch.SearchString, InFileNameSearch.SearchType))
            End If

            '-------------------------------------------------------------------------------
            'Integration of Createdate
            If (InCreatedate IsNot Nothing) AndAlso (InCreatedate.Enabled) Then
                ' CDate parses SearchString using the current culture and throws on text it cannot
                ' read; that exception ends up in the catch block below. Only the three listed
                ' search types add a condition.
                Select Case InCreatedate.SearchType
                    Case objects.SearchFilterCreateDate_Obj.TypeOfSearch.ExactDate
                        ' Exact date brackets the day with a lower bound at midnight and an upper
                        ' bound at 23:59:59, both built from the yyyyMMdd form of the parsed date.
                        SqlDefinesList.Add("T_DOKUMENT.CreateDate>=" + addParam(CDate(InCreatedate.SearchString).ToString("yyyyMMdd") & " 00:00:00:000"))
                        SqlDefinesList.Add("T_DOKUMENT.CreateDate<=" + addParam(CDate(InCreatedate.SearchString).ToString("yyyyMMdd") & " 23:59:59"))

                    Case objects.SearchFilterCreateDate_Obj.TypeOfSearch.Before
                        ' Before is strict and ends at midnight of the given day, so that day
                        ' itself is excluded.
                        SqlDefinesList.Add("T_DOKUMENT.CreateDate<" + addParam(CDate(InCreatedate.SearchString).ToString("yyyyMMdd") & " 00:00:00:000"))

                    Case objects.SearchFilterCreateDate_Obj.TypeOfSearch.After
                        ' After is strict and starts after 23:59:59 of the given day, so that day
                        ' itself is excluded as well.
                        SqlDefinesList.Add("T_DOKUMENT.CreateDate>" + addParam(CDate(InCreatedate.SearchString).ToString("yyyyMMdd") & " 23:59:59"))

                End Select
            End If

            '-------------------------------------------------------------------------------
            'Integration of Metadata search
            For Each metadataSearch As objects.MetadataSearchFilter_Obj In MetadataSearchList
                ' getSqlComponentMetadataFilter translates each metadata filter. Blank results are
                ' skipped so that no empty AND term reaches the WHERE clause.
                Dim SqlPart As String = getSqlComponentMetadataFilter(metadataSearch)
                If Not String.IsNullOrWhiteSpace(SqlPart) Then SqlDefinesList.Add(SqlPart)
            Next

            '-------------------------------------------------------------------------------
            'execute SQL
            Dim SQL_FINAL As New System.Text.StringBuilder
            ' DISTINCT removes duplicates from the one-to-many joins above. The descending ID
            ' order set here becomes the order of the final result list.
            SQL_FINAL.AppendLine("SELECT DISTINCT T_DOKUMENT.ID_DOKUMENT")
            SQL_FINAL.Append(SQL_DOCID.ToString)
            SQL_FINAL.AppendLine("WHERE " & String.Join(" AND ", SqlDefinesList))
            SQL_FINAL.AppendLine("ORDER BY T_DOKUMENT.ID_DOKUMENT DESC")

            ' A failed query is returned as is, so the caller sees getData's own error instead of
            ' r_opres.
            Dim DokumentDB As Logging.OperationalResult(Of String) = getData(SQL_FINAL.ToString, 1)
            If Not DokumentDB.Success Then
                Return DokumentDB
            End If


            ' Null or non-numeric entries are dropped silently, so only parsed integers reach the
            ' later queries.
            Dim DocList As New List(Of Integer)
            If DokumentDB.ResultList IsNot Nothing Then
                For Each iStr As String In DokumentDB.ResultList
                    Dim result As Integer = -1
                    If (iStr IsNot Nothing) AndAlso (Integer.TryParse(iStr.ToString, result)) Then
                        DocList.Add(result)
                    End If
                Next
            End If

            ' No match still counts as success and returns one empty collection, so callers can
            ' always read ResultObjectList(0).
            If DocList.Count = 0 Then
                '###### no document found, return empty list
                r_opres.ResultObjectList.Add(ResultList)
                r_opres.Success = True
                Return r_opres
            End If

            ' Keying by document ID lets the metadata pass find each item directly; the dictionary
            ' does not keep the search order, which the final loop restores from DocList.
            Dim DocumentList As New Dictionary(Of Integer, objects.BindableDynamicDictionary)
            ' The IDs are sent in chunks of 500 to keep each IN list bounded. Because they are
            ' parsed integers, the joined text contains only digits and commas.
            For Each ids As List(Of Integer) In chunkIntegerList(DocList, 500)
                Dim idString As String = String.Join(",", ids)

                Dim SQL_DOCUMENT As New System.Text.StringBuilder
                SQL_DOCUMENT.AppendLine("SELECT")
                SQL_DOCUMENT.AppendLine("   t_dokument.ID_DOKUMENT,")
                SQL_DOCUMENT.AppendLine("   T_DOKUMENT.Dokumentenname,")
                ' Style 126 is ISO 8601, and VARCHAR(7) keeps only its first seven characters, the
                ' year and month. ConvertToDate therefore receives a year-month string.
                SQL_DOCUMENT.AppendLine("   CONVERT(VARCHAR(7), t_dokument.CreateDate, 126) AS CreateDate,")
                SQL_DOCUMENT.AppendLine("   t_dokument.CreateUser,")
                SQL_DOCUMENT.AppendLine("   t_archivraum.ArchivraumName,")
                SQL_DOCUMENT.AppendLine("   t_schachtel.SchachtelName,")
                SQL_DOCUMENT.AppendLine("   Akten.AktenList,")
                SQL_DOCUMENT.AppendLine("   t_dokumentart.DokumentArtName,")
                SQL_DOCUMENT.AppendLine("   t_dokument.ChangeDate,")
                SQL_DOCUMENT.AppendLine("   t_dokument.DocState,")
                SQL_DOCUMENT.AppendLine("   view_dataset.ViewDatasetList,")
                SQL_DOCUMENT.AppendLine("   view_dataobject.ViewDataobjectList")
                SQL_DOCUMENT.AppendLine("FROM")
                SQL_DOCUMENT.AppendLine("   T_DOKUMENT")
                SQL_DOCUMENT.AppendLine(" LEFT JOIN T_ARCHIVRAUM AS t_archivraum ON t_archivraum.ID_ARCHIVRAUM=t_dokument.ID_ARCHIVRAUM")
                SQL_DOCUMENT.AppendLine(" LEFT JOIN T_SCHACHTEL AS t_schachtel ON t_schachtel.ID_SCHACHTEL=t_dokument.ID_SCHACHTEL")
                SQL_DOCUMENT.AppendLine(" LEFT JOIN T_DOKUMENTART AS t_dokumentart ON t_dokumentart.ID_DOKUMENTART=t_dokument.ID_DOKUMENTART")
                SQL_DOCUMENT.AppendLine(" LEFT JOIN (")
                ' STRING_AGG joins all folder names of a document with line feeds into one value,
                ' so this derived table has one row per document and the LEFT JOIN does not
                ' multiply rows.
                SQL_DOCUMENT.AppendLine("    SELECT T_AKTE_TO_DOKUMENT.ID_DOKUMENT, STRING_AGG(T_AKTE.AktenName, CHAR(10)) AS AktenList")
                SQL_DOCUMENT.AppendLine("    FROM T_AKTE_TO_DOKUMENT INNER JOIN T_AKTE ON T_AKTE.ID_AKTE=T_AKTE_TO_DOKUMENT.ID_AKTE")
                SQL_DOCUMENT.AppendLine("    GROUP BY T_AKTE_TO_DOKUMENT.ID_DOKUMENT")
                SQL_DOCUMENT.AppendLine(" ) Akten ON Akten.ID_DOKUMENT=T_DOKUMENT.ID_DOKUMENT")
                SQL_DOCUMENT.AppendLine(" LEFT JOIN (")
                SQL_DOCUMENT.AppendLine("    SELECT temp.ID_DOKUMENT, STRING_AGG(temp.ViewDatasetName, CHAR(10)) AS ViewDatasetList")
                ' The inner DISTINCT removes repeated dataset names before they are joined, so
                ' each name appears once per document.
                SQL_DOCUMENT.AppendLine("    FROM (SELECT DISTINCT T_VIEWDATASET_TO_DOKUMENT.ID_DOKUMENT, T_VIEWDATASET.ViewDatasetName")
                SQL_DOCUMENT.AppendLine("          FROM T_VIEWDATASET_TO_DOKUMENT INNER JOIN T_VIEWDATASET ON T_VIEWDATASET.ID_VIEWDATASET=T_VIEWDATASET_TO_DOKUMENT.ID_VIEWDATASET) temp")
                SQL_DOCUMENT.AppendLine("    GROUP BY temp.ID_DOKUMENT")
                SQL_DOCUMENT.AppendLine(" ) view_dataset ON view_dataset.ID_DOKUMENT=T_DOKUMENT.ID_DOKUMENT")
                SQL_DOCUMENT.AppendLine(" LEFT JOIN (")
                SQL_DOCUMENT.AppendLine("    SELECT temp.ID_DOKUMENT, STRING_AGG(temp.ObjectName, CHAR(10)) AS ViewDataobjectList")
                SQL_DOCUMENT.AppendLine("    FROM (SELECT DISTINCT T_DOKUMENTMETADATA.ID_DOKUMENT, T_OBJECT.ObjectName")
                SQL_DOCUMENT.AppendLine("          FROM T_DOKUMENTMETADATA INNER JOIN T_OBJECT ON T_OBJECT.ID_OBJECT=T_DOKUMENTMETADATA.ID_OBJECT")
                ' Only objects without a parent object are listed, so nested child objects stay
                ' out of the list.
                SQL_DOCUMENT.AppendLine("          WHERE T_OBJECT.ID_PARENT_OBJECT IS NULL) temp")
                SQL_DOCUMENT.AppendLine("    GROUP BY temp.ID_DOKUMENT")
                SQL_DOCUMENT.AppendLine(" ) view_dataobject ON view_dataobject.ID_DOKUMENT=T_DOKUMENT.ID_DOKUMENT")
                SQL_DOCUMENT.AppendLine("WHERE")
                SQL_DOCUMENT.AppendLine("   T_DOKUMENT.ID_DOKUMENT IN (" & idString & ")")
                SQL_DOCUMENT.AppendLine("ORDER BY T_DOKUMENT.CreateDate DESC")

                Dim DocumentDB2 As Logging.OperationalResult(Of String) = getData(SQL_DOCUMENT.ToString, 1)
                If Not DocumentDB2.Success Then
                    Return DocumentDB2
                End If

                Dim DocumentRows As List(Of String) = DocumentDB2.ResultList
                If DocumentRows IsNot Nothing AndAlso DocumentRows.Count <> 0 Then
                    ' getData returns the cells as one flat list, so field k of row i sits at k +
                    ' 12 * i. For example, ChangeDate (k = 8) of the third row (i = 2) is at 32.
                    ' ColumnNum must equal the twelve selected columns, and integer division drops
                    ' an incomplete trailing row.
                    Dim ColumnNum As Integer = 12
                    Dim DocumentListLength As Integer = DocumentRows.Count \ ColumnNum
                    Dim iteration As Integer = 0
                    For ip = 1 To DocumentListLength
                        Dim BindingItem As New objects.BindableDynamicDictionary
                        Dim docID As Integer = 0
                        ' If the ID does not parse, docID stays 0, and the check below then leaves
                        ' the row out.
                        Integer.TryParse(getResultItem(DocumentRows, 0 + (ColumnNum * iteration)), docID)

                        BindingItem("ID_DOKUMENT") = docID.ToString
                        BindingItem("Dokumentenname") = getResultItem(DocumentRows, 1 + (ColumnNum * iteration))
                        ' CreateDate arrives as year-month text from the CONVERT above, and
                        ' ChangeDate as the raw column; both pass through ConvertToDate.
                        BindingItem("CreateDate") = ConvertToDate(getResultItem(DocumentRows, 2 + (ColumnNum * iteration)))
                        BindingItem("CreateUser") = getResultItem(DocumentRows, 3 + (ColumnNum * iteration))
                        BindingItem("ArchivraumName") = getResultItem(DocumentRows, 4 + (ColumnNum * iteration))
                        BindingItem("SchachtelName") = getResultItem(DocumentRows, 5 + (ColumnNum * iteration))
                        BindingItem("AktenList") = getResultItem(DocumentRows, 6 + (ColumnNum * iteration))
                        BindingItem("DokumentArtName") = getResultItem(DocumentRows, 7 + (ColumnNum * iteration))
                        BindingItem("ChangeDate") = ConvertToDate(getResultItem(DocumentRows, 8 + (ColumnNum * iteration)))
                        ' DocState codes 0 to 4 map to fixed labels; any other value, including an
                        ' empty cell, becomes an empty string.
                        Select Case getResultItem(DocumentRows, 9 + (ColumnNum * iteration))
                            Case "0"
                                BindingItem("DocState") = "Aktiv"
                            Case "1"
                                BindingItem("DocState") = "Archiviert"
                            Case "2"
                                BindingItem("DocState") = "Gelöscht"
                            Case "3"
                                BindingItem("DocState") = "Entsorgt"
                            Case "4"
                                BindingItem("DocState") = "Defekt"
                            Case Else
                                BindingItem("DocState") = ""
                        End Select
                        BindingItem("ViewDatasetList") = getResultItem(DocumentRows, 10 + (ColumnNum * iteration))
                        BindingItem("ViewDataobjectList") = getResultItem(DocumentRows, 11 + (ColumnNum * iteration))

                        If docID > 0 Then
                            ' Assigning by key means a repeated ID replaces the earlier item
                            ' instead of raising a duplicate-key error.
                            DocumentList(docID) = BindingItem
                        End If

                        iteration += 1
                    Next
                End If
            Next

            ' This covers the case where IDs were found but no chunk returned a usable row. It
            ' ends in the same empty success as above.
            If DocumentList.Count = 0 Then
                '###### no document found, return empty list
                r_opres.ResultObjectList.Add(ResultList)
                r_opres.Success = True
                Return r_opres
            End If

            ' The second pass uses the same chunks, and its rows are flat in groups of four:
            ' document ID, object name, data type and value.
            For Each ids As List(Of Integer) In chunkIntegerList(DocList, 500)
                Dim idString As String = String.Join(",", ids)
                Dim SQL_MetaData As New System.Text.StringBuilder

                SQL_MetaData.AppendLine("SELECT")
                SQL_MetaData.AppendLine("   val_0.ID_DOKUMENT,")
                SQL_MetaData.AppendLine("   t_objects.ObjectName,")
                SQL_MetaData.AppendLine("   t_objects.DatasetType,")
                SQL_MetaData.AppendLine("   val_0.DataValue")
                SQL_MetaData.AppendLine(" FROM")
                SQL_MetaData.AppendLine("   T_DOKUMENTMETADATA AS val_0 INNER JOIN T_OBJECT AS t_objects ON val_0.ID_OBJECT=t_objects.ID_OBJECT")
                SQL_MetaData.AppendLine(" WHERE val_0.ID_DOKUMENT IN (" & idString & ")")
                SQL_MetaData.AppendLine(" ORDER BY val_0.ID_DOKUMENT")

                Dim MetadataDB As Logging.OperationalResult(Of String) = getData(SQL_MetaData.ToString, 1)
                If Not MetadataDB.Success Then
                    Return MetadataDB
                End If

                Dim MetadataRows As List(Of String) = MetadataDB.ResultList
                If MetadataRows IsNot Nothing AndAlso MetadataRows.Count <> 0 Then
                    Dim ColumnNum As Integer = 4
                    Dim DocListLength As Integer = MetadataRows.Count \ ColumnNum
                    Dim iteration As Integer = 0
                    For dd = 1 To DocListLength

                        Dim docID As Integer = 0
                        Integer.TryParse(getResultItem(MetadataRows, 0 + (ColumnNum * iteration)), docID)

                        ' Rows for documents without a base item are skipped, but iteration still
                        ' advances below, so the offsets stay aligned with the flat list.
                        If DocumentList.ContainsKey(docID) Then
                            Dim BindingItem As objects.BindableDynamicDictionary = DocumentList(docID)

                            'Logik zum auslesen von Metadaten aufgrund ihrer datentypen
                            Dim ObjektName As String = getResultItem(MetadataRows, 1 + (ColumnNum * iteration))
                            Dim ObjektDatentyp As String = getResultItem(MetadataRows, 2 + (ColumnNum * iteration))
                            Dim ObjektValue As String = getResultItem(MetadataRows, 3 + (ColumnNum * iteration))

                            Dim DatentypNum As Integer = -1
                            ' If the data type does not parse, the value stays -1, no case below
                            ' matches, and the value is ignored.
                            Integer.TryParse(ObjektDatentyp, DatentypNum)

                            If Not String.IsNullOrWhiteSpace(ObjektName) Then
                                ' The data type decides the key and the kind of value: 0 and 1 are
                                ' stored as Decimal under "[NUM]", 2 as a date under "[DATE]", 3
                                ' and 5 as text under "[TEXT]", and 4 under the bare name. A later
                                ' row with the same name and type overwrites an earlier one.
                                Select Case DatentypNum
                                    Case 0, 1
                                        Dim ObjektValDec As Decimal
                                        ' Parsing tries the current culture, then en-US, then de,
                                        ' then the invariant culture, and the first success wins.
                                        ' A string valid in several cultures therefore takes the
                                        ' current culture's reading.
                                        If Decimal.TryParse(ObjektValue, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, ObjektValDec) OrElse
                                           Decimal.TryParse(ObjektValue, System.Globalization.NumberStyles.Any, New System.Globalization.CultureInfo("en-US"), ObjektValDec) OrElse
                                           Decimal.TryParse(ObjektValue, System.Globalization.NumberStyles.Any, New System.Globalization.CultureInfo("de"), ObjektValDec) OrElse
                                           Decimal.TryParse(ObjektValue, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, ObjektValDec) Then
                                            BindingItem(ObjektName & "[NUM]") = ObjektValDec
                                        Else
                                            ' A value that no culture can parse is stored as zero,
                                            ' so a numeric key is present even when the text was
                                            ' not a number.
                                            BindingItem(ObjektName & "[NUM]") = 0D
                                        End If
                                    Case 2
                                        BindingItem(ObjektName & "[DATE]") = ConvertToDate(ObjektValue)
                                    Case 3, 5
                                        BindingItem(ObjektName & "[TEXT]") = ObjektValue
                                    Case 4
                                        ' An empty value for this type is replaced by the marker
                                        ' "[X]", so the key is always set to a non-blank string.
                                        BindingItem(ObjektName) = If(String.IsNullOrWhiteSpace(ObjektValue), "[X]", ObjektValue)
                                End Select
                            End If
                        End If

                        ' This advances for every row, matched or skipped, because each offset is
                        ' computed from iteration.
                        iteration += 1
                    Next
                End If
            Next

            ' Walking DocList restores the descending ID order of the search query; IDs that got
            ' no base item are left out.
            For Each fnl As Integer In DocList
                If DocumentList.ContainsKey(fnl) Then
                    ResultList.Add(DocumentList(fnl))
                End If
            Next

            r_opres.ResultObjectList.Add(ResultList)
            r_opres.Success = True
            Return r_opres

        Catch ex As Exception
            ' The exception is recorded in every error field and Success is cleared. The caller
            ' receives this result, so nothing is rethrown.
            r_opres.HasError = True
            r_opres.HasException = True
            r_opres.Exception = ex
            r_opres.ExceptionMessage = ex.Message
            r_opres.Success = False
            Return r_opres
        End Try

    End Function

End Class
