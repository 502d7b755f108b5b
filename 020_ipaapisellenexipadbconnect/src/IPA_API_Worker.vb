' Runs keyword searches that return tree ids for the current AccountID and UserID, and decrypts a
' document thumbnail to a file path. The three search functions follow one path. First they select
' the user's leaf ids whose lookup property value contains AccountID. Then, for each leaf, they
' gather tree ids whose file name matches the prepared search text, and tree ids whose property 11
' value matches it. Last they remove duplicates. The variants differ only in which leaf
' PropertyIds the first query accepts. Every query goes through ExecuteSqlWithResult, and a failed
' result is passed back unchanged.
Imports Newtonsoft.Json
Imports pelvozo.logging

Partial Public Class IPA_API

''' <summary>
''' Leaf filter variant that accepts PropertyId 7 or 8. The value match is a substring test, so a
''' stored value such as 5120 also matches AccountID 12.
''' </summary>
Public Function SearchInDocTextAndFilenameAktenAsResult(ByVal Suchtext As String) As OperationalResult(Of String)
        Dim returnvalues As New OperationalResult(Of String)
        Try
            '1. Beinhaltet ausgewählten Account in der Eigentumsbezeichnung?
            Dim query As String = "Select leaf.Id from LeafData leaf " &
                        "left join LeafPropertyLookup leafproperty on leaf.Id = leafproperty.LeafId where (leafproperty.PropertyId=7 or leafproperty.PropertyId=8) AND leafproperty.Value like '%" & AccountID & "%' AND leaf.UserId=" & UserID & ""
            Dim tbl As OperationalResult(Of String) = ExecuteSqlWithResult(query, 1)
            ' Any failing query ends the method at once and hands back that query's own
            ' OperationalResult, so the caller gets its flags and message and none of the ids
            ' collected so far.
            If Not tbl.Success Then
                Return tbl
            End If
            Dim resultIDs As List(Of String) = tbl.ResultList
            Dim result As New List(Of String)
            ' With no matching leaf this loop does not run, and the method reports success with an
            ' empty list, even if tree properties would have matched the search text.
            For Each row In resultIDs
                ' Three filters apply together: the file name contains
                ' PrepareSearchText(Suchtext), the tree belongs to AccountID, and the lookup row
                ' belongs to the current leaf.
                Dim leafquery As String = "" &
                "Select TreeId from DocTreeLookup where Filename like '%" & PrepareSearchText(Suchtext) & "%' and treeid in " &
                "(Select Id from TreeData where AccountId=" & AccountID & ") and LeafId=" & row & ""
                Dim tbl2 As OperationalResult(Of String) = ExecuteSqlWithResult(leafquery, 1)
                If Not tbl2.Success Then
                    Return tbl2
                End If
                For Each tblRow In tbl2.ResultList
                    result.Add(tblRow)
                Next
                ' This query does not use the current leaf, so each pass adds the same ids again.
                ' For example, two leaves that both find tree 40 leave 40 in the list twice until
                ' the Distinct step below.
                Dim leafpropertyquery = "Select treeid from PropertyLookupTree where treeid in (Select id from TreeData where accountid=" & AccountID &
            ") and propertyid=11 and value like '%" & PrepareSearchText(Suchtext) & "%'"
                Dim tbl3 As OperationalResult(Of String) = ExecuteSqlWithResult(leafpropertyquery, 1)
                If Not tbl3.Success Then
                    Return tbl3
                End If
                For Each tblRow In tbl3.ResultList
                    result.Add(tblRow)
                Next
            Next

            'Textblöcke in allen erlaubten Ordners suchen!
            returnvalues.ResultList = result.Distinct.ToList
            ' Success is set only after all queries have finished. Distinct keeps the first
            ' occurrence of each id, so file name hits stay ahead of property hits from the same
            ' pass.
            returnvalues.Success = True
        Catch ex As Exception
            ' An exception is caught here rather than thrown, so callers must check Success or
            ' HasException. ResultList keeps whatever the new OperationalResult started with.
            returnvalues.HasError = True
            returnvalues.HasException = True
            returnvalues.Exception = ex
            returnvalues.ExceptionMessage = ex.Message
            returnvalues.Success = False
        End Try

        Return returnvalues
