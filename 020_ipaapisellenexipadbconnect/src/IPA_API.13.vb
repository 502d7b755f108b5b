' Stores files encrypted in an account's document store, gets them back decrypted, and searches
' the boxes a user can see for matching documents. Every method runs its queries through RunSql
' and returns an OperationalResult(Of String). Each one returns a failed sub-query's result as is.
' AddFileToDocStore writes a document row that holds the store id and relative file path, and
' GetFileFromDocStore reads those two values back to rebuild the same path.
Imports System.IO
Imports pelvozo
Imports pelvozo.logging
Imports zalratec
Partial Public Class IPA_API


    Public Function AddFileToDocStore(ByVal filepath As String, ByVal boxID As Integer, ByVal doctypesID As Integer) As OperationalResult(Of String)
        Dim returnvalue As New OperationalResult(Of String)


        Try

            ' Row 0 is the current store id and row 1 is how full it is. Both are read as strings
            ' and converted below.
            Dim NewEntrysanzahl = RunSql("" & AccountID & "", 1)
            If NewEntrysanzahl.Success = False Then
                returnvalue = NewEntrysanzahl
                Return returnvalue
            End If

            Dim geheightdsid = NewEntrysanzahl.ResultList(0)
            Dim actualfillset = NewEntrysanzahl.ResultList(1)

            Dim newdsresult = New OperationalResult(Of String)

            ' When the count passes 1000 the id goes up by one, so a count of 1001 with id "7"
            ' gives id "8". Otherwise the count is raised, so 5 gives 6, and the id stays the
            ' same.
            If Convert.ToInt32(actualfillset) > 1000 Then
                geheightdsid = (Convert.ToInt32(geheightdsid) + 1).ToString
                newdsresult = RunSql("" & geheightdsid & "" & AccountID & "", 2)
            Else
                newdsresult = RunSql("" & actualfillset + 1 & "" & AccountID & "", 2)
            End If
            If newdsresult.Success = False Then
                returnvalue = newdsresult
                Return returnvalue
            End If

            Dim doSearchindocstore = RunSql("" & AccountID & "", 1)
            If doSearchindocstore.Success = False Then
                returnvalue = doSearchindocstore
                Return returnvalue
            End If

            ' The root folder comes from row 0 of this query, and the store id is added as a
            ' subfolder.
            Dim doStorePfad = doSearchindocstore.ResultList(0) & "\" & geheightdsid & "\"

            Dim newMetainformation = System.Guid.NewGuid.ToString()

            ' When resolved, the leading "..\" steps back out of the id subfolder. The same
            ' relative text is saved in the row, so retrieval can rebuild the full path.
            Dim dsentschlüsselpfad = "..\" & newMetainformation & ".ods"


            ' Makes a temporary .ipt file named with the same GUID. That file is encrypted next as
            ' the .bps file.
            gd_routines.ScaleToHeigthxPixel(filepath, Path.GetTempPath & newMetainformation & ".ipt", 199.0F)

            Dim fen As New FileEncryption
            fen.Verschluesseln(filepath, doStorePfad & dsentschlüsselpfad)
            fen.Verschluesseln(Path.GetTempPath & newMetainformation & ".ipt", doStorePfad & "..\" & newMetainformation & ".bps")

            Dim Filename = Path.GetFileName(filepath)
            ' Formatting to a date string and parsing it back drops the time of day.
            Dim docreat = CDate(DateTime.Now.ToString("yyyy-MM-dd"))

            ' The hash is taken from the plain source file, not the encrypted copy.
            Dim doMD5 = fen.MD5FileHash(filepath)

            Dim dopw = "..\" & newMetainformation & ".bps"

            ' Values are positional: name, date, 0, hash, box, account, doctype, store id, .ods
            ' path, .bps path, GUID. Single quotes in the file name are doubled so the literal
            ' stays intact.
            Dim sql = "INSERT INTO document VALUES('" & Replace(Filename, "'", "''") & "','" & docreat & "','" & 0 & "','" & doMD5 & "','" & boxID & "','" & AccountID & "','" & doctypesID & "','" & geheightdsid & "','" & dsentschlüsselpfad & "','" &
              dopw & "','" & newMetainformation & "')"
            Dim doquery = RunSql(sql, 2)
            If doquery.Success = False Then
                returnvalue = doquery
                Return returnvalue
            End If


            ' This line runs only after the insert succeeds. An early return or an exception
            ' leaves the temporary file in place.
            File.Delete(Path.GetTempPath & "\" & newMetainformation & ".ipt")

            returnvalue.Success = True


        Catch ex As Exception
            ' The message goes into ResultMessage, and Exception is left unset here.
            returnvalue.HasError = True
            returnvalue.Success = False
            returnvalue.HasException = True
            returnvalue.ResultMessage = ex.Message
        End Try
        Return returnvalue

    End Function

    Public Function GetFileFromDocStore(ByVal DocID As Integer, ByVal filepath As String) As OperationalResult(Of String)
        Dim returnvalue As New OperationalResult(Of String)
        ' Success is set before the work starts, so only an exception makes it false.
        ' Entschluesseln's outcome is not checked.
        returnvalue.Success = True
        Try

            ' Row 0 is the document's store id and row 1 is its stored relative path, for example
            ' "..\<guid>.ods".
            Dim doSearchdsid = RunSql("" & AccountID & "" & DocID & "", 1)
            If doSearchdsid.Success = False Then
                Return doSearchdsid
            End If


            Dim doSearchindocstore = RunSql("" & AccountID & "", 1)
            If doSearchindocstore.Success = False Then
                Return doSearchindocstore
            End If

            ' Gives root\id\..\<guid>.ods, which resolves to the file AddFileToDocStore encrypted.
            Dim dsPath = doSearchindocstore.ResultList(0) & "\" & doSearchdsid.ResultList(0) & "\" & doSearchdsid.ResultList(1)


            Dim fen As New FileEncryption
            fen.Entschluesseln(dsPath, filepath)
        Catch ex As Exception
            returnvalue.HasError = True
            returnvalue.HasException = True
            returnvalue.Exception = ex
            returnvalue.ExceptionMessage = ex.Message
            returnvalue.Success = False
        End Try

        Return returnvalue
    End Function


    Public Function SearchInDocText(ByVal Suchtext As String) As OperationalResult(Of String)
        Dim returnvalue As New OperationalResult(Of String)


        Try


            ' Each row is one box of the account and user, and the loop below queries each box in
            ' turn.
            Dim readDrinBoxes = RunSql("" & AccountID & "" & UserID & "", 1)
            If readDrinBoxes.Success = False Then
                Return readDrinBoxes
            End If
            Dim liste = readDrinBoxes.ResultList
            Dim resultliste As New List(Of String)
            For Each Item In liste

                Dim readfileidindrinB = RunSql("" & EscapeSqlText(Suchtext) & "" & AccountID & "" & Item & "", 1)
                ' One failed box query ends the whole search, and hits already collected are
                ' dropped.
                If readfileidindrinB.Success = False Then
                    Return readfileidindrinB
                End If
                For Each i In readfileidindrinB.ResultList
                    resultliste.Add(i)
                Next
            Next
            ' Hits from separate boxes are joined in order, and any duplicates are kept.
            returnvalue.ResultList = resultliste
            returnvalue.Success = True

        Catch ex As Exception
            returnvalue.HasError = True
            returnvalue.HasException = True
            returnvalue.Exception = ex
            returnvalue.ExceptionMessage = ex.Message
            returnvalue.Success = False
        End Try
        Return returnvalue

    End Function


    Public Function SearchInDocTextAndFilename(ByVal Suchtext As String, Optional ByVal SearchInCommentary As Boolean = False) As OperationalResult(Of String)
        Dim returnvalue As New OperationalResult(Of String)

        Try

            Dim readDrinBoxes = RunSql("" & AccountID & "" & UserID & "", 1)
            If readDrinBoxes.Success = False Then
                Return readDrinBoxes
            End If
            Dim liste = readDrinBoxes.ResultList
            Dim resultliste As New List(Of String)
            For Each Item In liste

                ' Text search within the current box, with the search text escaped.
                Dim readfileidindrinB = RunSql("" & EscapeSqlText(Suchtext) & "" & AccountID & "" & Item & "", 1)
                If readfileidindrinB.Success = False Then
                    Return readfileidindrinB
                End If
                For Each i In readfileidindrinB.ResultList
                    resultliste.Add(i)
                Next
                'filename search

                Dim readDocidInBox = RunSql("" & AccountID & "" & EscapeSqlText(Suchtext) & "", 1)
                ' The filename query text does not include the box Item, so it runs again on every
                ' pass. Distinct below removes the repeated hits.
                If readDocidInBox.Success = False Then
                    Return readDocidInBox
                End If
                For Each i In readDocidInBox.ResultList
                    resultliste.Add(i)
                Next

            Next

            ' The commentary search runs once, after all boxes, and only when the caller asks for
            ' it.
            If SearchInCommentary = True Then
                Dim searchResult = RunSql("" & EscapeSqlText(Suchtext) & "", 1)
                If searchResult.Success = False Then
                    Return searchResult
                End If
                For Each i In searchResult.ResultList
                    resultliste.Add(i)
                Next

            End If

            ' Distinct keeps the first occurrence of each id, so text hits come before filename
            ' and commentary hits.
            returnvalue.ResultList = resultliste.Distinct.ToList()
            returnvalue.Success = True

        Catch ex As Exception
            returnvalue.HasError = True
            returnvalue.HasException = True
            returnvalue.Exception = ex
            returnvalue.ExceptionMessage = ex.Message
            returnvalue.Success = False
        End Try
        Return returnvalue
    End Function


End Class
