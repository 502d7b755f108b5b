' Event handlers on the main form that point the application at a database server, switch slave
' mode and its theme, open helper windows, keep option controls in step, start or stop a service
' and rebuild the variable lists in dropdowns. They share form-level state such as Anzeigesprache,
' IsSlaveServer, AddBarcodeStamp, DB_IP, DB_Port and chatGptVars. The server setup tries the new
' address first. It falls back to the stored address if that fails, and it writes to the registry
' only after both connecting and authenticating succeed. Several handlers have empty Catch blocks,
' so a failure there shows no message.
Imports System.IO
Imports System.Data.SqlClient
Imports LicenseSpring
Imports System.Net.Mail
Imports Google.Apis.Drive.v3
Imports GdPicture14


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Asks for host and port in the current display language, tries them through _ipaApi, and
    ''' saves them only on full success.
    ''' </summary>
    Private Sub ConfigureMasterServer(sender As Object, e As EventArgs) Handles ThisIsAMasterServerToolStripMenuItem.Click
        Try

            Dim ip As String

            Select Case Anzeigesprache

                Case "DE"
                    ip = InputBox("Geben Sie die IP-Adresse oder den Namen des Datenbankservers ein.", "Hinweis")
                Case Else
                    ip = InputBox("Please enter the IP address or the name of the database server .", "Note")

            End Select

            Dim port As String

            Select Case Anzeigesprache

                Case "DE"
                    port = InputBox("Geben Sie die Port des Datenbankservers ein.", "Hinweis")
                Case Else
                    port = InputBox("Geben Sie die Port des Datenbankservers ein.", "Note")

            End Select


            ' Only the host is checked, and Cancel in InputBox returns an empty string, so
            ' cancelling the first prompt aborts. An empty port still goes through.
            If ip = "" Then
                Exit Sub
            End If

            ' If the new address cannot be reached, the stored DB_IP/DB_Port are applied again so
            ' the form keeps working against the previous server.
            Dim connected As Boolean = _ipaApi.SetLocalDB(ip, port, True)
            If connected = False Then
                _ipaApi.SetLocalDB(DB_IP, DB_Port, False)
            End If

            ' AndAlso means Authenticate runs only once the new server is connected. If a registry
            ' write under HKLM throws, the empty Catch skips the label, log and message.
            If connected AndAlso _ipaApi.Authenticate(username, password) Then
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ipa-server", "db_ip", ip)
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ipa-server", "db_port", port)
                ThisIsAMasterServerToolStripMenuItem.Text = "Master Server " + ip + ":" + port
                Logging("Neue Serveradresse geändert: " + ip + ":" + port + ", neue Authentikation erfolgreich.", 2, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Select Case Anzeigesprache

                    Case "DE"
                        ip = MsgBox("Serveradresse geändert.")
                    Case Else
                        ip = MsgBox("Server address changed.")
                End Select

            Else

                ' This branch covers both failures. After a failed login the new address stays set
                ' in _ipaApi, because the fallback above only runs when connecting failed.
                Select Case Anzeigesprache

                    Case "DE"
                        ip = MsgBox(("Neue Serveradresse geändert, aber neue Authentikation fehlgeschlagen oder Datenbank nicht erreichbar. Bitte versuchen Sie es erneut"))

                    Case Else
                        ip = MsgBox("New server address changed, but new authentication failed or database not reachable. Please try again")

                End Select

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Flips IsSlaveServer, mirrors it in the menu check mark and in lblmaster, then rewrites
    ''' theming.ini so that slave mode uses Dark and master mode uses Default.
    ''' </summary>
    Private Sub ToggleSlaveServer(sender As Object, e As EventArgs) Handles ThisIsASlaveServerToolStripMenuItem.Click
        Dim text As String
        Try
            If IsSlaveServer = True Then
                ThisIsASlaveServerToolStripMenuItem.Checked = False
                IsSlaveServer = False
                lblmaster.Text = ""
            Else
                ThisIsASlaveServerToolStripMenuItem.Checked = True
                IsSlaveServer = True
                lblmaster.Text = DB_IP.ToString & vbNewLine & DB_Port
            End If

            ' Replace matches only the exact text "Theme = Default" or "Theme = Dark". A missing
            ' file throws after the flag has already been toggled, and the error is swallowed.
            text = My.Computer.FileSystem.ReadAllText(appPath & "theming.ini")
            If IsSlaveServer = True Then
                text = text.Replace("Theme = Default", "Theme = Dark")
            Else
                text = text.Replace("Theme = Dark", "Theme = Default")
            End If

            File.WriteAllText(appPath & "theming.ini", text)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds "cmd.exe /K|/C command arguments". /K leaves the console open and /C closes it when
    ''' done. The caller is not made to wait, and values with spaces must be quoted by the caller.
    ''' </summary>
    Public Shared Sub RunCommandCom(command As String, arguments As String, permanent As Boolean)
        Dim p As Process = New Process()
        Dim pi As ProcessStartInfo = New ProcessStartInfo()
        pi.Arguments = " " + If(permanent = True, "/K", "/C") + " " + command + " " + arguments
        pi.FileName = "cmd.exe"
        p.StartInfo = pi
        p.Start()
    End Sub

    ''' <summary>
    ''' Opens the certificate form without blocking, and marks the button and menu item as present
    ''' at once, whatever is done in that form.
    ''' </summary>
    Private Sub OpenDigitalCertificate(sender As Object, e As EventArgs) Handles btnDigitalCertificate.Click, DigitalCertificateExistsToolStripMenuItem.Click
        DigitalCertificate.Show()
        btnDigitalCertificate.BackColor = Color.Green
        btnDigitalCertificate.Text = "Zertifikat"
        DigitalCertificateExistsToolStripMenuItem.Checked = True
        DigitalCertificateExistsToolStripMenuItem.Text = "Zertifikat"
    End Sub

    ''' <summary>
    ''' The insert-before-first and insert-after-last choices are unavailable while digital signing
    ''' is checked and come back when it is unchecked.
    ''' </summary>
    Private Sub OnDigitalSignChanged(sender As Object, e As EventArgs) Handles chbdsDigitalSign.CheckedChanged
        If chbdsDigitalSign.Checked = True Then
            rdbFileExistInsertAfterLast.Enabled = False
            rdbFileExistInsertBeforeFirst.Enabled = False
        Else
            rdbFileExistInsertAfterLast.Enabled = True
            rdbFileExistInsertBeforeFirst.Enabled = True
        End If
    End Sub

    Private Sub OnChangeFileOwnerChanged(sender As Object, e As EventArgs) Handles ddlChangeFileOwner.TextChanged
        Try
            ' Copies the chosen owner into the text box. Failures are logged at level "1" with the
            ' method name.
            txbChangeFileOwner.Text = ddlChangeFileOwner.SelectedItem
        Catch ex As Exception
            Logging("Error while setting Change File owner string: " & ex.Message, "1", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub OnAddBarcodeStampChanged(sender As Object, e As EventArgs) Handles chbAddBarcodeStamp.CheckedChanged
        Try
            If chbAddBarcodeStamp.Checked = True Then
                AddBarcodeStamp = True
            Else
                AddBarcodeStamp = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends the chosen variable token to the end of the existing value rather than replacing it,
    ''' so each selection adds one more token.
    ''' </summary>
    Private Sub AppendBarcodeStampVar(sender As Object, e As EventArgs) Handles ddlAddBarcodeStampVar.TextChanged
        Try
            txbAddBarcodeStampValue.Text = txbAddBarcodeStampValue.Text & ddlAddBarcodeStampVar.SelectedItem
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the regex tester non-modally and prefills it with the current read-string pattern.
    ''' </summary>
    Private Sub OpenRegexTest(sender As Object, e As EventArgs) Handles btnTestString.Click

        STRING_Regex_Test.Show()
        STRING_Regex_Test.txbRegexPattern.Text = txbReadStringRegEx.Text

    End Sub

    ''' <summary>
    ''' A double-click starts a stopped service and stops a running one. Any other status leaves it
    ''' alone.
    ''' </summary>
    Private Sub RefreshServiceStatus(sender As Object, e As EventArgs) Handles lblServiceStatus.MouseDoubleClick
        Try
            If ServiceStatus() = "Stopped" Then
                ServiceStart(True)
            Else
                If ServiceStatus() = "Running" Then
                    ServiceStop()
                End If
            End If
        Catch ex As Exception

        End Try
        ' Reads the status again for the label. Every status except "Stopped" shows as aktiv, and
        ' an exception shows unbekannt.
        Try
            If ServiceStatus() = "Stopped" Then
                lblServiceStatus.Text = "inaktiv"
                lblServiceStatus.ForeColor = Color.Red
            Else
                lblServiceStatus.Text = "aktiv"
                lblServiceStatus.ForeColor = Color.Green
            End If
        Catch ex As Exception
            lblServiceStatus.Text = "unbekannt"
            lblServiceStatus.ForeColor = Color.Red
        End Try
    End Sub

    ''' <summary>
    ''' Each time any of these dropdowns is entered, every {…} item is removed and chatGptVars is
    ''' added back, so braced items that are not in chatGptVars also disappear.
    ''' </summary>
    Private Sub ApplyChatGptDoctypes(sender As Object, e As EventArgs) Handles ddlFileNameVariables.Enter, ddlStorePathVariables.Enter, ddlMetaFileTextVariables.Enter, ddlScanlogVariables.Enter, ddlMetaFileStoreVariables.Enter, ddlVariablesEmailBetreff.Enter, ddlVariablesEmailBody.Enter, ddlVariablesEmailAn.Enter, ddlVariablesEmailCC.Enter, ddlVariablesEmailBCC.Enter, ddlStampVariables.Enter, ddlFaxNumber.Enter, ddlFaxEmailTo.Enter, ddlESMVariables.Enter, ddlPDFStichwoerterVariables.Enter, ddlPDFThemaVariables.Enter, ddlPDFVerfasserVariables.Enter, ddlPDFTitelVariables.Enter, ddlAddBarcodeStampVar.Enter
        Try
            Dim foundVars As New List(Of Object)
            ' The matches are collected first because removing items while enumerating Items would
            ' throw.
            For Each candidate In sender.Items
                If (candidate.ToString.StartsWith("{") AndAlso candidate.ToString.EndsWith("}")) Then
                    foundVars.Add(candidate)
                End If
            Next

            For Each item In foundVars
                sender.Items.Remove(item)
            Next

            For Each item In chatGptVars
                ' The Contains check keeps a value from being added twice when chatGptVars repeats
                ' it.
                If Not sender.Items.contains(item) Then
                    sender.Items.Add(item)
                End If
            Next

            ' {GPTDOC} is braced, so it is removed on every entry and added back only while
            ' doctype recognition is checked. Unchecking takes effect the next time a list is
            ' entered.
            If chbChatGtpRecognizeDoctype.Checked AndAlso Not sender.Items.contains("{GPTDOC}") Then
                sender.Items.Add("{GPTDOC}")
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
