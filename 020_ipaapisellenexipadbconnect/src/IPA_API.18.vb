' Extends IPA_API with three groups of database work, each query scoped to the instance's
' AccountID. Two slave methods pick the lowest-priority eligible 'new' row of files_alt, claim it
' by writing the caller's UUID into ReservedByServer only where that column is still '-', and then
' read back a row that carries the UUID. Import and export move a configuration, one e-mail
' setting and its watched folders between the database and the encrypted text files config.txt,
' Email.txt and Folders.txt in one directory, in matching formats, so export output can be fed to
' import. The appointment methods insert, delete and read rows of the appointments table and
' return OperationalResult objects.
Imports pelvozo
Imports ipa_api.sellenex.ipadbconnect.objects
Imports connect.sellenex.connect
Imports System.IO
Imports pelvozo.logging

Partial Public Class IPA_API

#Region "Master/Slave"
    ''' <summary>
    ''' Reserviert einen Job aus der Database für den Server
    ''' </summary>
    ''' <param name="UUIDmarker">UUID des Servers, der den Job startet</param>
    ''' <returns>File Objekt (ID = -1 wenn keine Jobs in der Queue sind)</returns>
    Public Function GetUniqueFileForSlave(UUIDmarker As String) As objects.File_AltObject

        ' Defaults returned when localdb is False or nothing is claimed: ID, Tries and Priority
        ' are -1, the strings are empty and both dates are the current time.
        Dim returnvalue As New objects.File_AltObject
        returnvalue.ID = -1
        returnvalue.NextTry = DateTime.Now
        returnvalue.OriginalFile = ""
        returnvalue.Processname = ""
        returnvalue.ReservedByServer = ""
        returnvalue.ScanDateTime = DateTime.Now
        returnvalue.Tries = -1
        returnvalue.Priority = -1

        ' All database work depends on localdb; when it is False the defaults above are returned
        ' unchanged.
        If localdb = True Then
            Dim lst As New List(Of String)

            ' executereader returns the result as one flat list of strings, twelve per row in the
            ' column order of the select; calls here pass 1 for selects and 2 for the update.
            lst = executereader("Select ID, ConfigID, OriginalFile, Hash, Processname, ScanDateTime, Tries, NextTry, ReservedByServer, Errors, Status, Priority from files_alt Where status = 'new' AND AccountID = " & AccountID & " AND ReservedByServer = '-' AND (nexttry <= CURDATE() OR (nexttry = CURDATE() AND Hour(current_timestamp) >= 7))", 1)
            ' Lösen der Probleme mit Multithreading
            If lst.Count > 0 Then
                Dim length As Integer = 12

                Dim counts As Integer
                ' The row count is derived from the flat list, e.g. 36 strings give 3 rows.
                counts = CInt(lst.Count / length)

                Dim a As Integer = 0
                Dim lst2 As New List(Of objects.File_AltObject)
                For i = 1 To counts
                    Dim ifile As New objects.File_AltObject
                    ' Offsets follow the column list: for the second row (a = 1) ID is at index
                    ' 12, OriginalFile at 14 and Priority at 23; ConfigID, Hash, Errors and Status
                    ' are read but not copied.
                    ifile.ID = CInt(lst(0 + length * a))
                    ifile.OriginalFile = lst(2 + length * a)
                    ifile.Processname = lst(4 + length * a)
                    ifile.ScanDateTime = CDate(lst(5 + length * a))
                    ifile.Tries = CInt(lst(6 + length * a))
                    ifile.NextTry = CDate(lst(7 + length * a))
                    ifile.ReservedByServer = lst(8 + length * a)
                    ifile.Priority = CInt(lst(11 + length * a))
                    lst2.Add(ifile)
                    a += 1
                Next

                Dim one As New objects.File_AltObject
                one.ID = -1
                ' Starting at 1000 means only rows with a priority below 1000 can be chosen; if
                ' none qualifies, one.ID stays -1 and the update that follows matches no row.
                one.Priority = 1000

                For Each itm In lst2
                    ' Strict less-than keeps the first row among equal priorities, so ties are
                    ' decided by the order in which the database returned the rows.
                    If itm.Priority < one.Priority Then
                        one.ID = itm.ID
                        one.OriginalFile = itm.OriginalFile
                        one.Processname = itm.Processname
                        one.ScanDateTime = itm.ScanDateTime
                        one.Tries = itm.Tries
                        one.NextTry = itm.NextTry
                        one.ReservedByServer = itm.ReservedByServer
                        one.Priority = itm.Priority
                    End If
                Next
                'CAUTION schreiben des servers in die db
                executereader("Update files_alt set ReservedByServer = " & QuoteSql(UUIDmarker) & " Where ReservedByServer = '-' AND AccountID = " & AccountID & " AND status = 'new' and id = " & one.ID.ToString & " Limit 1 ", 2)
                'CAUTION daten aus der db holen:
                lst = executereader("select ID, ConfigID, OriginalFile, Hash, Processname, ScanDateTime, Tries, NextTry, ReservedByServer, Errors, Status, Priority from files_alt where reservedbyserver = " & QuoteSql(UUIDmarker) & " AND AccountID = " & AccountID & " Limit 1 ", 1)

                ' The update before this only changes the row while ReservedByServer is still '-',
                ' so a row already taken by another server keeps that server's UUID. The read-back
                ' filters only by UUID and AccountID, not by ID or status, so whichever row
                ' currently carries this UUID is returned; when none does, lst is empty and the
                ' defaults stay.
                If lst.Count > 0 Then
                    returnvalue.ID = CInt(lst(0))
                    returnvalue.OriginalFile = lst(2)
                    returnvalue.Processname = lst(4)
                    returnvalue.ScanDateTime = CDate(lst(5))
                    returnvalue.Tries = CInt(lst(6))
                    returnvalue.NextTry = CDate(lst(7))
                    returnvalue.ReservedByServer = lst(8)
                    returnvalue.Priority = CInt(lst(11))
                End If
            End If
        End If

        Return returnvalue

    End Function


    ''' <summary>
    ''' Reserviert einen Job aus der Database für den Server, sortiert nach Dateiname
    ''' </summary>
    ''' <param name="UUIDmarker">UUID des Servers, der den Job startet</param>
    ''' <returns>File Objekt (ID = -1 wenn keine Jobs in der Queue sind)</returns>
    Public Function GetUniqueFileForSlaveSortedByName(UUIDmarker As String) As objects.File_AltObject

        Dim returnvalue As New objects.File_AltObject
        returnvalue.ID = -1
        returnvalue.NextTry = DateTime.Now
        returnvalue.OriginalFile = ""
        returnvalue.Processname = ""
        returnvalue.ReservedByServer = ""
        returnvalue.ScanDateTime = DateTime.Now
        returnvalue.Tries = -1
        returnvalue.Priority = -1

            If localdb = True Then
                Dim lst As New List(Of String)

                ' Same query as GetUniqueFileForSlave plus order by OriginalFile; the steps after
                ' it repeat that method.
                lst = executereader("Select ID, ConfigID, OriginalFile, Hash, Processname, ScanDateTime, Tries, NextTry, ReservedByServer, Errors, Status, Priority from files_alt Where status = 'new' AND AccountID = " & AccountID & " AND ReservedByServer = '-' AND (nexttry <= CURDATE() OR (nexttry = CURDATE() AND Hour(current_timestamp) >= 7)) order by OriginalFile", 1)
                ' Lösen der Probleme mit Multithreading
                If lst.Count > 0 Then
                    Dim length As Integer = 12

                    Dim counts As Integer
                    ' Twelve strings per row, as in the unsorted method.
                    counts = CInt(lst.Count / length)

                    Dim a As Integer = 0
                    Dim lst2 As New List(Of objects.File_AltObject)
                    For i = 1 To counts
                        Dim ifile As New objects.File_AltObject
                        ifile.ID = CInt(lst(0 + length * a))
                        ifile.OriginalFile = lst(2 + length * a)
                        ifile.Processname = lst(4 + length * a)
                        ifile.ScanDateTime = CDate(lst(5 + length * a))
                        ifile.Tries = CInt(lst(6 + length * a))
                        ifile.NextTry = CDate(lst(7 + length * a))
                        ifile.ReservedByServer = lst(8 + length * a)
                        ifile.Priority = CInt(lst(11 + length * a))
                        lst2.Add(ifile)
                        a += 1
                    Next

                    Dim one As New objects.File_AltObject
                    one.ID = -1
                    one.Priority = 1000

                    For Each itm In lst2
                        ' With the strict less-than and the name ordering, the alphabetically
                        ' first OriginalFile wins among equal priorities, e.g. b.pdf and a.pdf
                        ' both at priority 5 give a.pdf.
                        If itm.Priority < one.Priority Then
                            one.ID = itm.ID
                            one.OriginalFile = itm.OriginalFile
                            one.Processname = itm.Processname
                            one.ScanDateTime = itm.ScanDateTime
                            one.Tries = itm.Tries
                            one.NextTry = itm.NextTry
                            one.ReservedByServer = itm.ReservedByServer
                            one.Priority = itm.Priority
                        End If
                    Next
                    'CAUTION schreiben des servers in die db
                    executereader("Update files_alt set ReservedByServer = " & QuoteSql(UUIDmarker) & " Where ReservedByServer = '-' AND AccountID = " & AccountID & " AND status = 'new' and id = " & one.ID.ToString & " Limit 1 ", 2)
                    'CAUTION daten aus der db holen:
                    lst = executereader("select ID, ConfigID, OriginalFile, Hash, Processname, ScanDateTime, Tries, NextTry, ReservedByServer, Errors, Status, Priority from files_alt where reservedbyserver = " & QuoteSql(UUIDmarker) & " AND AccountID = " & AccountID & " Limit 1 ", 1)

                    ' Empty when no row carries this UUID, leaving the defaults with ID -1.
                    If lst.Count > 0 Then
                        returnvalue.ID = CInt(lst(0))
                        returnvalue.OriginalFile = lst(2)
                        returnvalue.Processname = lst(4)
                        returnvalue.ScanDateTime = CDate(lst(5))
                        returnvalue.Tries = CInt(lst(6))
                        returnvalue.NextTry = CDate(lst(7))
                        returnvalue.ReservedByServer = lst(8)
                        returnvalue.Priority = CInt(lst(11))
                    End If
                End If
            End If

            Return returnvalue

    End Function

