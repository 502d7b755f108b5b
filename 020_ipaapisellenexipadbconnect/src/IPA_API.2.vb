' Builds stored-procedure calls for users, boxes, rooms and tokens, runs them through
' PerformQuery, and turns the flat list of returned values into typed objects. Every select result
' comes back as one list of strings laid out row after row. Each reader slices that list into
' fixed-width rows by a column count and adds one object per row to ResultObjectList on the same
' result it returns. The account is held in the shared AccountID, which the token methods set and
' the other queries embed, so authentication has to run before the list and edit calls return
' account-scoped data.
Imports Newtonsoft.Json
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API

    ''' <summary>
    ''' Maps each 9-value row of spSelectUserList to a UserObject; on failure the result is returned
    ''' untouched with no objects added.
    ''' </summary>
    Public Function GetUserList() As OperationalResult(Of String)
        Dim returnObject As OperationalResult(Of String) = PerformQuery("EXEC spSelectUserList " & AccountID, 1)
        If returnObject.Success = False Then
            Return returnObject
        End If
        If returnObject.ResultList.Count > 0 Then
            Dim columnCount As Integer = 9
            ' The row count is the value count divided by the row width of 9; for 18 values that
            ' gives 2 rows.
            Dim rowCount As Integer = returnObject.ResultList.Count / columnCount
            Dim columnStepper As Integer = 0
            For i As Integer = 1 To rowCount
                Dim BoxObj As New UserObject
                ' columnStepper is the zero-based row, so the offset plus 9 times it picks the
                ' field: in the second row (columnStepper 1) ID is value 9 and ChangeMetadata is
                ' value 17.
                BoxObj.ID = returnObject.ResultList(0 + columnCount * columnStepper)
                BoxObj.loginname = returnObject.ResultList(1 + columnCount * columnStepper)
                BoxObj.email = returnObject.ResultList(2 + columnCount * columnStepper)
                BoxObj.reset = returnObject.ResultList(3 + columnCount * columnStepper)
                BoxObj.DeleteDoc = returnObject.ResultList(4 + columnCount * columnStepper)
                BoxObj.RemoveDocFromBox = returnObject.ResultList(5 + columnCount * columnStepper)
                BoxObj.MoveDocToIPAServer = returnObject.ResultList(6 + columnCount * columnStepper)
                BoxObj.ExportDoc = returnObject.ResultList(7 + columnCount * columnStepper)
                BoxObj.ChangeMetadata = returnObject.ResultList(8 + columnCount * columnStepper)

                returnObject.ResultObjectList.Add(BoxObj)
                columnStepper = columnStepper + 1
            Next
        End If
        Return returnObject
    End Function
    ''' <summary>
    ''' Sends the five flags, then the user and the account, as quoted positional arguments, so
    ''' their order has to follow the parameter order of spUpdateUserPermissions. Each Boolean goes
    ''' through CheckBox first, and the result of the call is returned as it is.
    ''' </summary>
    Public Function EditUserPerms(userID As Integer, DeleteDoc As Boolean, RemoveDocFromBox As Boolean, MoveDocToIPAServer As Boolean, ExportDoc As Boolean, ChangeMetadata As Boolean) As OperationalResult(Of String)
        Return PerformQuery("EXEC spUpdateUserPermissions '" & CheckBox(DeleteDoc) & "','" & CheckBox(RemoveDocFromBox) & "','" & CheckBox(MoveDocToIPAServer) & "','" & CheckBox(ExportDoc) & "','" & CheckBox(ChangeMetadata) & "','" & userID & "','" & AccountID & "'", 2)
    End Function
    ''' <summary>
    ''' Reads spSelectBoxList in 11-value rows into BoxObject instances, using the same slicing as
    ''' GetUserList.
    ''' </summary>
    Public Function GetBoxList() As OperationalResult(Of String)
        Dim returnObject As OperationalResult(Of String) = PerformQuery("EXEC spSelectBoxList " & AccountID, 1)
        If returnObject.Success = False Then
            Return returnObject
        End If
        If returnObject.ResultList.Count > 0 Then
            Dim columnCount As Integer = 11
            Dim rowCount As Integer = returnObject.ResultList.Count / columnCount
            Dim columnStepper As Integer = 0
            For i As Integer = 1 To rowCount
                Dim BoxObj As New BoxObject
                BoxObj.ID = returnObject.ResultList(0 + columnCount * columnStepper)
                BoxObj.boxname = returnObject.ResultList(1 + columnCount * columnStepper)
                BoxObj.inputpath = returnObject.ResultList(2 + columnCount * columnStepper)
                BoxObj.outputpath = returnObject.ResultList(3 + columnCount * columnStepper)
                ' The permission columns at offsets 5 to 10 arrive as numbers; 0 becomes False and
                ' any other value True, so a row whose offset-5 value is 1 yields view = True.
                If returnObject.ResultList(5 + columnCount * columnStepper) = 0 Then
                    BoxObj.view = False
                Else
                    BoxObj.view = True
                End If
                If returnObject.ResultList(6 + columnCount * columnStepper) = 0 Then
                    BoxObj.changeMeta = False
                Else
                    BoxObj.changeMeta = True
                End If
                If returnObject.ResultList(7 + columnCount * columnStepper) = 0 Then
                    BoxObj.editDoc = False
                Else
                    BoxObj.editDoc = True
                End If
                If returnObject.ResultList(8 + columnCount * columnStepper) = 0 Then
                    BoxObj.sendDoc = False
                Else
                    BoxObj.sendDoc = True
                End If
                If returnObject.ResultList(9 + columnCount * columnStepper) = 0 Then
                    BoxObj.changeDoctyp = False
                Else
                    BoxObj.changeDoctyp = True
                End If
                If returnObject.ResultList(10 + columnCount * columnStepper) = 0 Then
                    BoxObj.createWF = False
                Else
                    BoxObj.createWF = True
                End If
                returnObject.ResultObjectList.Add(BoxObj)
                columnStepper = columnStepper + 1
            Next
        End If
        Return returnObject
    End Function
    ''' <summary>
    ''' Reads spSelectRoomList in 3-value rows, keeping the ID and the name of each room.
    ''' </summary>
    Public Function GetRoomList() As OperationalResult(Of String)
        Dim returnObject As OperationalResult(Of String) = PerformQuery("EXEC spSelectRoomList " & AccountID, 1)
        If returnObject.Success = False Then
            Return returnObject
        End If
        If returnObject.ResultList.Count > 0 Then
            Dim columnCount As Integer = 3
            Dim rowCount As Integer = returnObject.ResultList.Count / columnCount
            Dim columnStepper As Integer = 0
            For i As Integer = 1 To rowCount
                Dim BoxObj As New RoomObject
                BoxObj.ID = returnObject.ResultList(0 + columnCount * columnStepper)
                BoxObj.roomname = returnObject.ResultList(1 + columnCount * columnStepper)

                returnObject.ResultObjectList.Add(BoxObj)
                columnStepper = columnStepper + 1
            Next
        End If
        Return returnObject
    End Function
    ''' <summary>
    ''' Both IDs are sent quoted, box first and account second. Each 4-value row becomes a
    ''' UserObject with only ID, login name, email and reset filled, so the permission fields keep
    ''' their defaults.
    ''' </summary>
    Public Function GetAllUsersInBox(BoxID As Integer) As OperationalResult(Of String)
        Dim returnObject As OperationalResult(Of String) = PerformQuery("EXEC spSelectAllUserForBox '" & BoxID & "','" & AccountID & "'", 1)
        If returnObject.Success = False Then
            Return returnObject
        End If
        If returnObject.ResultList.Count > 0 Then
            Dim columnCount As Integer = 4
            Dim rowCount As Integer = returnObject.ResultList.Count / columnCount
            Dim columnStepper As Integer = 0
            For i As Integer = 1 To rowCount
                Dim BoxObj As New UserObject
                BoxObj.ID = returnObject.ResultList(0 + columnCount * columnStepper)
                BoxObj.loginname = returnObject.ResultList(1 + columnCount * columnStepper)
                BoxObj.email = returnObject.ResultList(2 + columnCount * columnStepper)
                BoxObj.reset = returnObject.ResultList(3 + columnCount * columnStepper)
                returnObject.ResultObjectList.Add(BoxObj)
                columnStepper = columnStepper + 1
            Next
        End If
        Return returnObject
    End Function
    ''' <summary>
    ''' Works like GetAllUsersInBox but calls spSelectAllUserForRoom and takes the room ID instead.
    ''' </summary>
    Public Function GetAllUsersInRoom(RoomID As Integer) As OperationalResult(Of String)
        Dim returnObject As OperationalResult(Of String) = PerformQuery("EXEC spSelectAllUserForRoom '" & RoomID & "','" & AccountID & "'", 1)
        If returnObject.Success = False Then
            Return returnObject
        End If
        If returnObject.ResultList.Count > 0 Then
            Dim columnCount As Integer = 4
            Dim rowCount As Integer = returnObject.ResultList.Count / columnCount
            Dim columnStepper As Integer = 0
            For i As Integer = 1 To rowCount
                Dim BoxObj As New UserObject
                BoxObj.ID = returnObject.ResultList(0 + columnCount * columnStepper)
                BoxObj.loginname = returnObject.ResultList(1 + columnCount * columnStepper)
                BoxObj.email = returnObject.ResultList(2 + columnCount * columnStepper)
                BoxObj.reset = returnObject.ResultList(3 + columnCount * columnStepper)
                returnObject.ResultObjectList.Add(BoxObj)
                columnStepper = columnStepper + 1
            Next
        End If
        Return returnObject
    End Function
    ''' <summary>
    ''' Looks up the user by UserID rather than AccountID and reads only the first 9 values as a
    ''' single UserObject; any further values are left unread.
    ''' </summary>
    Public Function GetLoggedInUserInfo() As OperationalResult(Of String)
        Dim returnObject As OperationalResult(Of String) = PerformQuery("EXEC spGetLoggedInUserInfo '" & UserID & "'", 1)
        If returnObject.Success = False Then
            Return returnObject
        End If
        If returnObject.ResultList.Count > 0 Then
            Dim BoxObj As New UserObject
            BoxObj.ID = returnObject.ResultList(0)
            BoxObj.loginname = returnObject.ResultList(1)
            BoxObj.email = returnObject.ResultList(2)
            BoxObj.reset = returnObject.ResultList(3)
            BoxObj.DeleteDoc = returnObject.ResultList(4)
            BoxObj.RemoveDocFromBox = returnObject.ResultList(5)
            BoxObj.MoveDocToIPAServer = returnObject.ResultList(6)
            BoxObj.ExportDoc = returnObject.ResultList(7)
            BoxObj.ChangeMetadata = returnObject.ResultList(8)

            returnObject.ResultObjectList.Add(BoxObj)
        End If
        Return returnObject
    End Function
    ''' <summary>
    ''' Queries the account for the token, and if the answer is not exactly one value, waits one
    ''' second and asks once more. A single value becomes AccountID and True is returned; if both
    ''' tries give zero or several values, AccountID is set to -1 and False is returned. Only the
    ''' value count is checked, not the result's Success flag.
    ''' </summary>
    Public Function AuthenticateWithToken(token As String) As Boolean
        ' The token is passed through EscapeString before it is placed inside the quotes.
        Dim queryResult As OperationalResult(Of String) = PerformQuery("spGetAccountIDFromToken '" & EscapeString(token) & "'", 1)
        If queryResult.ResultList.Count = 1 Then
            AccountID = queryResult.ResultList(0)
            Return True
        Else
            Threading.Thread.Sleep(1000)
            Dim retryQuery As OperationalResult(Of String) = PerformQuery("spGetAccountIDFromToken '" & EscapeString(token) & "'", 1)
            If retryQuery.ResultList.Count = 1 Then
                AccountID = retryQuery.ResultList(0)
                Return True
            End If

            AccountID = -1
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reports its outcome as two status strings rather than a Boolean, and Success is set to True
    ''' on every path.
    ''' </summary>
    Public Function AuthenticateWithToken2(token As String, username As String) As OperationalResult(Of String)
        Dim Ret As New OperationalResult(Of String)
        Dim queryResult As OperationalResult(Of String) = PerformQuery("spGetAccountIDFromToken '" & EscapeString(token) & "'", 1)
        ' Uses the same single retry after a one-second pause as AuthenticateWithToken, and the
        ' second answer replaces the first.
        If queryResult.ResultList.Count <> 1 Then
            Threading.Thread.Sleep(1000)
            queryResult = PerformQuery("spGetAccountIDFromToken '" & EscapeString(token) & "'", 1)
        End If
        If queryResult.ResultList.Count = 1 Then
            ' The first entry reports on the token: "0" when one account was found, "-1"
            ' otherwise.
            Ret.ResultList.Add("0")
            AccountID = queryResult.ResultList(0)
            ' Single quotes in the username are doubled so the name stays one quoted literal.
            Dim queryResultProv As OperationalResult(Of String) = PerformQuery("spGetInfoForIPAAPIAuth  '" & AccountID & "','" & Replace(username, "'", "''") & "'", 1)
            ' The second entry is "-1" when the lookup returns one empty value and "0" when it
            ' returns one non-empty value. For any other count no second entry is added, so
            ' callers can receive a list with only one entry.
            If queryResultProv.ResultList.Count = 1 Then
                If queryResultProv.ResultList(0) = String.Empty Then
                    Ret.ResultList.Add("-1")
                Else
                    Ret.ResultList.Add("0")
                End If
            End If
        Else
            ' When no account is found, both entries are "-1", giving ["-1","-1"].
            AccountID = -1
            Ret.ResultList.Add("-1")
            Ret.ResultList.Add("-1")
        End If
        Ret.Success = True
        Return Ret
    End Function
    Public Function GenerateAdminToken() As OperationalResult(Of String)
        ' Three GUID strings of 36 characters each are joined, giving a 108-character token.
        Dim token As String = Guid.NewGuid.ToString & Guid.NewGuid.ToString & Guid.NewGuid.ToString
        ' The new token is stored for the current AccountID with the fixed second argument '1'. On
        ' success the token is returned only through ResultMessage; on a failed insert the message
        ' is replaced with "No Token Generated".
        Dim queryResult As OperationalResult(Of String) = PerformQuery("spInsertSAPToken '" & token & "','1','" & AccountID & "'", 2)
        If queryResult.Success = True Then
            queryResult.ResultMessage = token
        Else
            queryResult.ResultMessage = "No Token Generated"
        End If
        Return queryResult
    End Function


End Class
