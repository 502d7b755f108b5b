' Adds account-scoped maintenance calls to IPA_API: editing and soft-deleting template
' document-type hit rows, and emptying the deleted-files table. Each method builds SQL text by
' concatenation, filters on AccountID, passes the text to ExecuteSQL and returns that call's
' OperationalResult or one it builds itself. Before the edit touches the hit row, it confirms that
' the document type and the template exist, belong to the account and are not deleted. Emptying
' the recycle bin can first read each row for the account into dictionaries and return them as a
' log.
Imports pelvozo
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Collections.ObjectModel
Partial Public Class IPA_API
#Region "Variables"
#End Region

#Region "Templates"
#Region "Update"
    Public Function EditTemplateDocTypHit(ByVal IDToEdit As Integer, ByVal doctypeID As Integer, ByVal templateID As Integer,
                                           ByVal metadataID As Integer, ByVal before As String, ByVal after As String, ByVal regexdescription As String, ByVal weight As Integer) As logging.OperationalResult(Of String)
        ' These lookups are existence checks only, because the returned ids are used solely
        ' through ResultList.Count.
        Dim DocType = ExecuteSQL("SELECT id FROM dms2_doctypes_def WHERE id=" & doctypeID & " AND " & "account=" & AccountID & " AND " & "deleted=0", 1)
        Dim Template = ExecuteSQL("SELECT id FROM dms2_templates WHERE id=" & templateID & " AND " & "account=" & AccountID & " AND " & "deleted=0", 1)
        ' Both referenced rows must be found and the hit row must match its id, account filters
        ' and deleted=0; any failed check returns Success=False with HasError=True and runs no
        ' UPDATE.
        If DocType.ResultList.Count > 0 AndAlso
           Template.ResultList.Count > 0 Then
            If ExecuteSQL("SELECT id FROM dms2_templatedocs_def_hit WHERE id=" & IDToEdit & " AND " & "nDocID=" & AccountID & " AND " & "nAccountID=" & AccountID & " AND " & "deleted=0", 1).ResultList.Count > 0 Then
                ' The UPDATE repeats only the id and deleted=0 filters and relies on the preceding
                ' SELECT for the account filters; text values pass through AQ before being
                ' embedded.
                Return ExecuteSQL("UPDATE dms2_templatedocs_def_hit SET " & "nDocTypeID=" & doctypeID & "," & "nDocDefID=" & templateID & "," &
                                    "nDefHitID=" & metadataID & "," & "before=" & AQ(before) & "," &
                                    "after=" & AQ(after) & "," & "description=" & AQ(regexdescription) & "," & "weight=" & weight & " WHERE id=" & IDToEdit & " AND " &
                                    "deleted=0", 2)
            Else
                Return New OperationalResult(Of String) With {.Success = False, .HasError = True}
            End If
        Else
            Return New OperationalResult(Of String) With {.Success = False, .HasError = True}
        End If
    End Function
#End Region

#Region "Delete"
    Public Function DeleteTemplateDocTypHit(ByVal TDHitID As Integer) As logging.OperationalResult(Of String)
        ' This is a soft delete that sets deleted=1 rather than removing the row, and ExecuteSQL's
        ' result is returned unchanged.
        Return ExecuteSQL("UPDATE dms2_templatedocs_def_hit SET deleted=1  WHERE id=" & TDHitID & " AND nDocID=" & AccountID & " AND nAccountID=" & AccountID & "", 2)
    End Function
#End Region
#End Region

#Region "Recycle Bin"
#Region "Empty Recycle Bin"
    Public Function EmptyRecycleBin(Optional EnableLogging As Boolean = False) As logging.OperationalResult(Of String)
        ' Without logging, a single DELETE runs. With logging, ids are read first, and each row's
        ' fourteen columns are copied into a dictionary keyed by column name before the delete.
        If EnableLogging = False Then
            Return ExecuteSQL("DELETE FROM dms2_deleted_files WHERE nAccountID=" & AccountID & "", 2)
        Else
            Dim gd = ExecuteSQL("SELECT id FROM dms2_deleted_files WHERE nAccountID=" & AccountID & "", 1)
            Dim LogList As New ObservableCollection(Of BindableDynamicDictionary)
            For Each item As Integer In gd.ResultList
                ' ResultList comes back as a flat list of column values, so this per-id query
                ' yields Attributes values for each matching row.
                Dim gd2 = ExecuteSQL("SELECT sPath, sFilePath, sFileName, sExtension, nFileSizeRaw, dtInserted, sInsertedBy, dtDeleted, sDeletedBy," &
                                            "nNodeID, nFolderID, nDocID, nVersion, nDocTypeID FROM dms2_deleted_files WHERE id=" & item & " AND nAccountID=" & AccountID & "", 1)
                Dim Attributes As Integer = 14
                ' The flat count divided by the columns per row gives the row count; for example,
                ' 14 values give 1 entry and 28 give 2.
                Dim Entrys As Integer = gd2.ResultList.Count / Attributes
                Dim EntryCounter As Integer = 0
                For i = 1 To Entrys
                    Dim Entry As New BindableDynamicDictionary
                    ' Each value is read at Attributes*EntryCounter plus its offset within the
                    ' row.
                    Entry("sPath") = gd2.ResultList(0 + Attributes * EntryCounter)
                    Entry("sFilePath") = gd2.ResultList(1 + Attributes * EntryCounter)
                    Entry("sFileName") = gd2.ResultList(2 + Attributes * EntryCounter)
                    Entry("sExtension") = gd2.ResultList(3 + Attributes * EntryCounter)
                    Entry("nFileSizeRaw") = gd2.ResultList(6 + Attributes * EntryCounter)
                    Entry("dtInserted") = gd2.ResultList(4 + Attributes * EntryCounter)
                    Entry("sInsertedBy") = gd2.ResultList(7 + Attributes * EntryCounter)
                    Entry("dtDeleted") = gd2.ResultList(9 + Attributes * EntryCounter)
                    Entry("sDeletedBy") = gd2.ResultList(10 + Attributes * EntryCounter)
                    Entry("nNodeID") = gd2.ResultList(5 + Attributes * EntryCounter)
                    Entry("nFolderID") = gd2.ResultList(8 + Attributes * EntryCounter)
                    Entry("nDocID") = gd2.ResultList(11 + Attributes * EntryCounter)
                    Entry("nVersion") = gd2.ResultList(12 + Attributes * EntryCounter)
                    Entry("nDocTypeID") = gd2.ResultList(13 + Attributes * EntryCounter)
                    LogList.Add(Entry)
                    EntryCounter += 1
                Next
            Next
            ' The delete runs only after every row has been read. If it fails, its result is
            ' returned and the collected log is discarded.
            Dim res = ExecuteSQL("DELETE FROM dms2_deleted_files WHERE nAccountID=" & AccountID & "", 2)
            If Not res.Success Then
                Return res
            Else
                Dim result As New OperationalResult(Of String) With {.Success = True}
                ' On success, the log collection is the only item added to ResultObjectList.
                result.ResultObjectList.Add(LogList)
                Return result
            End If
        End If
    End Function
#End Region
#End Region
End Class