#End Region


#Region "Ex-/Import"
    ''' <summary>
    ''' Liest eine txt Datei mit einer exportierten Konfiguration aus und importiert sie in die DB.
    ''' </summary>
    ''' <param name="FolderToWatch">Ordnerlocation für den Hauptwatcher</param>
    ''' <param name="Filepath">Location der Import Datei</param>
    Public Sub ImportConfiguration(FolderToWatch As String, Filepath As String)
        ' Stays -1 unless the lookup after AddConfigAlt finds a config row for the folder.
        Dim ConfigID As Integer = -1
        Dim config As String = My.Computer.FileSystem.ReadAllText(Filepath & "\config.txt")
        Try
            ' DecryptFile is tried first; any exception makes it fall back to DecryptData on the
            ' same text, and an exception there propagates to the caller.
            config = ExportImportDecoder.DecryptFile(config)
        Catch ex As Exception
            config = ExportImportDecoder.DecryptData(config)
        End Try
        Dim C2PDF_Konfig_Alt_object As New objects.C2PDF_Konfig_AltObject
        ' The decrypted text is JSON, deserialized by the config object's type.
        C2PDF_Konfig_Alt_object = CType(FromJson(C2PDF_Konfig_Alt_object.GetType, config), objects.C2PDF_Konfig_AltObject)

        ' The folder from the exported file is replaced by the caller's, which then also serves as
        ' the key for finding the new row's ID.
        C2PDF_Konfig_Alt_object.FolderToWatch = FolderToWatch
        AddConfigAlt(C2PDF_Konfig_Alt_object)
        ' The new config's ID is found by matching the folder with like within the account; the
        ' first returned id is used, and if nothing is found neither e-mail nor folders are
        ' imported.
        Dim lst As List(Of String) = executereader("select id from config where folder like " & QuoteSql(FolderToWatch) & " AND AccountID = " & AccountID, 1)
        If lst.Count > 0 Then
            ConfigID = CInt(lst(0))
            ' Email.txt and Folders.txt are optional; each is read only if present in the same
            ' directory as config.txt.
            If File.Exists(Filepath & "\Email.txt") Then
                Dim email As String = My.Computer.FileSystem.ReadAllText(Filepath & "\Email.txt")

                Try
                    email = ExportImportDecoder.DecryptFile(email)
                Catch ex As Exception
                    email = ExportImportDecoder.DecryptData(email)
                End Try
                Dim Email_alt_object As New objects.Email_AltObject
                Email_alt_object = CType(FromJson(Email_alt_object.GetType, email), objects.Email_AltObject)
                If ConfigID <> -1 Then
                    AddEmail_Alt(Email_alt_object, ConfigID)
                Else
                    Exit Sub
                End If

            End If

            If File.Exists(Filepath & "\Folders.txt") Then
                Dim folders As String = My.Computer.FileSystem.ReadAllText(Filepath & "\Folders.txt")
                Try
                    folders = ExportImportDecoder.DecryptFile(folders)
                Catch ex As Exception
                    folders = ExportImportDecoder.DecryptData(folders)
                End Try
                Dim deleteditems() As String
                ' Export ends each folder with [;;], so the trailing empty piece is dropped by
                ' RemoveEmptyEntries, e.g. 'C:\a[;;]C:\b[;;]' gives two folders.
                deleteditems = folders.Split(New String() {"[;;]"}, StringSplitOptions.RemoveEmptyEntries)

                For Each itm In deleteditems
                    ' Each folder is added under the config ID found above.
                    AddWatchedFoldersAlt(ConfigID, itm)
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Exportiert eine Konfiguration in den Filepath
    ''' </summary>
    ''' <param name="ConfigID">ID der Konfiguration</param>
    ''' <param name="Filepath">Ort des Exports in Dateiformat</param>
    Public Sub ExportConfiguration(ConfigID As Integer, Filepath As String)
        ' Scans all configs for the ID; if several match, the last one is kept.
        Dim all = GetAllConfigs_alt()
        Dim konfig As New objects.C2PDF_Konfig_AltObject
        For Each itm In all
            If itm.ID = ConfigID Then
                konfig = itm
            End If
        Next

        ' The ID comparison decides whether any file is written.
        If konfig.ID = ConfigID Then

            Dim Config As String = ToJson(konfig)
            ' OpenTextFileWriter with append False replaces any existing config.txt in Filepath;
            ' the other two files are written the same way.
            Dim SR As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Filepath & "\config.txt", False)
            SR.Write(ExportImportDecoder.EncryptFile(Config))
            SR.Close()

            Dim AllMail = GetAllEmailByConfID(ConfigID)

            ' Email.txt is not written when the config has no e-mail, so import finds the file
            ' missing and skips it.
            If AllMail.Count > 0 Then
                ' Only the first e-mail record is exported, matching the single AddEmail_Alt call
                ' on import.
                Dim Mailobj As objects.Email_AltObject = AllMail(0)
                Dim Mail As String = ToJson(Mailobj)
                Dim SRMail As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Filepath & "\Email.txt", False)
                SRMail.Write(ExportImportDecoder.EncryptFile(Mail))
                SRMail.Close()
            End If

            Dim AllFolders = GetAllWatchedFoldersAlt(ConfigID)

            If AllFolders.Count > 0 Then
                Dim folders As String = ""
                For Each folder In AllFolders
                    ' Each folder gets a trailing [;;], the delimiter ImportConfiguration splits
                    ' on.
                    folders = folders & folder & "[;;]"
                Next
                Dim SRfolder As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Filepath & "\Folders.txt", False)
                SRfolder.Write(ExportImportDecoder.EncryptFile(folders))
                SRfolder.Close()
            End If

        End If

    End Sub
