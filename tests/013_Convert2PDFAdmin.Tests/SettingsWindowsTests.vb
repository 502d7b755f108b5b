' The small settings windows of the admin program, each opened as Form1 opens it (Show) and used through its own
' buttons and handlers: the log view with its filter, the folder watcher list (watch.htm) and the signature
' certificate settings (Utilities\certificate\informazioni.gs). Files lie beside the program, as the windows name them.
Imports System.Windows.Forms
Imports Convert2PDF_Admin

Public Class SettingsWindowsTests

    Private Shared Function LogPath() As String
        ' The log path constant is read from the SMTP type by reflection and appended to the
        ' program's startup path.
        Dim constant = GetType(Form1).Assembly.GetType("Convert2PDF_Admin.SMTP").GetField("Const_logPath").GetValue(Nothing)
        Return Application.StartupPath & CStr(constant)
    End Function

    <Fact>
    Public Sub TheLogViewShowsTheLogAndFiltersItByProcessAndText()
        Dim p = LogPath()
        ' Each line has five tab-separated columns: program, time, process, an empty field, and
        ' the message.
        File.WriteAllLines(p, {
            "C2PDF" & vbTab & "01.02.2026 10:00" & vbTab & "scan013" & vbTab & "" & vbTab & "Datei invoice.pdf konvertiert",
            "C2PDF" & vbTab & "01.02.2026 10:01" & vbTab & "mail013" & vbTab & "" & vbTab & "Mail an admin gesendet",
            "C2PDF" & vbTab & "01.02.2026 10:02" & vbTab & "scan013" & vbTab & "" & vbTab & "Datei order.pdf Fehler"})
        Try
            Using v As New LoggingView()
                v.Show()
                Assert.Equal(3, v.dgv1.Rows.Count)
                ' The process list holds each process once, in order of first appearance.
                Assert.Equal({"scan013", "mail013"}, v.ddlProcess.Items.Cast(Of String)().ToArray())
                v.ddlProcess.SelectedItem = "scan013"
                ' "FEHLER" must match "Fehler", so the text filter ignores case. Together with the
                ' process filter, only the third line is left.
                v.txbSearchText.Text = "FEHLER"
                v.btnReload.PerformClick()
                Assert.Equal(1, v.dgv1.Rows.Count)
                Assert.Equal("Datei order.pdf Fehler", v.dgv1.Rows(0).Cells(4).Value)
                ' Clearing both filters and reloading brings back all three rows.
                v.ddlProcess.SelectedIndex = -1
                v.txbSearchText.Text = ""
                v.btnReload.PerformClick()
                Assert.Equal(3, v.dgv1.Rows.Count)
            End Using
        Finally
            File.Delete(p)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutALogFileTheViewStaysEmpty()
        File.Delete(LogPath())
        Using v As New LoggingView()
            v.Show()
            Assert.Equal(0, v.dgv1.Rows.Count)
            Assert.Empty(v.ddlProcess.Items)
        End Using
    End Sub

    <Fact>
    Public Sub TheFolderWatcherListIsReadFromAndWrittenBackToWatchHtm()
        Dim watch = BesideProgram("watch.htm")
        ' One watch pair per line: the input folder and the processing folder, separated by "|".
        File.WriteAllText(watch, "C:\scan\in|C:\scan\process" & Environment.NewLine)
        Try
            Using w As New FolderWatcher()
                w.Show()
                Assert.Equal("C:\scan\in", w.dgv.Rows(0).Cells(0).Value)
                Assert.Equal("C:\scan\process", w.dgv.Rows(0).Cells(1).Value)
                w.dgv.Rows.Add("D:\fax\in", "D:\fax\process")
                ' A row with no input folder. The asserted file content shows it is dropped when
                ' the list is saved.
                w.dgv.Rows.Add("", "E:\no\path")
                ' Closing the window writes the grid back to watch.htm.
                w.Close()
            End Using
            ' Empty lines, such as a trailing newline, are left out before comparing.
            Dim lines = File.ReadAllLines(watch).Where(Function(l) l <> "").ToArray()
            Assert.Equal({"C:\scan\in|C:\scan\process", "D:\fax\in|D:\fax\process"}, lines)
        Finally
            File.Delete(watch)
        End Try
    End Sub

    Private Shared Function CertificateFile() As String
        ' The folder is created first, so the window can write its store there.
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "Utilities", "certificate"))
        Return BesideProgram("Utilities\certificate\informazioni.gs")
    End Function

    <Fact>
    Public Sub TheCertificateSettingsAreSavedAndShownAgain()
        Dim store = CertificateFile()
        File.Delete(store)
        Try
            ' DialogAnswers answers the message box the save shows, and Answered counts exactly
            ' one.
            Using d As New DigitalCertificate(), answers As New DialogAnswers()
                d.Show()
                d.txbdsPfxFile.Text = "/certs/signer013.pfx"
                d.txbdsSignaturePassword.Text = "pfx-secret"
                d.chbdsSignatureWithStamp.Checked = True
                d.txbdsReason.Text = "Freigabe"
                d.txbdsSignerName.Text = "M. Muster"
                d.txbdsWidth.Text = "120"
                d.ddldsCertificationLevel.SelectedItem = "CERTIFIED_FORM_FILLING_AND_SIGNING"
                d.btnSave.PerformClick()
                Assert.Equal(1, answers.Answered)
            End Using
            ' The password must not appear in plain text in the store, yet it comes back when the
            ' window opens again.
            Assert.DoesNotContain("pfx-secret", File.ReadAllText(store))
            Using d As New DigitalCertificate()
                d.Show()
                Assert.Equal("/certs/signer013.pfx", d.txbdsPfxFile.Text)
                Assert.Equal("pfx-secret", d.txbdsSignaturePassword.Text)
                Assert.True(d.chbdsSignatureWithStamp.Checked)
                ' The width field is only shown while "signature with stamp" is checked.
                Assert.True(d.txbdsWidth.Visible)
                Assert.Equal("Freigabe", d.txbdsReason.Text)
                Assert.Equal("M. Muster", d.txbdsSignerName.Text)
                Assert.Equal("120", d.txbdsWidth.Text)
                Assert.Equal("CERTIFIED_FORM_FILLING_AND_SIGNING", d.ddldsCertificationLevel.SelectedItem)
            End Using
        Finally
            File.Delete(store)
        End Try
    End Sub

    <Fact>
    Public Sub ADamagedCertificateFileOpensTheWindowEmpty()
        Dim store = CertificateFile()
        ' Content that can't be decrypted must leave every field empty and no certification level
        ' chosen, without an error.
        File.WriteAllText(store, "not encrypted")
        Try
            Using d As New DigitalCertificate()
                d.Show()
                Assert.Equal("", d.txbdsPfxFile.Text)
                Assert.Null(d.ddldsCertificationLevel.SelectedItem)
            End Using
        Finally
            File.Delete(store)
        End Try
    End Sub

End Class