End Function

''' <summary>
''' Same flow as the Akten search, except the leaf filter accepts PropertyId 17 or 19. The tree
''' property search still uses propertyid 11.
''' </summary>
Public Function SearchInDocTextAndFilenameRoomAsResult(ByVal Suchtext As String) As OperationalResult(Of String)
        Dim returnvalues As New OperationalResult(Of String)
        Try
            '1. Beinhaltet ausgewählten Account in der Eigentumsbezeichnung?
            Dim query As String = "Select leaf.Id from LeafData leaf " &
                        "left join LeafPropertyLookup leafproperty on leaf.Id = leafproperty.LeafId where (leafproperty.PropertyId=17 or leafproperty.PropertyId=19) AND leafproperty.Value like '%" & AccountID & "%' AND leaf.UserId=" & UserID & ""
            Dim tbl As OperationalResult(Of String) = ExecuteSqlWithResult(query, 1)
            If Not tbl.Success Then
                Return tbl
            End If
            Dim resultIDs = tbl.ResultList
            Dim result As New List(Of String)
            ' Each leaf id runs two more queries, so the number of database round trips is one
            ' plus twice the number of matching leaves.
            For Each leafrow In resultIDs
                Dim leafquery As String = "" &
                "Select TreeId from DocTreeLookup where Filename like '%" & PrepareSearchText(Suchtext) & "%' and treeid in " &
                "(Select Id from TreeData where AccountId=" & AccountID & ") and LeafId=" & leafrow & ""
                Dim tbl2 As OperationalResult(Of String) = ExecuteSqlWithResult(leafquery, 1)
                If Not tbl2.Success Then
                    Return tbl2
                End If
                For Each tblrow In tbl2.ResultList
                    result.Add(tblrow)
                Next
                'Texte auch in den Treeproperties (aktuell noch keine Mietereigenschaft vorhanden)
                Dim leafpropertyquery = "Select treeid from PropertyLookupTree where treeid in (Select id from TreeData where accountid=" & AccountID &
            ") and propertyid=11 and value like '%" & PrepareSearchText(Suchtext) & "%'"
                Dim tbl3 As OperationalResult(Of String) = ExecuteSqlWithResult(leafpropertyquery, 1)
                If Not tbl3.Success Then
                    Return tbl3
                End If
                For Each tblrow In tbl3.ResultList
                    result.Add(tblrow)
                Next
            Next

            'Textblöcke in allen erlaubten Ordners suchen!
            returnvalues.ResultList = result.Distinct.ToList
            ' Reached only when every query has succeeded. The list order follows the leaves in
            ' the order the first query returned them.
            returnvalues.Success = True
        Catch ex As Exception
            returnvalues.HasError = True
            returnvalues.HasException = True
            returnvalues.Exception = ex
            returnvalues.ExceptionMessage = ex.Message
            returnvalues.Success = False
        End Try

        Return returnvalues
End Function

