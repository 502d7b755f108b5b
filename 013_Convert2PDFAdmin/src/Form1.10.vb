' Clears a folder's configuration and saves its mailbox settings, sharing form state such as
' selectedConfiguration, SelectedFolder, ConfigListe and EmailboxenListe with the rest of Form1.
' DeleteFolderConfig asks for confirmation, removes the selected configuration record through
' _ipaApi and deletes the fixed config files in SelectedFolder. It then reloads the
' configurations, resets the form and can optionally remove the watched directory.
' SaveEmailSettings builds a mailbox record from the form, stores its filter options as JSON and
' either updates the matching mailbox or replaces all mailboxes of the configuration with one new
' entry.
Option Explicit On

Imports System.IO
Imports Newtonsoft.Json
Imports ipa_api
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo
Imports pelvozo.logging
Imports pelvozo.security

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' When raised by the Click event, deleteDirectory keeps its default False, so the directory is
    ''' only removed when this method is called directly with True.
    ''' </summary>
    Private Sub DeleteFolderConfig(sender As Object, e As EventArgs, Optional deleteDirectory As Boolean = False) Handles imgDeleteConfig.Click
        Try
            ' Meldung, dass diese Konfigurrationsdatei geändert wird 
            Dim Yes_or_No As Boolean = False

            ' If Anzeigesprache is neither "DE" nor "EN", no dialog is shown, Yes_or_No stays
            ' False and the method exits without deleting anything.
            Select Case Anzeigesprache
                Case "DE"
                    If MsgBox("Do you want to update this Config ? <br> COMM_WARNING_SAVE_ALTERNATIVE_CONFIG_FILE_TO_SERVER", MsgBoxStyle.OkCancel, "COMM_Config_DE") = MsgBoxResult.Ok Then
                        Yes_or_No = True
                    End If
                Case "EN"
                    If MsgBox("Do you want to update this Config ?", MsgBoxStyle.OkCancel, "COMM_Config_DE") = MsgBoxResult.Ok Then
                        Yes_or_No = True
                    End If
            End Select

            If Yes_or_No = False Then
                Exit Sub
            End If

            Dim olddirectory As String = ""
            ' The stored record is deleted only when a configuration is selected and has a watched
            ' folder; that folder is kept in olddirectory for the optional directory removal
            ' further down.
            If Not IsNothing(selectedConfiguration) AndAlso Not selectedConfiguration.FolderToWatch = "" Then
                _ipaApi.DeleteConfigAlt(selectedConfiguration.ID)
                olddirectory = selectedConfiguration.FolderToWatch
            End If

            ' These fixed names, plus "param", make up the seven files removed from
            ' SelectedFolder; any file that does not exist is skipped.
            Dim configfilemain = SelectedFolder & "\config"
            Dim configfileemail = SelectedFolder & "\email"
            Dim configfileemailtempl = SelectedFolder & "\emailtempl"
            Dim configfiletemp = SelectedFolder & "\temp"
            Dim configfilewatch = SelectedFolder & "\watch"
            Dim configfileextra = SelectedFolder & "\extra"

            If File.Exists(SelectedFolder & "\param") Then
                File.Delete(SelectedFolder & "\param")
            End If

            If File.Exists(configfilemain) Then
                File.Delete(configfilemain)
            End If
            If File.Exists(configfileemail) Then
                File.Delete(configfileemail)
            End If
            If File.Exists(configfileemailtempl) Then
                File.Delete(configfileemailtempl)
            End If
            If File.Exists(configfiletemp) Then
                File.Delete(configfiletemp)
            End If
            If File.Exists(configfilewatch) Then
                File.Delete(configfilewatch)
            End If
            If File.Exists(configfileextra) Then
                File.Delete(configfileextra)
            End If

            ' Every configuration without a watched folder is loaded into the form and the UI is
            ' switched to the "no config" state; if several match, each overwrites
            ' selectedConfiguration, so the last one stays selected.
            ConfigListe.Clear()
            ConfigListe = _ipaApi.GetAllConfigs_alt()
            For Each configline In ConfigListe

                If configline.FolderToWatch = "" Then
                    selectedConfiguration = configline
                    'Import the Settings from a selected Configfile to the Config-Datagrid
                    LoadConfigToForm(selectedConfiguration)
                    txbLastFoundConfigFile.Text = ""
                    imgConfig.Visible = False
                    imgNoConfig.Visible = True
                    imgDeleteConfig.Visible = True
                    lblConfig.Visible = False
                    lblNoConfig.Visible = True
                    btnSpeichernSubFolder.Visible = True
                End If
            Next

            lstWatchedFolder.Items.Clear()
            txbWatchedFolderToAdd.Text = ""

            If Not deleteDirectory Then
                Exit Sub
            End If

            ' Den alten Ordner entfernen, bei Änderung von Konfigurationen, bei Änderung in der Ordnerstruktur

            If String.IsNullOrEmpty(olddirectory) Then olddirectory = tvwFolder.SelectedNode.FullPath
            If Not Directory.Exists(olddirectory) Then
                Exit Sub
            End If

            Try
                ' Directory.Delete without the recursive flag only removes an empty directory; a
                ' non-empty or locked one throws, shows the message below and skips the tree
                ' reload.
                System.IO.Directory.Delete(olddirectory)
                Call LoadSubfolders(tvwFolder.TopNode)
            Catch ex As Exception
                Select Case Anzeigesprache
                    Case "DE"
                        MsgBox("Can't delete directory with its containing files, maybe some files are locked.")
                    Case "EN"
                        MsgBox("Can't delete directory with its containing files, maybe some files are locked.")
                End Select

            End Try

        Catch ex As Exception
            ' Any other failure in the handler is logged rather than passed to the caller.
            Logging("Error at clicking btnSpeichernSubFolder: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Success and ResultMessage report the outcome; an exception sets HasException and
    ''' ExceptionMessage instead and leaves Success unset.
    ''' </summary>
    Private Function SaveEmailSettings() As OperationalResult(Of String)
        SaveEmailSettings = New OperationalResult(Of String)

        Try
            EmailboxenListe = Nothing

            ' Get a list of all email boxes assigned to the selectedConfiguration.Id = idAlt -> like a selected user
            EmailboxenListe = _ipaApi.GetAllEmailByConfID(selectedConfiguration.ID)

            ' The count is held in an Object, so the later comparisons and the decrement are late
            ' bound; the count is also needed for the final check after adding.
            Dim selectedEmails As Object = EmailboxenListe.Count

            Dim selectedMailAccounts As New ipa_api.sellenex.ipadbconnect.objects.Email_AltObject

            ' A mailbox matches on username and server; with no match, the freshly created object
            ' is filled and later added as a new entry.
            If selectedEmails > 0 Then
                For Each mailers In EmailboxenListe
                    If mailers.Username = txbUser.Text AndAlso mailers.Server = txbMailServer.Text Then
                        selectedMailAccounts = mailers
                    End If
                Next
            End If

            selectedMailAccounts.folder = SelectedFolder
            selectedMailAccounts.username = txbUser.Text
            ' Only the AES_Encrypt form of the password is put into the record.
            selectedMailAccounts.password = AES_Encrypt(txbPass.Text, "Remove")
            selectedMailAccounts.server = txbMailServer.Text
            selectedMailAccounts.ssl = chbSSL.Checked
            ' An empty interval defaults to 3; non-numeric text makes CInt throw, which is
            ' returned as an exception result, as is an empty or non-numeric minimum attachment
            ' size.
            If txbCheckMailEveryXSeconds.Text = "" Then
                selectedMailAccounts.sleeptime = 3
            Else
                selectedMailAccounts.sleeptime = CInt(txbCheckMailEveryXSeconds.Text)
            End If
            selectedMailAccounts.nextprocess = Now
            selectedMailAccounts.lastprocess = Now
            selectedMailAccounts.deletemail = chbDeleteMailAfterProcess.Checked
            selectedMailAccounts.emailtyp = ddlServertyp.SelectedItem
            selectedMailAccounts.MinimumAttachmentSize = CInt(txbEmailAttachmentMinimumSize.Text)

            ' Checkbox values are converted to "True" or "False" strings, so the JSON becomes a
            ' flat object of string pairs, for example
            ' {"COMM_SAVE_Activate_EmailExtFilter":"True",...}.
            Dim filter = New Dictionary(Of String, String) From {
                {"COMM_SAVE_Activate_EmailExtFilter", chbEmailExtFilter_activ.Checked},
                {"CONF_EmailExtFilter_AllowedFormats", txbEmailExtFilter_AllowedFormats.Text},
                {"CONF_EmailExtFilter_WhitelistFormats", txbEmailExtFilter_WhitelistFormats.Text},
                {"CONF_EmailExtFilter_SendRefusedBackToSender", chbEmailExtFilter_SendRefusedBackToSender.Checked},
                {"CONF_EmailExtFilter_ListOfProblematicSenders", txbEmailExtFilter_ListOfProblematicSenders.Text},
                {"CONF_SaveConfig_SendBackInCaseProblematicSender", txbEmailExtFilter_SendBackInCaseProblematicSender.Text},
                {"CONF_EmailExtFilter_AddEmailsForRefused", txbEmailExtFilter_AddEmailsForRefused.Text},
                {"CONF_EmailExtFilter_RefusedSubject", txbEmailExtFilter_RefusedSubject.Text},
                {"CONF_EmailExtFilter_RefusedBody", txbEmailExtFilter_RefusedBody.Text},
                {"CONF_EmailExtFilter_MinNoAttachments", txbEmailExtFilter_MinNoAttachments.Text.Trim},
                {"CONF_EmailExtFilter_MaxNoAttachments", txbEmailExtFilter_MaxNoAttachments.Text.Trim},
                {"CONF_ThreadingGetEmailsIn_O365OAuthClientId", txbGetEmailsInProcessO365OAuthClientId.Text.Trim},
                {"CONF_ThreadingGetEmailsIn_O365OAuthToken", txbGetEmailsInProcessO365OAuthToken.Text.Trim},
                {"CONF_ThreadingGetEmailsIn_DownloadEmlMsg", chbEmailDownloadEmlMsg.Checked},
                {"CONF_ThreadingGetEmailsIn_Imap_Folder", ddlGetEmailsInProcessSelectedImapFolder.Text}
            }

            Dim jsonString As String = JsonConvert.SerializeObject(filter)

            selectedMailAccounts.Config = jsonString

            ' With an Office365 token, the server is cleared in the record and the text box before
            ' the second match loop, so that loop compares against an empty server.
            If Not String.IsNullOrEmpty(txbGetEmailsInProcessO365OAuthToken.Text) Then
                selectedMailAccounts.server = ""
                txbMailServer.Text = ""
                ddlServertyp.Text = "Office365"
                selectedMailAccounts.emailtyp = "Office365"
            End If

            Dim ForceLoop As Boolean = False

            ' A match updates that mailbox in place through SetEmail_Alt and returns immediately
            ' with "Mail changed.".
            If selectedEmails > 0 Then
                For Each mailers In EmailboxenListe
                    If mailers.Username = txbUser.Text AndAlso mailers.Server = txbMailServer.Text Then
                        ForceLoop = True
                        _ipaApi.SetEmail_Alt(selectedMailAccounts)

                        SaveEmailSettings.Success = True
                        SaveEmailSettings.ResultMessage = "Mail changed."
                        Exit Function
                    End If
                Next
            End If

            ' Without a match, every existing mailbox of the configuration is deleted and
            ' selectedEmails counts down to 0, so the configuration then holds only the new entry.
            If selectedEmails > 0 AndAlso ForceLoop = False Then
                For Each mails In EmailboxenListe
                    _ipaApi.DeleteEmail_Alt(mails.Id)
                    selectedEmails -= 1
                Next
            End If

            If ForceLoop = False Then
                ' The list is reloaded after adding so the count check below sees the stored
                ' state.
                _ipaApi.AddEmail_Alt(selectedMailAccounts, selectedConfiguration.ID)

                EmailboxenListe = Nothing
                EmailboxenListe = _ipaApi.GetAllEmailByConfID(selectedConfiguration.ID)
            End If

            ' Example: two mailboxes and no match, so both are deleted, selectedEmails goes from 2
            ' to 0, one is added and the reloaded count 1 equals 0 + 1, which is reported as
            ' success.
            If ForceLoop = False AndAlso selectedEmails + 1 = EmailboxenListe.Count Then
                SaveEmailSettings.Success = True
                SaveEmailSettings.ResultMessage = "The entry is new.\n Please check..."
                Exit Function
            Else
                SaveEmailSettings.Success = False
            End If

            ' Reached only when the count check fails, so Success stays False with this message.
            SaveEmailSettings.ResultMessage = "Error saving email"
        Catch ex As Exception
            SaveEmailSettings.HasException = True
            SaveEmailSettings.ExceptionMessage = ex.Message
        End Try
    End Function

End Class
