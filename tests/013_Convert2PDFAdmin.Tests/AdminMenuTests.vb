' Main-window pickers and menu entries of the admin program, called as their buttons call them: folder and file choices
' (cancelled or answered), the counter digits examples, the template manager's start and the master-server address.
' The master-server case needs the MariaDB of 020's schema (this machine's anonymous account, as the program's start uses).
Imports System.Reflection
Imports System.Windows.Forms
Imports Convert2PDF_Admin
Imports Microsoft.Win32

''' <summary>
''' Calls Form1's private button handlers by reflection. The modal dialogs they open block the call,
''' so a WinForms timer, or DialogAnswers, cancels or answers them from inside the dialog's own
''' message loop.
''' </summary>
Public Class AdminMenuTests

    Private Shared Sub Click(f As Form1, handler As String)
        ' Every handler is called with the form as sender and EventArgs.Empty; if no handler has
        ' that name, GetMethod gives Nothing and the call throws.
        GetType(Form1).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub ACancelledFolderChoiceKeepsTheRootFolderAndThePaths()
        Dim shown = 0
        ' The timer ticks on the UI thread while ShowDialog runs its message loop, which is the
        ' only way to reach a dialog that is blocking the test.
        Using f As New Form1(), cancel As New Timer With {.Interval = 300}
            AddHandler cancel.Tick, Sub()
                                        ' ToArray takes a snapshot, because setting DialogResult
                                        ' closes the form and changes OpenForms.
                                        For Each d In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal AndAlso o.Visible).ToArray()
                                            shown += 1
                                            ' Setting DialogResult on a modal form ends its
                                            ' ShowDialog with Cancel.
                                            d.DialogResult = DialogResult.Cancel
                                        Next
                                    End Sub
            cancel.Start()
            f.txbRootfolder.Text = "C:\scan013"
            ' A child node under the root shows whether a cancelled choice rebuilds the folder
            ' tree.
            f.tvwFolder.Nodes.Add("C:\scan013").Nodes.Add("Rechnungen")
            f.txbBackup.Text = "D:\backup013"
            f.txbFinalStorePath.Text = "D:\out013"
            Click(f, "BrowseRootFolder")
            Click(f, "BrowseBackupFolder")
            Click(f, "ChooseFinalStorePath")
            ' One dialog for each of the three handlers, each one cancelled.
            Assert.Equal(3, shown)
            Assert.Equal("C:\scan013", f.txbRootfolder.Text)
            Assert.Equal("Rechnungen", f.tvwFolder.Nodes(0).Nodes(0).Text)
            Assert.Equal("D:\backup013", f.txbBackup.Text)
            Assert.Equal("D:\out013", f.txbFinalStorePath.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ANegativeCounterDigitsCountShowsOneDigit()
        Using f As New Form1()
            f.txbFolderCounterDigits.Text = "4"    ' the first entry finds the digit fields empty and sets them all to 1
            f.txbFolderCounterDigits.Text = "3"
            ' Three digits give the example "001".
            Assert.Equal("001", f.lblFolderCounterDigitsExample.Text)
            f.txbFolderCounterDigits.Text = "-3"
            ' A negative count gives a single digit, "1".
            Assert.Equal("1", f.lblFolderCounterDigitsExample.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TheImageDatabaseFileIsChosenInAFileDialog()
        ' A unique file in the temp folder that already exists, so the file dialog accepts the
        ' typed path.
        Dim db = Path.Combine(Path.GetTempPath(), "images013_" & Guid.NewGuid().ToString("N") & ".trnz")
        File.WriteAllText(db, "trnz")
        Try
            ' DialogAnswers types the full path into the file dialog's name box and presses Open.
            Using f As New Form1(), answers As New DialogAnswers(db)
                Click(f, "BrowseImageDbClick")
                Assert.Equal(1, answers.Answered)
                Assert.Equal(db, f.txbTemplateManagerImageDB.Text)
            End Using
        Finally
            File.Delete(db)
        End Try
    End Sub

    <Fact>
    Public Sub TheTemplateManagerGetsTheTrainingPathAsItsFourthArgument()
        ' a stand-in for sellenex_Template.exe in the working folder, where the start finds it: it writes down its arguments
        Dim tool = Path.Combine(Environment.CurrentDirectory, "sellenex_Template.exe")
        Dim args = Path.Combine(Environment.CurrentDirectory, "sellenex_Template.args")
        ' A shell script that prints each argument on its own line into the args file; chmod makes
        ' it executable.
        File.WriteAllText(tool, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > """ & args & """" & vbLf)
        Diagnostics.Process.Start("chmod", "+x """ & tool & """").WaitForExit()
        ' Removes output from an earlier run, so the wait below sees only this start.
        File.Delete(args)
        Try
            Using f As New Form1()
                f.txbTemplateManagerTemplateDB.Text = "/tm013/db/template.db"
                f.txbTemplateManagerDoctypeDB.Text = "/tm013/db/doctype.db"
                f.txbTemplateManagerImageDB.Text = "/tm013/db/images.trnz"
                f.txbTemplateManagerTrainingspfad.Text = "/tm013/training"
                Click(f, "LaunchTemplateManager")
            End Using
            ' The tool runs as its own process: this polls up to 50 × 100 ms = 5 s, until the file
            ' exists and ends in a line feed.
            For i = 1 To 50
                If File.Exists(args) AndAlso File.ReadAllText(args).EndsWith(vbLf) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.True(File.Exists(args), "the template manager was not started")
            ' The training path comes with a backslash added: "/tm013/training" becomes
            ' "/tm013/training\".
            Assert.Equal({"/tm013/db/template.db", "/tm013/db/doctype.db", "/tm013/db/images.trnz", "/tm013/training\"}, File.ReadAllLines(args))
        Finally
            File.Delete(tool)
            File.Delete(args)
        End Try
    End Sub

    <Fact>
    Public Sub AnUnreachableMasterServerIsNeitherStoredNorReportedAsChanged()
        Dim name = "c2pdf013_" & Guid.NewGuid().ToString("N")
        ' Sql returns the new account's id, which is needed for the cleanup in Finally.
        Dim account = ConfigurationTests.Sql("INSERT INTO accounts (accountname, password) VALUES (@p0, @p1)", name, ConfigurationTests.Sha512("pw013"))
        Const key = "HKEY_LOCAL_MACHINE\SOFTWARE\ipa-server"
        ' Saved so that the test can show the registry port was left unchanged.
        Dim storedPort = Registry.GetValue(key, "db_port", Nothing)
        Try
            Using f As New Form1(), answers As New DialogAnswers("127.0.0.1", "1")
                ' the database the program is connected to (the registry's address, as at its start) and its log-in
                f.DB_IP = "127.0.0.1"
                f.DB_Port = "3306"
                ' The form's private log-in fields, which it uses to log in again at the new
                ' address.
                GetType(Form1).GetField("username", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, name)
                GetType(Form1).GetField("password", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, "pw013")
                Dim menuText = f.ThisIsAMasterServerToolStripMenuItem.Text
                Click(f, "ConfigureMasterServer")
                Assert.Equal(3, answers.Answered)
                Assert.Equal(menuText, f.ThisIsAMasterServerToolStripMenuItem.Text)
                ' Shown.Last() is the text of the last message box answered.
                Assert.StartsWith("New server address changed, but new authentication failed or database not reachable", answers.Shown.Last())
                Assert.Equal(storedPort, Registry.GetValue(key, "db_port", Nothing))
            End Using
        Finally
            ConfigurationTests.Sql("DELETE FROM accounts WHERE id = @p0", account)
            ' Runs only if port "1" was stored anyway; it then removes both values so later runs
            ' start from the registry as it was.
            If CStr(Registry.GetValue(key, "db_port", Nothing)) = "1" Then
                Registry.LocalMachine.OpenSubKey("SOFTWARE\ipa-server", True).DeleteValue("db_port")
                Registry.LocalMachine.OpenSubKey("SOFTWARE\ipa-server", True).DeleteValue("db_ip")
            End If
        End Try
    End Sub

End Class