#End Region

#Region "Appointments"

    Public Function AddAppointment(Appointment As Appointments_Object) As OperationalResult(Of String)
        ' Timestamp is written as yyyy-MM-dd HH:mm:ss text; Kommentar goes through QuoteSql while
        ' the numeric fields are concatenated directly, and the row is tagged with AccountID.
        Return executereaderResult("insert into appointments (docid, timestamp, wiederkehr, grund, kommentar, userid, AccountID) Values (" & Appointment.docID & ", '" & Appointment.Timestamp.ToString("yyyy-MM-dd HH:mm:ss") & "', " & Appointment.Wiederkehr & ", " & Appointment.Grund & ", " & QuoteSql(Appointment.Kommentar) & ", " & Appointment.UserID & ", " & AccountID & ")", 2)
    End Function

    Public Function DeleteAppointment(AppointmentID As Integer) As OperationalResult(Of String)
        ' Deletion is limited to the current AccountID, so an ID belonging to another account
        ' deletes nothing.
        Return executereaderResult("delete from appointments where AppointmentsID = " & AppointmentID & " AND AccountID = " & AccountID, 2)
    End Function


    Public Function GetAppointmentDetails(AppointmentID As Integer) As OperationalResult(Of String)
        Dim OA_res_Object As New OperationalResult(Of String)

        Try

            ' Matches by both ID and account; the seven selected columns map in order onto
            ' Appointments_Object.
            OA_res_Object = executereaderResult("Select AppointmentsID, docid, timestamp, wiederkehr, grund, kommentar, userid from appointments where AccountID = " & AccountID & " And AppointmentsID = " & AppointmentID & ";", 1)

            If OA_res_Object.Success = False Then
                ' A failed query is returned as received, skipping the conversion and the
                ' ResultList clear.
                Return OA_res_Object
            End If

            Dim res As List(Of String) = OA_res_Object.ResultList

            If res.Count > 0 Then
                Dim length As Integer = 7
                Dim counts As Integer
                ' Seven strings per row, e.g. 7 strings yield one appointment with AppointmentID
                ' at index 0 and UserID at index 6.
                counts = CInt(res.Count / length)

                Dim a As Integer = 0

                For i = 1 To counts
                    Dim AppointmentObj As New objects.Appointments_Object
                    AppointmentObj.AppointmentID = CInt(res(0 + length * a))
                    AppointmentObj.docID = CInt(res(1 + length * a))
                    AppointmentObj.Timestamp = CDate(res(2 + length * a))
                    AppointmentObj.Wiederkehr = CInt(res(3 + length * a))
                    AppointmentObj.Grund = CInt(res(4 + length * a))
                    AppointmentObj.Kommentar = res(5 + length * a)
                    AppointmentObj.UserID = CInt(res(6 + length * a))

                    OA_res_Object.ResultObjectList.Add(AppointmentObj)
                    a += 1
                Next
            End If

        Catch ex As Exception
            ' An exception during the query or conversion, such as CInt or CDate on a value that
            ' does not convert, is reported through these flags and the message instead of being
            ' thrown.
            OA_res_Object.HasError = True
            OA_res_Object.Success = False
            OA_res_Object.HasException = True
            OA_res_Object.ResultMessage = ex.Message()
        End Try

        ' The raw strings are cleared, so on this path callers receive the appointments only
        ' through ResultObjectList.
        OA_res_Object.ResultList.Clear()

        Return OA_res_Object

    End Function

#End Region


End Class
