' Reads and writes per-account rows for template metadata zones, a main counter, and per-folder
' scan and page counters. Each method builds SQL text and passes it to Query_db, using 1 for
' queries that return values and 2 for statements that change data. Every method acts only when
' localdb is True; otherwise the Subs do nothing and the Functions return -1, while an empty
' result makes them return 0. All statements are limited to the shared AccountID field, and folder
' counters find their folder by resolving its name to a FOLDER ID in a subquery. The two folder
' setters write only when their amount is zero or more and their hidden argument matches a fixed
' literal, and they insert a FOLDERCOUNTER row when none is found.
Imports System.Globalization
Imports ipa_api.sellenex.ipadbconnect.objects


Partial Public Class IPA_API

    Public Sub SetMetadataInfoForMetadata(ByVal templatemetadatainfo As TemplateMetadataInfo_Object)
        If localdb = True Then
            ' Looks up this account's rows whose TemplateMetadataID matches. The update below runs
            ' only when the first returned ID equals that TemplateMetadataID, so no match, or a
            ' differing first ID, leaves the row untouched.
            Dim templatemetadatainfo_check As List(Of String) = Query_db("SELECT ID  FROM TEMPLATEMETADATAINFO WHERE TemplateMetadataID=" & templatemetadatainfo.TemplateMetadataID & " AND AccountID = " & AccountID & ";", 1)
            If (templatemetadatainfo_check.Count > 0) Then
                If (templatemetadatainfo_check(0) = templatemetadatainfo.TemplateMetadataID) Then
                    ' Zone values are formatted with en-US so the decimal separator is always a
                    ' period: 0.25 is written as 0.25, not 0,25, under a culture that uses commas.
                    Dim enUS As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
                    ' The row is updated by its own ID, not by the TemplateMetadataID checked
                    ' above. Text fields go through sqlstring and flags through sqlboolean before
                    ' being joined into the statement.
                    Query_db("UPDATE TEMPLATEMETADATAINFO SET TemplateMetadataID = " & templatemetadatainfo.TemplateMetadataID & ",X_zone = " & templatemetadatainfo.X_zone.ToString(enUS) & ",Y_zone = " & templatemetadatainfo.Y_zone.ToString(enUS) & ",W_zone = " & templatemetadatainfo.W_zone.ToString(enUS) & ",H_zone = " & templatemetadatainfo.H_zone.ToString(enUS) & ",pattern_regex = '" & sqlstring(templatemetadatainfo.pattern_regex) & "',group_regex = '" & sqlstring(templatemetadatainfo.group_regex) & "',before = '" & sqlstring(templatemetadatainfo.before) & "',after = '" & sqlstring(templatemetadatainfo.after) & "',seite  = " & templatemetadatainfo.seite & ",RemoveCrLf  = " & sqlboolean(templatemetadatainfo.RemoveCrLf) & ",RemoveBlanks = " & sqlboolean(templatemetadatainfo.RemoveBlanks) & ",OCRLanguage = '" & sqlstring(templatemetadatainfo.OCRLanguage) & "',WhitelistCharacters = '" & sqlstring(templatemetadatainfo.WhitelistCharacters) & "',OCRContext = '" & sqlstring(templatemetadatainfo.OCRContext) & "'  WHERE ID = " & templatemetadatainfo.ID & " AND AccountID = " & AccountID & ";", 2)
                End If
            End If
        End If
    End Sub

    Public Sub DeleteMetadataInfoFromMetadata(ByVal TemplateMetadataInfo_ID As Integer)
        If localdb = True Then
            ' Deletion is limited to the current account, so an ID that belongs to another account
            ' removes nothing.
            Query_db("DELETE FROM TEMPLATEMETADATAINFO WHERE AccountID = " & AccountID & " AND ID = " & TemplateMetadataInfo_ID & ";", 2)
        End If
    End Sub

    Public Function GetMainCounter() As Integer
        Dim counterdb As List(Of String) = New List(Of String)
        If localdb = True Then
            ' Every MAINCOUNTER row of the account is returned and the loop adds them up: rows 3
            ' and 5 give 8.
            counterdb = Query_db("SELECT mastercounter  FROM MAINCOUNTER WHERE AccountID = " & AccountID & ";", 1)
            If (counterdb.Count > 0) Then
                Dim endcounter As Integer
                endcounter = 0 'for avoid the warning Use of unassigned local variable 'endcounter'
                For Each instancecounterdb As String In counterdb
                    ' Convert.ToInt32 throws on text that is not an integer, so one malformed
                    ' value stops the whole sum.
                    endcounter = endcounter + Convert.ToInt32(instancecounterdb)
                Next
                Return endcounter
            Else
                Return 0
            End If
        Else
            Return -1
        End If
    End Function

    Public Function GetTotalPagesCounter() As Integer
        Dim counterdb As List(Of String) = New List(Of String)
        If localdb = True Then
            ' Adds up pagescounter over all of the account's MAINCOUNTER rows, the same way
            ' GetMainCounter adds up mastercounter.
            counterdb = Query_db("SELECT pagescounter  FROM MAINCOUNTER WHERE AccountID = " & AccountID & ";", 1)
            If (counterdb.Count > 0) Then
                Dim endcounter As Integer
                endcounter = 0 'for avoid the warning Use of unassigned local variable 'endcounter'
                For Each instancecounterdb As String In counterdb
                    endcounter = endcounter + Convert.ToInt32(instancecounterdb)
                Next
                Return endcounter
            Else
                Return 0
            End If
        Else
            Return -1
        End If
    End Function

    Public Function GetFolderCounter(ByVal foldername As String) As Integer
        Dim intnextbox As Integer
        Dim counterdb As List(Of String) = New List(Of String)
        If localdb = True Then
            ' Keeps only the folder's row with the latest FolderCounterDate, and the first value
            ' returned is used.
            counterdb = Query_db("SELECT counter  FROM FOLDERCOUNTER WHERE FolderID = (SELECT ID FROM FOLDER WHERE Name = '" & sqlstring(foldername) & "' AND AccountID = " & AccountID & ") AND FolderCounterDate=(SELECT max(FolderCounterDate) from FOLDERCOUNTER where FolderID = (SELECT ID FROM FOLDER WHERE Name = '" & sqlstring(foldername) & "' AND AccountID = " & AccountID & "));", 1)
            If (counterdb.Count > 0) Then
                ' The string result is converted to Integer implicitly.
                intnextbox = counterdb(0)
                Return intnextbox
            Else
                Return 0
            End If
        Else
            Return -1
        End If
    End Function

    Public Function GetFolderPagesCounter(ByVal foldername As String) As Integer
        Dim intnextbox As Integer
        Dim counterdb As List(Of String) = New List(Of String)
        If localdb = True Then
            ' Unlike GetFolderCounter there is no date filter, so when the folder has several rows
            ' the first value returned is used.
            counterdb = Query_db("SELECT pagescounter  FROM FOLDERCOUNTER WHERE FolderID = (SELECT ID FROM FOLDER WHERE Name = '" & sqlstring(foldername) & "' AND AccountID = " & AccountID & ");", 1)
            If (counterdb.Count > 0) Then
                intnextbox = counterdb(0)
                Return intnextbox
            Else
                Return 0
            End If
        Else
            Return -1
        End If
    End Function

    Public Sub AddPagesToProcess(ByVal foldername As String, ByVal AmountOfPages As Integer, ByVal hidden As String)
        If AmountOfPages >= 0 Then
            ' Writes happen only when hidden equals this literal; any other value returns without
            ' doing anything.
            If hidden = "SpindleBoy8923" Then
                Dim counterdb As List(Of String) = New List(Of String)
                If localdb = True Then
                    counterdb = Query_db("SELECT counter,pagescounter FROM FOLDERCOUNTER WHERE FolderID = (SELECT ID FROM FOLDER WHERE Name = '" & sqlstring(foldername) & "' AND AccountID = '" & AccountID & "');", 1)
                    ' When the folder has no row, a new one is inserted with counter 0 and
                    ' pagescounter set to AmountOfPages.
                    If (counterdb.Count > 0) Then
                        ' The code reads counter from index 0 and pagescounter from index 1 of the
                        ' result list.
                        Dim scannercounter As Integer = counterdb(0)
                        Dim currentpagescounter As Integer = counterdb(1)
                        ' counter is written back unchanged and pagescounter grows by
                        ' AmountOfPages: 10 plus 5 gives 15. The WHERE clause matches every row of
                        ' the folder.
                        Query_db("UPDATE FOLDERCOUNTER SET counter = " & scannercounter & ", pagescounter = " & (currentpagescounter + AmountOfPages) & " where FolderID = (Select ID from Folder where AccountID=" & AccountID & " and Name='" & sqlstring(foldername) & "');", 2)
                    Else
                        'no row in FOLDERCOUNTER
                        Query_db("INSERT INTO FOLDERCOUNTER( FolderID , counter , pagescounter ) values ((Select ID from Folder where AccountID=" & AccountID & " and Name='" & sqlstring(foldername) & "'), 0, " & AmountOfPages & ");", 2)
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub SetScansCounter(ByVal foldername As String, ByVal AmountOfScans As Integer, ByVal hidden As String)
        If AmountOfScans >= 0 Then
            ' Same literal check as in AddPagesToProcess; on a mismatch nothing is written.
            If hidden = "SpindleBoy8923" Then
                Dim counterdb As List(Of String) = New List(Of String)
                If localdb = True Then
                    ' The lookup only decides between updating and inserting.
                    counterdb = Query_db("SELECT counter  FROM FOLDERCOUNTER WHERE FolderCounterDate=(SELECT max(FolderCounterDate) from FOLDERCOUNTER where FolderID = (SELECT ID FROM FOLDER WHERE Name = '" & sqlstring(foldername) & "' AND AccountID = '" & AccountID & "'));", 1)
                    ' When nothing is found, a row is inserted with counter set to AmountOfScans
                    ' and pagescounter 0.
                    If (counterdb.Count > 0) Then
                        Dim currentcounter As Integer = counterdb(0)
                        ' Replaces counter with AmountOfScans instead of adding to it, on the row
                        ' with the folder's latest FolderCounterDate.
                        Query_db("UPDATE FOLDERCOUNTER SET counter = " & AmountOfScans & " where FolderCounterDate=(SELECT max(FolderCounterDate) from FOLDERCOUNTER where FolderID = (SELECT ID FROM FOLDER WHERE AccountID = " & AccountID & " AND Name = '" & sqlstring(foldername) & "'));", 2)
                    Else
                        'no row in FOLDERCOUNTER
                        Query_db("INSERT INTO FOLDERCOUNTER( FolderID , counter , pagescounter ) values ((Select ID from Folder where AccountID=" & AccountID & " and Name='" & sqlstring(foldername) & "'), " & AmountOfScans & ", 0);", 2)
                    End If
                End If
            End If
        End If
    End Sub

End Class