''' <summary>
''' Box variant: the leaf filter accepts only PropertyId 11. Everything after that matches the other
''' two searches.
''' </summary>
Public Function SearchInDocTextAndFilenameBoxAsResult(ByVal Suchtext As String) As OperationalResult(Of String)
        Dim returnvalues As New OperationalResult(Of String)
        Try
            '1. Beinhaltet ausgewählten Account in der Eigentumsbezeichnung?
            Dim query As String = "Select leaf.Id from LeafData leaf " &
                    "left join LeafPropertyLookup leafproperty on leaf.Id = leafproperty.LeafId where leafproperty.PropertyId=11 AND leafproperty.Value like '%" & AccountID & "%' AND leaf.UserId=" & UserID & ""
            Dim tbl As OperationalResult(Of String) = ExecuteSqlWithResult(query, 1)
            If Not tbl.Success Then
                Return tbl
            End If
            Dim resultIDs As List(Of String) = tbl.ResultList
            Dim result As New List(Of String)
            ' Iterates the leaf ids. An empty list gives a successful, empty result.
            For Each row In resultIDs
                Dim leafquery As String = "" &
                "Select TreeId from DocTreeLookup where Filename like '%" & PrepareSearchText(Suchtext) & "%' and treeid in " &
                "(Select Id from TreeData where AccountId=" & AccountID & ") and LeafId=" & row & ""
                Dim tbl2 As OperationalResult(Of String) = ExecuteSqlWithResult(leafquery, 1)
                If Not tbl2.Success Then
                    Return tbl2
                End If
                For Each rowtbl In tbl2.ResultList
                    result.Add(rowtbl)
                Next
                Dim leafpropertyquery = "Select treeid from PropertyLookupTree where treeid in (Select id from TreeData where accountid=" & AccountID &
            ") and propertyid=11 and value like '%" & PrepareSearchText(Suchtext) & "%'"
                Dim tbl3 As OperationalResult(Of String) = ExecuteSqlWithResult(leafpropertyquery, 1)
                If Not tbl3.Success Then
                    Return tbl3
                End If
                For Each rowtbl In tbl3.ResultList
                    result.Add(rowtbl)
                Next
            Next
            'Textblöcke in allen erlaubten Ordners suchen!
            returnvalues.ResultList = result.Distinct.ToList
            ' Success is marked only after the de-duplicated ids have been stored.
            returnvalues.Success = True
        Catch ex As Exception
            returnvalues.HasError = True
            returnvalues.HasException = True
            returnvalues.Exception = ex
            returnvalues.ExceptionMessage = ex.Message
            returnvalues.Success = False
        End Try

        Return returnvalues
End Function

''' <summary>
''' Looks up the document's row for AccountID and DocID, and the account's IndexThumbnailPath. It
''' joins the results into one string and passes that string to FileEncryption.Entschluesseln
''' together with filepath.
''' </summary>
Public Function GetThumbnailFromDocStore(ByVal DocID As Integer, filepath As String) As OperationalResult(Of String)
        Dim returnvalues As New OperationalResult(Of String)
        Try
            'Check if Doc is available
            Dim query As String = "Select Id, StoragerFileName, PrimaryColor, SecondaryColor FROM Index_MetaData Where AccountId=" & AccountID & " AND Id=" & DocID & ""
            ' The AccountId condition limits the lookup to documents of the current account, even
            ' if the DocID exists elsewhere.
            Dim tbl As OperationalResult(Of String) = ExecuteSqlWithResult(query, 1)
            If Not tbl.Success Then
                Return tbl
            End If
            ' Reads the thumbnail location stored on the account row. The first entry of this
            ' result starts the string built below.
            Dim query2 As String = "Select  IndexThumbnailPath From AccountData WHERE Id=" & AccountID & ""
        Dim tbl2 As OperationalResult(Of String) = ExecuteSqlWithResult(query2, 1)
        If Not tbl2.Success Then
            Return tbl2
        End If
            ' Joins the first account entry with the first and second document entries, with no
            ' separator. The empty string pieces add nothing. For example, "D:\t\", "17" and
            ' "x.bin" give "D:\t\17x.bin".
            Dim decryptstring As String = tbl2.ResultList(0) & "" & tbl.ResultList(0) & "" & tbl.ResultList(1)
            Dim d As New FileEncryption
            ' Entschluesseln gets the joined string and filepath. Its return value, if any, is not
            ' kept, so returnvalues carries nothing from this call.
            d.Entschluesseln(decryptstring, filepath)

        Catch ex As Exception
            ' Exceptions, including an index out of range when a query returns fewer entries than
            ' read above, are recorded here instead of being thrown.
            returnvalues.HasError = True
            returnvalues.HasException = True
            returnvalues.Exception = ex
            returnvalues.ExceptionMessage = ex.Message
            returnvalues.Success = False
        End Try

        Return returnvalues
    End Function

End Class
