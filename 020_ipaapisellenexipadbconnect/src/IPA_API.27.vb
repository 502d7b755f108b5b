' Reads and writes account-scoped records through the _query_liste and _query_simple helpers, and
' every method returns an OperationalResult(Of String) whose Success flag tells the caller whether
' its payload can be used. Commentary lookups get rows back as one flat string list and regroup it
' into DocCommentaryObject entries. Box access is a presence check on the boxes table. Folder add
' and edit first confirm that the room belongs to the current AccountID before writing to
' docs_folder, and add then reads the new row back to return its id. The box and folder methods
' touch the database only when localdb is True.
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API


    ''' <summary>
    ''' Builds one DocCommentaryObject per commentary row of the given document in the current
    ''' account and returns them in ResultObjectList.
    ''' </summary>
    Public Function GetAllCommentaryForDocID(ByVal DocID As Integer) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            ' result is replaced by the helper's own result, so its flags and message reach the
            ' caller unchanged when the query fails.
            result = _query_liste("SELECT 
                                                id, 
                                                commentary, 
                                                userid, 
                                                timestamp, 
                                                docid
                                                FROM docs_commentary
                                                WHERE accountId = " & Me.AccountID & " AND docId = " & DocID & ";", 1)
            If result.Success = False Then
                Return result
            End If
            Dim resultlist As List(Of String) = result.ResultList
            If resultlist.Count > 0 Then
                Dim anzahlspalten As Integer = 5
                ' The helper returns all values in one list, five per row in SELECT column order.
                ' For example, 10 values give 2 objects.
                Dim tempanzahlelemente As Integer = resultlist.Count / anzahlspalten
                ' temppos counts rows from 0 while i runs from 1, so the second row reads indices
                ' 5 to 9.
                Dim temppos As Integer = 0
                For i As Integer = 1 To tempanzahlelemente
                    Dim tempresultElement As New DocCommentaryObject
                    tempresultElement.ID = resultlist(0 + anzahlspalten * temppos)
                    tempresultElement.Commentary = resultlist(1 + anzahlspalten * temppos)
                    tempresultElement.UserID = resultlist(2 + anzahlspalten * temppos)
                    tempresultElement.Timestamp = resultlist(3 + anzahlspalten * temppos)
                    tempresultElement.DocID = resultlist(4 + anzahlspalten * temppos)
                    ' Objects are appended to the helper-returned result, which is the object
                    ' handed back to the caller.
                    result.ResultObjectList.Add(tempresultElement)
                    temppos += 1
                Next
            End If

        Catch ex As Exception
            ' Unlike GetUserAccessToBox, this method also sets HasError and puts the message in
            ' ResultMessage.
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try
        ' The flat list is emptied so that callers only see ResultObjectList. The early return
        ' above skips this step and keeps the raw list.
        result.ResultList.Clear()
        Return result
    End Function

    ''' <summary>
    ''' Returns the answer in result.Result. It is True when a box with this id is owned by the
    ''' user.
    ''' </summary>
    Public Function GetUserAccessToBox(_userID As Integer, _boxid As Integer) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            ' When localdb is False, Result is never assigned, yet Success is still set to True.
            If localdb = True Then
                Dim tempresult = _query_simple("SELECT id FROM `boxes` WHERE 
                                               ( `userid` = " & _userID & "
                                               AND 
                                               `id`= " & _boxid & " )", 1)
                If tempresult.Count > 0 Then
                    result.Result = True
                Else
                    result.Result = False
                End If
            End If
            result.Success = True

        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function

#Region "FileSystemconverter: add & edit"
    ''' <summary>
    ''' Creates a folder in a room of the current account and returns its new id as the first entry
    ''' of ResultList.
    ''' </summary>
    Public Function AddAkte(ByVal Name As String, ByVal Kommentar As String, ByVal isInRoom As Integer, ByVal accessmode As AkteObject.Accessmode, Optional ByVal ParentID As Integer = -1) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        If localdb = True Then
            Dim tempResult = _query_liste("SELECT id FROM rooms WHERE accountid=" & AccountID & " AND id=" & isInRoom & ";", 1)
            ' A room outside the account ends the call with Success False and no message.
            If tempResult.ResultList.Count <= 0 Then
                result.Success = False
                Return result
            End If
            ' ParentID -1 means the parentid column is left out of the insert.
            If ParentID = -1 Then
                Dim tempResult3 = _query_liste("INSERT INTO docs_folder (id,userid,name,kommentar,isinroom,accessmode) hidden_VALUES (uuid(), " & UserID & ", " & check(Name) & ", " & check(Kommentar) & ", " & isInRoom & ", " & System.Convert.ToInt32(accessmode) & ")", 2)
                If Not tempResult3.Success Then
                    result = tempResult3
                    Return result
                End If
            Else
                Dim tempResult2 = _query_liste("INSERT INTO docs_folder (id,userid,name,kommentar,isinroom,accessmode,parentid) hidden_VALUES (uuid(), " & UserID & ", " & check(Name) & ", " & check(Kommentar) & ", " & isInRoom & ", " & System.Convert.ToInt32(accessmode) & ", " & ParentID & ")", 2)
                If Not tempResult2.Success Then
                    result = tempResult2
                    Return result
                End If
            End If
            ' The row is found by matching the inserted field values together with AccountID.
            ' ParentID is not part of the match.
            Dim tempResult4 = _query_liste("SELECT id FROM docs_folder WHERE userid = " & UserID & " AND name=" & check(Name) & " AND kommentar=" & check(Kommentar) & " AND isinroom=" & isInRoom & " AND accessmode=" & System.Convert.ToInt32(accessmode) & " AND accountid=" & AccountID & ";", 1)
            If Not tempResult4.Success Then
                result = tempResult4
                Return result
            End If
            result.ResultList.Add(tempResult4.ResultList(0))
            result.Success = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Overwrites owner, name, comment, room and access mode of the folder with the given ID,
    ''' storing the Zugriff enum as its integer value.
    ''' </summary>
    Public Function EditAkte(ByVal Akte As AkteObject) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        If localdb = True Then
            ' The same room ownership check as in AddAkte is made before any update.
            Dim tempresult = _query_liste("SELECT id FROM rooms WHERE accountid = " & AccountID & " AND id = " & Akte.IsInRoom & ";", 1)
            If tempresult.ResultList.Count <= 0 Then
                result.Success = False
                Return result
            End If
            ' With ParentID -1 the parentid column is not touched, so the stored parent stays as
            ' it was.
            If Akte.ParentID = -1 Then
                Dim tempresult2 = _query_liste("UPDATE `docs_folder` SET `userid`=" & Akte.OwnerID & ",`name`=" & check(Akte.Name) & ",`kommentar`=" & check(Akte.Kommentar) & ",`isinroom`=" & Akte.IsInRoom & ",`accessmode`=" & System.Convert.ToInt32(Akte.Zugriff) & " WHERE `accountid`=" & AccountID & " AND id = " & check(Akte.ID) & ";", 2)
                If Not tempresult2.Success Then
                    result = tempresult2
                    Return result
                End If
                result.Success = True
            Else
                Dim tempresult2 = _query_liste("UPDATE `docs_folder` SET `userid`=" & Akte.OwnerID & ",`name`=" & check(Akte.Name) & ",`kommentar`=" & check(Akte.Kommentar) & ",`isinroom`=" & Akte.IsInRoom & ",`accessmode`=" & System.Convert.ToInt32(Akte.Zugriff) & ",`parentid`=" & Akte.ParentID & " WHERE `accountid`=" & AccountID & " AND id = " & check(Akte.ID) & ";", 2)
                If Not tempresult2.Success Then
                    result = tempresult2
                    Return result
                End If
                result.Success = True
            End If
        End If
        Return result
    End Function
#End Region


End Class
