' Handles clicks on the folder tree's context menu by comparing the clicked item's text against
' the German and English labels from the language pack, so the same item is found whichever
' language the menu shows. The branches unassign a configuration, open a folder in the shell,
' create folders, and move configurations in and out of .arl archives. Export and import stage
' files in an ipaTempExport folder under the system temp path, which is wiped before use and
' deleted afterwards. Any exception is reported in a message box.
Imports System.IO
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub FolderMenuItem_Click(sender As Object, e As EventArgs)

        Try
            ' For menu items, ToString gives the item text, so each Case lists both language
            ' variants of a label and the branch runs for either one.
            Select Case sender.ToString
                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("FolderImportZuordnen", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("FolderImportZuordnen", "Englisch")
                    ' Unassigns the configuration from the folder, then clears the progress label
                    ' and hides the configuration panel.
                    DeleteFolderConfig(Nothing, Nothing, True)
                    ' Both branches clear the label; if Anzeigesprache matches neither language
                    ' name, the label keeps its text.
                    Select Case Anzeigesprache
                        Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Deutsch")
                            lblProzess.Text = ""
                        Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Englisch")
                            lblProzess.Text = ""
                    End Select

                    pnlConfiguations.Visible = False
                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ZeigeImOrdner", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ZeigeImOrdner", "Englisch")
                    ' TreeNode.FullPath joins node texts with the tree's path separator, so this
                    ' works as a filesystem path only because the root node's text is a real
                    ' directory path.
                    System.Diagnostics.Process.Start(tvwFolder.SelectedNode.FullPath)
                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("AddOrdner", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("AddOrdner", "Englisch")
                    ' The name is untyped; if the box is cancelled, InputBox returns an empty
                    ' string and the path ends in a backslash, so CreateDirectory targets the
                    ' existing parent.
                    Dim name
                    Select Case Anzeigesprache
                        Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Deutsch")
                            name = InputBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Bitte_Namen_eingeben", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Ordner_erstellen", "Deutsch"))
                        ' Any language other than German gets the English prompt here, unlike the
                        ' message boxes below, which match only the two language names.
                        Case Else
                            name = InputBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Bitte_Namen_eingeben", "Englisch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Ordner_erstellen", "Englisch"))

                    End Select

                    ' Creates the folder directly under the root node, then reloads the root's
                    ' children so the new folder appears in the tree.
                    Directory.CreateDirectory(tvwFolder.Nodes(0).FullPath + "\" & name)
                    LoadSubfolders(tvwFolder.Nodes(0))
                    pnlConfiguations.Visible = False
                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("AddOrdnerKlein", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("AddOrdnerKlein", "Englisch")
                    Dim name
                    Select Case Anzeigesprache
                        Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Deutsch")
                            name = InputBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Bitte_Namen_eingeben", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Ordner_erstellen", "Deutsch"))
                        Case Else
                            name = InputBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Bitte_Namen_eingeben", "Englisch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Ordner_erstellen", "Englisch"))

                    End Select

                    ' Same as the root case, but the new folder goes under the selected node and
                    ' only that node's children are reloaded.
                    Directory.CreateDirectory(tvwFolder.SelectedNode.FullPath + "\" & name)
                    LoadSubfolders(tvwFolder.SelectedNode)
                    pnlConfiguations.Visible = False
                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ExportTemplate", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ExportTemplate", "Englisch")
                    Dim save As New FolderBrowserDialog
                    If save.ShowDialog() <> DialogResult.OK Then Exit Sub
                    ' The configuration name is the last path segment with any extension removed:
                    ' "C:\Watch\Invoices" gives "Invoices", and "C:\Watch\Orders.v2" gives
                    ' "Orders".
                    Dim configurationname = Path.GetFileNameWithoutExtension(tvwFolder.SelectedNode.FullPath.ToString)


                    ' Removes an older archive of the same name so the zip step writes a fresh
                    ' file.
                    If File.Exists(save.SelectedPath + "\" + configurationname + ".arl") Then
                        File.Delete(save.SelectedPath + "\" + configurationname + ".arl")
                    End If

                    ' Wiping and recreating the staging folder makes sure the archive holds only
                    ' this export.
                    If Directory.Exists(Path.GetTempPath + "\ipaTempExport") Then
                        Directory.Delete(Path.GetTempPath + "\ipaTempExport", True)
                    End If
                    If Not Directory.Exists(Path.GetTempPath + "\ipaTempExport") Then
                        Directory.CreateDirectory(Path.GetTempPath + "\ipaTempExport")
                    End If
                    ' Exports the configuration held in selectedConfiguration, not one looked up
                    ' from the node, into a subfolder named after the configuration.
                    _ipaApi.ExportConfiguration(selectedConfiguration.ID, Path.GetTempPath + "\ipaTempExport\" + configurationname)

                    ' Called with a source folder and a target file, ZipAndUnzip packs; a failed
                    ' pack shows no message.
                    If FilesystemFunctions.ZipAndUnzip(Path.GetTempPath + "\ipaTempExport", "arl", save.SelectedPath + "\" + configurationname + ".arl", "").Success = True Then

                        Select Case Anzeigesprache
                            Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Deutsch")
                                MsgBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Configuration_exportiert", "Deutsch"))
                            Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Englisch")
                                MsgBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Configuration_exportiert", "Englisch"))
                        End Select
                    End If
                    ' The staging folder is removed whether or not packing succeeded.
                    Directory.Delete(Path.GetTempPath + "\ipaTempExport", True)

                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ImportTemplate", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ImportTemplate", "Englisch")
                    Dim import As New OpenFileDialog
                    import.Filter = "ARL (*.arl)|*.arl"
                    import.Multiselect = False

                    If import.ShowDialog() <> DialogResult.OK Then Exit Sub


                    If Directory.Exists(Path.GetTempPath & "\ipaTempExport") Then
                        Directory.Delete(Path.GetTempPath & "\ipaTempExport", True)
                    End If
                    If Not Directory.Exists(Path.GetTempPath + "\ipaTempExport") Then
                        Directory.CreateDirectory(Path.GetTempPath + "\ipaTempExport")
                    End If

                    ' Called with an archive and an extraction folder, ZipAndUnzip unpacks;
                    ' nothing is imported if unpacking fails.
                    If FilesystemFunctions.ZipAndUnzip(import.FileName, "arl", "", Path.GetTempPath + "\ipaTempExport\").Success = True Then
                        ' An ID of 0 means no configuration is loaded; otherwise the current one
                        ' is deleted, so the import replaces it.
                        If Not selectedConfiguration.ID = 0 Then
                            _ipaApi.DeleteConfigAlt(selectedConfiguration.ID)
                        End If
                        ' Expects the extracted content in a subfolder named after the archive
                        ' file: "Invoices.arl" is read from ipaTempExport\Invoices, which is the
                        ' name export gives the staged subfolder.
                        _ipaApi.ImportConfiguration(tvwFolder.SelectedNode.FullPath.ToString, Path.GetTempPath + "\ipaTempExport\" + Path.GetFileNameWithoutExtension(import.FileName))

                        Select Case Anzeigesprache
                            Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Deutsch")
                                MsgBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Configuration_importiert", "Deutsch"))
                            Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Englisch")
                                MsgBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Configuration_importiert", "Englisch"))
                        End Select

                    End If
                    Directory.Delete(Path.GetTempPath & "\ipaTempExport", True)
                Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ExportAllToFolder", "Deutsch"), NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ExportAllToFolder", "Englisch")

                    ' Starts true and is cleared by the first failed pack; the AndAlso test keeps
                    ' it false for the rest of the loop.
                    Dim success As Boolean = True
                    Dim folder As New FolderBrowserDialog
                    If folder.ShowDialog() <> DialogResult.OK Then Exit Sub
                    For Each konf As C2PDF_Konfig_AltObject In _ipaApi.GetAllConfigs_alt
                        ' Skips configurations whose watched folder contains the "not assigned"
                        ' text in the current display language.
                        If konf.FolderToWatch.Contains(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("nicht_zugeordnet", Anzeigesprache)) = False Then
                            Dim configurationname = Path.GetFileNameWithoutExtension(konf.FolderToWatch)
                            ' Gives the path below the tree root: with root "C:\Watch" and watched
                            ' folder "C:\Watch\A\Invoices", subFolder is "\A\Invoices", and the
                            ' archive becomes SelectedPath\A\Invoices\Invoices.arl.
                            Dim subFolder = konf.FolderToWatch.Replace(tvwFolder.Nodes(0).FullPath, "")

                            If Not Directory.Exists(folder.SelectedPath + subFolder) Then
                                Directory.CreateDirectory(folder.SelectedPath + subFolder)
                            End If


                            If File.Exists(folder.SelectedPath + subFolder + "\" + configurationname + ".arl") Then
                                File.Delete(folder.SelectedPath + subFolder + "\" + configurationname + ".arl")
                            End If

                            ' Each configuration gets its own staging folder under temp plus
                            ' subFolder, wiped before use.
                            If Directory.Exists(Path.GetTempPath + subFolder + "\ipaTempExport") Then
                                Directory.Delete(Path.GetTempPath + subFolder + "\ipaTempExport", True)
                            End If
                            If Not Directory.Exists(Path.GetTempPath + subFolder + "\ipaTempExport") Then
                                Directory.CreateDirectory(Path.GetTempPath + subFolder + "\ipaTempExport")
                            End If
                            _ipaApi.ExportConfiguration(konf.ID, Path.GetTempPath + subFolder + "\ipaTempExport\" + configurationname)

                            If FilesystemFunctions.ZipAndUnzip(Path.GetTempPath + subFolder + "\ipaTempExport", "arl", folder.SelectedPath + subFolder + "\" + configurationname + ".arl", "").Success = True AndAlso Not success = False Then
                                success = True
                            Else
                                success = False
                            End If

                            ' The staging folder is deleted after every configuration, whatever
                            ' the pack result.
                            Directory.Delete(Path.GetTempPath + subFolder + "\ipaTempExport", True)

                        End If
                    Next
                    ' The confirmation appears only when every pack succeeded; on any failure no
                    ' message is shown.
                    If success = True Then
                        Select Case Anzeigesprache
                            Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Deutsch")
                                MsgBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Configurationen_exportiert", "Deutsch"))
                            Case NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Deutsch", "Englisch")
                                MsgBox(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("Configurationen_exportiert", "Englisch"))

                        End Select
                    End If
            End Select
        Catch ex As Exception
            ' An exception ends the handler here, so the remaining steps of that branch, including
            ' staging cleanup, do not run.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
