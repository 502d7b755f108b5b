Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging

Partial Public Class IPA_API
#Region "properties"

#End Region
#Region "box related calls"

    ''' <summary>
    ''' add user to box
    ''' </summary>
    Public Function AddUserToBox(UserID As Integer, BoxID As Integer) As OperationalResult(Of String)
        'first check if this user is already assigned to this box, they can only be added once.
        Dim cOR = z("select * from userboxes where (userid = " & UserID & ") and (boxid = " & BoxID & ")", 1)
        If cOR.ResultList.Count > 0 Then
            cOR.Success = False
            Return cOR
        End If


        Return z("EXEC [AddUserToBox] " & UserID & ", " & BoxID & "", 2)
    End Function

    ''' <summary>
    ''' Removes a user assignment of a box.
    ''' </summary>
    ''' <param name="UserID">The user's ID.</param>
    ''' <param name="BoxID">The ID of the box.</param>
    ''' <returns>success of the proc.</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: remove user,delete, work off, microservice defined
    ''' visibility: hidden
    ''' </remarks>
    Public Function RemoveUserFromBox(UserID As Integer, BoxID As Integer) As OperationalResult(Of String)

        Return Me.z("EXEC [RemoveUserFromBox] " & UserID & ", " & BoxID & "," & AccountID, 2)
    End Function

#End Region

#Region "Room Related Calls"

    ''' <summary>
    ''' Adds a user to a room. (this gives the user access to all content in the room.
    ''' </summary>
    ''' <param name="UserID">The ID of the user. (this account must be made first.)</param>
    ''' <param name="RoomID">The ID of the room.</param>
    ''' <returns>OperationalResult(Of String) Object what has the list of the results or the Success = 0 as result status what says us the opr. fail!!</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: add user,insert user to room
    ''' visibility: hidden
    ''' </remarks>
    Public Function AddUserToRoom(UserID As Integer, RoomID As Integer) As OperationalResult(Of String)
        'first check if this user is already assigned to this room
        Dim cOR = z("select * from userrooms where (userid = " & UserID & ") and (roomid = " & RoomID & ")", 1)
        If cOR.ResultList.Count > 0 Then
            cOR.Success = False
            Return cOR
        End If

        Return z("EXEC [AddUserToRoom] " & UserID & ", " & RoomID & "", 2)
    End Function

    ''' <summary>
    ''' Removes a user's assignment of a room.
    ''' </summary>
    ''' <param name="UserID">The ID of the user.</param>
    ''' <param name="roomid">The ID of the room.</param>
    ''' <returns>success of the procedure.</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: remove user from room, work off, microservice defined
    ''' visibility: hidden
    ''' </remarks>
    Public Function RemoveUserFromRoom(UserID As Integer, roomid As Integer) As OperationalResult(Of String)

        Return z("EXEC [RemoveUserFromRoom] " & UserID & ", " & roomid & "," & AccountID, 2)
    End Function

#End Region

#Region "document related calls"
    ''' <summary>
    ''' get the info of a document by ID
    ''' </summary>
    ''' <param name="docid">ID of the document</param>
    ''' <returns>A docobject containing all information of the document</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: document status, status of a document, document information
    ''' visibility: hidden
    ''' </remarks>
    Public Function GetDocInfo(docid As Integer) As DocObject
        Dim o As New DocObject
        Dim q As New List(Of String)
        If Me.localdb = True Then
            q = db("select ID,originalname,createdate,status,createhash,isinbox,IsInWorkflow,IsInDocTypes,inSubfolder,dropboxpath,thumbnailpath,isinroom,IsInViewDataset
        from documents
        where ID = " & docid & " and accountsID = " & AccountID, 1)

            o.ID = q(0)
            o.originalname = q(1)
            o.createdate = q(2)
            o.status = q(3)
            o.createhash = q(4)
            If q(5) <> "" Then
                o.isinbox = q(5)
            Else
                o.isinbox = -1
            End If
            o.isinworkflow = q(6)
            If q(7) <> "" Then
                o.doctypesID = q(7)
            Else
                o.doctypesID = -1
            End If

            o.subfolder = q(8)
            o.path = q(9)
            o.thumbnailpath = q(10)
            If q(11) <> "" Then
                o.isinroom = q(11)
            Else
                o.isinroom = -1
            End If
            If q(12) <> "" Then
                o.IsInViewDataset = q(12)
            Else
                o.IsInViewDataset = -1
            End If
        End If
        Return o
    End Function


    ''' <summary>
    ''' Returns a list of Document Type objects.
    ''' </summary>
    ''' <returns>list of Doctypeobjects</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: list doctypes
    ''' visibility: hidden
    ''' </remarks>
    Public Function GetDocTypes() As List(Of DocTypeObject)
        Dim O As New List(Of DocTypeObject)
        If Me.localdb = True Then

            Dim str As List(Of String) = db("select * from doctypes where (accountsID = " & AccountID & ") and (todelete = 0)", 1)
            For index = 0 To str.Count - 1 'SELECT * gives the 6 columns of doctypes (schema file) per doctype; the first 3 are read
                Dim s As New DocTypeObject
                s.ID = str(index)
                s.Name = str(index + 1)
                s.DeleteAfter = str(index + 2)
                O.Add(s)
                index += 5
            Next
        End If
        Return O
    End Function


    ''' <summary>
    ''' Deletes an entry from the documenttypesmeta table.
    ''' </summary>
    ''' <param name="DTMid">ID of the given documenttype meta entry.</param>
    ''' <returns>OperationalResult(Of String) Which contains the result of the process / Sucess = 0 </returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: delete cat from doctype, delete keywords from doctype, delete category
    ''' visibility: hidden
    ''' </remarks>
    Public Function DeleteDocTypesMeta(DTMid As Integer) As OperationalResult(Of String)

        Return z("update documenttypesmeta set date_deleted = getdate() where ID = " & DTMid & " and accountsID = " & AccountID, 2)

    End Function

#End Region

#Region "Batch processing info gathering"

    ''' <summary>
    ''' Returns all the room IDs of the rooms a user is assigned to.
    ''' </summary>
    ''' <returns>A list of integers containing the room IDs.</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: gets all of the rooms a user can access
    ''' visibility: hidden
    ''' </remarks>
    Public Function GetAllRoomsOfUser() As List(Of Integer)
        Dim lst As New List(Of String)
        If Me.localdb = True Then
            lst = db("select roomid from userrooms where (userid = " & UserID & ") And (accountsID = " & AccountID & ")", 1)


        End If
        Return lst.ConvertAll(Function(i As Integer) Convert.ToInt32(i))

    End Function

    ''' <summary>
    ''' Returns all rooms of the current user's account.
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: Returns all rooms of the current user's account
    ''' visibility: hidden
    ''' </remarks>
    Public Function GetAllRoomsOfAccount() As List(Of Integer)
        'Purpose: Retrieve all rooms for an account.
        Dim lst As New List(Of String)
        If Me.localdb = True Then
            lst = db("select ID from rooms where (accountsID = " & AccountID & ") and (todelete = 0)", 1)

        End If
        Return lst.ConvertAll(Function(i As Integer) Convert.ToInt32(i))

    End Function

    ''' <summary>
    ''' Gets a room object with details.
    ''' </summary>
    ''' <param name="roomid">The ID of the room.</param>
    ''' <returns>A roomobject.</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: Gets the actual details of a room
    ''' visibility: hidden
    ''' </remarks>
    Public Function GetRoomInfo(roomid As Integer) As RoomObject
        Dim o As New RoomObject
        Dim lst As New List(Of String)
        If Me.localdb = True Then
            lst = db("select * from rooms where (ID = " & roomid & ") and (accountsID = " & AccountID & ")", 1)

            o.ID = lst(0)
            o.roomname = lst(1)


        End If

        Return o
    End Function

#End Region

#Region "edits"

    ''' <summary>
    ''' Adds a new document type for the Account
    ''' </summary>
    ''' <param name="Name">the name of the DocType</param>
    ''' <param name="DeleteAfter">string containing the deletion delay in days .. 0 means never auto delete!</param>
    ''' <returns>OperationalResult(Of String) Object is contains the information of the result or it the Success = 0 as insertation error</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: add category, add doc type
    ''' visibility: hidden
    ''' </remarks>
    Public Function AddDocType(Name As String, Optional DeleteAfter As String = "0") As OperationalResult(Of String)
        Dim cOR = z("SELECT [name] FROM [documenttypes] where name = '" & Replace(Name, "'", "''") & "' and accountsID = " & AccountID, 1)
        If cOR.ResultList.Count > 0 Then
            cOR.Success = False
            Return cOR
        Else
            Return z("insert into documenttypes (name,accountsID,deleteafter) values('" & Replace(Name, "'", "''") & "','" & AccountID & "','" & Replace(DeleteAfter, "'", "''") & "')", 2)
        End If
    End Function

    ''' <summary>
    ''' Changes the name of a room.
    ''' </summary>
    ''' <param name="RoomId">The ID of the room that will be renamed.</param>
    ''' <param name="newname">The new room's name.</param>
    ''' <returns>OperationalResult(Of String) Object is contains the information of the result or it the Success = 0 as insertation error</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: change room name, rename room
    ''' visibility: hidden
    ''' </remarks>
    Public Function EditRoom(RoomId As Integer, newname As String) As OperationalResult(Of String)
        Return Me.z("UPDATE [rooms] set [roomname] = '" & Replace(newname, "'", "''") & "' where [accountsID] = " & AccountID & " and [ID] = " & RoomId & "", 2)
    End Function

    ''' <summary>
    ''' Edits a box's details.
    ''' </summary>
    ''' <param name="BoxID">ID of the box.</param>
    ''' <param name="Boxname">Name of the box.</param>
    Public Function EditBox(BoxID As Integer, Boxname As String, inputpath As String, Outputpath As String, view As Boolean, changeMeta As Boolean, editDoc As Boolean, sendDoc As Boolean, changeDoctype As Boolean, createWF As Boolean)
        Return Me.z("UPDATE [boxes] set [boxname] = '" & Replace(Boxname, "'", "''") & "', inputpath = '" & Replace(inputpath, "'", "''") & "', outputpath = '" & Replace(Outputpath, "'", "''") & "',[view] = " & BoolToSql(view) & ",[changeMeta] = " & BoolToSql(changeMeta) & ", [editDoc] = " & BoolToSql(editDoc) & ", [sendDoc] = " & BoolToSql(sendDoc) & ", [changeDoctype] = " & BoolToSql(changeDoctype) & ", [createWF] = " & BoolToSql(createWF) & " where [accountsID] = " & AccountID & " and [ID] = " & BoxID & "", 2)
    End Function

    ''' <summary>
    ''' Edit the name of a given document type.
    ''' </summary>
    ''' <param name="DocTypeID">ID of the doctype.</param>
    ''' <param name="name">The name of the document type.</param>
    ''' <returns>OperationalResult(Of String) Object is contains the information of the result or it the Success = 0 as insertation error</returns>
    ''' <remarks>
    ''' 
    ''' Metadata:
    ''' tags: edit doc type, edit document type, work off
    ''' visibility:hidden
    ''' </remarks>
    Public Function EditDocType(DocTypeID As Integer, name As String, Optional DeleteAfter As String = "0") As OperationalResult(Of String)
        Return z("update documenttypes set name = '" & Replace(name, "'", "''") & "', deleteafter = '" & Replace(DeleteAfter, "'", "''") & "' where accountsID = " & AccountID & " and ID = " & DocTypeID, 2)

    End Function

#End Region

End Class
