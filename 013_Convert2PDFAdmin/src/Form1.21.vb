' Lets the admin pick a root folder and fills text fields from placeholder dropdowns. Choosing a
' root folder rebuilds the folder tree and writes the path to config.ini. It then writes the
' trigger file, restarts the Windows service and refreshes the status label, all on the UI thread.
' Almost every dropdown handler works the same way: on TextChanged the selected item is appended
' to a paired text box, except two that insert at the caret and one that replaces the text.
' FindExistingFilePath walks a path upward until appending oJ3 gives an existing file, otherwise
' falling back to a path under the startup folder.
Imports System.IO
Imports System.Threading
Imports System.Reflection

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub BrowseRootFolder(sender As Object, e As EventArgs) Handles btnRootFolder.Click

        ' Any exception from the dialog, config write or service calls below is logged under this
        ' method's name instead of being shown to the user.
        Try
            ' Cancelling the dialog returns before anything changes, so the tree, text box and
            ' config.ini stay as they were.
            If fbdRoot.ShowDialog() <> DialogResult.OK Then Exit Sub
            ' The tree is rebuilt with the chosen path as its only root node, which the selection
            ' at the end of this method relies on being at index 0.
            tvwFolder.Nodes.Clear()

            txbRootfolder.Text = fbdRoot.SelectedPath.ToString
            tvwFolder.Nodes.Add(fbdRoot.SelectedPath.ToString)

            ' Only an existing directory leads to writing config.ini and restarting the service;
            ' otherwise only the text box and tree change.
            If Directory.Exists(txbRootfolder.Text) Then

                ' Any Anzeigesprache other than these two cases shows no message, but the config
                ' write and restart below still run.
                Select Case Anzeigesprache
                    Case "Deutsch"
                        MsgBox("Bitte die Konfigurationseinstellungen und danach sofort im Menü 'Service' " & vbCr &
                               "auf den Button 'Start/Stopp der Windows-Dienste' klicken. Dadurch wird der Service neu gestartet.")
                    Case "English"
                        MsgBox("Please click the 'Service' menu and >  " &
                               "click the button 'Start / stop of the Windows Services'. This will restart the service.")
                End Select

                ' The root path is saved before the service is touched, so the restart comes after
                ' both config.ini and the trigger file have been written.
                ConfigWriteRootFolderToIni_v6(Application.StartupPath & "\config.ini")   'config.ini
                ' False makes this overwrite the trigger file with On2 instead of appending to it.
                My.Computer.FileSystem.WriteAllText(_TriggerFilePath, On2, False)
                'Mit der folgenden Abfrage wird geprüft, ob der Service angehalten ist.
                If Not ServiceStatus() = OF2 Then
                    ' ServiceStop is skipped when ServiceStatus already equals OF2.
                    ServiceStop()
                End If
                ' This three-second pause runs on the UI thread, so the form does not respond
                ' during it, and ServiceStart is called only afterwards.
                Thread.Sleep(3000)
                ServiceStart(True)
                ' The label reflects a fresh ServiceStatus query made after the start; if that
                ' query throws, OZ56 is shown in red here and the outer catch is not reached.
                Try
                    If ServiceStatus() = OF2 Then
                        lblServiceStatus.Text = OZ5
                        lblServiceStatus.ForeColor = Color.Red
                    Else
                        lblServiceStatus.Text = OO2
                        lblServiceStatus.ForeColor = Color.Green
                    End If
                Catch ex As Exception
                    lblServiceStatus.Text = OZ56
                    lblServiceStatus.ForeColor = Color.Red
                End Try

            End If

            ' This runs whether or not the directory exists, once the dialog was confirmed.
            btnSpeichernSubFolder.Visible = True

            With tvwFolder
                Dim objNode = .Nodes
                ' Selects the single root node added above, so the tree always starts with a
                ' selection after browsing.
                .SelectedNode = objNode.Item(0)
            End With
        Catch ex As Exception
            Logging(My0 & ex.Message, "Deutsch", MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub 'BrowseRootFolder

    Private Sub ToggleSubfolderTreeView(sender As Object, e As EventArgs) _
    Handles chbWatchSubfolder.CheckedChanged
        Try

            ' The two checks cover both checkbox states, so exactly one of them runs and the tree
            ' and its description label always follow the checkbox.
            If chbWatchSubfolder.Checked = True Then
                tvwFolder.Visible = True
                lblSubfolderTreeviewDescription.Visible = True
            End If

            If chbWatchSubfolder.Checked = False Then
                tvwFolder.Visible = False
                lblSubfolderTreeviewDescription.Visible = False
            End If

        Catch ex As Exception
            Logging(EmbeddedTextLoader.DecodeText("", 60666) & ex.Message, EmbeddedTextLoader.DecodeText("", 62302), MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub 'ToggleSubfolderTreeView

    Private Function FindExistingFilePath(ByVal origStorepath As String) As Object
        ' Stays empty when anything in the Try throws, so a failure returns an empty string rather
        ' than Nothing.
        Dim Storepath As String = ""
        Try

            Logging(ON2, EmbeddedTextLoader.DecodeText("", 63372), MethodBase.GetCurrentMethod.Name)
            ' File.Exists is tested before any cut, so a file directly under the unchanged input
            ' ends the loop at once. Each pass cuts the path at the last ng7, dropping it and
            ' everything after it. The loop also ends once three or fewer characters remain.
            While Not (File.Exists(origStorepath & oJ3) Or origStorepath.Length <= 3)
                Logging(OX7 + origStorepath, EmbeddedTextLoader.DecodeText("", 63372), MethodBase.GetCurrentMethod.Name)
                origStorepath = origStorepath.Substring(0, origStorepath.LastIndexOf(ng7))
            End While

            ' A length of three or less means no file was found on the way up, so the fallback
            ' built from the startup path and Og2 is used.
            If origStorepath.Length <= 3 Then
                Logging(OV0, EmbeddedTextLoader.DecodeText("", 63372), MethodBase.GetCurrentMethod.Name)
                Storepath = System.Windows.Forms.Application.StartupPath & Og2
            Else
                Logging(ON7 & origStorepath, EmbeddedTextLoader.DecodeText("", 63372), MethodBase.GetCurrentMethod.Name)
                ' The result is the existing file's full path with oJ3 appended, not just the
                ' folder where it was found.
                Storepath = origStorepath & oJ3
            End If
            Logging(OQ5, EmbeddedTextLoader.DecodeText("", 63372), MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            Logging(oY1 + ex.Message, EmbeddedTextLoader.DecodeText("", 60651), MethodBase.GetCurrentMethod.Name)
        End Try
        Return Storepath
    End Function 'FindExistingFilePath

    Private Sub ShowVersionInfo(sender As Object, e As EventArgs) Handles _
        VersionsinfoToolStripMenuItem.Click
        Versioninfo.Show()
    End Sub 'ShowVersionInfo
    ''' <summary>
    ''' Fires on every text change of the dropdown and appends the selected item to the end of the
    ''' box, so picking the same entry twice adds it twice. VB's &amp; turns a Nothing selection
    ''' into an empty string, so nothing is added then.
    ''' </summary>
    Private Sub AppendSharepointFoldernameVariable(sender As Object, e As EventArgs) _
    Handles ddlCloudSharePointVariablesFoldername.TextChanged

        txbCloudSharepointFoldername.Text = txbCloudSharepointFoldername.Text & ddlCloudSharePointVariablesFoldername.SelectedItem
    End Sub 'AppendSharepointFoldernameVariable
    Private Sub AppendSharepointFilenameVariable(sender As Object, e As EventArgs) _
    Handles ddlCloudSharePointVariablesFilename.TextChanged

        ' Same append pattern as the folder name, feeding the SharePoint file name box.
        txbCloudSharepointFilename.Text = txbCloudSharepointFilename.Text & ddlCloudSharePointVariablesFilename.SelectedItem
    End Sub 'AppendSharepointFilenameVariable
    Private Sub AppendGDriveFolderVariable(sender As Object, e As EventArgs) Handles _
    ddlCloudGdriveVariablesFoldername.TextChanged

        ' Each Google Drive, Dropbox and FTP handler below pairs one dropdown with one box, folder
        ' and file name kept separate.
        txbCloudGDriveFolder.Text = txbCloudGDriveFolder.Text & ddlCloudGdriveVariablesFoldername.SelectedItem
    End Sub 'AppendGDriveFolderVariable
    Private Sub AppendGDriveFilenameVariable(sender As Object, e As EventArgs) Handles _
    ddlCloudGdriveVariablesFilename.TextChanged

        txbCloudGDriveFilename.Text = txbCloudGDriveFilename.Text & ddlCloudGdriveVariablesFilename.SelectedItem
    End Sub 'AppendGDriveFilenameVariable
    Private Sub AppendOneDrivePathVariable(sender As Object, e As EventArgs) _
        Handles ddlCloudOneDriveVariablesFilename.TextChanged

        ' The OneDrive file name dropdown appends to the single OneDrive path box; there is no
        ' separate OneDrive folder box here.
        txbOneDrivePath.Text = txbOneDrivePath.Text & ddlCloudOneDriveVariablesFilename.SelectedItem
    End Sub 'AppendOneDrivePathVariable


    Private Sub AppendDropboxFoldernameVariable(sender As Object, e As EventArgs) Handles _
    ddlCloudDropboxVariablesFoldername.TextChanged

        txbCloudDropboxFoldername.Text = txbCloudDropboxFoldername.Text & ddlCloudDropboxVariablesFoldername.SelectedItem
    End Sub 'AppendDropboxFoldernameVariable
    Private Sub AppendDropboxFilenameVariable(sender As Object, e As EventArgs) Handles _
    ddlCloudDropboxVariablesFilename.TextChanged

        txbCloudDropboxFilename.Text = txbCloudDropboxFilename.Text & ddlCloudDropboxVariablesFilename.SelectedItem
    End Sub 'AppendDropboxFilenameVariable
    Private Sub AppendFtpFoldernameVariable(sender As Object, e As EventArgs) Handles _
    ddlCloudFtpVariablesFoldername.TextChanged

        txbCloudFtpFoldername.Text = txbCloudFtpFoldername.Text & ddlCloudFtpVariablesFoldername.SelectedItem
    End Sub 'AppendFtpFoldernameVariable

    Private Sub AppendFtpFilenameVariable(sender As Object, e As EventArgs) Handles _
    ddlCloudFtpVariablesFilename.TextChanged

        txbCloudFtpFilename.Text = txbCloudFtpFilename.Text & ddlCloudFtpVariablesFilename.SelectedItem
    End Sub 'AppendFtpFilenameVariable

    Private Sub AppendFinalFileNameVariable(sender As Object, e As EventArgs) Handles _
    ddlFileNameVariables.TextChanged

        ' Placeholders chosen here build up the final file name text, appended left to right in
        ' the order picked.
        txbFinalFileName.Text = txbFinalFileName.Text & ddlFileNameVariables.SelectedItem
    End Sub 'AppendFinalFileNameVariable

    Private Sub AppendFinalStorePathVariable(sender As Object, e As EventArgs) Handles _
    ddlStorePathVariables.TextChanged

        ' Appends to the final store path text; the text already in the box is never checked or
        ' cleared.
        txbFinalStorePath.Text = txbFinalStorePath.Text & ddlStorePathVariables.SelectedItem
    End Sub 'AppendFinalStorePathVariable

    Private Sub AppendStampVariable(sender As Object, e As EventArgs) Handles ddlStampVariables.TextChanged

        ' Stamp placeholders go into the stamp text field box.
        txbTextfieldText.Text = txbTextfieldText.Text & ddlStampVariables.SelectedItem
    End Sub 'AppendStampVariable

    Private Sub InsertMetafileTextVariable(sender As Object, e As EventArgs) Handles _
    ddlMetaFileTextVariables.TextChanged
        ' Inserts at the caret instead of appending. SelectionStart must be read before Text is
        ' reassigned, because assigning Text moves the caret.
        Dim cursorStartPosition = txbMetafileText.SelectionStart 'abfrage der Position des Cursors
        txbMetafileText.Text = txbMetafileText.Text.Insert(cursorStartPosition, ddlMetaFileTextVariables.SelectedItem)
    End Sub 'InsertMetafileTextVariable

    Private Sub AppendBarcodeVariable(sender As Object, e As EventArgs) Handles _
    ddlAddBarcodeVariables.TextChanged

        txbAddBarcodeValue.Text = txbAddBarcodeValue.Text & ddlAddBarcodeVariables.SelectedItem
    End Sub 'AppendBarcodeVariable


    Private Sub AppendScanlogVariable(sender As Object, e As EventArgs) Handles _
    ddlScanlogVariables.TextChanged

        txbScanlogVariables.Text = txbScanlogVariables.Text & ddlScanlogVariables.SelectedItem
    End Sub 'AppendScanlogVariable
    Private Sub InsertEsmScriptVariable(sender As Object, e As EventArgs) Handles ddlESMVariables.TextChanged

        Dim cursorStartPosition = txbESMScript.SelectionStart 'abfrage der Position des Cursors
        ' Same caret insertion as the metafile text, applied to the ESM script box.
        txbESMScript.Text = txbESMScript.Text.Insert(cursorStartPosition, ddlESMVariables.SelectedItem)
    End Sub 'InsertEsmScriptVariable

    Private Sub AppendPdfTitleVariable(sender As Object, e As EventArgs) Handles _
    ddlPDFTitelVariables.TextChanged
        ' The PDF title, author, subject and keyword boxes each take placeholders from their own
        ' dropdown.
        txbPDFTitel.Text = txbPDFTitel.Text & ddlPDFTitelVariables.SelectedItem
    End Sub 'AppendPdfTitleVariable

    Private Sub AppendPdfAuthorVariable(sender As Object, e As EventArgs) Handles _
    ddlPDFVerfasserVariables.TextChanged

        txbPDFVerfasser.Text = txbPDFVerfasser.Text & ddlPDFVerfasserVariables.SelectedItem
    End Sub 'AppendPdfAuthorVariable
    Private Sub AppendPdfSubjectVariable(sender As Object, e As EventArgs) Handles _
    ddlPDFThemaVariables.TextChanged

        txbPDFThema.Text = txbPDFThema.Text & ddlPDFThemaVariables.SelectedItem
    End Sub 'AppendPdfSubjectVariable


    Private Sub AppendPdfKeywordsVariable(sender As Object, e As EventArgs) Handles _
    ddlPDFStichwoerterVariables.TextChanged
        ' While PDF/A is checked, a keyword selection is ignored and the box keeps its text; the
        ' title, author and subject handlers have no such check.
        If chbMakePDFA.Checked = False Then
            txbPDFStichwoerter.Text = txbPDFStichwoerter.Text & ddlPDFStichwoerterVariables.SelectedItem
        End If
    End Sub 'AppendPdfKeywordsVariable

    Private Sub AppendEmailAttachmentFolderVariable(sender As Object, e As EventArgs) Handles _
    ddlVarEmailSaveAttachmentsInSeperateFolderName.TextChanged

        ' The statement continues onto the next line; the attachment folder name gets the same
        ' append as the other handlers.
        txbEmailSaveAttachmentsInSeperateFolderName.Text = txbEmailSaveAttachmentsInSeperateFolderName.Text _
    & ddlVarEmailSaveAttachmentsInSeperateFolderName.SelectedItem

    End Sub 'AppendEmailAttachmentFolderVariable
    Private Sub AppendChangeEmailSubjectVariable(sender As Object, e As EventArgs) Handles _
    ddlChangeEmailSubjectTo.TextChanged

        ' Appends to the replacement email subject text.
        txbChangeEmailSubjectTo.Text = txbChangeEmailSubjectTo.Text & ddlChangeEmailSubjectTo.SelectedItem

    End Sub 'AppendChangeEmailSubjectVariable

    Private Sub AppendMetafileStorePathVariable(sender As Object, e As EventArgs) Handles _
    ddlMetaFileStoreVariables.TextChanged

        ' The metafile store path gets placeholders appended at the end, unlike the metafile text,
        ' which inserts at the caret.
        txbMetafileStorePath.Text = txbMetafileStorePath.Text & ddlMetaFileStoreVariables.SelectedItem
    End Sub


    Private Sub AppendEmailFromVariable(sender As Object, e As EventArgs) Handles _
    ddlVariablesEmailVon.TextChanged

        ' The From, To, CC, BCC, subject and body boxes each take placeholders from their own
        ' dropdown by appending.
        txbEmailVon.Text = txbEmailVon.Text & ddlVariablesEmailVon.SelectedItem
    End Sub 'AppendEmailFromVariable
    Private Sub AppendEmailToVariable(sender As Object, e As EventArgs) Handles _
    ddlVariablesEmailAn.TextChanged

        txbEmailAn.Text = txbEmailAn.Text & ddlVariablesEmailAn.SelectedItem
    End Sub 'AppendEmailToVariable
    Private Sub AppendEmailCcVariable(sender As Object, e As EventArgs) Handles _
    ddlVariablesEmailCC.TextChanged

        txbEmailCC.Text = txbEmailCC.Text & ddlVariablesEmailCC.SelectedItem
    End Sub 'AppendEmailCcVariable

    Private Sub AppendEmailBccVariable(sender As Object, e As EventArgs) Handles _
    ddlVariablesEmailBCC.TextChanged

        txbEmailBCC.Text = txbEmailBCC.Text & ddlVariablesEmailBCC.SelectedItem
    End Sub 'AppendEmailBccVariable

    Private Sub AppendEmailSubjectVariable(sender As Object, e As EventArgs) Handles _
    ddlVariablesEmailBetreff.TextChanged

        txbEmailBetreff.Text = txbEmailBetreff.Text & ddlVariablesEmailBetreff.SelectedItem
    End Sub 'AppendEmailSubjectVariable
    Private Sub AppendEmailBodyVariable(sender As Object, e As EventArgs) Handles _
    ddlVariablesEmailBody.TextChanged

        txbEmailBody.Text = txbEmailBody.Text & ddlVariablesEmailBody.SelectedItem
    End Sub 'AppendEmailBodyVariable
    Private Sub AppendPrintCopiesVariable(sender As Object, e As EventArgs) Handles _
    ddlPrintCopies.TextChanged

        ' Unlike the other handlers, this replaces the box's text with the selection, so the
        ' copies box holds only the latest choice.
        txbPrintCopies.Text = ddlPrintCopies.SelectedItem

    End Sub 'AppendPrintCopiesVariable


End Class
