' Manages view datasets and the documents filed in them by building SQL text and running it
' through ExecuteQuery. Here the second argument is 1 for selects and 2 for updates. Every
' statement is scoped to the instance's AccountID, and the readers also filter on UserID. Each
' reader gets back one flat ResultList of column values, cuts it into fixed-width rows and appends
' ViewDataset_Object or DocObject entries to the ResultObjectList of the same result. Writers run
' guard queries first and return a failed result with a cv message before any update runs.
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging

Partial Public Class IPA_API

    Public Function EditViewDataset(DatasetID As Integer, Name As String, RoomID As Integer, viewobjectID As Integer, PrimaryDatasetID As Integer) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)

        'test if name exists in current account
        If ExecuteQuery("select ID from dataset where accountID =" & AccountID & " and root=1 and [name]='" & Replace(Name, "'", "''") & "' and status = 0", 1).ResultList.Count > 0 Then
            ' Returning here leaves the dataset unchanged, and the room guard below is never
            ' reached.
            Return New OperationalResult(Of String)() With {.Success = False, .HasError = True, .ResultMessage = cv("ICAgICAgICdU0dHNlbiBlcnNjaGVpbmUga8O2bm5lbiBuaWNodCBkZW4gZ2xlaWNoZW4gTmFtZW4gZGVzIEtvbnRhaW5lcnMgYWJlciBpbiB1bnRlcnNjaGllZGxpY2hlbiBSw6R1bWVuIGVudGhhbHRlbg==", 63682)}
        End If

        'test if room exists in account
        If ExecuteQuery("select id from workspaceitem where objecttypes_id = 4 and id = " & RoomID & " and accountid = " & AccountID & " and status = 0", 1).ResultList.Count = 0 Then
            Return New OperationalResult(Of String)() With {.Success = False, .HasError = True, .ResultMessage = cv("ICAgICAgICdUHhpc3QgZGVyIFJhdW0gaW0gTW9tZW50IG5pY2h0IG1laHIgdm9yaGFuZGVuLiBFZGl0aWVyZW4gYWJicmVjaGVuIQ==", 62311)}
        End If

        ' Success is set only inside this branch, so callers cannot treat a skipped update as a
        ' successful one.
        If localdb = True Then

            Dim viewobjectIDstring As String
            Dim primarydatasetIDstring As String

            ' -1 means no value and becomes a bare SQL null; any other ID is quoted, so 7 becomes
            ' '7'. Both IDs follow the same rule.
            If viewobjectID = -1 Then
                viewobjectIDstring = "null"
            Else
                viewobjectIDstring = "'" & viewobjectID & "'"
            End If

            If PrimaryDatasetID = -1 Then
                primarydatasetIDstring = "null"
            Else
                primarydatasetIDstring = "'" & PrimaryDatasetID & "'"
            End If

            Dim resulttest As OperationalResult(Of String)

            ' The WHERE clause also requires status = 0 and the caller's account, so deleted
            ' datasets and datasets of other accounts are not touched.
            resulttest = ExecuteQuery("update dataset set name = '" & Replace_Escapespace(Name) & "', roomID = '" & RoomID & "', viewObjectID = " & viewobjectIDstring & ", primaryDatasetID = " & primarydatasetIDstring & ", lastchangeaccountID = " & AccountID & " where id = " & DatasetID & " and accountID = " & AccountID & " and status = 0", 2)
            ' A failed update is passed back as it is, message included, instead of the generic
            ' result.
            If Not resulttest.Success Then
                result = resulttest
                Return result
            End If

            result.Success = True

        End If

        Return result
    End Function

    Public Function DeleteViewDataset(viewdatasetID As Integer) As OperationalResult(Of String)
        ' This is a soft delete. Setting status 1 hides the row from every dataset query in this
        ' class, because they all require status = 0. No existence check runs first.
        Return ExecuteQuery("update dataset set status = 1, lastchangeaccountID = " & AccountID & " where datasetID = " & viewdatasetID & " and accountID = " & AccountID, 2)
    End Function

    Public Function GetAllDatasetsInViewObjectOfUserRoom(ViewobjectID As Integer) As OperationalResult(Of String)
        ' Selects five columns per row: ID, name, the constant '1', viewObjectID and
        ' primaryDatasetID. The constant fills IsInRoom, so every dataset listed here counts as in
        ' the room.
        Dim result As OperationalResult(Of String) = ExecuteQuery("select docdb.dataset.ID, docdb.dataset.name, '1', docdb.dataset.viewObjectID, docdb.dataset.primaryDatasetID from docdb.dataset where docdb.dataset.accountID = " & UserID & " and docdb.dataset.root=1 and docdb.dataset.viewObjectID = " & ViewobjectID & " and docdb.dataset.accountID = " & AccountID & " and docdb.dataset.status = 0", 1)

        If result.Success = False Then
            Return result
        End If

        If result.ResultList.Count > 0 Then
            ' numberOfParams must match the column count of the select. For example, 15 values
            ' divided by 5 gives 3 datasets.
            Dim numberOfParams As Integer = 5
            Dim numberOfDatasets = CInt(result.ResultList.Count / numberOfParams)
            Dim x = 0
            For i = 1 To numberOfDatasets
                Dim walthcs As New ViewDataset_Object
                ' Row x starts at index 5*x, so for x = 2 the ID is at index 10 and the Name is at
                ' index 11.
                walthcs.ID = result.ResultList(0 + (numberOfParams * x))
                walthcs.Name = result.ResultList(1 + (numberOfParams * x))
                walthcs.IsInRoom = result.ResultList(2 + (numberOfParams * x))
                ' An empty string stands for a null column and is mapped to -1. This is the same
                ' sentinel that EditViewDataset turns back into null.
                If result.ResultList(3 + (numberOfParams * x)) <> "" Then
                    walthcs.ViewObjectID = result.ResultList(3 + (numberOfParams * x))
                Else
                    walthcs.ViewObjectID = -1
                End If
                If result.ResultList(4 + (numberOfParams * x)) <> "" Then
                    walthcs.PrimaryDatasetID = result.ResultList(4 + (numberOfParams * x))
                Else
                    walthcs.PrimaryDatasetID = -1
                End If

                ' The datasets are added to the result that came from the query, so its Success
                ' and ResultList travel along with them.
                result.ResultObjectList.Add(walthcs)

                x = x + 1
            Next

        End If

        Return result
    End Function

    Public Function GetAllAktenOfUserRoom(ViewdatasetID As Integer) As OperationalResult(Of String)
        ' Same row layout and parsing as the method above. Here the rows are the live datasets
        ' whose primaryDatasetID equals the given ID, and there is no root filter.
        Dim result As OperationalResult(Of String) = ExecuteQuery("select docdb.dataset.ID, docdb.dataset.name, '1', docdb.dataset.viewObjectID, docdb.dataset.primaryDatasetID from docdb.dataset where docdb.dataset.accountID = " & UserID & " and docdb.dataset.primaryDatasetID = " & ViewdatasetID & " and docdb.dataset.accountID = " & AccountID & " and docdb.dataset.status = 0", 1)

        If result.Success = False Then
            Return result
        End If

        If result.ResultList.Count > 0 Then
            Dim numberOfParams As Integer = 5
            Dim numberOfDatasets = CInt(result.ResultList.Count / numberOfParams)
            Dim x = 0
            For i = 1 To numberOfDatasets
                Dim walthcs As New ViewDataset_Object
                walthcs.ID = result.ResultList(0 + (numberOfParams * x))
                walthcs.Name = result.ResultList(1 + (numberOfParams * x))
                walthcs.IsInRoom = result.ResultList(2 + (numberOfParams * x))
                If result.ResultList(3 + (numberOfParams * x)) <> "" Then
                    walthcs.ViewObjectID = result.ResultList(3 + (numberOfParams * x))
                Else
                    walthcs.ViewObjectID = -1
                End If
                If result.ResultList(4 + (numberOfParams * x)) <> "" Then
                    walthcs.PrimaryDatasetID = result.ResultList(4 + (numberOfParams * x))
                Else
                    walthcs.PrimaryDatasetID = -1
                End If

                result.ResultObjectList.Add(walthcs)

                x = x + 1
            Next

        End If

        Return result
    End Function

    Public Function GetAllDocsInViewdatasetOfUserRoom(ViewdatasetID As Integer) As OperationalResult(Of String)
        ' Selects nine document columns plus DocInRoom.isinroom through a left outer join. A
        ' document with no DocInRoom row is still listed, with an empty isinroom. The two status
        ' conditions together keep only status values above 1.
        Dim result As OperationalResult(Of String) = ExecuteQuery("select docdb.document.ID, docdb.document.originalname, docdb.document.createdate, docdb.document.status, docdb.document.createhash, docdb.document.isinbox, docdb.document.isinworkflow, docdb.document.doctypesID, docdb.DocInRoom.isinroom from docdb.document left outer join Docdb.DocInRoom ON docdb.document.ID = docdb.DocInRoom.docID where docdb.document.viewdatasetid = " & ViewdatasetID & " and docdb.document.accountID = " & UserID & " and docdb.document.status <> 1 and docdb.document.status >= 1 and docdb.document.accountID = " & AccountID & "", 1)

        If result.Success = False Then
            Return result
        End If

        If result.ResultList.Count > 0 Then
            ' For example, 18 values give 2 documents, and the second document's isinroom sits at
            ' index 9 + 8 = 17.
            Dim numberOfParams As Integer = 9
            Dim numberOfDocs = CInt(result.ResultList.Count / numberOfParams)
            Dim x = 0
            For i = 1 To numberOfDocs
                Dim walthcs As New DocObject
                walthcs.ID = result.ResultList(0 + (numberOfParams * x))
                walthcs.originalname = result.ResultList(1 + (numberOfParams * x))
                walthcs.createdate = result.ResultList(2 + (numberOfParams * x))
                walthcs.status = result.ResultList(3 + (numberOfParams * x))
                walthcs.createhash = result.ResultList(4 + (numberOfParams * x))
                ' Only isinbox, doctypesID and isinroom fall back to -1 when empty. The other six
                ' columns are assigned as returned.
                If result.ResultList(5 + (numberOfParams * x)) <> "" Then
                    walthcs.isinbox = result.ResultList(5 + (numberOfParams * x))
                Else
                    walthcs.isinbox = -1
                End If
                walthcs.isinworkflow = result.ResultList(6 + (numberOfParams * x))
                If result.ResultList(7 + (numberOfParams * x)) <> "" Then
                    walthcs.doctypesID = result.ResultList(7 + (numberOfParams * x))
                Else
                    walthcs.doctypesID = -1
                End If
                If result.ResultList(8 + (numberOfParams * x)) <> "" Then
                    walthcs.isinroom = result.ResultList(8 + (numberOfParams * x))
                Else
                    walthcs.isinroom = -1
                End If

                ' If one document has several DocInRoom rows, the join returns one row for each,
                ' so that document is added more than once.
                result.ResultObjectList.Add(walthcs)

                x = x + 1
            Next

        End If

        Return result
    End Function

    ''' <summary>
    ''' Proceeds only when the target exists in the account with root=0 and a primaryDatasetID other
    ''' than the text 'null'.
    ''' </summary>
    Public Function AddDocToViewDataset(DocID As Integer, ViewDatasetID As Integer) As OperationalResult(Of String)

        'test if viewdataset exists in current account
        If ExecuteQuery("select ID from dataset where ID =" & ViewDatasetID & " and accountID = " & AccountID & " and root=0 and primaryDatasetID <> 'null'", 1).ResultList.Count = 0 Then
            ' The update is skipped, and the document keeps its current viewdatasetID.
            Return New OperationalResult(Of String)() With {.Success = False, .HasError = True, .ResultMessage = cv("ICAgICAgICdEaWUgendpc2NoZW5zcGVpY2hlcnVuZyBjb250YWluZXJzb3J0IGlzdCB6dXIgWmVpdCBuaWNodCB2b3JoYW5kZW4u", 61729)}
        End If

        ' Overwrites any earlier viewdatasetID, so adding a document that is already filed moves
        ' it.
        Return ExecuteQuery("update document set viewdatasetID = " & ViewDatasetID & ", lastchangeaccountID = " & AccountID & " where document.ID = " & DocID & " and document.accountID = " & AccountID, 2)
    End Function

    ''' <summary>
    ''' Issues the same update as AddDocToViewDataset. Its guard, though, only requires root=0 and
    ''' does not check primaryDatasetID.
    ''' </summary>
    Public Function EditDocViewDataset(DocID As Integer, newViewDatasetID As Integer) As OperationalResult(Of String)

        'test if viewdataset exists in current account
        If ExecuteQuery("select ID from dataset where ID =" & newViewDatasetID & " and accountID = " & AccountID & " and root=0", 1).ResultList.Count = 0 Then
            Return New OperationalResult(Of String)() With {.Success = False, .HasError = True, .ResultMessage = cv("ICAgICAgICdEZXIgWmllbGNvbnRhaW5lciBpc3QgenVyIFplaXQgbmljaHQgdm9yaGFuZGVuLg==", 63510)}
        End If

        ' The document row itself is not checked first; the ID and account conditions in the WHERE
        ' clause decide which row changes.
        Return ExecuteQuery("update document set viewdatasetID = " & newViewDatasetID & ", lastchangeaccountID = " & AccountID & " where document.ID = " & DocID & " and document.accountID = " & AccountID, 2)
    End Function

    Public Function RemoveDocFromViewDataset(DocID As Integer) As OperationalResult(Of String)
        ' Clears the link without any guard. The document then drops out of
        ' GetAllDocsInViewdatasetOfUserRoom for every view dataset.
        Return ExecuteQuery("update document set viewdatasetID = null, lastchangeaccountID = " & AccountID & " where document.ID = " & DocID & " and document.accountID = " & AccountID, 2)
    End Function

End Class
