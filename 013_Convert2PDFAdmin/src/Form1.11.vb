' Handles clicks in the folder tree and the closing of the form. A click looks up a stored
' configuration for the clicked folder path, falls back to a config file in that folder and then
' to a default entry, and shows whichever it finds in the form. It then enables or hides the
' output options to match the chosen output format, shows the service state and lists the watched
' folders of the selected configuration. Closing raises EndAllLoops, waits, writes log entries and
' ends the process.
Imports System.IO
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Private Sub FolderNodeMouseClick(ByVal c As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwFolder.NodeMouseClick

        Try
            chbWatchMailbox.Checked = False
            ' Loads the mailbox list for ID -99 before any configuration is matched. It is
            ' replaced only if a stored configuration matches the clicked folder.
            EmailboxenListe = _ipaApi.GetAllEmailByConfID(-99)
            pnlConfiguations.Visible = True
            LoadSubfolders(e.Node)
            tvwFolder.ContextMenuStrip = FolderContextMenu
            SelectedFolder = e.Node.FullPath.ToString
            txbWatchedFolderToAdd.Text = ""

            Select Case Anzeigesprache
                Case My.Resources.txbde
                    ' Appends only the last path segment, so "C:\Scan\In" gives "In". With no
                    ' backslash, LastIndexOf returns -1 and the +1 makes it 0, which keeps the
                    ' whole path. For any other display language the label is left unchanged.
                    lblProzess.Text = My.Resources.statusmelding & e.Node.FullPath.ToString.Substring(e.Node.FullPath.ToString.LastIndexOf(My.Resources.Backslash) + 1)
                Case My.Resources.txben
                    lblProzess.Text = My.Resources.statusmeldingen & e.Node.FullPath.ToString.Substring(e.Node.FullPath.ToString.LastIndexOf(My.Resources.Backslash) + 1)
            End Select
            Try
                ' Resets the colour of tvwFolder.SelectedNode and marks the clicked node red.
                ' Errors here are swallowed so that the highlighting cannot stop the configuration
                ' lookup.
                If Not IsNothing(tvwFolder.SelectedNode) Then
                    tvwFolder.SelectedNode.BackColor = Color.White
                    e.Node.BackColor = Color.Red
                End If
            Catch ex As Exception
            End Try

            '--- check if configuration for the selected folder is found ?
            Try

                ConfigListe.Clear()
                ConfigListe = _ipaApi.GetAllConfigs_alt()
                selectedConfiguration = Nothing
                ' Compares every stored configuration with the full node path. If several match,
                ' each one reloads the form, so the last match wins.
                For Each config AS C2PDF_Konfig_AltObject in ConfigListe
                    If config.FolderToWatch = e.Node.FullPath Then
                        selectedConfiguration = config
                        LoadConfigToForm(selectedConfiguration)
                        EmailboxenListe = _ipaApi.GetAllEmailByConfID(selectedConfiguration.ID)
                        ' The mailbox checkbox reflects whether the matched configuration has at
                        ' least one mailbox entry.
                        If EmailboxenListe.Count = 0 Then
                            chbWatchMailbox.Checked = False
                        Else
                            chbWatchMailbox.Checked = True
                        End If

                        txbLastFoundConfigFile.Text = My.Resources.GefundeneConfig & selectedConfiguration.FolderToWatch
                        imgConfig.Visible = True
                        imgNoConfig.Visible = False
                        imgDeleteConfig.Visible = True
                        lblConfig.Visible = True
                        lblNoConfig.Visible = False
                        btnSpeichernSubFolder.Visible = True
                    End If
                Next
                If IsNothing(selectedConfiguration) Then
                    ' Only used when no stored configuration matched. Here selectedConfiguration
                    ' stays Nothing, so the watched-folder list at the end is not refreshed.
                    If File.Exists(e.Node.FullPath & My.Resources.URLConfig) Then
                        ConfigLoadFromIni(e.Node.FullPath & My.Resources.URLConfig)

                        WriteSettingsFromMainConfigIni(False)
                        txbLastFoundConfigFile.Text = e.Node.FullPath & My.Resources.URLConfig
                        imgConfig.Visible = True
                        imgNoConfig.Visible = False
                        imgDeleteConfig.Visible = True
                        lblConfig.Visible = True
                        lblNoConfig.Visible = False
                        btnSpeichernSubFolder.Visible = True
                    Else
                        ' Last fallback: the entry whose FolderToWatch equals the Dateiname2
                        ' resource. It is loaded but shown with the no-config images and labels,
                        ' while the delete image and the save button stay visible.
                        For Each config AS C2PDF_Konfig_AltObject in ConfigListe
                            If config.FolderToWatch = My.Resources.Dateiname2 Then
                                selectedConfiguration = config
                                LoadConfigToForm(selectedConfiguration)
                                txbLastFoundConfigFile.Text = My.Resources.Dateiname2
                                imgConfig.Visible = False
                                imgNoConfig.Visible = True
                                imgDeleteConfig.Visible = True
                                lblConfig.Visible = False
                                lblNoConfig.Visible = True
                                btnSpeichernSubFolder.Visible = True
                            End If
                        Next
                    End If
                End If
                

            Catch ex As Exception

            End Try

            ' The output format left in the form by the steps above decides which options are
            ' enabled. Copy-only also unchecks them all, so they do not stay active while
            ' disabled.
            If ddlOutputFormat.SelectedItem = My.Resources.NurKopieren Then
                chbEmailAttachment.Enabled = False
                chbEmailAttachment.Checked = False
                chbFaxSendFax.Checked = False
                chbFaxSendFax.Enabled = False
                chbPrint.Checked = False
                chbPrint.Enabled = False
                chbSAPExport.Checked = False
                chbSAPExport.Enabled = False
                chbCreateMetafile.Checked = False
                chbCreateMetafile.Enabled = False
                chbEnableESM.Checked = False
                chbEnableESM.Enabled = False
                lblTifCompression.Visible = False
                ddlTifCompression.Visible = False
                ddlDPIConvert2TIF.Visible = False
                lblTifRes1.Visible = False
                lblTifRes2.Visible = False

            ElseIf ddlOutputFormat.SelectedItem = My.Resources.TIFMitOhneMetafileNa Or ddlOutputFormat.SelectedItem = My.Resources.TIFMitMetafileNa Then
                lblTifCompression.Visible = True
                ddlTifCompression.Visible = True
                ddlDPIConvert2TIF.Visible = True
                lblTifRes1.Visible = True
                lblTifRes2.Visible = True
                chbEmailAttachment.Enabled = True
                chbFaxSendFax.Enabled = True
                chbPrint.Enabled = True
                chbSAPExport.Enabled = True
                chbCreateMetafile.Enabled = True
                chbEnableESM.Enabled = True
            Else
                chbEmailAttachment.Enabled = True
                chbFaxSendFax.Enabled = True
                chbPrint.Enabled = True
                chbSAPExport.Enabled = True
                chbCreateMetafile.Enabled = True
                chbEnableESM.Enabled = True
                lblTifCompression.Visible = False
                ddlTifCompression.Visible = False
                ddlDPIConvert2TIF.Visible = False
                lblTifRes1.Visible = False
                lblTifRes2.Visible = False
            End If

            ' Disables the insert-before and insert-after choices for these formats and enables
            ' them for any other.
            If (ddlOutputFormat.SelectedItem = My.Resources.PdfO Or ddlOutputFormat.SelectedItem = My.Resources.TextPp Or ddlOutputFormat.SelectedItem = My.Resources.TIFMitOhneMetafileNa Or
            ddlOutputFormat.SelectedItem = My.Resources.TIFMitMetafileNa Or ddlOutputFormat.SelectedItem = My.Resources.NurKopieren Or ddlOutputFormat.SelectedItem = My.Resources.bmpPng) Then
                rdbFileExistInsertAfterLast.Enabled = False
                rdbFileExistInsertBeforeFirst.Enabled = False
            Else
                rdbFileExistInsertAfterLast.Enabled = True
                rdbFileExistInsertBeforeFirst.Enabled = True
            End If

            ' Runs after the format check and sets the same two buttons, so the digital-sign state
            ' decides their final Enabled value.
            If chbdsDigitalSign.Checked Then
                rdbFileExistInsertAfterLast.Enabled = False
                rdbFileExistInsertBeforeFirst.Enabled = False
            Else
                rdbFileExistInsertAfterLast.Enabled = True
                rdbFileExistInsertBeforeFirst.Enabled = True

            End If


            Try
                lblServiceStatus.Visible = True
                ' Any exception while reading the service status is shown as service not found, in
                ' red.
                If ServiceStatus() = My.Resources.ServiceRunt Then
                    lblServiceStatus.Text = My.Resources.DienstnichtlaufA
                    lblServiceStatus.ForeColor = Color.Red
                Else
                    lblServiceStatus.Text = My.Resources.ServiceNotRunning
                    lblServiceStatus.ForeColor = Color.Green
                End If
            Catch ex As Exception
                lblServiceStatus.Text = My.Resources.ServiceNotFound
                lblServiceStatus.ForeColor = Color.Red
            End Try


            '--- list watched folder
            If Not IsNothing(selectedConfiguration) AndAlso Not IsNothing(selectedConfiguration.ID) Then
                lstWatchedFolder.Items.Clear()
                ' An ID of 0 skips the API call and leaves the list empty after the Clear above.
                If Not selectedConfiguration.ID = 0 Then
                    Dim lWatchedFolderList As List(Of String) = _ipaApi.GetAllWatchedFoldersAlt(selectedConfiguration.ID)
                    For Each dir As String In lWatchedFolderList
                        lstWatchedFolder.Items.Add(dir)
                    Next
                End If
            End If

        Catch ex As Exception

            ' Logs the exception text together with the name of this handler.
            Logging(My.Resources.Execption & ex.Message, My.Resources.ERRORS, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub

    Private Sub CloseApplication(ByVal c As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Raises EndAllLoops and then waits 2500 ms before logging and exiting.
            EndAllLoops = True
            System.Threading.Thread.Sleep(2500)

            ' The log text is built from the resource prefix, the current Windows user name and
            ' the current time.
            Dim TmpString As String = My.Resources.EndProgram
            TmpString &= Environment.UserName & My.Resources.from
            TmpString &= Now()
            Logging(My.Resources.Exception & TmpString & My.Resources.Exception2, My.Resources.INFOS, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Logging(My.Resources.closeApp, My.Resources.INFOS, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            ' Environment.Exit(0) ends the whole process with exit code 0 from inside FormClosing.
            ' If anything above throws first, the empty Catch lets the normal close go on instead.
            Environment.Exit(0)
        Catch ex As Exception

        End Try
    End Sub
End Class
