' Drives an import of documents described by XML index files into a document store reached through
' the IPA_API client. Connecting first reads the connection settings, authenticates, loads the
' document index and its optional full-text companion into lstElneLinFiles, then fills the folder
' list and the room, document-type and box combo boxes. The user then assigns a room, type and
' optional box to each folder, and each assignment moves the folder from lstFiles to
' lstReadyFiles. Starting the import copies those assignments onto the matching documents and
' uploads every loaded document on a BackgroundWorker. The worker reports progress and a final
' count back to the window.
Imports System.IO
Imports System.Windows
Imports System.Xml
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Microsoft.Win32

Class MainWindow
    ''' <summary>
    ''' Zero selects a local server addressed by IP and port; any other value is passed to
    ''' SetCloudDB as is.
    ''' </summary>
    Dim dbtype As Integer = 0
    Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API
    Dim loggedin As Boolean = False
    ''' <summary>
    ''' Filled after login from the first entry of GetGlobalAccountSettings; its DocStoreInDB flag
    ''' picks the upload method in bg_doWork.
    ''' </summary>
    Dim global_account_settings As New GlobalAccountSettings
    ''' <summary>
    ''' Shared between the connect handler, the import handler and the worker thread; entries are
    ''' filled in across all three before upload.
    ''' </summary>
    Dim lstElneLinFiles As New List(Of elneLinDokument)
    Dim bg As New System.ComponentModel.BackgroundWorker

    Public Sub New()
        InitializeComponent()
        ' Registers the imaging library licence in the constructor, so it happens before any
        ' handler runs.
        Call New GdPicture14.LicenseManager().RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txbIP.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\quadeVo\ITSDBCONNECT", "ip", "localhost")
        txbPort.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\quadeVo\ITSDBCONNECT", "port", "7205")
        ' Each value falls back to the given default when the key or value is absent.
        dbtype = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\quadeVo\ITSDBCONNECT", "dbtype", "0")

    End Sub

    Private Sub btnSetDbPath_Click(sender As Object, e As RoutedEventArgs) Handles btnSetDbPath.Click
        Try
            ' Leaves without any message when any of the four fields is blank.
            If String.IsNullOrEmpty(txbUsername.Text) Or String.IsNullOrEmpty(txbPassword.Password) Or String.IsNullOrEmpty(txbIP.Text) Or String.IsNullOrEmpty(txbPort.Text) Then
                Exit Sub
            End If

            Dim setDbResult As Object
            If dbtype = 0 Then
                setDbResult = Me.api.SetLocalDB(txbIP.Text, txbPort.Text, True)
            Else
                setDbResult = Me.api.SetCloudDB(dbtype)
            End If

            Me.loggedin = api.Authenticate(txbUsername.Text, txbPassword.Password)

            If Not loggedin Then
                Exit Sub
            End If

            Dim database_account_settings = api.GetGlobalAccountSettings()
            ' Takes element 0 of the result list, so an empty list throws and ends in the MsgBox
            ' below.
            global_account_settings = DirectCast(database_account_settings.ResultObjectList, List(Of Object))(0)

            Dim dlg As New OpenFileDialog()
            dlg.Filter = "XML Files(*.xml)|*.xml"
            dlg.ShowDialog()

            If String.IsNullOrEmpty(dlg.FileName) Then
                Exit Sub
            End If

            txbDbPath.Text = dlg.FileName

            If String.IsNullOrEmpty(txbDbPath.Text) Then
                Exit Sub
            End If

            If Not System.IO.File.Exists(txbDbPath.Text) Then
                Exit Sub
            End If

            Dim dbfile As New XmlDocument
            ' With no resolver, external DTDs and entities referenced by the file are not fetched
            ' while loading.
            dbfile.XmlResolver = Nothing
            dbfile.Load(txbDbPath.Text)
            Dim elem As XmlElement

            ' Each child of the root element becomes one document, and its attributes are copied
            ' across as strings.
            For Each elem In dbfile.DocumentElement
                Dim d As New elneLinDokument
                d.uuid = elem.GetAttribute("uuid")
                d.pointer = elem.GetAttribute("pointer")
                d.Version = elem.GetAttribute("win_version")
                d.deleted = elem.GetAttribute("deleted")
                d.md5hash = elem.GetAttribute("md5hash")
                d.creation_date = elem.GetAttribute("creation_date")
                d.tags = elem.GetAttribute("tags")

                lstElneLinFiles.Add(d)
            Next

            dbfile = New XmlDocument
            dbfile.XmlResolver = Nothing
            ' The full-text file is looked up beside the index, e.g. "D:\x\data.xml" becomes
            ' "D:\x\fulltext.xml"; without it the lists below stay empty.
            If Not System.IO.File.Exists(txbDbPath.Text.Replace("data.xml", "fulltext.xml")) Then
                Exit Sub
            End If
            dbfile.Load(txbDbPath.Text.Replace("data.xml", "fulltext.xml"))

            For Each elem In dbfile.DocumentElement
                ' Every full-text entry is compared with every document by uuid, so if uuids
                ' repeat, the last matching text wins.
                For Each dokument In lstElneLinFiles
                    If elem.GetAttribute("uuid") = dokument.uuid Then
                        dokument.volltext = elem.GetAttribute("text")

                    End If
                Next
            Next

            Dim listOfPaths As New List(Of String)
            ' The folder of each pointer is stored on the document, and each distinct folder is
            ' listed once in lstFiles for assignment.
            For Each d In lstElneLinFiles
                d.Pfad = Path.GetDirectoryName(d.pointer)

                If Not listOfPaths.Contains(Path.GetDirectoryName(d.pointer)) Then
                    listOfPaths.Add(Path.GetDirectoryName(d.pointer))
                    lstFiles.Items.Add(Path.GetDirectoryName(d.pointer))
                End If
            Next

            Dim allrooms = api.GetAllRoomsOfAccount()

            For Each raum In allrooms
                Dim r = api.GetRoomInfo(raum)

                ' The "name | ID" format is what btnStartImport_Click splits on "|" to recover the
                ' numeric ID.
                Dim raumname As String = r.roomname & " | " & r.ID
                cmbRaeume.Items.Add(raumname)
            Next

            Dim doctypes = api.GetDocTypes()

            For Each dt In doctypes
                cmbDokumententypen.Items.Add(dt.Name & " | " & dt.ID)
            Next

            Dim boxes = api.GetAllBoxesOfAccount()

            For Each box In boxes
                Dim r = api.GetBoxInfo(box)

                cmbBoxen.Items.Add(r.boxname & " | " & r.ID)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnStartImport_Click(sender As Object, e As RoutedEventArgs) Handles btnStartImport.Click
        Try
            Dim t As String
            Dim raum As Integer
            Dim doctype As Integer
            Dim box As Integer

            For Each item In lstReadyFiles.Items
                Dim path As String = item
                t = ""
                raum = -1
                doctype = -1
                box = -1

                path.Replace("⏩", "->")

                ' An item such as "D:\a|Archiv | 3|Rechnung | 5|Box1 | 9" splits into 7 parts,
                ' giving room " 3", type " 5" and box " 9"; with no box chosen the last part is
                ' empty and only 6 parts exist.
                Dim lst = path.Split("|")

                t = lst(0)
                raum = lst(2)
                doctype = lst(4)
                If lst.Count = 7 Then
                    box = lst(6)
                End If

                For Each dat In lstElneLinFiles
                    ' This is a substring match, so documents in subfolders of the assigned folder
                    ' get the same room, type and box.
                    If dat.Pfad.Contains(t) Then
                        dat.Raum = raum
                        dat.doctype = doctype
                        dat.box = box
                        dat.status = 1200000
                    End If
                Next
            Next

            ' The count covers all loaded documents, not only those that matched an assignment,
            ' and it also sets the progress bar maximum.
            Dim res As Integer = lstElneLinFiles.Count
            Dim importAnswer = MsgBox(res & " Dokumente werden für den Import angelegt. Fortfahren?", vbOKCancel)

            If importAnswer = vbCancel Then
                Exit Sub
            End If

            pgb.Maximum = res

            If Not bg.IsBusy Then bg = New System.ComponentModel.BackgroundWorker
            bg.WorkerReportsProgress = True
            AddHandler bg.DoWork, AddressOf bg_doWork
            AddHandler bg.ProgressChanged, AddressOf bg_ProgressChanged
            ' The completion message shows e1.Result, which is the number of successful uploads
            ' set at the end of bg_doWork.
            AddHandler bg.RunWorkerCompleted, Sub(sender1 As Object, e1 As System.ComponentModel.RunWorkerCompletedEventArgs) MsgBox("Fertig!" & e1.Result & " von " & res & " Dokumenten wurden in das DMS übernommen.")

            bg.RunWorkerAsync()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and uploads each document with the room, type, box and status set by
    ''' the import handler.
    ''' </summary>
    Private Sub bg_doWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim importedCount As Integer = 0
        Try

            For Each doc In lstElneLinFiles
                ' Documents without full text get a different status and an empty string, so the
                ' Replace calls below have a string to work on.
                If IsNothing(doc.volltext) Then
                    doc.status = 1000000
                    doc.volltext = ""
                End If

                Dim resp As Object

                ' The cloud store variant takes extra arguments; both variants receive the text
                ' with two fixed character sequences removed.
                If global_account_settings.DocStoreInDB Then
                    resp = api.AddFileToCloudDocStore(doc.pointer, doc.box,
                                                      doc.Raum, doc.doctype,
                                                      doc.status, "", doc.volltext.Replace("Ü¸ ", "").Replace("Ü ", ""), False, 4000000, "")
                Else
                    resp = api.AddFileToDocStore(doc.pointer, doc.box,
                                                 doc.Raum, doc.doctype,
                                                 doc.status, "", doc.volltext.Replace("Ü¸ ", "").Replace("Ü ", ""))
                End If

                ' Only successful uploads are reported, logged and counted; ResultMessage is
                ' passed on as the document ID.
                If resp.success Then
                    api.AddReportForDocID(resp.ResultMessage, 102, False, "")
                    ' Appends a tab-separated line with time, folder and file name to
                    ' importreport.txt in the current working directory.
                    My.Computer.FileSystem.WriteAllText("importreport.txt", Now & vbTab & Path.GetDirectoryName(doc.pointer) & vbTab & Path.GetFileName(doc.pointer) & vbCrLf, True)
                    importedCount += 1
                    bg.ReportProgress(importedCount)
                End If
            Next
        Catch ex As Exception
        End Try

        ' Any exception ends the loop early, and the count reached so far is still returned as the
        ' result.
        e.Result = importedCount


    End Sub


    Private Sub bg_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        ' The value is an upload count rather than a percentage, which works because pgb.Maximum
        ' is the document count.
        pgb.Value = e.ProgressPercentage
    End Sub

    Private Sub btnAddFileToReadyList_Click(sender As Object, e As RoutedEventArgs) Handles btnAddFileToReadyList.Click
        Try
            If String.IsNullOrEmpty(txbPathCopy.Text) Then
                Exit Sub
            End If

            If String.IsNullOrEmpty(cmbRaeume.Text) Then
                Exit Sub
            End If

            If String.IsNullOrEmpty(cmbDokumententypen.Text) Then
                Exit Sub
            End If

            ' Stores path, room, type and box joined by "|", each combo text already in "name |
            ' ID" form.
            lstReadyFiles.Items.Add(txbPathCopy.Text & "|" & cmbRaeume.Text & "|" & cmbDokumententypen.Text & "|" & cmbBoxen.Text)

            Dim items As New List(Of String)

            ' Removes every listed folder whose text contains the assigned path, so subfolders
            ' leave the list along with it.
            For Each pat In lstFiles.Items
                If Not pat.ToString().Contains(txbPathCopy.Text) Then
                    items.Add(pat)
                End If
            Next

            lstFiles.Items.Clear()
            For Each i In items
                lstFiles.Items.Add(i)
            Next

            txbPathCopy.Text = ""
            If lstFiles.Items.Count() <> 0 Then
                Exit Sub
            End If

            ' Import becomes available only once every folder has been assigned and lstFiles is
            ' empty.
            btnStartImport.IsEnabled = True
        Catch ex As Exception
        End Try

    End Sub


    Private Sub lstFiles_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstFiles.MouseUp
        Try
            Dim l As Object
            l = sender.SelectedItem()

            ' Copies the clicked folder into the path box for btnAddFileToReadyList_Click to use.
            txbPathCopy.Text = l

        Catch ex As Exception
        End Try
    End Sub

End Class
