' Shows document and file counts for an administrator and offers text reports and a bulk status
' change. The constructor picks a local or cloud database, authenticates, and starts two endless
' thread-pool loops. One loop polls ipa into the Single fields every 3 seconds. The other loop
' copies those fields into labels through the Dispatcher on its own 3-second cycle. The two loops
' share these fields with no synchronization, so one label pass can mix values from two polling
' passes. The refresh button takes a separate BackgroundWorker path: it collects the same values
' into a string dictionary and applies them when the worker completes.
Imports ipa_api
Imports pelvozo
Imports ipa_api.sellenex
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports ipa_api.sellenex.ipadbconnect.objects

Public Class Dashboard
    Private appPath As String = My.Application.Info.DirectoryPath
    ''' <summary>
    ''' The single API object used by the constructor, both polling loops, the BackgroundWorker and
    ''' every button handler; it is configured and authenticated before any loop starts.
    ''' </summary>
    Private ipa As New ipadbconnect.IPA_API
    Private connection As Boolean
    ''' <summary>
    ''' Used only by the refresh button; its handlers are attached in the constructor and detached
    ''' when the window closes.
    ''' </summary>
    Private bgwGetValues As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' The fields from here through _AnzahlDokumenteInIpaServerProzess are written only by
    ''' QueueRefreshValues on a pool thread and read by RefreshValues on another. Until the first
    ''' poll finishes, the labels show 0.
    ''' </summary>
    Private _AnzahlDocs As Single = 0
    Private _GroesseInDb As Single = 0
    Private _Status1000 As Single = 0
    Private _Status8 As Single = 0
    Private _Status1220 As Single = 0
    Private _Status1222 As Single = 0
    Private _Status12221 As Single = 0
    Private _Status12222 As Single = 0
    Private _Status12223 As Single = 0
    Private _Status12229 As Single = 0
    Private _DocsInBoxes As Single = 0
    Private _AnzahlTemplatesWithAnchor As Single = 0
    Private _AnzahlTemplatesWithoutAnchor As Single = 0
    Private _AnzahlDokumenteInIpaServerProzess As Single = 0
    ''' <summary>
    ''' Totals over every watched folder of every config. PDF and TIF are counted by substring, and
    ''' OTHERS is derived from them. FilesInTempFolders is not reset, so it keeps its last count
    ''' once its folder disappears.
    ''' </summary>
    Private FilesInProcessFolders As Single = 0
    Private FilesInProcessFoldersPDF As Single = 0
    Private FilesInProcessFoldersTIF As Single = 0
    Private FilesInProcessFoldersOTHERS As Single = 0
    Private FilesInTempFolders As Single = 0

    Public Sub New()
        ' Runs first so the labels exist before the background loops queue updates to them.
        Me.InitializeComponent()

        ' 0 connects to the local database with MainWindow's IP and port, and 1 connects to the
        ' cloud. Any other value runs neither call and leaves connection False.
        Select Case MainWindow.IsCloud
            Case 0 'local
                connection = ipa.SetLocalDB(MainWindow.DB_IP, MainWindow.DB_Port, True)
            Case 1
                connection = ipa.SetCloudDB(1)
        End Select

        ' Authenticates with the admin credentials held by MainWindow; the returned result is not
        ' inspected, and polling starts either way.
        ipa.Authenticate(MainWindow.AdminUsername, MainWindow.adminPass)

        ' Neither loop has an exit, so both keep running after this window closes, because
        ' Dashboard_Closing only detaches the BackgroundWorker handlers.
        System.Threading.ThreadPool.QueueUserWorkItem(Sub() QueueRefreshValues())
        System.Threading.ThreadPool.QueueUserWorkItem(Sub() RefreshValues())
        ' These handlers are needed only when btnRefresh is clicked; the automatic display depends
        ' on the two loops above.
        AddHandler bgwGetValues.DoWork, AddressOf GetValues
        AddHandler bgwGetValues.RunWorkerCompleted, AddressOf GetValuesResult
    End Sub

    ''' <summary>
    ''' Endless polling loop. Each pass refreshes every shared field from ipa, then sleeps 3
    ''' seconds. If any database call throws, the outer Catch skips the rest of that pass, and the
    ''' remaining fields keep their previous values.
    ''' </summary>
    Private Sub QueueRefreshValues()
        Do
            Try
                _AnzahlDocs = ipa.GetFileCountDb

                _GroesseInDb = ipa.GetUsedFilesizeInCloudstoreInMegabytes

                _Status1000 = ipa.GetStatus1000000CountDb
                _Status8 = ipa.GetDocsInRecyclebinDb
                _Status1220 = ipa.GetStatus1220000CountDb
                _Status1222 = ipa.GetStatus1222000CountDb
                _Status12221 = ipa.GetStatus1222100CountDb
                _Status12222 = ipa.GetStatus1222200CountDb
                _Status12223 = ipa.GetStatus1222300CountDb
                _Status12229 = ipa.GetStatus1222900CountDb

                _DocsInBoxes = ipa.GetDocsInBoxesCountDb

                _AnzahlTemplatesWithAnchor = ipa.GetTemplateWithAnchorCountDb
                _AnzahlTemplatesWithoutAnchor = ipa.GetTemplateWithoutAnchorCountDb
                _AnzahlDokumenteInIpaServerProzess = ipa.GetIpaServerProcessFilesCountDb

                ' Resets the folder totals before summing. OTHERS is recomputed only after the
                ' loop, so if listing a folder throws, OTHERS keeps its old value while the other
                ' three hold partial sums.
                FilesInProcessFolders = 0
                FilesInProcessFoldersPDF = 0
                FilesInProcessFoldersTIF = 0

                Try
                    ' Lists each config's FolderToWatch recursively. Configs whose folder does not
                    ' exist add nothing.
                    For Each kvp In ipa.GetAllConfigs_alt
                        If System.IO.Directory.Exists(kvp.FolderToWatch) Then
                            Dim allFiles = System.IO.Directory.GetFiles(kvp.FolderToWatch, "*.*", System.IO.SearchOption.AllDirectories)
                            Dim countFiles As Integer = allFiles.Count
                            If countFiles > 0 Then FilesInProcessFolders += countFiles
                            ' The match is on the lowercased full path, not only the extension, so
                            ' "a.pdf.bak" counts as PDF. A path containing both ".pdf" and ".tif"
                            ' counts in both totals, and OTHERS can then go negative.
                            FilesInProcessFoldersPDF += Array.FindAll(Of String)(allFiles, Function(s As String) s.ToLower.Contains(".pdf")).Count
                            FilesInProcessFoldersTIF += Array.FindAll(Of String)(allFiles, Function(s As String) s.ToLower.Contains(".tif")).Count
                        End If
                    Next
                    ' Example: a.pdf, b.TIF and c.txt give a total of 3, PDF 1, TIF 1 and OTHERS
                    ' 1.
                    FilesInProcessFoldersOTHERS = FilesInProcessFolders - FilesInProcessFoldersPDF - FilesInProcessFoldersTIF
                Catch ex As Exception
                End Try

                Try
                    ' Counts files recursively under the tmp_count folder of
                    ' GlobalVariables.appPath. GetValues counts the temp folder instead, so the
                    ' two refresh paths report different folders.
                    If System.IO.Directory.Exists(GlobalVariables.appPath + "\tmp_count\") Then
                        FilesInTempFolders = System.IO.Directory.GetFiles(GlobalVariables.appPath + "\tmp_count\", "*.*", System.IO.SearchOption.AllDirectories).Count
                    End If
                Catch ex As Exception
                End Try

            Catch ex As Exception

            End Try
            System.Threading.Thread.Sleep(3000)
        Loop
    End Sub
    ''' <summary>
    ''' Endless display loop. Every 3 seconds it queues label updates with BeginInvoke and does not
    ''' wait for them. Each lambda reads the field when the dispatcher runs it, not when it is
    ''' queued.
    ''' </summary>
    Private Sub RefreshValues()
        Do
            Try
                Dim anzahlTemplatesWithAnchor As String = ""
                Dim anzahlTemplatesWithoutAnchor As String = ""

                Me.Dispatcher.BeginInvoke(Sub() lblAnzahlDocs.Content = _AnzahlDocs)

                ' The size arrives in megabytes. 2560 shows as "2.5 GB", while exactly 1024 stays
                ' "1024 MB".
                If _GroesseInDb > 1024 Then
                    Dim valueInGB As Single = _GroesseInDb / 1024
                    Me.Dispatcher.BeginInvoke(Sub() lblGroesseInDb.Content = CStr(valueInGB) + " GB")
                Else
                    Me.Dispatcher.BeginInvoke(Sub() lblGroesseInDb.Content = CStr(_GroesseInDb) + " MB")
                End If

                Me.Dispatcher.BeginInvoke(Sub() lblDokumenteinPapierkorbInDb.Content = _Status8)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus1000.Content = _Status1000)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus1220.Content = _Status1220)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus1222.Content = _Status1222)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus12221.Content = _Status12221)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus12222.Content = _Status12222)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus12223.Content = _Status12223)
                Me.Dispatcher.BeginInvoke(Sub() lblStatus12229.Content = _Status12229)

                Me.Dispatcher.BeginInvoke(Sub() lblDocsInBoxes.Content = _DocsInBoxes)

                ' Shows "PDF,  TIF,  OTHERS" with two spaces after each comma, for example "4,  2,
                ' 1".
                Me.Dispatcher.BeginInvoke(Sub() lblFilesInProcessFolders.Content = FilesInProcessFoldersPDF.ToString + ",  " + FilesInProcessFoldersTIF.ToString + ",  " + FilesInProcessFoldersOTHERS.ToString)
                Me.Dispatcher.BeginInvoke(Sub() lblDokumenteInIpaServerProzessInDb.Content = _AnzahlDokumenteInIpaServerProzess)
                Me.Dispatcher.BeginInvoke(Sub() lblFilesInTempFolders.Content = FilesInTempFolders.ToString)

                ' Assigning a Single to a String converts it implicitly, so the + on the label
                ' below concatenates text: 12 and 3 give "12 I 3".
                anzahlTemplatesWithAnchor = _AnzahlTemplatesWithAnchor
                anzahlTemplatesWithoutAnchor = _AnzahlTemplatesWithoutAnchor

                Me.Dispatcher.BeginInvoke(Sub() lblAnzahlTemplates.Content = anzahlTemplatesWithAnchor + " I " + anzahlTemplatesWithoutAnchor)

            Catch ex As Exception

            End Try

            System.Threading.Thread.Sleep(3000)
        Loop
    End Sub

    ''' <summary>
    ''' The IsBusy check makes clicks ignored while a run is still in progress; RunWorkerAsync on a
    ''' busy worker would throw InvalidOperationException.
    ''' </summary>
    Private Sub RefreshValuesUsingBGW()
        Try
            If Not bgwGetValues.IsBusy Then
                bgwGetValues.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The locals shadow the shared fields, so this path never changes
    ''' what the polling loops display. Each value is stored as a string under its own key. A
    ''' failing database call stops the remaining queries, and only the entries added so far are
    ''' kept.
    ''' </summary>
    Private Sub GetValues(sender As Object, e As DoWorkEventArgs)
        Dim dict As New Dictionary(Of String, String)
        Try
            Dim _AnzahlDocs = ipa.GetFileCountDb
            dict.Add("AnzahlDocs", _AnzahlDocs.ToString)

            Dim _GroesseInDb = ipa.GetUsedFilesizeInCloudstoreInMegabytes
            dict.Add("Groesse in Db", _GroesseInDb.ToString)

            Dim _Status1000 = ipa.GetStatus1000000CountDb
            dict.Add("Status1000", _Status1000.ToString)
            Dim _Status8 = ipa.GetDocsInRecyclebinDb
            dict.Add("Status8", _Status8.ToString)
            Dim _Status1220 = ipa.GetStatus1220000CountDb
            dict.Add("Status1220", _Status1220.ToString)
            Dim _Status1222 = ipa.GetStatus1222000CountDb
            dict.Add("Status1222", _Status1222.ToString)
            Dim _Status12221 = ipa.GetStatus1222100CountDb
            dict.Add("Status12221", _Status12221.ToString)
            Dim _Status12222 = ipa.GetStatus1222200CountDb
            dict.Add("Status12222", _Status12222.ToString)
            Dim _Status12223 = ipa.GetStatus1222300CountDb
            dict.Add("Status12223", _Status12223.ToString)
            Dim _Status12229 = ipa.GetStatus1222900CountDb
            dict.Add("Status12229", _Status12229.ToString)

            Dim _DocsInBoxes = ipa.GetDocsInBoxesCountDb
            dict.Add("_DocsInBoxes", _DocsInBoxes.ToString)

            Dim _AnzahlTemplatesWithAnchor = ipa.GetTemplateWithAnchorCountDb
            dict.Add("_AnzahlTemplatesWithAnchor", _AnzahlTemplatesWithAnchor.ToString)
            Dim _AnzahlTemplatesWithoutAnchor = ipa.GetTemplateWithoutAnchorCountDb
            dict.Add("_AnzahlTemplatesWithoutAnchor", _AnzahlTemplatesWithoutAnchor.ToString)
            Dim _AnzahlDokumenteInIpaServerProzess = ipa.GetIpaServerProcessFilesCountDb
            dict.Add("_AnzahlDokumenteInIpaServerProzess", _AnzahlDokumenteInIpaServerProzess.ToString)

            Dim FilesInProcessFolders As Single = 0
            Dim FilesInProcessFoldersPDF As Single = 0
            Dim FilesInProcessFoldersTIF As Single = 0
            Dim FilesInProcessFoldersOTHERS As Single = 0
            ' The folder count has its own Try. If it fails, the FilesInProcessFolders key is
            ' never added, and its label keeps its old text.
            Try
                For Each kvp In ipa.GetAllConfigs_alt
                    If System.IO.Directory.Exists(kvp.FolderToWatch) Then
                        Dim allFiles = System.IO.Directory.GetFiles(kvp.FolderToWatch, "*.*", System.IO.SearchOption.AllDirectories)
                        Dim countFiles As Integer = allFiles.Count
                        If countFiles > 0 Then FilesInProcessFolders += countFiles
                        FilesInProcessFoldersPDF += Array.FindAll(Of String)(allFiles, Function(s As String) s.ToLower.Contains(".pdf")).Count
                        FilesInProcessFoldersTIF += Array.FindAll(Of String)(allFiles, Function(s As String) s.ToLower.Contains(".tif")).Count
                    End If
                Next
                FilesInProcessFoldersOTHERS = FilesInProcessFolders - FilesInProcessFoldersPDF - FilesInProcessFoldersTIF
                Dim filesInProcessFoldersString As String = FilesInProcessFoldersPDF.ToString + ",  " + FilesInProcessFoldersTIF.ToString + ",  " + FilesInProcessFoldersOTHERS.ToString
                dict.Add("FilesInProcessFolders", filesInProcessFoldersString)
            Catch ex As Exception
            End Try

            Dim FilesInTempFolders As Single
            FilesInTempFolders = 0
            Try
                ' Counts the temp folder, not tmp_count. The key is added only when the folder
                ' exists, so a missing folder leaves the label unchanged.
                If System.IO.Directory.Exists(GlobalVariables.appPath + "\temp\") Then
                    FilesInTempFolders = System.IO.Directory.GetFiles(GlobalVariables.appPath + "\temp\", "*.*", System.IO.SearchOption.AllDirectories).Count
                    dict.Add("FilesInTempFolders", FilesInTempFolders.ToString)
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

        ' Assigned outside every Try, so the completion handler always receives the dictionary,
        ' even a partial or empty one.
        e.Result = dict
    End Sub
    ''' <summary>
    ''' Runs on the UI thread because RunWorkerAsync is started from a button click. Only labels
    ''' whose keys are present are updated.
    ''' </summary>
    Private Sub GetValuesResult(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim anzahlTemplatesWithAnchor As String = ""
            Dim anzahlTemplatesWithoutAnchor As String = ""
            For Each kvp As KeyValuePair(Of String, String) In e.Result
                If kvp.Key = "AnzahlDocs" Then
                    lblAnzahlDocs.Content = kvp.Value
                ElseIf kvp.Key = "Groesse in Db" Then
                    ' The string was produced by ToString in the same culture, so CDbl reads it
                    ' back the same way. For example, "2048" becomes "2 GB".
                    If CDbl(kvp.Value) > 1024 Then
                        Dim valueInGB As Double = CDbl(kvp.Value) / 1024
                        lblGroesseInDb.Content = CStr(valueInGB) + " GB"
                    Else
                        lblGroesseInDb.Content = kvp.Value + " MB"
                    End If
                ElseIf kvp.Key = "_AnzahlDokumenteInIpaServerProzess" Then
                    lblDokumenteInIpaServerProzessInDb.Content = kvp.Value
                ElseIf kvp.Key = "Status8" Then
                    lblDokumenteinPapierkorbInDb.Content = kvp.Value
                ElseIf kvp.Key = "Status1000" Then
                    lblStatus1000.Content = kvp.Value
                ElseIf kvp.Key = "Status1220" Then
                    lblStatus1220.Content = kvp.Value
                ElseIf kvp.Key = "Status1222" Then
                    lblStatus1222.Content = kvp.Value
                ElseIf kvp.Key = "Status12221" Then
                    lblStatus12221.Content = kvp.Value
                ElseIf kvp.Key = "Status12223" Then
                    lblStatus12223.Content = kvp.Value
                ElseIf kvp.Key = "Status12222" Then
                    lblStatus12222.Content = kvp.Value
                ElseIf kvp.Key = "Status12229" Then
                    lblStatus12229.Content = kvp.Value
                ElseIf kvp.Key = "_DocsInBoxes" Then
                    lblDocsInBoxes.Content = kvp.Value
                ElseIf kvp.Key = "_AnzahlTemplatesWithAnchor" Then
                    anzahlTemplatesWithAnchor = kvp.Value
                ElseIf kvp.Key = "_AnzahlTemplatesWithoutAnchor" Then
                    anzahlTemplatesWithoutAnchor = kvp.Value
                ElseIf kvp.Key = "FilesInProcessFolders" Then
                    lblFilesInProcessFolders.Content = kvp.Value
                ElseIf kvp.Key = "FilesInTempFolders" Then
                    lblFilesInTempFolders.Content = kvp.Value
                End If

            Next
            ' Always rewritten. A missing template count becomes an empty string, so only the
            ' without-anchor count of 3 would show " I 3".
            lblAnzahlTemplates.Content = anzahlTemplatesWithAnchor + " I " + anzahlTemplatesWithoutAnchor
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Dashboard_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' Only the BackgroundWorker handlers are detached here; the two pool-thread loops
            ' started in the constructor keep running.
            RemoveHandler bgwGetValues.DoWork, AddressOf GetValues
            RemoveHandler bgwGetValues.RunWorkerCompleted, AddressOf GetValuesResult
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs) Handles btnRefresh.Click
        Try
            RefreshValuesUsingBGW()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shared by seven status tabs; sender.Name picks the query through late binding. For
    ''' tabpStatus1000 no query runs, and list stays the newly created instance.
    ''' </summary>
    Private Sub tabpStatus1220_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles tabpStatus1000.MouseUp, tabpStatus1220.MouseUp, tabpStatus1222.MouseUp, tabpStatus12221.MouseUp, tabpStatus12223.MouseUp, tabpStatus12222.MouseUp, tabpStatus12229.MouseUp
        Dim list As New logging.OperationalResult(Of String)
        Dim message As String

        Select Case sender.Name
            Case "tabpStatus1000"
            Case "tabpStatus1220"
                list = ipa.GetStatus1220000Db
            Case "tabpStatus1222"
                list = ipa.GetStatus1222000Db
            Case "tabpStatus12221"
                list = ipa.GetStatus1222100Db
            Case "tabpStatus12222"
                list = ipa.GetStatus1222200Db
            Case "tabpStatus12223"
                list = ipa.GetStatus1222300Db
            Case "tabpStatus12229"
                list = ipa.GetStatus1222900Db
        End Select

        ' Lists every returned document id separated by commas and asks for confirmation. Only Yes
        ' continues; No and Cancel leave all documents untouched.
        If list.ResultList.Count >= 1 Then
            message = "Liste der auf Status 8 (Papierkorb) zu setzenden Docs: " + vbNewLine + vbNewLine
            For Each strItem As String In list.ResultList
                message = message + strItem.ToString + ", "
            Next
            message += vbNewLine + vbNewLine + "Wollen Sie diese Dokumente wirklich löschen, sprich in den Papierkorb verschieben?"
            ' The dialog title comes from CurrentLibrary.MsgBoxHeading.
            Dim result As MsgBoxResult = MsgBox(message, vbYesNoCancel, CurrentLibrary.MsgBoxHeading)

            If result = MsgBoxResult.Yes Then
                Dim countSuccesful As Boolean = True
                Dim errorMessage As String = ""
                ' Sets status "8" on each document one at a time. A failure does not stop the
                ' loop; it only records the id, so failures on ids 5 and 7 produce "5, 7, ".
                For Each docid As String In list.ResultList
                    Dim statusResult = ipa.SetDocStatusByDocId(docid, "8")
                    If Not statusResult.Success Then
                        countSuccesful = False
                        errorMessage = errorMessage + docid + ", "
                    End If
                Next
                If countSuccesful Then
                    MsgBox("Bearbeitung ohne Fehler durchgeführt.")
                Else
                    MsgBox("Fehler aufgetreten für die folgenden Dokumente: " + errorMessage)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes one line per box, then one tab-indented line per document with its original name, doc
    ''' type and create date. An empty box gets a "Box ist leer." line instead.
    ''' </summary>
    Private Sub btnGetBoxReport_Click(sender As Object, e As RoutedEventArgs) Handles btnGetBoxReport.Click
        Try
            Me.Cursor = Cursors.Wait

            Dim FileContent As String = ""

            Dim oresult = ipa.GetBoxList
            Dim doctypesList = ipa.GetDocTypes

            For Each box As BoxObject In oresult.ResultObjectList
                FileContent += box.boxname + vbNewLine

                ' A doc type is resolved by linear search through the list loaded once above. A
                ' doctypesID with no match leaves the column empty.
                Dim boxContentList = ipa.GetBoxContent(box.ID, False)
                If boxContentList.Count = 0 Then
                    FileContent += "                     Box ist leer." + vbNewLine
                End If
                For Each id As Integer In boxContentList
                    Dim doc = ipa.GetDocInfo(id)
                    Dim doctype As String = ""
                    For Each val As DocTypeObject In doctypesList
                        If doc.doctypesID = val.ID Then
                            doctype = val.Name
                            Exit For
                        End If
                    Next

                    FileContent = FileContent + vbTab + doc.originalname + vbTab + doctype + vbTab + doc.createdate + vbNewLine
                Next
            Next

            ' The time parts are not zero-padded, so month 1 day 12 and month 11 day 2 both
            ' produce "112" after the year. With append set to False, WriteAllText then overwrites
            ' an earlier report of the same kind.
            Dim fileName As String = Now.Year.ToString + Now.Month.ToString + Now.Day.ToString + "_" + Now.Hour.ToString + Now.Minute.ToString + Now.Second.ToString + "_BOX.txt"
            Dim path As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop) & "\"
            My.Computer.FileSystem.WriteAllText(path + fileName, FileContent, False)

            ' Reached only on success. When an exception is caught, its message is shown and the
            ' cursor stays on Wait.
            Me.Cursor = Cursors.Arrow

            ' Names only the file; the report is written to the current user's Desktop folder.
            MsgBox("Sie können die Datei unter " + fileName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same file naming and Desktop location as the box report. Each box name is followed by
    ''' tab-separated email and login name lines for its users.
    ''' </summary>
    Private Sub btnGetUserInBoxesReport_Click(sender As Object, e As RoutedEventArgs) Handles btnGetUserInBoxesReport.Click
        Try
            Me.Cursor = Cursors.Wait

            Dim FileContent As String = ""

            Dim oresult = ipa.GetBoxList
            For Each box As BoxObject In oresult.ResultObjectList
                FileContent += box.boxname + vbNewLine

                Dim usersInBoxResult = ipa.GetAllUsersInBox(box.ID)
                For Each user As UserObject In usersInBoxResult.ResultObjectList
                    FileContent = FileContent + vbTab + user.email + vbTab + user.loginname + vbNewLine
                Next
            Next

            Dim fileName As String = Now.Year.ToString + Now.Month.ToString + Now.Day.ToString + "_" + Now.Hour.ToString + Now.Minute.ToString + Now.Second.ToString + "_USERS_IN_BOXES.txt"
            Dim path As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop) & "\"
            My.Computer.FileSystem.WriteAllText(path + fileName, FileContent, False)

            Me.Cursor = Cursors.Arrow

            MsgBox("Sie können die Datei unter " + fileName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same layout as the users-in-boxes report, but grouped by room using GetRoomList and
    ''' GetAllUsersInRoom.
    ''' </summary>
    Private Sub btnGetUserInRoomsReport_Click(sender As Object, e As RoutedEventArgs) Handles btnGetUserInRoomsReport.Click
        Try
            Me.Cursor = Cursors.Wait

            Dim FileContent As String = ""

            Dim oresult = ipa.GetRoomList
            For Each room As RoomObject In oresult.ResultObjectList
                FileContent += room.roomname + vbNewLine

                Dim usersInRoomResult = ipa.GetAllUsersInRoom(room.ID)
                For Each user As UserObject In usersInRoomResult.ResultObjectList
                    FileContent = FileContent + vbTab + user.email + vbTab + user.loginname + vbNewLine
                Next
            Next

            Dim fileName As String = Now.Year.ToString + Now.Month.ToString + Now.Day.ToString + "_" + Now.Hour.ToString + Now.Minute.ToString + Now.Second.ToString + "_USERS_IN_ROOMS.txt"
            Dim path As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop) & "\"
            My.Computer.FileSystem.WriteAllText(path + fileName, FileContent, False)

            Me.Cursor = Cursors.Arrow

            MsgBox("Sie können die Datei unter " + fileName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a header row, then one tab-separated line per document of the account, in the same
    ''' column order as the header.
    ''' </summary>
    Private Sub btnGetDocDetailsReport_Click(sender As Object, e As RoutedEventArgs) Handles btnGetDocDetailsReport.Click
        Try
            Me.Cursor = Cursors.Wait

            Dim FileContent As String = "ID" + vbTab + "createdate" + vbTab + "originalname" + vbTab + "doctypesname" + vbTab + "Raum" + vbTab + "Box" + vbTab + "status" + vbNewLine

            Dim oresult = ipa.GetAllDocsOfAccount
            Dim doctypesList = ipa.GetDocTypes
            Dim roomList = ipa.GetAllRoomsOfAccount
            Dim boxList = ipa.GetAllBoxesOfAccount
            For Each docid As String In oresult.ResultList
                Dim doc = ipa.GetDocInfo(docid)

                'DocType ermitteln:
                Dim doctype As String = ""
                For Each val As DocTypeObject In doctypesList
                    If doc.doctypesID = val.ID Then
                        doctype = val.Name
                        Exit For
                    End If
                Next

                'Raum ermitteln:
                Dim raumName As String = ""
                ' Room and box names are found by calling GetRoomInfo or GetBoxInfo for each id
                ' until one matches. Each document can therefore cost up to one call per room plus
                ' one per box, and a document in no listed room or box gets empty columns.
                For Each roomId As Integer In roomList
                    Dim room = ipa.GetRoomInfo(roomId)
                    If doc.isinroom = room.ID Then
                        raumName = room.roomname
                        Exit For
                    End If
                Next

                'Box ermitteln:
                Dim boxName As String = ""
                For Each boxId As Integer In boxList
                    Dim box = ipa.GetBoxInfo(boxId)
                    If doc.isinbox = box.ID Then
                        boxName = box.boxname
                        Exit For
                    End If
                Next

                ' The ID and status are converted with CStr so they can be joined as text in the
                ' header's column order.
                FileContent = FileContent + CStr(doc.ID) + vbTab + doc.createdate + vbTab + doc.originalname + vbTab + doctype + vbTab + raumName + vbTab + boxName + vbTab + CStr(doc.status) + vbNewLine
            Next

            Dim fileName As String = Now.Year.ToString + Now.Month.ToString + Now.Day.ToString + "_" + Now.Hour.ToString + Now.Minute.ToString + Now.Second.ToString + "_DOCDETAIL.txt"
            Dim path As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop) & "\"
            My.Computer.FileSystem.WriteAllText(path + fileName, FileContent, False)

            Me.Cursor = Cursors.Arrow

            MsgBox("Sie können die Datei unter " + fileName)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
