' Reads and changes per-account records (documents, favorites, boxes, rooms, users and a root
' folder) by building SQL text that embeds the current AccountID and, for user-scoped queries,
' UserID. Read methods query only when localdb is True: they pass the SQL to ExecuteList with 1
' and turn the returned strings into integer IDs or into fields of a UserObject or BoxObject. When
' localdb is False they return an empty list, a default object or an empty string. Write methods
' call ExecuteNonQuery with 2 whatever localdb is, and return its OperationalResult directly.
Imports System.Data.SqlClient
Imports ipa_api.sellenex.ipadbconnect.database
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports Newtonsoft.Json
Imports System.Runtime.CompilerServices
Imports zalratec

''' <summary>
''' IPA_API Class
''' </summary>
Partial Public Class IPA_API

#Region "Classes"

    ''' <summary>
    ''' SQL BETWEEN includes both ends, so 10 and 20 match statuses 10, 15 and 20. If LowerStatus is
    ''' greater than UpperStatus, nothing matches.
    ''' </summary>
    Public Function GetAllDocsWithStatus(LowerStatus As Integer, UpperStatus As Integer) As List(Of Integer)
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT ID FROM VI_documents WHERE (status_ext BETWEEN " & LowerStatus & " AND " & UpperStatus & ") AND VI_documents.account_ext=" & AccountID, 1)
        End If
        ' ExecuteList yields strings, so each value is converted to Int32 to give callers numeric
        ' IDs.
        Return IDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))
    End Function

    ''' <summary>
    ''' Favorites are filtered by both the current user and the current account.
    ''' </summary>
    Public Function GetFavoritesOfUser() As List(Of Integer)
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT docID FROM ipa_favorites WHERE userID=" & UserID & " AND accountID=" & AccountID, 1)
        End If
        Return IDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))

    End Function


    Public Function AddDocToFavorites(DocID As Integer) As OperationalResult(Of String)
        ' INSERT with SELECT and no column list maps values to the table's columns by position, so
        ' DocID and UserID must match the order of the first columns of ipa_favorites.
        Return ExecuteNonQuery("INSERT INTO ipa_favorites SELECT " & DocID & ", " & UserID, 2)
    End Function

    Public Function DeleteDocToFavorites(DocID As Integer) As OperationalResult(Of String)
        ' Removes only the current user's favorite row for DocID.
        Return ExecuteNonQuery("DELETE FROM ipa_favorites WHERE docID=" & DocID & " AND userId=" & UserID, 2)
    End Function

    ''' <summary>
    ''' A document counts as checked out by the user when its user_ext equals UserID within the
    ''' current account.
    ''' </summary>
    Public Function GetCheckedoutOfUser() As List(Of Integer)
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT ID FROM VI_documents WHERE VI_documents.user_ext=" & UserID & " AND VI_documents.account_ext = " & AccountID, 1)
        End If
        Return IDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))
    End Function

    ''' <summary>
    ''' Unlike GetCheckedoutOfUser, there is no user filter, so every document ID of the account is
    ''' returned.
    ''' </summary>
    Public Function GetCheckedout() As List(Of Integer)
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT ID FROM VI_documents WHERE VI_documents.account_ext = " & AccountID, 1)
        End If
        Return IDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))
    End Function

    ''' <summary>
    ''' A box is included if the user owns it or it is pinned (pinned_file = 1). The parentheses
    ''' keep the OR inside the account filter, so pinned boxes of other accounts stay out.
    ''' </summary>
    Public Function GetAllBoxesOfUser() As List(Of Integer)
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT ID FROM VI_boxes WHERE (user_ext = " & UserID & " OR pinned_file = 1) AND VI_boxes.account_ext=" & AccountID, 1)
        End If
        Return IDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))

    End Function

    Public Function GetAllBoxesOfAccount() As List(Of Integer)
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT ID FROM VI_boxes WHERE VI_boxes.account_ext=" & AccountID, 1)
        End If
        Return IDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))

    End Function
    ''' <summary>
    ''' layer_type_id = 1 marks recycle-bin entries. The default call returns all other content and
    ''' True returns only recycle-bin items. Rows with a NULL layer_type_id appear in neither list,
    ''' because NOT NULL = 1 evaluates to unknown.
    ''' </summary>
    Public Function GetBoxContent(boxid As Integer, Optional GetRecycleBinItems As Boolean = False) As List(Of Integer)
        Dim docIDs As New List(Of String)
        If localdb = True Then
            If GetRecycleBinItems = False Then
                docIDs = ExecuteList("SELECT ext_doc FROM ipa_BoxContent WHERE box_id = " & boxid & " AND account_id=" & AccountID & " AND NOT layer_type_id = 1", 1)
            Else
                docIDs = ExecuteList("SELECT ext_doc FROM ipa_BoxContent WHERE box_id = " & boxid & " AND account_id=" & AccountID & " AND layer_type_id = 1", 1)
            End If

        End If
        Return docIDs.ConvertAll(Of Integer)(Function(i As Integer) Convert.ToInt32(i))


    End Function

    Public Function DeleteBox(BoxID As Integer) As OperationalResult(Of String)
        ' The account condition limits deletion, so a box ID belonging to another account affects
        ' no rows.
        Return ExecuteNonQuery("DELETE FROM ipa_boxes WHERE box_id =" & BoxID & " AND account_id=" & AccountID, 2)
    End Function

    Public Function DeleteRoom(RoomID As Integer) As OperationalResult(Of String)
        ' As with DeleteBox, only a room of the current account can be removed.
        Return ExecuteNonQuery("DELETE FROM ipa_rooms WHERE room_id =" & RoomID & " AND account_id=" & AccountID, 2)
    End Function

    Public Function GetUserInfo(userid As Integer) As sellenex.ipadbconnect.objects.UserObject
        Dim retObject As New sellenex.ipadbconnect.objects.UserObject
        Dim IDs As New List(Of String)
        If localdb = True Then
            ' The multi-column result comes back as one flat list in select order, and the indexes
            ' below depend on that column order.
            IDs = ExecuteList("SELECT id, loginname, email, resetpw FROM ipa_users WHERE id =" & userid & " And accountid=" & AccountID, 1)
            retObject.ID = IDs(0)
            retObject.loginname = IDs(1)
            retObject.email = IDs(2)
            ' A resetpw of 0 gives False and any other value gives True.
            If IDs(3) = 0 Then
                retObject.reset = False
            Else
                retObject.reset = True
            End If
        End If
        Return retObject
    End Function

    Public Function GetBoxInfo(boxid As Integer) As sellenex.ipadbconnect.objects.BoxObject
        Dim retObject As New sellenex.ipadbconnect.objects.BoxObject
        Dim IDs As New List(Of String)
        If localdb = True Then
            ' Columns 4 to 9 are permission flags, each mapped to False for 0 and True otherwise.
            ' Changing the select list shifts every index below.
            IDs = ExecuteList("SELECT box_id, box_name, inputpath, outputpath, view, changeMeta, edit_doc, send_doc, change_doctyp, create_workflow FROM ipa_boxes WHERE box_id =" & boxid & " And account_id=" & AccountID, 1)
            retObject.ID = IDs(0)
            retObject.boxname = IDs(1)
            retObject.inputpath = IDs(2)
            retObject.outputpath = IDs(3)
            If IDs(4) = 0 Then
                retObject.view = False
            Else
                retObject.view = True
            End If
            If IDs(5) = 0 Then
                retObject.changeMeta = False
            Else
                retObject.changeMeta = True
            End If
            If IDs(6) = 0 Then
                retObject.editDoc = False
            Else
                retObject.editDoc = True
            End If
            If IDs(7) = 0 Then
                retObject.sendDoc = False
            Else
                retObject.sendDoc = True
            End If
            If IDs(8) = 0 Then
                retObject.changeDoctyp = False
            Else
                retObject.changeDoctyp = True
            End If
            If IDs(9) = 0 Then
                retObject.createWF = False
            Else
                retObject.createWF = True
            End If

        End If
        Return retObject
    End Function

    Public Function GetRootFolder() As String
        Dim root As String = ""
        Dim IDs As New List(Of String)
        If localdb = True Then
            IDs = ExecuteList("SELECT rootpath FROM ipa_rootfolder WHERE account_id=" & AccountID, 1)
            ' If the account has no row, the method returns an empty string instead of indexing an
            ' empty list.
            If IDs.Count > 0 Then
                root = IDs(0)
            End If
        End If
        Return root
    End Function

    Public Function SetRootFolder(folder As String) As OperationalResult(Of String)
        ' The folder text is escaped with SqlEscape because it is quoted into the statement. If
        ' the account has no ipa_rootfolder row, the UPDATE changes nothing and no row is created.
        Return ExecuteNonQuery("UPDATE ipa_rootfolder SET rootpath = '" & SqlEscape(folder) & "' WHERE account_id=" & AccountID, 2)
    End Function

#End Region

End Class
