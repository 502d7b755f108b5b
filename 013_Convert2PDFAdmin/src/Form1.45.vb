' Event handlers for the admin form. Browse dialogs fill path text boxes. Menu items read
' configurations and queued files through _ipaApi; they recreate watched folders or delete queue
' entries after a Yes/No prompt. A polling loop refreshes the page counter label each second until
' EndAllLoops is set. Several handlers keep related checkboxes and mail fields consistent. Every
' message is chosen by Anzeigesprache matching "deutsch" or "englisch" exactly; any other value
' shows no message in most handlers.
Imports System.IO
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only .trnz files are offered, and the chosen path goes into the image DB text box.
    ''' Cancelling leaves the box unchanged, and any exception is swallowed without notice.
    ''' </summary>
    Private Sub BrowseImageDbClick(sender As Object, e As EventArgs) Handles btnTMPath3.Click
        Try
            Dim ofd = New OpenFileDialog()
            ofd.DefaultExt = ""
            ofd.FileName = ""
            ofd.Filter = "*.trnz|*.trnz"
            If ofd.ShowDialog() = DialogResult.OK Then
                txbTemplateManagerImageDB.Text = ofd.FileName
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On OK the selected folder replaces the training path text; on cancel nothing changes.
    ''' </summary>
    Private Sub BrowseTrainingFolderClick(sender As Object, e As EventArgs) Handles btnTMPath4.Click
        Try
            Dim fbd As New FolderBrowserDialog
            If fbd.ShowDialog = DialogResult.OK Then
                txbTemplateManagerTrainingspfad.Text = fbd.SelectedPath
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CreateWatchFoldersClick(sender As Object, e As EventArgs) Handles RecreateWatchedFoldersFromDatabaseToolStripMenuItem.Click
        Try
            Dim AllConfigs As List(Of ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject) = Me._ipaApi.GetAllConfigs_alt()
            Dim MsgResult As MsgBoxResult

            ' If Anzeigesprache matches neither case, MsgResult keeps its default value, which is
            ' not Yes, so no folders are created.
            Select Case Anzeigesprache
                Case "deutsch"
                    MsgResult = MsgBox(AllConfigs.Count & " Konfigurationen gefunden. Sollen alle überwachten Order wiederhergestellt werden?", MsgBoxStyle.YesNo)
                Case "englisch"
                    MsgResult = MsgBox(AllConfigs.Count & " configurations found. Do you want to restore all monitored folders?", MsgBoxStyle.YesNo)
            End Select

            If MsgResult = MsgBoxResult.Yes Then
                For Each conf In AllConfigs
                    ' Paths containing "<" are skipped rather than created. An exception from
                    ' CreateDirectory would jump to the catch and stop the loop for all remaining
                    ' configurations.
                    If Not conf.FolderToWatch.Contains("<") Then
                        ' Existing folders are left as they are. CreateDirectory also creates any
                        ' missing parent folders.
                        If Not Directory.Exists(conf.FolderToWatch) Then
                            Directory.CreateDirectory(conf.FolderToWatch)
                        End If
                    End If
                Next
                Select Case Anzeigesprache
                    Case "deutsch"
                        ' Only the directories themselves are recreated; any permission changes
                        ' must still be made manually.
                        MsgBox("Wiederherstellung abgeschlossen. Einstellungsänderungen müssen aber bei Bedarf manuell durchgeführt werden.")
                    Case "englisch"
                        MsgBox("Restore complete. However, permission changes must be made manually if necessary.")
                End Select

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The message box appears even when the queue is empty. It then reads "Number: 0" with no
    ''' list.
    ''' </summary>
    Private Sub ShowPendingFilesClick() Handles ShowQueuedFilesToolStripMenuItem.Click
        Try
            Dim files As List(Of ipa_api.sellenex.ipadbconnect.objects.File_AltObject) = Me._ipaApi.GetProcessFiles()
            Dim LenBefore As Integer = files.Count
            Dim ListOfFiles As String = ""
            If LenBefore > 0 Then
                For Each processFile In files
                    Select Case Anzeigesprache
                        Case "deutsch"
                            ' Each file adds one line, prefixed by a newline, giving ID, original
                            ' file name, next try time and reserving server.
                            ListOfFiles = ListOfFiles & vbNewLine & "ID: " & processFile.ID.ToString & ", Filename: " & processFile.OriginalFile.ToString & ", nächster Versuch: " & processFile.NextTry.ToString & ", reserviert by Server: " & processFile.ReservedByServer.ToString
                        Case "englisch"
                            ListOfFiles = ListOfFiles & vbNewLine & "ID: " & processFile.ID.ToString & ", Filename:" & processFile.OriginalFile.ToString & ", next try: " & processFile.NextTry.ToString & ", reserved by serverId: " & processFile.ReservedByServer.ToString
                    End Select

                Next
            End If
            Select Case Anzeigesprache
                Case "deutsch"
                    MsgBox("Es sind noch Dateien in der Warteschleife. Anzahl: " & LenBefore & ListOfFiles)
                Case "englisch"
                    MsgBox("There are still files in the queue. Number: " & LenBefore & ListOfFiles)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same listing as the show handler, asks for confirmation, then deletes each listed
    ''' entry by ID. Only entries fetched here are deleted; files queued after GetProcessFiles stay
    ''' in the queue.
    ''' </summary>
    Private Sub DeleteProcessFilesClick() Handles DeleteAllQueuedFilesToolStripMenuItem.Click
        Try
            Dim files As List(Of ipa_api.sellenex.ipadbconnect.objects.File_AltObject) = Me._ipaApi.GetProcessFiles()
            Dim LenBefore As Integer = files.Count
            Dim ListOfFiles As String = ""
            Dim Text As String = ""
            If LenBefore > 0 Then
                For Each processFile In files
                    Select Case Anzeigesprache
                        Case "deutsch"
                            ListOfFiles = ListOfFiles & vbNewLine & "ID: " & processFile.ID.ToString & ", Filename: " & processFile.OriginalFile.ToString & ", nächster Versuch: " & processFile.NextTry.ToString & ", reserviert by Server: " & processFile.ReservedByServer.ToString
                        Case "englisch"
                            ListOfFiles = ListOfFiles & vbNewLine & "ID: " & processFile.ID.ToString & ", Filename:" & processFile.OriginalFile.ToString & ", next try: " & processFile.NextTry.ToString & ", reserved by serverId: " & processFile.ReservedByServer.ToString
                    End Select
                Next
            End If

            Select Case Anzeigesprache
                Case "deutsch"
                    Text = "Folgende Dateien aus der Warteschlange enfernen? " & ListOfFiles
                Case "englisch"
                    Text = "Remove the following files from the queue? " & ListOfFiles
            End Select

            ' With an unrecognised Anzeigesprache, Text stays empty, yet the Yes/No prompt still
            ' appears and still deletes on Yes.
            Select Case MsgBox(Text, MsgBoxStyle.YesNo)
                Case MsgBoxResult.Yes
                    ' The deletes run one by one. If one throws, the silent catch keeps the
                    ' earlier deletions and shows no completion message.
                    If LenBefore > 0 Then
                        For Each processFile In files
                            _ipaApi.DeleteProcessFile(processFile.ID)
                        Next
                    End If

                    Select Case Anzeigesprache
                        Case "deutsch"
                            MsgBox("Warteschlange gelöscht.")
                        Case "englisch"
                            MsgBox("Queue cleared.")
                    End Select

            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicks on the service status label are handled and do nothing.
    ''' </summary>
    Private Sub IgnoreMouseClick(sender As Object, e As MouseEventArgs) Handles lblServiceStatus.MouseDoubleClick
    End Sub

    ''' <summary>
    ''' Invoke blocks until the UI thread has run the delegate, so the API call and label update
    ''' both happen on the UI thread. Exceptions, for example after the form is closed, are
    ''' swallowed, and polling goes on until EndAllLoops becomes true.
    ''' </summary>
    Private Sub PollPagesProcessed()
        While Not EndAllLoops
            Try
                Me.lblPagesProcessed.Invoke(Sub()
                                                Dim TotalPages As Integer = _ipaApi.GetTotalPagesCounter()
                                                Select Case Anzeigesprache
                                                    Case "deutsch"
                                                        lblPagesProcessed.Text = "Seitendurchsatz gesamt Vitec: " & TotalPages
                                                    Case "englisch"
                                                        lblPagesProcessed.Text = "Pages (total): " & TotalPages
                                                End Select
                                            End Sub)
            Catch ex As Exception
            End Try
            ' One second between polls sets the refresh rate of the counter.
            Thread.Sleep(1000)
        End While
    End Sub

    ''' <summary>
    ''' A "regex" extension, in any letter case, makes extending the metadata file unavailable and
    ''' unchecks it. Any other text re-enables the checkbox without restoring its earlier checked
    ''' state.
    ''' </summary>
    Private Sub UpdateExtendOptionState(sender As Object, e As EventArgs) Handles txbMetafileNameExtension.TextChanged
        Try
            If Me.txbMetafileNameExtension.Text.ToLower = "regex" Then
                Me.chbExtendMetadataFileIfExists.Enabled = False
                Me.chbExtendMetadataFileIfExists.Checked = False
            Else
                Me.chbExtendMetadataFileIfExists.Enabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Extending implies overwriting, so checking extend also checks overwrite. Unchecking extend
    ''' leaves overwrite as it is.
    ''' </summary>
    Private Sub SyncOverwriteWithExtend(sender As Object, e As EventArgs) Handles chbExtendMetadataFileIfExists.CheckedChanged
        Try
            If Me.chbExtendMetadataFileIfExists.Checked Then
                Me.chbOverwriteMetadataFileIfExists.Checked = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fires only when the user commits a selection, so setting the combo programmatically does not
    ''' copy the text.
    ''' </summary>
    Private Sub CopySelectedMetadataToText(sender As Object, e As EventArgs) Handles ddlIPAMetadataSelector.SelectionChangeCommitted
        Try
            Me.txbIPAMetadataSelector.Text = ddlIPAMetadataSelector.Text
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' No Await is used, so cmdTest_Click runs synchronously on the UI thread despite the Async
    ''' modifier.
    ''' </summary>
    Private Async Sub RunDeferredHandler(sender As Object, e As EventArgs) Handles btnToccoTestConnection.Click
        cmdTest_Click(sender, e)
    End Sub

    ''' <summary>
    ''' This handler and the next one mirror each other. Assigning the other box raises its
    ''' TextChanged, which writes back the same value, and the round trip then stops because the
    ''' text no longer changes.
    ''' </summary>
    Private Sub CopyToccoMailToVitec(sender As Object, e As EventArgs) Handles txbToccoInfoMail.TextChanged
        Try
            Me.txbVitecInfoMail.Text = Me.txbToccoInfoMail.Text
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CopyVitecMailToTocco(sender As Object, e As EventArgs) Handles txbVitecInfoMail.TextChanged
        Try
            Me.txbToccoInfoMail.Text = Me.txbVitecInfoMail.Text
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each click opens a new, non-modal window, so several instances can be open at once.
    ''' </summary>
    Private Sub ShowOmrZonesWindow(sender As Object, e As EventArgs) Handles btnOmrTemplateCreator.Click
        Dim OmrForm As OMRZonesWindow = New OMRZonesWindow()
        OmrForm.Show()
    End Sub
End Class
