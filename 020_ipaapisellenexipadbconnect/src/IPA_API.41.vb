' Keeps per-account document locks and user presence in database tables, and manages view objects
' that belong to rooms. Every method builds a SQL string from its parameters and the shared
' AccountID and UserID values, then passes it to connectToIpaDB. Mode 1 is used for every SELECT
' and mode 2 for every UPDATE, DELETE and INSERT. Presence is read from LastSeen timestamps with a
' 30 minute window, and the same window decides which users' locks are cleared. Adding or editing
' a view object first checks that the name is not taken in the account and that the room belongs
' to the account, and writes only when localdb is True.
Imports System.Linq
Imports pelvozo.logging
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Security.Cryptography
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Xml.XPath
Partial Public Class IPA_API
    'CALLED BY DEV > ME
    Public Function LockDocument(DocID As Integer) As OperationalResult(Of String)
        'check if the document is already locked by other users.
        If connectToIpaDB("SELECT * FROM Documents_Locking WHERE fk_DocumentID = " & DocID & " AND fk_UserId <> " & AccountID & " ORDER BY timestamp", 1).ResultList.Count > 0 Then
            'this means that the document is already locked
            Return connectToIpaDB("UPDATE Documents_Locking SET Timestamp = NOW() WHERE fk_DocID = " & DocID & " AND fk_UserID = " & UserID & "", 2)

        Else
            'this means the document was not locked and can proceed lock it
            Return New OperationalResult(Of String) With {
                .Success = False
            } 'we request the client to send the input again

        End If
    End Function

    'CALLED BY DEV
    Public Function UnlockDocument(DocID As Integer) As OperationalResult(Of String)

        ' The query is limited to this UserID, so a lock held by another user is not found and the
        ' Success = False branch is taken.
        Dim storedDocs = connectToIpaDB("SELECT * FROM Documents_Locking WHERE fk_DocumentID = " & DocID & " AND fk_UserID = " & UserID & "", 1)


        'check if the doc is locked by us
        If storedDocs.ResultList.Count > 0 Then

            ' The first value of the SELECT * result, taken from the first matching row, is used
            ' as the pk_ID to delete. If several rows match, only that one row is removed.
            Return connectToIpaDB("DELETE FROM Documents_Locking WHERE pk_ID = " & storedDocs.ResultList(0) & "", 2)

        Else

            'this means the doc is not locked by this user
            Return New OperationalResult(Of String) With {
                .Success = False
            }

        End If


    End Function

    Public Function UnlockAllMyDocs() As OperationalResult(Of String)

        ' The only filter is the user, so every lock this user holds is removed.
        Return connectToIpaDB("DELETE FROM Documents_Locking WHERE fk_UserID = " & UserID & "", 2)


    End Function

    Public Function UnlockAllAccountDocs() As OperationalResult(Of String)

        ' Clears the locks of all users in the account, including locks held by other users.
        Return connectToIpaDB("DELETE FROM Documents_Locking WHERE fk_AccountID = " & AccountID & "", 2)


    End Function

    'OLD CALLED BY DEV
    'NEW CALLED BY WINDOWS CLIENT
    Public Function GetLockedDocsByMe() As OperationalResult(Of String)

        ' Only one column is selected, so ResultList holds one document ID per locked row.
        Return connectToIpaDB("SELECT fk_DocumentID FROM Documents_Locking WHERE fk_UserID = " & UserID & "", 1)


    End Function

    'CALLED BY DEV
    Public Function GetLockedDocsByOtherThenMe() As OperationalResult(Of String)

        Return connectToIpaDB("SELECT fk_DocumentID FROM Documents_Locking WHERE fk_UserID <> " & UserID & "", 1)


    End Function

    'OLD CALLED BY DEV
    'NEW CALLED BY WINDOWS CLIENT
    Public Function GetAllLockedDocs() As OperationalResult(Of String)

        Return connectToIpaDB("SELECT fk_DocumentID FROM Documents_Locking WHERE fk_AccountID = " & AccountID & "", 1)


    End Function

    '   Back Button
    '1 refresh the last seen of every user
    '2 get the locked docs from all account
    '3 get the online users
    '4 get the offline users

    'CALLED BY DEV
    Public Function UpdateLastSeen() As OperationalResult(Of String)

        ' This UPDATE only changes an existing LastSeen row. If the user has no row yet, no row is
        ' affected.
        Return connectToIpaDB("UPDATE LastSeen SET Timestamp=NOW() WHERE fk_UserID = " & UserID & "", 2)


    End Function


    'OLD CALLED BY DEV
    Public Function FixDocsInUseByOfflineUsers() As OperationalResult(Of String)

        GetAllLockedDocs()

        ' This is a joined DELETE that removes locks whose owner's LastSeen is older than 30
        ' minutes. For example, a last seen time of 10:00 is cleared at 10:31 but kept at 10:29.
        ' Users with no LastSeen row are not matched, so their locks stay.
        Return connectToIpaDB("DELETE Documents_Locking FROM Documents_Locking A INNER JOIN LastSeen B ON A.fk_UserID = B.fk_UserID

                                   WHERE B.Timestamp < (NOW() - INTERVAL 30 MINUTE) AND A.fk_AccountID = " & AccountID & "", 2)

    End Function

    'OLD CALLED BY DEV
    'NEW CALLED BY WINDOWS CLIENT
    Public Function DeleteLastSeen() As OperationalResult(Of String)

        ' Once the row is gone, the user is in neither the online list nor the offline list, and
        ' UpdateLastSeen cannot bring the row back.
        Return connectToIpaDB("DELETE FROM LastSeen WHERE fk_UserID = " & UserID & "", 2)

    End Function

    'OLD CALLED BY DEV
    'NEW CALLED BY WINDOWS CLIENT
    Public Function GetOnlineUsers() As OperationalResult(Of String)

        ' The check uses >=, while GetOfflineUsers uses <. A timestamp exactly 30 minutes old
        ' therefore counts as online and is never in both lists.
        Return connectToIpaDB("SELECT fk_UserID FROM LastSeen WHERE Timestamp >= (NOW() - INTERVAL 30 MINUTE) AND fk_AccountID = " & AccountID & "", 1)

    End Function

    'GET USER lASTSEEN

    'OLD CALLED BY DEV
    Public Function GetOfflineUsers() As OperationalResult(Of String)

        ' Two columns are selected, so ResultList holds a flat sequence of ID and timestamp pairs,
        ' one pair per row.
        Dim Users = connectToIpaDB("SELECT pk_ID,Timestamp FROM LastSeen INNER JOIN Users ON LastSeen.fk_UserID = Users.pk_ID WHERE LastSeen.Timestamp < (NOW() - INTERVAL 30 MINUTE) AND LastSeen.fk_AccountID = " & AccountID & "", 1)

        If Users.ResultList.Count > 0 Then

            Dim StandardCollumsCount As Integer = 2  'depends on the connectToIpaDB().ResultList.Count  only change the row you ask from the database eg. pk_ID,Timestamp. => 2

            Dim iterator As Integer = 0

            ' With 6 values the loop runs 6 / 2 = 3 times. The pairs are read at indices 0 and 1,
            ' then 2 and 3, then 4 and 5.
            For i As Integer = 1 To CInt(Users.ResultList.Count / StandardCollumsCount)

                Dim mytempUserObject As New objects.OfflineUser_Object
                ' Inside the loop, iterator always equals i - 1, so it gives the pair's offset.
                ' For example, iterator 2 reads indices 4 and 5.
                mytempUserObject.ID = CType(Users.ResultList(0 + StandardCollumsCount * iterator), Integer)
                mytempUserObject.LastSeen = CType(Users.ResultList(1 + StandardCollumsCount * iterator), System.DateTime)
                ' Typed user objects are added to ResultObjectList, and the flat ResultList is
                ' left as it was, so callers can read either one.
                CType(Users.ResultObjectList, List(Of Object)).Add(mytempUserObject)

                iterator += 1
            Next

        End If

        ' The same result object is returned even when the query found no rows.
        Return Users

    End Function


    Public Function UnlockAllDocsOfUser(lUserID As Integer) As OperationalResult(Of String)

        ' The account filter means that an ID belonging to another account removes nothing.
        Return connectToIpaDB("DELETE FROM Documents_Locking WHERE fk_UserID = " & lUserID & " AND fk_AccountID = " & AccountID & "", 2)

    End Function

    Public Function AddViewObject(ImageID As Integer, Name As String, RoomID As Integer) As OperationalResult(Of String)
        Dim myOperationalResult = New OperationalResult(Of String)

        ' Any view object in the account that already has this Name causes the add to be rejected
        ' before the room is checked.
        If connectToIpaDB("SELECT * FROM ViewObjects WHERE fk_AcountID = " & AccountID & " AND Name = " & qts(Name) & "", 1).ResultList.Count > 0 Then
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True,
                .ResultMessage = "there is a view object with this name already"
            }
        End If

        ' The room must exist and belong to the same account. Otherwise no write happens.
        If connectToIpaDB("SELECT pk_ID FROM Rooms WHERE pk_ID = " & RoomID & " AND fk_AccountID = " & AccountID & "", 1).ResultList.Count = 0 Then
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True,
                .ResultMessage = "Requested Room was not found"
            }
        End If

        ' When localdb is not True, nothing is written and the result is returned as it was first
        ' constructed.
        If localdb = True Then
            Dim mydbresobj = connectToIpaDB("INSERT INTO ViewObjects (ImageID, Name, timestamp, fk_RoomID, fk_AcountID ) VALUES (" & ImageID & ", " & qts(Name) & ", " & RoomID & ", " & AccountID & ")", 2)

            If Not mydbresobj.Success Then

                ' On failure, the database result, with its own flags and message, is returned
                ' unchanged.
                myOperationalResult = mydbresobj
                Return myOperationalResult

            Else
                myOperationalResult.Success = True
            End If

        End If
        Return myOperationalResult
    End Function

    Public Function EditViewObject(viewobjectID As Integer, ImageID As Integer, Name As String, RoomID As Integer) As OperationalResult(Of String)
        Dim myOperationalResult = New OperationalResult(Of String)

        ' The same name check runs as in AddViewObject, so an edit is rejected if the new Name
        ' already exists in the account.
        If connectToIpaDB("SELECT pk_ID FROM ViewObjects WHERE fk_AcountID = " & AccountID & " AND Name = " & qts(Name) & "", 1).ResultList.Count > 0 Then
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True,
                .ResultMessage = "there is a view object with this name already"
            }
        End If

        If connectToIpaDB("SELECT pk_ID FROM Rooms WHERE pk_ID = " & RoomID & " AND fk_AccountID = " & AccountID & "", 1).ResultList.Count = 0 Then
            Return New OperationalResult(Of String) With {
                .Success = False,
                .HasError = True,
                .ResultMessage = "Requested Room was not found"
            }
        End If

        If localdb = True Then
            ' The WHERE clause also requires the account, so a viewobjectID from another account
            ' matches no row.
            Dim mydbresobj = connectToIpaDB("UPDATE ViewObjects SET ImageID = " & ImageID & ", Name =  " & qts(Name) & ", timestamp=NOW(), fk_RoomID = " & RoomID & ", fk_AcountID = " & AccountID & " WHERE pk_ID = " & viewobjectID & " AND fk_AcountID = " & AccountID & "", 2)

            If Not mydbresobj.Success Then

                myOperationalResult = mydbresobj
                Return myOperationalResult

            Else
                myOperationalResult.Success = True
            End If

        End If
        Return myOperationalResult
    End Function

    Public Function DeleteViewObject(viewobjectID As Integer) As OperationalResult(Of String)
        ' Scoping the delete to AccountID means only this account's view object can be removed.
        Return connectToIpaDB("DELETE FROM ViewObjects WHERE fk_AcountID = " & AccountID & " AND pk_ID = " & viewobjectID & "", 2)
    End Function
End Class
