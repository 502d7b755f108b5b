' Reads and writes rows in the local database for watched folders, email polling settings and the
' file processing queue, with most statements limited to the class's AccountID. Every method acts
' only when localdb is True; otherwise writes do nothing and reads return an empty list. Each
' method builds a SQL string and passes it to db, and reads get back one flat string list that is
' cut into objects by a fixed column count. Email rows are loaded per config, changed, and written
' back by their ID. File rows come back only while Reservation is NULL, and SetProcessFile stores
' a Reservation that removes the row from later reads.
Imports System.Globalization
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API
#Region "Objects"

#Region "alt"
    ''' <summary>
    ''' Removes every Config_Alt row for this account and the given config ID.
    ''' </summary>
    Public Sub DeleteConfigAlt(ByVal configID As Integer)
        If localdb = True Then
            db("delete from [Config_Alt] where AccountID = " & AccountID & "and ConfigID=" & configID, 2)
        End If
    End Sub
    ''' <summary>
    ''' Returns the Folderpath values for the config in the order db gives them, or an empty list
    ''' when localdb is off or nothing matches.
    ''' </summary>
    Public Function GetAllWatchedFoldersAlt(ByVal ConfigID As Integer) As List(Of String)
        Dim watchedfolder As New List(Of String)
        If localdb = True Then
            watchedfolder = db("SELECT [Folderpath] FROM [IPA_Config_Folder] where AccountID = " & AccountID & "and ConfigID=" & ConfigID, 1)
        End If
        Return watchedfolder
    End Function
    ''' <summary>
    ''' Text values pass through sqlescape before they are quoted into the statement. The integer
    ''' config ID is added as it is.
    ''' </summary>
    Public Sub AddWatchedFoldersAlt(ByVal ConfigID As Integer, ByVal Folderpath As String)
        If localdb = True Then
            db("insert into [IPA_Config_Folder] ([ConfigID],[Folderpath]) Values(" & ConfigID & ",'" & sqlescape(Folderpath) & "') ", 2)
        End If
    End Sub
    Public Sub DeleteWatchedFoldersAlt(ByVal ConfigID As Integer, ByVal Folderpath As String)
        If localdb = True Then
            db("delete from [IPA_Config_Folder] where AccountID = " & AccountID & "and ConfigID=" & ConfigID & "and [Folderpath]='" & sqlescape(Folderpath) & "'", 2)
        End If
    End Sub

#Region "Email"
    ''' <summary>
    ''' Returns only rows not marked deleted, one Email_AltObject per row.
    ''' </summary>
    Public Function GetAllEmailByConfID(ByVal configID As Integer) As List(Of Email_AltObject)
        Dim rtn As New List(Of Email_AltObject)
        Dim dttmp As New List(Of String)
        If localdb = True Then
            dttmp = db("Select * from [email_Alt] where ConfigID = " & configID & "and AccountID = " & AccountID & " and deleted = 0", 1)
            If dttmp.Count > 0 Then
                ' The result holds 15 values per row, one row after another. For example, 30
                ' values give CountRow 2, and the second email's ID sits at index 15 and its
                ' folder at index 18. Indexes 1 and 2 of each row are never read.
                Dim cntCol As Integer = 15
                Dim CountRow As Integer = CInt(dttmp.Count / cntCol)
                Dim raw As Integer = 0
                ' The loop counter i is not used. The index comes from raw, which counts rows from
                ' 0.
                For i As Integer = 1 To CountRow
                    Dim email As New Email_AltObject
                    email.ID = CInt(dttmp.Item(0 + (cntCol * raw)))
                    email.folder = dttmp.Item(3 + (cntCol * raw))
                    email.sleeptime = CInt(dttmp.Item(4 + (cntCol * raw)))
                    ' CDate and CBool convert the stored text. A value that cannot be converted
                    ' throws and stops the whole read.
                    email.nextprocess = CDate(dttmp.Item(5 + (cntCol * raw)))
                    email.lastprocess = CDate(dttmp.Item(6 + (cntCol * raw)))
                    email.username = dttmp.Item(7 + (cntCol * raw))
                    email.password = dttmp.Item(8 + (cntCol * raw))
                    email.ssl = CBool(dttmp.Item(9 + (cntCol * raw)))
                    email.server = dttmp.Item(10 + (cntCol * raw))
                    email.emailtyp = dttmp.Item(11 + (cntCol * raw))
                    email.deletemail = CBool(dttmp.Item(12 + (cntCol * raw)))
                    email.MinimumAttachmentSize = CInt(dttmp.Item(13 + (cntCol * raw)))
                    email.Config = dttmp.Item(14 + (cntCol * raw))
                    rtn.Add(email)
                    raw += 1
                Next
            End If
        End If
        Return rtn
    End Function
    ''' <summary>
    ''' Overwrites every editable column of the row that matches email.ID and AccountID. The ID and
    ''' ConfigID columns are not changed.
    ''' </summary>
    Public Sub SetEmail_Alt(ByVal email As Email_AltObject)
        If localdb = True Then
            db("update [Email_Alt] set [folder]='" & sqlescape(email.folder) & "',[sleeptime]=" & email.sleeptime & ",[nextprocess]='" & email.nextprocess.ToString("yyyy-MM-dd HH:mm:ss") & "',[lastprocess]='" & email.lastprocess.ToString("yyyy-MM-dd HH:mm:ss") & "',[username]='" & sqlescape(email.username) & "',[password]='" & sqlescape(email.password) & "',[ssl]=" & bconv(email.ssl) & ",[server]='" & sqlescape(email.server) & "',[emailtype]='" & sqlescape(email.emailtyp) & "',[deletemail]=" & bconv(email.deletemail) & ",[MinimumAttachmentSize]=" & email.MinimumAttachmentSize & ",[config]='" & sqlescape(email.Config) & "' where  AccountID =" & AccountID & " AND ID =" & email.ID & ";", 2)
        End If
    End Sub
    ''' <summary>
    ''' Writes only nextprocess, so the other fields of the object are ignored here.
    ''' </summary>
    Public Sub SetEmailNextProcess_Alt(ByVal email As Email_AltObject)
        If localdb = True Then
            db("update [Email_Alt] set [nextprocess] ='" & email.nextprocess.ToString("yyyy-MM-dd HH:mm:ss") & "' where  AccountID =" & AccountID & " AND ID =" & email.ID & ";", 2)
        End If
    End Sub
    ''' <summary>
    ''' Inserts a new row under this account for the given config ID. Its ID column is not written,
    ''' so callers must reload the rows to learn the new ID.
    ''' </summary>
    Public Sub AddEmail_Alt(ByVal email As Email_AltObject, ByVal c2pdf_konfig_ID As Integer)
        If localdb = True Then
            Dim enUS As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
            db("INSERT INTO [Email_Alt]([AccountID],[ConfigID],[folder],[sleeptime],[nextprocess],[lastprocess],[username],[password],[ssl],[server],[emailtype],[deletemail],[MinimumAttachmentSize],[config]) Values(" & AccountID & "," & c2pdf_konfig_ID & ",'" & sqlescape(email.folder) & "','" & email.sleeptime & "','" & email.nextprocess.ToString("yyyy-MM-dd HH:mm:ss") & "','" & email.lastprocess.ToString("yyyy-MM-dd HH:mm:ss") & "','" & sqlescape(email.username) & "','" & sqlescape(email.password) & "','" & bconv(email.ssl) & "','" & sqlescape(email.server) & "','" & sqlescape(email.emailtyp) & "','" & bconv(email.deletemail) & "','" & email.MinimumAttachmentSize & "','" & sqlescape(email.Config) & "')", 2)
        End If
    End Sub
    ''' <summary>
    ''' Deletes the row outright, although GetAllEmailByConfID also filters on a deleted flag.
    ''' </summary>
    Public Sub DeleteEmail_Alt(ByVal emailAlt_ID As Integer)
        If localdb = True Then
            db("delete from [email_alt] where accountid=" & AccountID & " and ID = " & emailAlt_ID, 2)
        End If
    End Sub
