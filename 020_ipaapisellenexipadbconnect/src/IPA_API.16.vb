' Stores scanned documents for the current account in a rotating folder scheme and edits their
' database rows. Every query is built as text and sent through Query. Selects pass 1 and read
' values from ResultList, while updates and inserts pass 2. Each method returns an
' OperationalResult: on an early failure it hands back the failing query's result, and on an
' exception it sets the error flags and the message. AccountID limits most statements to the
' caller's rows.
Partial Public Class IPA_API
    Public Function AddFileToDocStore(filepath As String, boxID As Integer, roomID As Integer, doctypesID As Integer, status As Integer, headertext As String, fulltext As String) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            ' ResultList comes back flat, so index 0 holds usercode and index 1 holds maxdocfolder
            ' of the single account row.
            Dim usercode_object = Query("select usercode,maxdocfolder from Account where ID = " & AccountID & "", 1)
            If usercode_object.Success = False Then
                result = usercode_object
                Return result
            End If
            Dim usercode = usercode_object.ResultList(0)
            Dim maxdocfolder = usercode_object.ResultList(1)

            Dim docfolders As New pelvozo.logging.OperationalResult(Of String)
            'check if folder needs to be increased
            If Convert.ToInt32(maxdocfolder) > 1000 Then
                'increase folder
                usercode = (Convert.ToInt32(usercode) + 1).ToString
                docfolders = Query("update Account set usercode = '" & usercode & "', maxdocfolder = 1 where ID = " & AccountID & "", 2)
            Else
                docfolders = Query("update Account set maxdocfolder = " & maxdocfolder + 1 & " where ID = " & AccountID & "", 2)
            End If
            If docfolders.Success = False Then
                result = docfolders
                Return result
            End If

            Dim maxindocfolder_object = Query("select maxindocfolder from Account where ID = " & AccountID & "", 1)
            If maxindocfolder_object.Success = False Then
                result = maxindocfolder_object
                Return result
            End If
            ' Built with the possibly incremented usercode, so files land in the new folder, for
            ' example "<maxindocfolder>/8/".
            Dim folderinfo As String = maxindocfolder_object.ResultList(0) & "/" & usercode & "/"

            ' The GUID names the stored file, its thumbnail and the temp thumbnail, so uploads
            ' with the same original name never collide on disk.
            Dim newFileID = Guid.NewGuid.ToString
            Dim filename As String = newFileID & ".jpg"

            ' The thumbnail is written to the temp folder at height 199 before being passed on
            ' with the .jpg.encr name.
            zalratec.gd_routines.ScaleToHeigthxPixel(filepath, IO.Path.GetTempPath & newFileID & ".thumb.jpg", 199)

            Dim fsv As New FileEncryption
            fsv.Verschluesseln(filepath, folderinfo & filename)
            fsv.Verschluesseln(IO.Path.GetTempPath() & newFileID & ".thumb.jpg", folderinfo & newFileID & ".jpg.encr")

            ' Quotes are doubled so the original name can sit inside a quoted SQL literal.
            Dim dateiname As String = IO.Path.GetFileName(filepath).Replace("'", "''")
            ' This exact text is reused in the lookup below, so both statements must use the same
            ' string.
            Dim datum = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            Dim md5 As String = fsv.MD5FileHash(filepath)
            ' The encryptedfilename column gets the thumbnail's target name, not the main file's.
            Dim encryptedfilename As String = newFileID & ".jpg.encr"
            Dim sboxID As String
            ' Here -1 means "none" and becomes SQL null; any other ID is inserted as a quoted
            ' literal.
            If boxID = -1 Then
                sboxID = "null"
            Else
                sboxID = "'" & boxID & "'"
            End If
            Dim sroomID As String
            If roomID = -1 Then
                sroomID = "null"
            Else
                sroomID = "'" & roomID & "'"
            End If
            Dim sdoctypesID As String
            If doctypesID = -1 Then
                sdoctypesID = "null"
            Else
                sdoctypesID = "'" & doctypesID & "'"
            End If

            Dim sqlinsert = Query("insert into Doc (originalname,insertdate,status,md5,isinbox,accountID,doctypesID,usercode,filename,encryptedfilename,isinroom) values ('" &
                        dateiname & "','" & datum & "','" & status & "','" & md5 & "'," & sboxID & ",'" & AccountID & "'," & sdoctypesID & ",'" & usercode & "','" & filename & "','" & encryptedfilename & "'," & sroomID & ")", 2)
            If sqlinsert.Success = False Then
                result = sqlinsert
                Return result
            End If
            ' The temp thumbnail is removed only after the insert succeeds; earlier returns or
            ' exceptions leave it in place.
            IO.File.Delete(IO.Path.GetTempPath & "/" & newFileID & ".thumb.jpg")

            ' The new row's ID is found by matching the values just inserted; the GUID-based
            ' filename makes the match specific to this upload.
            Dim docID_object = Query("select ID from Doc where originalname = '" & dateiname & "' and insertdate = '" & datum & "' and md5 = '" & md5 & "' and filename = '" & filename & "' and accountID = " & AccountID & "", 1)
            If docID_object.Success = False Then
                result = docID_object
                Return result
            End If

            ' ResultMessage carries the new document ID to the caller, unless the text insert
            ' fails and replaces result.
            result.ResultMessage = docID_object.ResultList(0)


            Dim textinsert = Query("insert into doctext (text,docID,headertext) values ('" & EncodeText(fulltext) & "','" & docID_object.ResultList(0) & "','" & EncodeText(headertext) & "')", 2)
            If textinsert.Success = False Then
                result = textinsert
                Return result
            End If
            result.Success = True
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Builds a DocReport_Object for each history row whose editID equals DocID, newest first.
    ''' </summary>
    Public Function GetReportsForDocID(DocID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            result = Query("select userID,timestamp,editID,additionalinfo from histDoc where accountID = " & AccountID & " and editID = " & DocID & " order by timestamp desc", 1)
            If result.Success = False Then
                Return result
            End If
            Dim reportlist = result.ResultList
            If reportlist.Count > 0 Then
                Dim quantity As Integer = 4
                ' Each row takes 4 consecutive ResultList entries; for example, 8 entries give 2
                ' rows, with x walking offsets 0 and 4.
                Dim Rows As Integer = CInt(reportlist.Count / quantity)
                Dim x As Integer = 0
                For index = 1 To Rows
                    Dim DocReport_Object As New objects.DocReport_Object
                    ' An empty userID column becomes -1 instead of failing CInt.
                    If reportlist(0 + quantity * x) <> "" Then
                        DocReport_Object.UserID = CInt(reportlist(0 + quantity * x))
                    Else
                        DocReport_Object.UserID = -1
                    End If
                    DocReport_Object.timestamp = CDate(reportlist(1 + quantity * x))
                    DocReport_Object.editID = CInt(reportlist(2 + quantity * x))
                    DocReport_Object.additionalinfo = reportlist(3 + quantity * x)
                    result.ResultObjectList.Add(DocReport_Object)
                    x += 1
                Next
            End If
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try
        ' The raw list is cleared on every path, including exceptions, so callers only read
        ' ResultObjectList.
        result.ResultList.Clear()
        Return result
    End Function
    Public Function MoveDocToBox(docID As Integer, newBoxID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            ' A newBoxID of -1 takes the document out of any box by setting isinbox to null.
            If newBoxID = -1 Then
                result = Query("update doc set isinbox = null where ID= " & docID & " and accountID = " & AccountID & "", 2)
            Else
                result = Query("update doc set isinbox = " & newBoxID & " where ID=" & docID & " and accountID = " & AccountID & "", 2)
            End If
            If result.Success Then
                result.Success = True
            Else
                result.HasError = True
            End If
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try
        Return result
    End Function
    Public Function EditDoc(DocID As Integer, NewDocObject As objects.DocObject, TextObject As objects.DocTextObject) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            ' Ownership is checked first because the later updates filter only by ID, not by
            ' accountID.
            result = Query("select accountID from doc where ID = " & DocID & "", 1)
            If result.Success = False Then
                Return result
            End If

            ' A document from another account falls to the Else branch and nothing is written.
            If CDbl(result.ResultList(0)) = AccountID Then
                Dim boxID As String
                ' As in AddFileToDocStore, -1 maps to null for isinbox and isinroom. doctypesID
                ' and isinworkflow are always written as quoted values with no -1 handling.
                If NewDocObject.isinbox = -1 Then
                    boxID = "null"
                Else
                    boxID = "'" & NewDocObject.isinbox & "'"
                End If
                Dim doctypeID As String
                If NewDocObject.isinroom = -1 Then
                    doctypeID = "null"
                Else
                    doctypeID = "'" & NewDocObject.isinroom & "'"
                End If
                ' originalname goes through EncodeText here, while AddFileToDocStore stores it
                ' with doubled quotes instead.
                result = Query("update doc SET originalname = '" & EncodeText(NewDocObject.originalname) & "', status = " & NewDocObject.status & ", isinbox = " & boxID & ", isinworkflow = '" & NewDocObject.isinworkflow & "',doctypesID = '" & NewDocObject.doctypesID & "',isinroom = " & doctypeID & " WHERE ID = " & DocID & "", 2)

                If result.Success = False Then
                    Return result
                End If

                ' When both texts are empty the doctext row is left untouched and the doc update's
                ' result is returned.
                If TextObject.text = "" And TextObject.headertext = "" Then
                    Return result
                End If
                Dim unicodedText = EncodeText(TextObject.text)
                Dim unicodedheaderText = EncodeText(TextObject.headertext)
                result = Query("update doctext set text = '" & unicodedText & "', headertext = '" & unicodedheaderText & "' where docID = " & DocID & "", 2)
                If result.Success = True Then
                Else
                    Return result
                End If
            Else
                result.Success = False
                result.ResultMessage = "doesn't belong to account"
                Return result
            End If
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Unlike MoveDocToBox, -1 is not turned into null here; the value is written as given, and
    ''' only rows of the current account are affected.
    ''' </summary>
    Public Function MoveDocToRoom(DocID As Integer, newRoomID As Integer) As Object
        Return Query("update doc set isinroom = " & newRoomID & " where accountid = " & AccountID & " and ID = " & DocID & "", 2)
    End Function
    ''' <summary>
    ''' Same pattern as MoveDocToRoom, for the doctypesID column, returning Query's result typed as
    ''' Object.
    ''' </summary>
    Public Function MoveDocToDoctype(DocID As Integer, newDoctypeID As Integer) As Object
        Return Query("update doc set doctypesID = " & newDoctypeID & " where accountID = " & AccountID & " and ID = " & DocID & "", 2)
    End Function
End Class
