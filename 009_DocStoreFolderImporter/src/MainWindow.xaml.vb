' Imports folders of documents into document-store rooms through the IPA_API client from a WPF
' window. Signing in and picking a root folder fills lstFiles with its folders and the room,
' document type and box lists with "name|id" entries. The user then pairs each folder with a room,
' a type and an optional box in lstReadyFiles. Starting the import expands each ready entry into
' Dokument records in docs, which a BackgroundWorker uploads one by one while reporting a running
' count. IPAAPI, gAccountDetails and docs are shared by the UI handlers and the worker, so sign-in
' must come before the import.
Imports System.ComponentModel
Imports System.Diagnostics.Eventing.Reader
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects.enumConstants
Imports Microsoft.Win32

Public Class MainWindow

  ''' <summary>
  ''' Zero selects local mode with server address and port; any other value is passed to SetCloudDB
  ''' as the cloud server id.
  ''' </summary>
  Dim cloudServerId As Integer = 0

  Private IPAAPI As New ipa_api.sellenex.ipadbconnect.IPA_API
  Private isauth As Boolean = False
  Private gAccountDetails As New ipa_api.sellenex.ipadbconnect.objects.GlobalAccountSettings
  Private docs As New List(Of Dokument)

  Private BGW As New BackgroundWorker

  ''' <summary>
  ''' Compared against the lowercased extension, so .PDF matches; files with any other extension are
  ''' skipped without notice.
  ''' </summary>
  Private llAllowedExtensions As List(Of String) = New List(Of String) From {".pdf", ".jpeg", ".jpg", ".tiff", ".gif", ".bmp", ".png", ".mp3"}

  Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Dim GDLM As New GdPicture14.LicenseManager
    GDLM.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")
  End Sub

  Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    ' Each value falls back to the given default when it is absent; CloudRoomPerCall decides
    ' between local and cloud mode at sign-in.
    txbIP.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ipa_registry", "server", "127.0.0.1")
    txbPort.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ipa_registry", "port", "4064940")
    cloudServerId = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ipa_registry", "CloudRoomPerCall", 0)
  End Sub

  Private Sub btnSetDbPath_Click(sender As Object, e As RoutedEventArgs) Handles btnSetDbPath.Click

    Try
      If String.IsNullOrEmpty(txbUsername.Text) Or String.IsNullOrEmpty(txbPassword.Password) Or String.IsNullOrEmpty(txbIP.Text) Or String.IsNullOrEmpty(txbPort.Text) Then
        Exit Sub
      End If

      If cloudServerId = 0 Then 'Local Mode
        Dim xdbset = IPAAPI.SetLocalDB(txbIP.Text, CInt(txbPort.Text), True)
      Else 'Cloud Mode
        Dim xdbset = IPAAPI.SetCloudDB(cloudServerId)
      End If

      isauth = IPAAPI.Authenticate(txbUsername.Text, txbPassword.Password)
      If Not isauth Then
        Exit Sub
      End If

      ' Takes the first settings row; an empty list throws and lands in the catch below. Its
      ' DocStoreInDB flag later picks the upload call in BGW_DoWork.
      gAccountDetails = IPAAPI.GetGlobalAccountSettings.ResultObjectList(0)

      Dim FBD As New System.Windows.Forms.FolderBrowserDialog
      FBD.ShowDialog()
      ' A cancelled dialog leaves SelectedPath empty and ends here, after sign-in has already
      ' succeeded.
      If String.IsNullOrEmpty(FBD.SelectedPath) Then Exit Sub

      txbDbPath.Text = FBD.SelectedPath


      If String.IsNullOrEmpty(txbDbPath.Text) Then Exit Sub


      lstFiles.Items.Clear()

      ' Lists every nested folder, not just direct children; a root without subfolders is listed
      ' itself so it can still be assigned.
      Dim tFolders = Directory.EnumerateDirectories(FBD.SelectedPath, "*", SearchOption.AllDirectories)

      If tFolders.Count = 0 Then
        lstFiles.Items.Add(FBD.SelectedPath)
      End If

      Dim tDistFolder As New List(Of String)
      For Each folder In tFolders
        If Not tDistFolder.Contains(folder) Then
          tDistFolder.Add(folder)
          lstFiles.Items.Add(folder)
        End If
      Next

      cmbRaeume.Items.Clear()
      Dim rooms = IPAAPI.GetAllRoomsOfAccount

      For Each _room In rooms
        Dim r = IPAAPI.GetRoomInfo(_room)
        ' The "name|id" text is what btnStartImport_Click splits, so the id lands at a fixed
        ' position.
        Dim rtxt = r.roomname & "|" & r.ID
        cmbRaeume.Items.Add(rtxt)
      Next

      cmbDokumententypen.Items.Clear()
      Dim docTypes = IPAAPI.GetDocTypes

      For Each _docT In docTypes
        Dim rtxt = _docT.Name & "|" & _docT.ID
        cmbDokumententypen.Items.Add(rtxt)
      Next

      cmbBoxen.Items.Clear()

      Dim boxes = IPAAPI.GetAllBoxesOfAccount

      For Each _box In boxes
        Dim r = IPAAPI.GetBoxInfo(_box)
        Dim rtxt = r.boxname & "|" & r.ID
        cmbBoxen.Items.Add(rtxt)
      Next
      ' The empty item lets the user choose no box; the ready entry then has six parts and no box
      ' id.
      cmbBoxen.Items.Add("")


    Catch ex As Exception
      MsgBox(ex.Message)
    End Try


  End Sub

  Private Sub btnStartImport_Click(sender As Object, e As RoutedEventArgs) Handles btnStartImport.Click

    Try
      docs.Clear()

      ' Pfad zum Dokument | Bezeichnung Raum | Id des Raumes | Bez. Dokumententyp | Id des Dokumententyps | Bez. Box | Id der Box

      For Each readyEntry As String In lstReadyFiles.Items

        Dim _pathToRead = ""
        Dim _idroom = -1
        Dim _iddoctype = -1
        Dim _idbox = -1

        readyEntry.Replace("⏩", "|")
        ' Expected layout "path|room|roomId|type|typeId|box|boxId": for
        ' "C:\in\a|Archive|3|Invoice|7|Shelf|9" the ids are 3, 7 and 9. With no box the text ends
        ' in "|" and splits into six parts, so the box stays -1. A name containing "|" would shift
        ' these indexes.
        Dim tparts() = readyEntry.Split("|")

        While True
          _pathToRead = tparts(0)
          _idroom = CInt(tparts(2))
          _iddoctype = CInt(tparts(4))

          If tparts.Count = 7 Then
            If Not String.IsNullOrEmpty(tparts(6)) Then 'Wenn eine Box angegeben ist, dann ist sie jetzt Pfl2cht!
              _idbox = CInt(tparts(6))
            End If
          End If

          ' Only direct subfolders of the root are compared; each one whose path contains the
          ' ready path adds that ready path, and a root without subfolders adds the root.
          Dim tFolders() = Directory.GetDirectories(txbDbPath.Text)

          Dim pathsToFiles As New List(Of String)

          If tFolders.Count = 0 Then
            pathsToFiles.Add(txbDbPath.Text)
          End If

          For Each folder In tFolders
            If folder.Contains(_pathToRead) Then
              pathsToFiles.Add(_pathToRead)
            End If
          Next

          ' After Distinct the list holds at most one entry, so each ready entry is scanned at
          ' most once; if no folder matched, it yields no files.
          pathsToFiles = pathsToFiles.Distinct.ToList ' Remove Duplicates

          'For all Paths>>>
          For Each _path In pathsToFiles
            ' Files are read recursively from the ready path, so files in its subfolders get the
            ' same room, type and box.
            Dim _pathfiles() = Directory.GetFiles(_pathToRead, "*", SearchOption.AllDirectories)

            For Each file In _pathfiles
              Dim fext = Path.GetExtension(file).ToLower

              If llAllowedExtensions.Contains(fext) Then
                Dim ND As New Dokument
                ND.pointer = file
                ND.Pfad = Path.GetDirectoryName(file)
                ND.Raum = _idroom
                ND.doctype = _iddoctype
                ND.box = _idbox
                ND.status = 1000000

                docs.Add(ND)

              End If

            Next
          Next
          Exit While

        End While

      Next

      Dim anzcounted As Integer = docs.Count

      If MsgBox(anzcounted & " Dateien zum Import vorbereitet. Fortfahren?", vbOKCancel) = MsgBoxResult.Cancel Then Exit Sub

      ' The bar counts files rather than percent, because the worker reports the imported count.
      pgb.Maximum = anzcounted
      BGW.WorkerReportsProgress = True
      ' Handlers are attached per run and detached on completion, so repeated imports do not fire
      ' them twice.
      AddHandler BGW.DoWork, AddressOf BGW_DoWork
      AddHandler BGW.ProgressChanged, AddressOf BGW_ProgressChanged
      AddHandler BGW.RunWorkerCompleted, AddressOf bGW_RunWorkerCompleted

      BGW.RunWorkerAsync()


    Catch ex As Exception
      MsgBox(ex.Message)
    End Try


  End Sub

  Private Sub BGW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)


    Dim counterImported = 0

    Try

      'Import alle Dateien zu den jweiligen Räumen hinzuf2gen
      For Each doc As Dokument In docs
        Dim res
        ' Runs on the worker thread; DocStoreInDB from sign-in picks the cloud or the local upload
        ' call for every file.
        If gAccountDetails.DocStoreInDB Then
          res = IPAAPI.AddFileToCloudDocStore(doc.pointer, doc.box, doc.Raum, doc.doctype, doc.status, "", "", False, 4000000L, "")
        Else
          res = IPAAPI.AddFileToDocStore(doc.pointer, doc.box, doc.Raum, doc.doctype, doc.status, "", "")
        End If


        ' Failed uploads are neither counted nor logged; on success ResultMessage serves as the
        ' document id for report 102.
        If res.success Then
          IPAAPI.AddReportForDocID(res.ResultMessage, 102, False, "")
          My.Computer.FileSystem.WriteAllText("import.log", Now & vbTab & Path.GetDirectoryName(doc.pointer) & vbTab & Path.GetFileName(doc.pointer) & vbTab, True)

          counterImported = counterImported + 1
          BGW.ReportProgress(counterImported)

        End If
      Next
    Catch ex As Exception

    End Try

    ' An exception ends the loop early without a message, so the result is the number imported
    ' until then.
    e.Result = counterImported

  End Sub

  Private Sub BGW_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)

    ' ProgressPercentage carries the raw count from ReportProgress, matching pgb.Maximum: with 50
    ' files the bar stands at 10 of 50 after the tenth import.
    pgb.Value = e.ProgressPercentage

  End Sub

  Private Sub bGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

    docs.Clear()
    lstReadyFiles.Items.Clear()
    ' The ready list is cleared even when files failed, so a new run needs its folders assigned
    ' again.
    btnStartImport.IsEnabled = False

    RemoveHandler BGW.DoWork, AddressOf BGW_DoWork
    RemoveHandler BGW.ProgressChanged, AddressOf BGW_ProgressChanged
    RemoveHandler BGW.RunWorkerCompleted, AddressOf bGW_RunWorkerCompleted

    MsgBox("Import abgeschlossen. " & e.Result & " Dateien erfolgreich importiert.")

  End Sub


  Private Sub btnAddFileToReadyList_Click(sender As Object, e As RoutedEventArgs) Handles btnAddFileToReadyList.Click

    Try
      If String.IsNullOrEmpty(txbPathCopy.Text) Then Exit Sub
      If String.IsNullOrEmpty(cmbRaeume.Text) Then Exit Sub
      If String.IsNullOrEmpty(cmbDokumententypen.Text) Then Exit Sub

      ' Room and type texts already hold "name|id", giving the layout split in
      ' btnStartImport_Click.
      lstReadyFiles.Items.Add(txbPathCopy.Text & "|" & cmbRaeume.Text & "|" & cmbDokumententypen.Text & "|" & cmbBoxen.Text)

      While True 'F5r alle Datein mit diesem Oberpfad entfernen

        'remove path from lst
        Dim _templst As New List(Of String)
        For Each it In lstFiles.Items
          ' A substring match drops the chosen folder, its subfolders and any other path
          ' containing that text.
          If it.ToString.Contains(txbPathCopy.Text) = False Then
            _templst.Add(it)
          End If
        Next

        lstFiles.Items.Clear()

        For Each item In _templst
          lstFiles.Items.Add(item)
        Next

        txbPathCopy.Text = ""
        ' Start import is enabled only once every listed folder has been assigned; otherwise Exit
        ' Try leaves the button as it was.
        If lstFiles.Items.Count = 0 Then
          Exit While
        End If
        Exit Try

      End While

      btnStartImport.IsEnabled = True

    Catch ex As Exception

    End Try


  End Sub


  Private Sub lstFiles_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles lstFiles.MouseUp

    Try
      ' Copies the clicked folder into txbPathCopy for btnAddFileToReadyList_Click; any error here
      ' is ignored.
      Dim item = sender.SelectedItem
      txbPathCopy.Text = item


    Catch ex As Exception

    End Try


  End Sub

End Class
