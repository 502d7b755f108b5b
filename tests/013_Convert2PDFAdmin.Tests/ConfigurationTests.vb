' A watched folder's processing configuration in the IPA database (konfig_alt) is read through IPA_API
' and filled into the main window (Form1.LoadConfigToForm), as a click on the folder does.
' Saving (ConfigWriteDB → AddConfigAlt) is T-SQL in 020 and does not run on MariaDB (README).
' Exporting a folder's configuration (folder menu) stops when the folder choice is cancelled.
' The root folder is written to and read from config.ini; the mail-in settings are not read again when the IMAP folder list is entered.
' Needs the MariaDB of 020's schema (database ipadb, user ipatoken) and a display (Xvfb).
Imports System.Reflection
Imports Convert2PDF_Admin
Imports MySqlConnector

Public Class ConfigurationTests

    Private Shared Function Connected(f As Form1) As Global.ipa_api.sellenex.ipadbconnect.IPA_API
        ' Reads the form's private _ipaApi and points it at ipadb as ipatoken; the assert message
        ' names the server the test needs if the connection fails.
        Dim api = CType(GetType(Form1).GetField("_ipaApi", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Global.ipa_api.sellenex.ipadbconnect.IPA_API)
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, "ipatoken", "ipatoken", "ipadb", False), "MariaDB on 127.0.0.1:3306 (ipatoken, ipadb)")
        Return api
    End Function

    Friend Shared Function Sql(text As String, ParamArray values() As Object) As Long
        ' Opens a new connection for every call; values are bound in order as @p0, @p1, ….
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipatoken;Password=ipatoken;Database=ipadb")
            con.Open()
            Using cmd As New MySqlCommand(text, con)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
                ' For an INSERT into accounts this is the new account id; callers ignore it for
                ' DELETE.
                Return cmd.LastInsertedId
            End Using
        End Using
    End Function

    Friend Shared Function Sha512(text As String) As String
        Using h = Security.Cryptography.SHA512.Create()
            ' Lowercase hex of the SHA-512 of the UTF-8 bytes: 64 bytes give 128 characters.
            Return String.Concat(h.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    <Fact>
    Public Sub AFolderConfigurationFromTheDatabaseFillsTheWindow()
        ' A unique name, so rows from other or aborted runs cannot match this test's account or
        ' folder.
        Dim name = "c2pdf013_" & Guid.NewGuid().ToString("N")
        Dim folder = "C:\c2pdf013\" & name
        Dim account = Sql("INSERT INTO accounts (accountname, password) VALUES (@p0, @p1)", name, Sha512("pw013"))
        ' _Id holds the account id as text, and ocrActive is the text "1".
        Sql("INSERT INTO konfig_alt (_Id, FolderToWatch, FilterPath, FinalStorePath, ocrActive, Regex1Pattern) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
            account.ToString(), folder, "scan", "D:\out\%date%", "1", "Nr\. (\d+)")
        Try
            Using f As New Form1()
                Dim api = Connected(f)
                Assert.True(api.Authenticate(name, "pw013"))
                ' Picks the inserted row by its folder from the configurations the API returns.
                Dim config = api.GetAllConfigs_alt().FirstOrDefault(Function(c) c.FolderToWatch = folder)
                Assert.NotNull(config)
                ' LoadConfigToForm is private, so it is called by reflection with the
                ' configuration, as a click on the folder would.
                GetType(Form1).GetMethod("LoadConfigToForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {config})
                Assert.Equal("scan", f.txbFilterPath.Text)
                Assert.Equal("D:\out\%date%", f.txbFinalStorePath.Text)
                ' An ocrActive of "1" ticks the checkbox.
                Assert.True(f.chbOcrActive.Checked)
                Assert.Equal("Nr\. (\d+)", f.txbRegexPattern1.Text)
            End Using
        Finally
            ' Runs in Finally, so the rows are removed even when an assert fails; the
            ' configuration rows go before their account.
            Sql("DELETE FROM konfig_alt WHERE FolderToWatch = @p0", folder)
            Sql("DELETE FROM accounts WHERE id = @p0", account)
        End Try
    End Sub

    <Fact>
    Public Sub CancellingTheExportFolderChoiceDeletesAndWritesNothing()
        Dim name = "c2pdf013_" & Guid.NewGuid().ToString("N")
        Dim target = "\" & name & ".arl"    ' where the export would go with no folder chosen
        ' A file with known content where the export would go: if it were deleted or rewritten,
        ' the content check below would fail.
        File.WriteAllText(target, "archive013")
        Dim shown = 0
        Try
            Using f As New Form1(), cancel As New Windows.Forms.Timer With {.Interval = 300}
                AddHandler cancel.Tick, Sub()
                                            For Each d In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(o) o.Modal AndAlso o.Visible).ToArray()
                                                shown += 1
                                                d.DialogResult = Windows.Forms.DialogResult.Cancel
                                            Next
                                        End Sub
                cancel.Start()
                ' The handler works on the selected folder node, so one is added and selected.
                f.tvwFolder.SelectedNode = f.tvwFolder.Nodes.Add(name)
                ' The sender's text is the export entry's text from the German language pack.
                Dim item As New Windows.Forms.ToolStripMenuItem(NativeSDK.Utils.LanguagePack.GetTextFromLanguage("ExportTemplate", "Deutsch"))
                GetType(Form1).GetMethod("FolderMenuItem_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {item, EventArgs.Empty})
            End Using
            ' Only the folder choice was opened, and it was cancelled.
            Assert.Equal(1, shown)
            Assert.Equal("archive013", File.ReadAllText(target))
        Finally
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub TheTextfieldBorderAndBackgroundColoursKeepTheirOwnFields()
        ' Two different colours, so a swap between the two fields would show in both directions.
        Dim config As New Global.ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject With {.Bordercolor = "0,0,255", .Backgroundcolor = "255,255,0"}
        Using f As New Form1()
            GetType(Form1).GetMethod("LoadConfigToForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {config})
            Assert.Equal("0,0,255", f.txbTextfieldBorderColor.Text)
            Assert.Equal("255,255,0", f.txbTextfieldBackgroundColor.Text)
            f.selectedConfiguration = config
            ' Copies the window's fields back into selectedConfiguration, which is the same object
            ' that was loaded above.
            f.ConfigWriteDB("")    ' fills the configuration from the window (the database write itself is T-SQL)
            Assert.Equal("0,0,255", config.Bordercolor)
            Assert.Equal("255,255,0", config.Backgroundcolor)
        End Using
    End Sub

    <Fact>
    Public Sub TheRootFolderWrittenToConfigIniIsReadBack()
        ' A unique ini file in the temp folder, removed in Finally.
        Dim ini = Path.Combine(Path.GetTempPath(), "c2pdf013_" & Guid.NewGuid().ToString("N") & ".ini")
        Try
            Using f As New Form1()
                f.txbRootfolder.Text = "D:\Scans\Eingang"
                f.ConfigWriteRootFolderToIni_v6(ini)
                ' Loading sets RootPathToWatch from the file that was just written.
                f.ConfigLoadRootFolder(ini)
                Assert.Equal("D:\Scans\Eingang", f.RootPathToWatch)
            End Using
        Finally
            File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Public Sub ClickingIntoTheImapFolderListKeepsTheTypedMailSettings()
        Dim name = "c2pdf013_" & Guid.NewGuid().ToString("N")
        Dim account = Sql("INSERT INTO accounts (accountname, password) VALUES (@p0, @p1)", name, Sha512("pw013"))
        ' The stored folder "INBOX" differs from the typed "INBOX/Rechnungen", so reading the
        ' settings again on entry would show in the assert.
        Sql("INSERT INTO settings_key_value_store (accountID, keyname, valuecontent) VALUES (@p0, 'GetEmailsInProcessSelectedImapFolder', 'INBOX')", account.ToString())
        Try
            ' Without texts, DialogAnswers only presses the confirming button of any dialog that
            ' opens.
            Using f As New Form1(), answers As New DialogAnswers()
                Assert.True(Connected(f).Authenticate(name, "pw013"))
                f.ddlGetEmailsInProcessSelectedImapFolder.Text = "INBOX/Rechnungen"
                f.txbGetEmailsInProcessFrom.Text = "scanner@example.test"
                GetType(Windows.Forms.Control).GetMethod("OnEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.ddlGetEmailsInProcessSelectedImapFolder, {EventArgs.Empty})
                Assert.Equal("INBOX/Rechnungen", f.ddlGetEmailsInProcessSelectedImapFolder.Text)
                Assert.Equal("scanner@example.test", f.txbGetEmailsInProcessFrom.Text)
            End Using
        Finally
            ' The settings row is deleted before the account it belongs to.
            Sql("DELETE FROM settings_key_value_store WHERE accountID = @p0", account.ToString())
            Sql("DELETE FROM accounts WHERE id = @p0", account)
        End Try
    End Sub

End Class
