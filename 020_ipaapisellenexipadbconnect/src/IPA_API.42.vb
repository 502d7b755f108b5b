' Reads view objects and view datasets of the current account and manages the doc-type filter list
' of view objects and the creation of view datasets. Every database call goes through CustomQuery,
' which hands back an OperationalResult(Of String) whose ResultList holds column values row after
' row as strings. The readers cut that flat list into fixed-width rows, build objects from them
' and append the objects to ResultObjectList of the same result. The calls pass 1 with SELECT
' statements and 2 with INSERT or DELETE statements, and the queries read the shared AccountID,
' UserID and localdb members of the class.
Imports System.Data.SqlClient
Imports System.Math
Imports zalratec.dms.db_access
Imports zalratec.shared.logging.enum_combine
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports ipa_api.sellenex.datatypes

Partial Public Class IPA_API

    Public Function GetAllViewObjectsOfAccount() As OperationalResult(Of String)

        ' The LEFT JOIN keeps view objects that have no DocumentView row, and isInRoom is 0 for
        ' them. Each matching DocumentView row gives a row of its own, so a view object linked
        ' more than once appears more than once.
        Dim result_check As OperationalResult(Of String) = CustomQuery(
             "SELECT IPAConnect.dbo.IPA_ViewObject.Counter, IPAConnect.dbo.IPA_ViewObject.ImageID, IPAConnect.dbo.IPA_ViewObject.Name, " +
                "CASE WHEN IPAConnect.dbo.DocumentView.Counter IS NULL THEN CAST('0' As bit) ELSE CAST('1' as bit) END as isInRoom " +
                "FROM IPAConnect.dbo.IPA_ViewObject " +
                "LEFT JOIN IPAConnect.dbo.DocumentView " +
                "On (IPAConnect.dbo.DocumentView.ViewObjectID = IPAConnect.dbo.IPA_ViewObject.Counter) " +
                "WHERE IPAConnect.dbo.IPA_ViewObject.AccountID = " & AccountID & "", 1)

        ' A failed query is returned as it is, before any ResultList parsing.
        If Not result_check.Success Then
            Return result_check
        End If

        If result_check.ResultList.Count > 0 Then

            Dim fieldscount As Integer = 4

            ' The query selects four columns, so the value count divided by four is the row count.
            ' For example, 8 values give 2 rows, and the second row starts at index 4.
            Dim rowcount As Integer = result_check.ResultList.Count / fieldscount
            Dim currentindex As Integer = 0
            For count = 1 To rowcount
                Dim newviewobject As New ViewObject_Object
                ' Each column sits at column offset plus four times the row index. For the row
                ' with currentindex 1, ID is at index 4, ImageID at 5, Name at 6 and isInRoom at
                ' 7.
                newviewobject.ID = CInt(result_check.ResultList(0 + fieldscount * currentindex))
                newviewobject.ImageID = CInt(result_check.ResultList(1 + fieldscount * currentindex))
                newviewobject.Name = result_check.ResultList(2 + fieldscount * currentindex)
                newviewobject.IsInRoom = CInt(result_check.ResultList(3 + fieldscount * currentindex))

                ' Each view object triggers a second query for its filter rows. This lookup is not
                ' limited to AccountID.
                Dim result_check_filters As OperationalResult(Of String) = CustomQuery("SELECT IPA_ViewObject_FilterList.DocTypeID FROM IPA_ViewObject_FilterList " +
                                                                                        "WHERE IPA_ViewObject_FilterList.ViewObjectID = " & newviewobject.ID & "", 1)
                ' A failing filter query returns that result at once, and the objects built before
                ' it are dropped.
                If Not result_check_filters.Success Then
                    Return result_check_filters
                End If

                If result_check_filters.ResultList.Count > 0 Then
                    Dim FilteredDoctypesIDs As New List(Of Integer)

                    For Each filteredtype As String In result_check_filters.ResultList

                        FilteredDoctypesIDs.Add(CInt(filteredtype))
                        ' The same list is assigned again on each pass, so the property ends up
                        ' holding every ID that was read.
                        newviewobject.FilteredDoctypeIDs = FilteredDoctypesIDs
                    Next
                Else
                    ' A view object without filter rows still gets an empty list rather than
                    ' Nothing, so callers can enumerate FilteredDoctypeIDs without a check.
                    Dim FilteredDoctypesIDs As New List(Of Integer)
                    newviewobject.FilteredDoctypeIDs = FilteredDoctypesIDs
                End If



                ' The parsed object is added to the same result that carries the raw strings, so
                ' callers get both.
                result_check.ResultObjectList.Add(newviewobject)
                currentindex += 1
            Next

        End If

        Return result_check
    End Function

    ''' <summary>
    ''' Lists every view dataset of the account and marks whether the given view object uses it.
    ''' </summary>
    Public Function GetAllViewDatasetsOfViewObject(ByVal viewObjectID As Integer) As OperationalResult(Of String)
        ' Subquery d holds the account's datasets. Subquery k holds the distinct dataset IDs
        ' linked to the view in DocumentDatasetsView, and DISTINCT keeps the join at one row per
        ' dataset. isInRoom is 1 exactly when a dataset appears in k.
        Dim result_check As OperationalResult(Of String) = CustomQuery(
            "SELECT d.Counter, d.Name, " +
            "CAST(CASE WHEN k.ViewDatasetID IS NULL THEN '0' ELSE '1' END AS bit) AS isInRoom, " +
                "d.PrimaryDatasetID FROM (SELECT Counter, Name, PrimaryDatasetID FROM IPA_ViewDataset " +
                "WHERE IPA_ViewDataset.AccountID = " & AccountID & ") as d " +
                "LEFT JOIN (SELECT DISTINCT DocumentDatasetsView.dataset_ID as ViewDatasetID FROM DocumentDatasetsView " +
                    "WHERE DocumentDatasetsView.view_ID = " & viewObjectID & ") as k " +
                    "On d.Counter = k.ViewDatasetID", 1)

        If Not result_check.Success Then
            Return result_check
        End If


        If result_check.ResultList.Count > 0 Then

            Dim fieldscount As Integer = 4

            ' Same four-column row split as in GetAllViewObjectsOfAccount, here with Counter,
            ' Name, isInRoom and PrimaryDatasetID.
            Dim rowcount As Integer = result_check.ResultList.Count / fieldscount
            Dim currentindex As Integer = 0
            For count = 1 To rowcount
                Dim newviewdataset As New ViewDataset_Object
                newviewdataset.ID = CInt(result_check.ResultList(0 + fieldscount * currentindex))
                newviewdataset.Name = result_check.ResultList(1 + fieldscount * currentindex)
                newviewdataset.IsInRoom = CInt(result_check.ResultList(2 + fieldscount * currentindex))

                ' An empty PrimaryDatasetID value is mapped to -1. AddViewDataset writes that same
                ' sentinel as NULL.
                If result_check.ResultList(3 + fieldscount * currentindex) <> "" Then
                    newviewdataset.PrimaryDatasetID = CInt(result_check.ResultList(3 + fieldscount * currentindex))
                Else
                    newviewdataset.PrimaryDatasetID = -1
                End If

                ' Every dataset is tagged with the requested view object ID, including datasets
                ' where IsInRoom is 0.
                newviewdataset.ViewObjectID = viewObjectID
                result_check.ResultObjectList.Add(newviewdataset)
                currentindex += 1
            Next

        End If
        Return result_check
    End Function

    ''' <summary>
    ''' Reads the view objects placed in rooms of the current user.
    ''' </summary>
    Public Function GetViewObjectsOfUserRooms() As OperationalResult(Of String)

        ' The WHERE test on vr.RoomID needs a matched DocumentView row, because an unmatched row
        ' has a NULL RoomID that fails IN. Only view objects placed in one of the user's UserRoom
        ' rooms are returned, so isInRoom evaluates to 1 on every row.
        Dim result_check As OperationalResult(Of String) = CustomQuery(
             "SELECT v.Counter, v.ImageID, v.Name, " +
                "CAST(CASE WHEN vr.ViewObjectID  IS NULL THEN '0' ELSE '1' END AS bit)  AS isInRoom " +
                "FROM IPAConnect.dbo.IPA_ViewObject as v " +
                "LEFT JOIN IPAConnect.dbo.DocumentView as vr " +
                "On (v.Counter = vr.ViewObjectID)  " +
                "WHERE vr.RoomID IN (SELECT Counter FROM UserRoom WHERE UserID = " & UserID & ") " +
                "AND v.AccountID = " & AccountID & "", 1)

        If Not result_check.Success Then
            Return result_check
        End If


        If result_check.ResultList.Count > 0 Then

            Dim fieldscount As Integer = 4

            ' Rows are decoded in the same four-column layout as in GetAllViewObjectsOfAccount,
            ' and filter lists are attached in the same way.
            Dim rowcount As Integer = result_check.ResultList.Count / fieldscount
            Dim currentindex As Integer = 0
            For count = 1 To rowcount
                Dim newviewobject As New ViewObject_Object
                newviewobject.ID = CInt(result_check.ResultList(0 + fieldscount * currentindex))
                newviewobject.ImageID = CInt(result_check.ResultList(1 + fieldscount * currentindex))
                newviewobject.Name = result_check.ResultList(2 + fieldscount * currentindex)
                newviewobject.IsInRoom = CInt(result_check.ResultList(3 + fieldscount * currentindex))

                Dim result_check_filters As OperationalResult(Of String) = CustomQuery("SELECT IPA_ViewObject_FilterList.DocTypeID FROM IPA_ViewObject_FilterList " +
                                                                                        "WHERE IPA_ViewObject_FilterList.ViewObjectID = " & newviewobject.ID & "", 1)
                If Not result_check_filters.Success Then
                    Return result_check_filters
                End If

                If result_check_filters.ResultList.Count > 0 Then
                    Dim FilteredDoctypesIDs As New List(Of Integer)

                    For Each filteredtype As String In result_check_filters.ResultList

                        FilteredDoctypesIDs.Add(CInt(filteredtype))
                        newviewobject.FilteredDoctypeIDs = FilteredDoctypesIDs
                    Next
                Else
                    Dim FilteredDoctypesIDs As New List(Of Integer)
                    newviewobject.FilteredDoctypeIDs = FilteredDoctypesIDs
                End If


                result_check.ResultObjectList.Add(newviewobject)
                currentindex += 1
            Next

        End If

        Return result_check
    End Function

    ''' <summary>
    ''' Returns the raw DocTypeID strings, one per filter row of this view object in the account,
    ''' without building objects.
    ''' </summary>
    Public Function GetFilteredDoctypesOfViewObjectID(ByVal ViewObjectID As Integer) As OperationalResult(Of String)
        Return CustomQuery("SELECT FilterList.DocTypeID FROM IPA_ViewObject_FilterList as FilterList " +
                           "WHERE FilterList.AccountID = " & AccountID & " AND FilterList.ViewObjectID = " & ViewObjectID & "", 1)
    End Function

    ''' <summary>
    ''' Adds a doc type to a view object's filter list only after three checks pass in order.
    ''' </summary>
    Public Function AddFilterDocTypeIDToViewObjectID(ByVal DocTypeIDToAdd As Integer, ByVal ViewObjectID As Integer) As OperationalResult(Of String)

        ' The first check needs at least one filter row for this view object in the account. A
        ' view object whose filter list is still empty fails here and never reaches the insert.
        Dim result_check As OperationalResult(Of String) = CustomQuery(
             "SELECT FilterList.viewobjectID FROM IPAConnect.dbo.IPA_ViewObject_FilterList as FilterList " +
             "WHERE FilterList.AccountID = " & AccountID & " " +
            "AND FilterList.viewobjectID = " & ViewObjectID & "", 1)

        If result_check.ResultList.Count > 0 Then
            Dim result_check_doctype As OperationalResult(Of String) = CustomQuery(
                "SELECT IPA_DocType.Counter FROM IPAConnect.dbo.IPA_DocType " +
                "WHERE IPA_DocType.AccountID = " & AccountID & " " +
                "AND IPA_DocType.Counter = " & DocTypeIDToAdd & "", 1)

            ' The second check needs the doc type to exist under the same account.
            If result_check_doctype.ResultList.Count > 0 Then

                ' The third check finds an existing pair of this doc type and view object, so the
                ' same entry is not inserted twice.
                Dim result_check_filter_docextist As OperationalResult(Of String) = CustomQuery(
                    "SELECT IPA_ViewObject_FilterList.DocTypeID FROM IPA_ViewObject_FilterList " +
                    "WHERE IPA_ViewObject_FilterList.DocTypeID = " & DocTypeIDToAdd & " AND IPA_ViewObject_FilterList.ViewObjectID = " & ViewObjectID & " ", 1)

                If result_check_filter_docextist.ResultList.Count = 0 Then

                    ' The inserted row sets only DocTypeID and ViewObjectID.
                    Return CustomQuery("INSERT INTO IPA_ViewObject_FilterList (DocTypeID,ViewObjectID) VALUES (" +
                                         "" & DocTypeIDToAdd & ",  " +
                                         "" & ViewObjectID & ")",
                                         2)
                Else
                    ' Only the duplicate case explains itself in ExceptionMessage.
                    Dim newresult As New OperationalResult(Of String)
                    newresult.Success = False
                    newresult.HasError = True
                    newresult.ExceptionMessage = "Doctype " & DocTypeIDToAdd & " is in the filter of viewobject " & ViewObjectID & "!"
                    Return newresult

                End If
            Else
                ' An unknown doc type yields a bare failure without a message, as does a missing
                ' view object below.
                Return New OperationalResult(Of String)() With {
                   .Success = False,
                   .HasError = True
            }
            End If
        Else
            Return New OperationalResult(Of String)() With {
                .Success = False,
                .HasError = True
         }
        End If

    End Function

    ''' <summary>
    ''' Deletes one doc-type entry from a view object's filter list after two existence checks.
    ''' </summary>
    Public Function RemoveFIlterDocTypeIDFromViewObjectID(ByVal DocTypeIDToRemove As Integer, ByVal ViewobjectID As Integer) As OperationalResult(Of String)
        Dim result_check_viewobjectid As OperationalResult(Of String) = CustomQuery(
                          "SELECT ID FROM IPAConnect.dbo.IPA_ViewObject_FilterList " +
                          "WHERE AccountID = " & AccountID & " AND ViewObjectID = " & ViewobjectID & "", 1)

        If result_check_viewobjectid.ResultList.Count > 0 Then
            ' This check only asks whether the doc type appears in any filter row of the account,
            ' not whether it is paired with this view object. If the pair is absent, the DELETE
            ' still runs and matches no rows.
            Dim result_check_doctypeid As OperationalResult(Of String) = CustomQuery(
                             "SELECT ID FROM IPAConnect.dbo.IPA_ViewObject_FilterList " +
                             "WHERE AccountID = " & AccountID & " AND DocTypeID = " & DocTypeIDToRemove & "", 1)

            If result_check_doctypeid.ResultList.Count > 0 Then

                Return CustomQuery(
                 "DELETE  FROM IPA_ViewObject_FilterList  " +
                                  "WHERE DocTypeID = " & DocTypeIDToRemove & " AND ViewObjectID = " & ViewobjectID & "", 2
             )
            Else

                Return New OperationalResult(Of String)() With {
                  .Success = False,
                  .HasError = True
                }

            End If


        Else
            Return New OperationalResult(Of String)() With {
                .Success = False,
                .HasError = True
            }
        End If
    End Function

    ''' <summary>
    ''' Creates a view dataset after checking that its name is unused in the account and that the
    ''' room exists.
    ''' </summary>
    Public Function AddViewDataset(ByVal Name As String, ByVal RoomID As Integer, ByVal viewobjectID As Integer, ByVal PrimaryDatasetID As Integer) As OperationalResult(Of String)

        Dim result As New OperationalResult(Of String)
        ' Doubling single quotes keeps the name inside the SQL literal. For example, O'Brien is
        ' sent as 'O''Brien'.
        Dim result_check As OperationalResult(Of String) = CustomQuery(
             "SELECT Name FROM IPAConnect.dbo.IPA_ViewDataset " +
             "WHERE AccountID = " & AccountID & "  AND Name = '" & Replace(Name, "'", "''") & "'", 1)
        If result_check.ResultList.Count > 0 Then
            Return New OperationalResult(Of String)() With {
                    .Success = False,
                    .HasError = True,
                    .ResultMessage = "View Dataset already exists"
                }
        Else
            ' The room must be a UserRoom row with this Counter and AccountID.
            Dim result_check_room As OperationalResult(Of String) = CustomQuery(
                "SELECT Name FROM IPAConnect.dbo.UserRoom " +
                "WHERE Counter = " & RoomID & " AND AccountID = " & AccountID & "", 1)

            If result_check_room.ResultList.Count = 0 Then
                Return New OperationalResult(Of String)() With {
                       .Success = False,
                       .HasError = True,
                       .ResultMessage = "Room does not exist"
                   }
            Else


                ' The insert happens only when localdb is True. Otherwise control falls through to
                ' the final Return with a default OperationalResult.
                If localdb = True Then
                    Dim finalviewobjectid As String

                    ' -1 means no view object and is written as SQL NULL. Other values are quoted,
                    ' for example 7 becomes '7'.
                    If viewobjectID = -1 Then
                        finalviewobjectid = "NULL"
                    Else
                        finalviewobjectid = "'" & viewobjectID & "'"
                    End If

                    Dim finalprimarydatasetID As String
                    If PrimaryDatasetID = -1 Then
                        finalprimarydatasetID = "NULL"
                    Else
                        finalprimarydatasetID = "'" & PrimaryDatasetID & "'"
                    End If

                    ' RoomID is quoted the same way. The name goes through addapostrophe, whereas
                    ' the earlier check used Replace.
                    Dim result_insert As OperationalResult(Of String) = CustomQuery(
                 "INSERT INTO IPAConnect.dbo.IPA_ViewDataset (Name, RoomID, ViewObjectID, PrimaryDatasetID, AccountID) " +
                 "VALUES (" & addapostrophe(Name) & ", '" & RoomID & "', " & finalviewobjectid & ", " & finalprimarydatasetID & ", " & AccountID & ")", 2)

                    If Not result_insert.Success Then
                        result = result_insert
                        Return result
                    Else
                        ' On success, a fresh result with Success set is returned, not the
                        ' insert's own result.
                        result.Success = True
                        Return result
                    End If

                End If

            End If

        End If
        ' Reached only when localdb is not True, and returns a result on which nothing has been
        ' set.
        Return result

    End Function

End Class