#End Region

#End Region
#Region "Files"
#Region "Alt"
    ''' <summary>
    ''' Returns the account's file rows whose Reservation is NULL, which means no server has claimed
    ''' them yet.
    ''' </summary>
    Public Function GetProcessFiles() As List(Of File_AltObject)
        Dim rtn As New List(Of File_AltObject)
        Dim dttmp As New List(Of String)
        If localdb = True Then
            dttmp = db("Select * from [file_alt] where AccountID = " & AccountID & " and Reservation is NULL", 1)
            If dttmp.Count > 0 Then
                ' There are 9 values per row, and index 1 of each row is not read. For example, 18
                ' values give two files, and the second file's Priority is at index 17.
                Dim cntCol As Integer = 9
                Dim CountRow As Integer = CInt(dttmp.Count / cntCol)
                Dim raw As Integer = 0
                For i As Integer = 1 To CountRow
                    Dim lclfile As New File_AltObject
                    lclfile.ID = CInt(dttmp.Item(0 + (cntCol * raw)))
                    lclfile.OriginalFile = dttmp.Item(2 + (cntCol * raw))
                    lclfile.Processname = dttmp.Item(3 + (cntCol * raw))
                    lclfile.ScanDateTime = CDate(dttmp.Item(4 + (cntCol * raw)))
                    lclfile.Tries = CInt(dttmp.Item(5 + (cntCol * raw)))
                    lclfile.NextTry = CDate(dttmp.Item(6 + (cntCol * raw)))
                    lclfile.ReservedByServer = dttmp.Item(7 + (cntCol * raw))
                    lclfile.Priority = CInt(dttmp.Item(8 + (cntCol * raw)))
                    rtn.Add(lclfile)
                    raw += 1
                Next
            End If
        End If
        Return rtn
    End Function
    ''' <summary>
    ''' Writes ReservedByServer into Reservation. Any value stored this way, even an empty string,
    ''' is not NULL, so GetProcessFiles stops returning this file afterwards.
    ''' </summary>
    Public Sub SetProcessFile(ByVal file As File_AltObject)
        If localdb = True Then
            db("UPDATE [file_alt] SET [OriginalFile]='" & sqlescape(file.OriginalFile) & "',[Processname]='" & sqlescape(file.Processname) & "',[ScanDateTime]='" & file.ScanDateTime.ToString("yyyy-MM-dd HH:mm:ss") & "',[Tries]=" & file.Tries & ",[NextTry]='" & file.NextTry.ToString("yyyy-MM-dd HH:mm:ss") & "',[Reservation]='" & sqlescape(file.ReservedByServer) & "',[priority]=" & file.Priority & "  WHERE AccountID = " & AccountID & " and ID = " & file.ID, 2)
        End If
    End Sub

#End Region
#End Region

#End Region
End Class
