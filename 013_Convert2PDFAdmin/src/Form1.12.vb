' Runs the admin form's whole startup sequence when the form loads, one step after another, inside
' a single outer Try. It imports and decrypts the stored database credentials, connects to the
' database with port and mode fallbacks, and authenticates, prompting for new credentials when
' needed. It then reads the license entries, which set the edition flags that drive the window
' title and the feature-deactivation calls. Last, it loads configurations, SMTP settings, flag
' files and control defaults. Because later steps read flags and fields set by earlier ones, the
' order of the blocks matters.
Imports GdPicture14
Imports System.Drawing.Color
Imports System.ServiceProcess
Imports System.IO
Imports Microsoft.Win32
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.sellenex
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Net
Imports System.Net.Mail
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports GdPicture14.MICRAlignment
Imports pelvozo
Imports LicenseSpring.LicenseAPI
Imports System.Globalization
Imports System.Security.Cryptography
Imports Google.Apis.Drive.v3.Data
Imports garnodex_adapter
Imports ipa_api
Imports NativeSDK.Settings

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub OnStartup(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The outer handler only logs, so any exception not caught by an inner Try skips every
        ' remaining step below, including the library unlock at the end.
        Try

            ' The tab page is only removed from the tab control, not disposed.
            TabControl7.TabPages.Remove(TabNewTM)

            ConfigLoadStartIni(appPath)

            ' The import file is expected to hold two parts, username then password. With any
            ' other count nothing is imported, but the file is still deleted, so it is processed
            ' at most once.
            If System.IO.File.Exists(appPath & "import_me_there") Then
                'Importing Docstore Userdata
                Dim output As String() = System.IO.File.ReadAllText(appPath & "import_me_there").Split(vbCrLf)
                ' Falls es ernsthaft eine Version kleiner gab so wiegen wir sicher das Datenpaket an Feldern ein 1.7.19
                If output.Length = 2 Then
                    ' The values are written to both hives without encryption. The HKLM copy is
                    ' read back below and passed to the decryption routine, so the import file
                    ' must already hold the encrypted form.
                    My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\ITsCom\IPAdmin\sql")
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\ITsCom\IPAdmin\sql", "username", output(0))
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\ITsCom\IPAdmin\sql", "password", output(1))
                    My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\ITSCOM\IPADMIN\sql")
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "username", output(0))
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "password", output(1))
                End If
                System.IO.File.Delete(appPath & "import_me_there")
            End If

            ' GetValue returns Nothing when the key or value is missing, which selects the default
            ' branch below.
            Dim savedUsername As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "username", Nothing)
            Dim savedPassword As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "password", Nothing)

            ' Decryption is used only when both values exist; if either one is missing, both fall
            ' back to the defaults.
            If IsNothing(savedUsername) = False AndAlso IsNothing(savedPassword) = False Then
                'Usernames and Passwords are set
                username = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(savedUsername, "1t5c0Mit1pl4dmisc49")
                ' Each value has its own key, and these must match the keys used to encrypt at the
                ' save step in the retry loop, or saved credentials cannot be read on the next
                ' start.
                password = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(savedPassword, "mf209sajfsah5#+93210")
            Else
                'Setting Default Usernames and Passwords
                username = "dbadmin_ips"
                password = "c5l@Psk3G@sgy-Kg"

            End If

            Dim msgerror
            If isCloud = 0 Then

                ' Each connection attempt tries the True flag first and retries with False only if
                ' that fails; both cloud and local modes use the same sequence.
                msgerror = _ipaApi.SetLocalDB(DB_IP, DB_Port, True)
                If msgerror = False Then
                    msgerror = _ipaApi.SetLocalDB(DB_IP, DB_Port, False)
                End If
            Else
                msgerror = _ipaApi.SetLocalDB(DB_IP, DB_Port, True)
                If msgerror = False Then
                    msgerror = _ipaApi.SetLocalDB(DB_IP, DB_Port, False)
                End If
            End If

            ' For a local database that still fails, a second round on port 3306 is tried. On
            ' success that port is persisted to the registry, so the next start reads it.
            If msgerror = False AndAlso isCloud = 0 Then
                msgerror = _ipaApi.SetLocalDB(DB_IP, 3306, True)
                If msgerror = False Then
                    msgerror = _ipaApi.SetLocalDB(DB_IP, 3306, False)
                End If
                If msgerror = True Then My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "port", "3306")
            End If
            If msgerror = False AndAlso isCloud = 0 Then
                ' This is reached only if every attempt failed. The TCP probe with a 1000 ms
                ' timeout on the configured port decides whether the user is warned that the local
                ' database is unreachable.
                If pelvozo.OtherFunctions.CheckTCPPort(DB_IP, DB_Port, 1000) = False Then
                    MsgBox(My.Resources.error_localdbNotConnected)
                End If
            End If


            ' In newCloud mode the credentials are taken from the tmpUsername and tmpPassword
            ' fields after the AdminPass dialog closes with OK, and those fields are then cleared.
            ' The title text added here is later replaced by the license-based title.
            If newCloud = 1 Then
                Dim AdminPassForm As New AdminPass
                AdminPassForm.ShowDialog()
                If Not String.IsNullOrEmpty(AdminPassForm.DialogResult) Then
                    If AdminPassForm.DialogResult = DialogResult.OK Then
                        username = tmpUsername
                        password = tmpPassword
                        tmpPassword = String.Empty
                        tmpUsername = String.Empty
                        Me.Text = Me.Text & My.Resources.title_connectedAs & username
                    End If
                End If


            End If

            ' The credentials used here are the decrypted, default, or dialog-provided ones,
            ' depending on the branches above.
            Dim authenticateSuccessful = _ipaApi.Authenticate(username, password)

            ' Only local installations get the retry loop, which allows at most three dialog
            ' attempts. For example, failures one and two show wrongPassword, and the third shows
            ' tooManyWrongPasswords and ends the process.
            If (authenticateSuccessful = False) AndAlso isCloud = 0 Then
                Dim AdminPassErrorCounter = 0
                Do
                    Dim AdminPassForm As New AdminPass
                    AdminPassForm.ShowDialog()
                    authenticateSuccessful = _ipaApi.Authenticate(tmpUsername, tmpPassword)
                    AdminPassErrorCounter = AdminPassErrorCounter + 1
                    ' On success the new credentials become current and are stored encrypted in
                    ' HKLM with the same keys used for decryption at startup, and then a restart
                    ' is launched.
                    If Not authenticateSuccessful = False Then

                        username = tmpUsername
                        password = tmpPassword

                        Dim encryptedUsername = pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(tmpUsername, "1t5c0Mit1pl4dmisc49")
                        Dim encryptedPassword = pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(tmpPassword, "mf209sajfsah5#+93210")
                        tmpUsername = ""
                        tmpPassword = ""

                        My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\ITSCOM\IPADMIN\sql")
                        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "username", encryptedUsername)
                        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITSCOM\IPADMIN\sql", "password", encryptedPassword)

                        MsgBox(My.Resources.newPasswordSavedWillRestartApp)
                        Try

                            Dim restartApp As New Process
                            With restartApp.StartInfo
                                ' The batch path is wrapped in quotes so a startup path containing
                                ' spaces still resolves; a failed launch is silently ignored.
                                .FileName = """" & Application.StartupPath & "\adminRestartDaemon.bat"""
                                .WindowStyle = ProcessWindowStyle.Hidden
                                .CreateNoWindow = True
                            End With
                            restartApp.Start()


                        Catch ex As Exception
                        End Try
                        Exit Do
                    End If
                    If (AdminPassErrorCounter >= 3) Then

                        MsgBox(My.Resources.tooManyWrongPasswords)
                        ' Environment.Exit ends the process at once, so the Exit Do after it is
                        ' never reached.
                        Environment.Exit(0)
                        Exit Do
                    Else
                        MsgBox(My.Resources.wrongPassword)
                    End If
                Loop
            ElseIf authenticateSuccessful = False And isCloud = 1 Then
                MsgBox(My.Resources.errorProblemWithMysql)

            End If
            Me.txbDocstoreUsername.Visible = False
            Me.txbDocstorePassword.Visible = False
            ' The boxes receive the final credentials, after any dialog or retry has replaced
            ' them.
            Me.txbDocstoreUsername.Text = username
            Me.txbDocstorePassword.Text = password

            Dim startMessage As String = Nothing

            Logging(My.Resources.started_admin, My.Resources.debug, System.Reflection.MethodBase.GetCurrentMethod().Name)

            startMessage = My.Resources.application_started_as
            startMessage = startMessage & Environment.UserName & My.Resources.on
            ' Now is appended using its default string conversion, so the logged time follows the
            ' current culture.
            startMessage = startMessage & Now

            Logging(My.Resources.modules_loading_information & startMessage & My.Resources.modules_loading_information_alt_trailer, My.Resources.debug, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Any culture whose three-letter ISO name differs from the compared value switches the
            ' display language to ENG.
            If Not System.Globalization.CultureInfo.CurrentCulture.ThreeLetterISOLanguageName = "aaa" Then
                Anzeigesprache = "ENG"
            End If

            Try
                ' The newVersion title is decrypted with a fixed key, and any failure is ignored.
                ' Whenever newCloud is 0 or 1, this title is replaced by the license-based one
                ' below, but the file's presence still suppresses the lastUsedTitle block.
                If (System.IO.File.Exists(Application.StartupPath & "\" & "newVersion")) Then

                    Dim encryptedText = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\" & "newVersion")
                    Dim clearText = AES_Decrypt(encryptedText, "itsc!")
                    Me.Text = clearText

                End If
            Catch ex As Exception

            End Try


            ' This value starts as a constant and becomes the demo keyword for demo licenses,
            ' which suppresses the expiry warning. It is then overwritten with the license status.
            Dim Lizenzaufgabe_nachgekommen As String = My.Resources.file_license_issue_license_status_constant

            ' Without a server license for licensedHost the process ends here. Both language cases
            ' show the same resource.
            Dim serverLicenseExists As Boolean = _ipaApi.CheckServerlicense(licensedHost)

            If serverLicenseExists = False Then
                Select Case Anzeigesprache
                    Case Is = "DEU"
                        MsgBox(My.Resources.no_csvserver_license_found, MsgBoxStyle.OkOnly)
                    Case Is = "ENG"
                        MsgBox(My.Resources.no_csvserver_license_found, MsgBoxStyle.OkOnly)
                End Select
                Environment.Exit(0)
            End If


            If serverLicenseExists = True Then
                InitializeLicense()
                ' The license is initialised before loading, and TryToLoadLicense_v8 decides
                ' whether the entries below are parsed.
                LicenseExists = TryToLoadLicense_v8()

                If LicenseExists = True Then
                    ' The license function string is split on '|'. A demo is recognised only when
                    ' there is exactly one entry and it contains the demo marker.
                    Dim myChars() As String = _ipaApi.GetLicenseFunction.Split("|"c)
                    If myChars.Count = 1 Then
                        If myChars(0).Contains("ITsComDemo") Then
                            lblDemotage.Visible = True
                            ' The label shows the remaining days prefixed with "*"; for example,
                            ' 12 days displays as "*12".
                            lblDemotage.Text = "*" & MyLicense.DaysRemaining().ToString
                            IsEnterpriseLicense = True
                            LicensedVersion = My.Resources.inhaber_keyword
                            Lizenzaufgabe_nachgekommen = My.Resources.demo_license_keyword
                            AbbyActivate = False
                        End If
                    End If
                    ' Entries are applied in order, and later entries override earlier flags. For
                    ' example, "EnterpriseAiEdition" followed by "standard_edition" ends with
                    ' IsEnterpriseLicense False and LicensedVersion set to the standard keyword.
                    For Each licensedValue As String In myChars

                        If licensedValue.Contains("StandardAiEdition") Then
                            IsAIEdition = True
                            IsEnterpriseLicense = True
                            LicensedVersion = My.Resources.standard_ai_keyword
                            AiBudget = My.Resources.ai_budget_standard
                        End If

                        If licensedValue.Contains("EnterpriseAiEdition") Then
                            IsAIEdition = True
                            IsEnterpriseLicense = True
                            LicensedVersion = My.Resources.enterprise_ai_keyword
                            AiBudget = My.Resources.ai_budget_enterprise
                        End If

                        If licensedValue.Contains("UnlimitedAiEdition") Then
                            IsAIEdition = True
                            IsEnterpriseLicense = True
                            LicensedVersion = My.Resources.unlimited_ai_keyword
                            AiBudget = My.Resources.ai_budget_unlimited
                        End If

                        If licensedValue.Contains("AdditionalAiCalls") Then
                            ' The call count is the text after the first colon. For example,
                            ' "AdditionalAiCalls:500" gives "500", which passes the > 0 check and
                            ' replaces any edition budget with "500" plus the trailer.
                            Dim aiAdditionalCalls As String = licensedValue.Substring((licensedValue.IndexOf(":") + 1))
                            If aiAdditionalCalls > 0 Then
                                AiBudget = aiAdditionalCalls & My.Resources.ai_budget_additional_call

                            End If

                        End If

                        If licensedValue.Contains("csv_server_x64") Then
                            IsEnterpriseLicense = True
                            LicensedVersion = My.Resources.inhaber_keyword
                        End If

                        If licensedValue.Contains("standard_edition") Then
                            IsStandardLicense = True
                            IsEnterpriseLicense = False
                            LicensedVersion = My.Resources.standard_keyword
                        End If

                        If licensedValue.Contains("SelvoLio_Ext_Edition") Then
                            IsSelvoLioEdition = True
                            IsEnterpriseLicense = False
                            IsStandardLicense = True
                            LicensedVersion = My.Resources.selvolio_keyword
                        End If

                        'Check if Abby is avalible for that license
                        If licensedValue.Contains("Abbyy") Then
                            AbbyActivate = True
                            Dim pairs As String() = licensedValue.Split(","c)
                            Dim dictionary As New Dictionary(Of String, String)()

                            For Each pair As String In pairs
                                If pair.Contains(":") Then
                                    pair = pair.Trim()
                                    ' Dictionary.Add throws on a repeated key, which would skip
                                    ' the rest of startup through the outer handler.
                                    dictionary.Add(pair.Substring(0, pair.IndexOf(":")), pair.Substring(pair.IndexOf(":") + 1))
                                End If

                            Next

                            If dictionary.ContainsKey("currentConsumption") Then
                                AbbyCurrentConsumption = dictionary("currentConsumption")
                            End If

                            If dictionary.ContainsKey("maxConsumption") Then
                                AbbyMaxConsumption = dictionary("maxConsumption")
                            End If

                            ' AbbyActivate is cleared when consumption exceeds the maximum. For
                            ' example, current 120 against max 100 turns it off; if either key is
                            ' missing, the field keeps its previous value.
                            If AbbyCurrentConsumption > AbbyMaxConsumption Then AbbyActivate = False

                        End If

                    Next

                    serialnumber = MyLicense.Key()
                    licenseEndDate = MyLicense.ValidityPeriod()

                    ' The warning is shown when the end date is fewer than 7 days away, including
                    ' dates already past. For example, 5 days left gives DateDiff 5, and the
                    ' warning appears unless this is a demo license. Both language cases show the
                    ' English resource.
                    If DateDiff(DateInterval.Day, Now, licenseEndDate) < 7 Then
                        If Not Lizenzaufgabe_nachgekommen = My.Resources.demo_license_keyword Then
                            Select Case Anzeigesprache
                                Case Is = "DEU"
                                    MsgBox(My.Resources.expiration_date_close_eng, MsgBoxStyle.OkOnly)
                                Case Else
                                    MsgBox(My.Resources.expiration_date_close_eng, MsgBoxStyle.OkOnly)
                            End Select
                        End If

                    End If

                    ' After all checks, the status text replaces the earlier marker.
                    Lizenzaufgabe_nachgekommen = MyLicense.Status.ToString


                Else
                    Lizenzaufgabe_nachgekommen = My.Resources.no_adminconsole_license_found & MyLicense.Status.ToString
                End If

            Else
                Lizenzaufgabe_nachgekommen = My.Resources.no_adminconsole_license_found & MyLicense.Status.ToString

            End If

            ' The title is chosen from the flags set above. A SelvoLio entry also sets
            ' IsStandardLicense, so it shows the Standard title; the SelvoLio branches are reached
            ' only when IsStandardLicense is false.
            If (newCloud = 0) Then
                If IsEnterpriseLicense = True Then
                    If IsAIEdition = True Then
                        Me.Text = My.Resources.title_base_AI
                    Else
                        Me.Text = My.Resources.title_base_Enterprise
                    End If
                Else
                    If IsStandardLicense = True Then
                        Me.Text = My.Resources.title_base_Standard
                    ElseIf IsSelvoLioEdition = True Then
                        Me.Text = My.Resources.title_base_SelvoLio
                    Else
                        Me.Text = My.Resources.title_base_Demo
                    End If
                End If

            ElseIf (newCloud = 1) Then
                If IsEnterpriseLicense = True Then
                    Me.Text = My.Resources.ConnectedAsEnterprise & username
                Else
                    If IsStandardLicense = True Then
                        Me.Text = My.Resources.ConnectedAsStandard & username
                    ElseIf IsSelvoLioEdition = True Then
                        Me.Text = My.Resources.ConnectedAsSelvolio & username
                    Else
                        Me.Text = My.Resources.ConnectedAsDemo & username
                    End If
                End If
            End If


            If (System.IO.File.Exists(Application.StartupPath & "\" & "lastUsedTitle")) Then
                ' lastUsedTitle is used only when no newVersion file exists. Its key includes the
                ' host name, so a file from another machine fails to decrypt. That exception is
                ' not caught locally and skips the rest of startup.
                If (Not (System.IO.File.Exists(Application.StartupPath & "\" & "newVersion"))) Then

                    Dim encryptedText = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\" & "lastUsedTitle")
                    Dim clearText = AES_Decrypt(encryptedText, "itsc!" & System.Net.Dns.GetHostName())
                    Me.Text = clearText & My.Resources.title_standby_alternate_name_trailer

                End If
            End If

            ' IsBackground is not set, so this is a foreground thread, and the process stays alive
            ' while PollPagesProcessed runs.
            Dim myThread As New System.Threading.Thread(AddressOf PollPagesProcessed)
            myThread.Start()

            Try
                ' If ConfigListe is Nothing, Clear throws, and the empty Catch skips loading
                ' configurations without any message.
                ConfigListe.Clear()
                ConfigListe = _ipaApi.GetAllConfigs_alt
                selectedConfiguration = Nothing

                Dim NumberOfConfigsRead As Integer = ConfigListe.Count

                For Each config As C2PDF_Konfig_AltObject In ConfigListe
                    ' A configuration whose FolderToWatch is "-1" is loaded into the form and the
                    ' config images and labels are switched on. If several match, each one reloads
                    ' the form and the last one stays selected.
                    If (config.FolderToWatch = "-1") Then

                        selectedConfiguration = config
                        LoadConfigToForm(selectedConfiguration)
                        txbLastFoundConfigFile.Text = "-1"

                        imgConfig.Visible = True
                        imgNoConfig.Visible = False
                        imgDeleteConfig.Visible = True
                        lblConfig.Visible = True
                        lblNoConfig.Visible = False
                        btnSpeichernSubFolder.Visible = True


                    End If
                Next

            Catch

            End Try


            Try

                ' The copy happens only when the target is absent, so an existing
                ' Google_Application.json is never overwritten.
                If (System.IO.File.Exists(".\Google_vision_api.json") = True) AndAlso (System.IO.File.Exists(".\Google_Application.json") = False) Then
                    System.IO.File.Copy(".\Google_vision_api.json", ".\Google_Application.json")
                End If

                smtpConfig = _ipaApi.GetSMTP

                ' The OAuth2 JSON is parsed as an untyped object and read by key. When the parse
                ' yields Nothing, the stored client ID and username stay as they were.
                Dim o365OauthObjekt As Object = JsonConvert.DeserializeObject(smtpConfig.OAuth2)

                If Not IsNothing(o365OauthObjekt) Then
                    o365OAuth2Object.clientID = o365OauthObjekt("clientID")
                    o365OAuth2Object.username = o365OauthObjekt("username")
                End If

                ' An empty AuthType is defaulted to basic and saved back immediately, so the
                ' default is persisted only once.
                If String.IsNullOrEmpty(smtpConfig.AuthType) Then
                    smtpConfig.AuthType = "basic"
                    _ipaApi.SetSMTP(smtpConfig)
                    Me.Logging(My.Resources.setsmtp_number_set_triggered, My.Resources.debug, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ' The OneDrive setup is started without awaiting it. Auth types other than oauth2
                ' and basic leave the SMTP menu and e-mail checkbox unchanged.
                If smtpConfig.AuthType = "oauth2" Then
                    StartOneDriveSetupAsync()
                ElseIf smtpConfig.AuthType = "basic" Then
                    ' With basic auth, e-mail sending is enabled only when an SMTP host is set;
                    ' otherwise the checkbox is unchecked and disabled.
                    If Not String.IsNullOrEmpty(smtpConfig.Host) Then

                        SMTPServerToolStripMenuItem.Checked = True
                        SMTPServerToolStripMenuItem.Text = My.Resources.smtp_server_set_and_checked
                        chbEmail.Enabled = True
                    Else

                        SMTPServerToolStripMenuItem.Checked = False
                        SMTPServerToolStripMenuItem.Text = My.Resources.smtp_server_not_set
                        chbEmail.Checked = False
                        chbEmail.Enabled = False
                    End If

                End If


            Catch ex As Exception
                Me.Logging(My.Resources.errorMessage & ex.Message, My.Resources.error_msg, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try

            Try
                LoadPrinterLists()

            Catch ex As Exception
                Me.Logging(My.Resources.errorMessage & ex.Message, My.Resources.error_msg, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try

            Try

                ' Each link label's default link is replaced by one covering its full text, with
                ' the target as link data. If a label has no link at index 0, the exception skips
                ' the labels after it.
                llbRegexTester.Links.Remove(llbRegexTester.Links(0))
                llbRegexTester.Links.Add(0, llbRegexTester.Text.Length, My.Resources.weblink_regexTester)
                llbRegexDocu.Links.Remove(llbRegexDocu.Links(0))
                llbRegexDocu.Links.Add(0, llbRegexDocu.Text.Length, Application.StartupPath & My.Resources.file_path_to_regex_documentation)
                lblOcrLanguanges.Links.Remove(lblOcrLanguanges.Links(0))
                lblOcrLanguanges.Links.Add(0, lblOcrLanguanges.Text.Length, My.Resources.weblink_abby)

            Catch ex As Exception
                Me.Logging(My.Resources.errorMessage & ex.Message, My.Resources.error_msg, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
            ' These run after the license flags are final, since they depend on the flags set
            ' above.
            DeactivateFunctionsBecauseItIsNotEnteprise()
            DeactivateFunctionsBecauseItIsSelvoLio()
            DeactivateFunctionsBecauseItIsNotAiEdition()

            Try
                ' The database address and port are appended to the existing menu text.
                ThisIsAMasterServerToolStripMenuItem.Text = ThisIsAMasterServerToolStripMenuItem.Text & My.Resources.ip_address_final & DB_IP & ":" & DB_Port
            Catch
                ThisIsAMasterServerToolStripMenuItem.Checked = False
            End Try
            Try
                ThisIsASlaveServerToolStripMenuItem.Checked = IsSlaveServer
            Catch
                ThisIsASlaveServerToolStripMenuItem.Checked = False
            End Try

            Try
                ' Each flag file's text is converted implicitly to Boolean, so "True" or "False"
                ' is expected. An unconvertible value such as "abc" throws, and the Catch applies
                ' the default. A missing file leaves the field unchanged.
                If (System.IO.File.Exists(Application.StartupPath & "\" & "EmptyTheRootDirectoryWhenStart")) Then
                    EmptyTheRootDirectoryWhenStart = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\" & "EmptyTheRootDirectoryWhenStart")
                End If
            Catch
                EmptyTheRootDirectoryWhenStart = False
            End Try

            Try
                If (System.IO.File.Exists(Application.StartupPath & "\" & "LoopSecurity")) Then

                    LoopSecurity = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\" & "LoopSecurity")
                    DeactivateSecurityForLoopsToolStripMenuItem.Checked = LoopSecurity

                End If
            Catch
                ' The defaults are not uniform: LoopSecurity and DeleteLogfileDaily default to
                ' True, while the root-emptying and backup flags default to False.
                LoopSecurity = True
                DeactivateSecurityForLoopsToolStripMenuItem.Checked = LoopSecurity
            End Try

            Try
                If (System.IO.File.Exists(Application.StartupPath & "\" & "deleteLogfileDaily")) Then
                    DeleteLogfileDaily = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\" & "deleteLogfileDaily")
                    DeleteLogfileDailyAt1amToolStripMenuItem.Checked = DeleteLogfileDaily
                End If
            Catch
                DeleteLogfileDaily = True
                DeleteLogfileDailyAt1amToolStripMenuItem.Checked = DeleteLogfileDaily
            End Try
            Try
                If (System.IO.File.Exists(Application.StartupPath & "\" & "DailyConfigBackupCreate")) Then
                    DailyConfigBackupCreate = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\" & "DailyConfigBackupCreate")
                    CreateConfigurationBackupToolStripMenuItem.Checked = DailyConfigBackupCreate
                End If
            Catch
                DailyConfigBackupCreate = False
                CreateConfigurationBackupToolStripMenuItem.Checked = DailyConfigBackupCreate
            End Try
            Try

                If (System.IO.File.Exists(Application.StartupPath & "\" & "digital_signature.pfx")) Then
                    ' CertificateExists is only ever set to True here, never reset to False, so a
                    ' value set earlier is kept.
                    CertificateExists = True
                End If

                If CertificateExists = True Then

                    btnDigitalCertificate.BackColor = Color.Green
                    btnDigitalCertificate.Text = My.Resources.certificate_exists
                    DigitalCertificateExistsToolStripMenuItem.Checked = True
                    DigitalCertificateExistsToolStripMenuItem.Text = My.Resources.Signatureproperties_exists
                Else
                    btnDigitalCertificate.BackColor = Color.Orange
                    btnDigitalCertificate.Text = My.Resources.certificate_missing
                    DigitalCertificateExistsToolStripMenuItem.Checked = False
                    DigitalCertificateExistsToolStripMenuItem.Text = My.Resources.Signatureproperties_missing
                End If

            Catch ex As Exception
                Me.Logging(My.Resources.errorMessage & ex.Message, My.Resources.error_msg, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try


            Try
                lblServiceStatus.Visible = True
                ' Only the exact string "Stopped" shows red; any other state returned is shown as
                ' running. An exception shows the unknown status.
                If ServiceStatus() = "Stopped" Then
                    lblServiceStatus.Text = My.Resources.service_status_stopped
                    lblServiceStatus.ForeColor = Color.Red

                Else
                    lblServiceStatus.Text = My.Resources.service_status_running
                    lblServiceStatus.ForeColor = Color.Green

                End If
            Catch
                lblServiceStatus.Text = My.Resources.service_status_unknown
                lblServiceStatus.ForeColor = Color.Red
            End Try

            Try
                ' The button is colored only by the token file's presence, without checking its
                ' contents.
                If (System.IO.File.Exists(".\google_token.json") = True) Then
                    btnGDriveAuthorize.BackColor = Color.Green
                Else
                    btnGDriveAuthorize.BackColor = Color.Red
                End If
            Catch
            End Try


            ' The empty entry is added first, so it sits at index 0 ahead of the variable names.
            varlstBasic.Add("")
            varlstBasic.Add(My.Resources.standard_cloud_share_variable)
            varlstBasic.Add(My.Resources.basic_pdfstore_variable)
            varlstBasic.Add(My.Resources.context_variable_for_config_name)
            varlstBasic.Add(My.Resources.date_variable)
            varlstBasic.Add(My.Resources.file_basename_variable)
            varlstBasic.Add(My.Resources.file_extension_variable)
            varlstBasic.Add(My.Resources.file_name_variable)
            varlstBasic.Add(My.Resources.microsoft_365_from)
            varlstBasic.Add(My.Resources.microsoft_365_from_displayname)
            varlstBasic.Add(My.Resources.outlook_me)
            varlstBasic.Add(My.Resources.outlook_me_displayname)
            varlstBasic.Add(My.Resources.time)

            Try
                ' Each drop-down starts at its first item, except the output color, which starts
                ' at its second. If any list is empty, that assignment throws and the rest of the
                ' block is skipped.
                ddlLoglevel.SelectedIndex = 0
                ddlBC1Typ.SelectedIndex = 0
                ddlBC2Typ.SelectedIndex = 0
                ddlBC3Typ.SelectedIndex = 0
                ddlBC4Typ.SelectedIndex = 0
                ddlBC5Typ.SelectedIndex = 0
                ddlBC6Typ.SelectedIndex = 0
                ddlBC7Typ.SelectedIndex = 0
                ddlBarcodereadSensitivity.SelectedIndex = 0
                ddlAddBarcodeVariables.SelectedIndex = 0
                ddlBarcodetypTrennen.SelectedIndex = 0

                ddlStampVariables.SelectedIndex = 0
                ddlPDFTitelVariables.SelectedIndex = 0
                ddlPDFThemaVariables.SelectedIndex = 0
                ddlPDFVerfasserVariables.SelectedIndex = 0
                ddlPDFStichwoerterVariables.SelectedIndex = 0

                ddlRotationDegrees.SelectedIndex = 0

                ddlVariablesEmailAn.SelectedIndex = 0
                ddlVariablesEmailVon.SelectedIndex = 0
                ddlVariablesEmailCC.SelectedIndex = 0
                ddlVariablesEmailBCC.SelectedIndex = 0
                ddlVariablesEmailBetreff.SelectedIndex = 0
                ddlVariablesEmailBody.SelectedIndex = 0

                ddlPrintDuplexAusrichtung.SelectedIndex = 0

                ddlScanlogVariables.SelectedIndex = 0
                ddlESMVariables.SelectedIndex = 0

                ddlMetaFileStoreVariables.SelectedIndex = 0
                ddlMetaFileTextVariables.SelectedIndex = 0

                ddlOutputFormat.SelectedIndex = 0
                ddlStorePathVariables.SelectedIndex = 0
                ddlFileNameVariables.SelectedIndex = 0
                ddlFaxEmailTo.SelectedIndex = 0
                ddlFaxNumber.SelectedIndex = 0
                ddlDPIConvert2TIF.SelectedIndex = 0

                ddlChangeFileOwner.SelectedIndex = 0
                ddlAddBarcodeStampVar.SelectedIndex = 0

                ddlXeroxEmbVorlagenaufdruck.SelectedIndex = 0
                ddlXeroxEmbAuflösung.SelectedIndex = 0
                ddlXeroxEmbAusgabefarbe.SelectedIndex = 1
                ddlXeroxEmbOutputformat.SelectedIndex = 0
                ddlXeroxEmbVorlagenformat.SelectedIndex = 0
                ddlXeroxEmbXst.SelectedIndex = 0

                ddlTifCompression.SelectedIndex = 0

            Catch
            End Try

            ' The menu is cleared before it is rebuilt. Both languages add items and separators in
            ' the same positions, and every item uses the one FolderMenuItem_Click handler.
            FolderContextMenu.Items.Clear()
            Select Case Anzeigesprache
                Case Is = "DEU"
                    FolderContextMenu.Items.Add(My.Resources.file_to_search, Nothing, AddressOf FolderMenuItem_Click)

                    FolderContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                    FolderContextMenu.Items.Add(My.Resources.send_to_spooler, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(My.Resources.file_to_spooler, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                    FolderContextMenu.Items.Add(My.Resources.missing_seperation_page, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                    FolderContextMenu.Items.Add(My.Resources.check_textocr_exception, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(My.Resources.Rename, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(My.Resources.delete_entry, Nothing, AddressOf FolderMenuItem_Click)
                Case Else
                    FolderContextMenu.Items.Add(My.Resources.file_to_search_eng, Nothing, AddressOf FolderMenuItem_Click)

                    FolderContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                    FolderContextMenu.Items.Add(My.Resources.send_to_spooler_eng, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(My.Resources.file_to_spooler_eng, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                    FolderContextMenu.Items.Add(My.Resources.missing_seperation_page_eng, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                    FolderContextMenu.Items.Add(My.Resources.check_textocr_exception_eng, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(My.Resources.Rename_eng, Nothing, AddressOf FolderMenuItem_Click)
                    FolderContextMenu.Items.Add(My.Resources.delete_entry_eng, Nothing, AddressOf FolderMenuItem_Click)
            End Select

            Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(16, 16)

            ' The running assembly version is written to the upgrade log on every start.
            _ipaApi.WriteVersionUpgradeLog(My.Resources.logging_new_version & My.Application.Info.Version.ToString)

            LicenseGD()

            ' The library's global object is created and unlocked as the last startup step, so it
            ' is skipped whenever an earlier uncaught exception reaches the outer handler.
            Dim chilkatCloseMe = New Chilkat.Global

            chilkatCloseMe.UnlockBundle("ITSCOMITSCOM_csEVSY3MTS30")

        Catch ex As Exception
            ' Errors from any block without its own handler end up here, logged as unknown
            ' exceptions under this method's name.
            Me.Logging(My.Resources.unknown_exception & ex.Message, My.Resources.error_msg, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try


    End Sub

End Class
