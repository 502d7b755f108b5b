' Sets up the main window's session: it reads the database host, port and mode from the registry,
' then builds and tests a DBConnecter. It runs the login dialog, points IpaApi at the cloud or
' local database and authenticates. It then checks the license, loads users, boxes and rooms, and
' starts the background refreshers. A BackgroundWorker writes a pending SMTP configuration left in
' a file under appPath and, when it finishes, fills the SMTP fields from the stored configuration.
' IsCloud, DB_IP and DB_Port are set first and decide every later database choice, and the worker
' uses the login credentials to authenticate again.
Imports Devart.Data.MySql
Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports MaterialDesignThemes.Wpf
Imports Microsoft.Win32
Imports LicenseSpring

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Runs the whole startup in a fixed order: connection, login, database selection, license,
    ''' then data loading. Every early Return follows Me.Close(). Any exception not caught inside
    ''' jumps to the final Catch, so the steps after it do not run.
    ''' </summary>
    Private Sub InitializeSession(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            LoadLanguageResources()

            ' The user and room list views start hidden.
            Me.usersInBoxListview.Visibility = Visibility.Collapsed

            Me.usersInRoomListview.Visibility = Visibility.Collapsed
            Me.stpZugehoerigkeit.Visibility = Visibility.Collapsed

            ' Registry.GetValue returns the third argument when the key exists but the value does
            ' not, and Nothing when the key itself is missing.
            DB_IP = My.Computer.Registry.GetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("DBServer", 61324), StringDecryptor.Decrypt("localhost", 59283))
            Dim value As String = My.Computer.Registry.GetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("DBServerPort", 60167), StringDecryptor.Decrypt("3306", 61532))
            ' An empty port value falls back to 3308. After a failed cloud test clears the
            ' registry port to an empty string, the next start reads it and gets DB_Port = 3308.
            If Not String.IsNullOrEmpty(value) Then
                DB_Port = Convert.ToSingle(value)
            Else
                DB_Port = 3308
            End If

            ' IsCloud picks the branch below and the case in the database-selection loop: 0 means
            ' local, 1 means cloud, and other non-zero values take the cloud branch without the
            ' host override.
            IsCloud = My.Computer.Registry.GetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("IsCloud", 61964), StringDecryptor.Decrypt("I", 57918))

            DatabaseConnection = New DBConnecter("", 0, "", "", "")

            ' Local mode: if the test fails, the settings dialog gets sm and the current values.
            ' Cancelling it closes the window, and confirming it rebuilds the connection from sm
            ' with the same DB_IP and DB_Port.
            If IsCloud = 0 Then
                Dim sm = New SettingsManager(0)
                DatabaseConnection = New DBConnecter(DB_IP, DB_Port, sm.GetDatabase(), sm.GetUid(), sm.GetPassword())
                If Not DatabaseConnection.testConnection() Then
                    Dim dbsc = New DBSettingsChanger(sm)
                    dbsc.FillFields(DB_IP, DB_Port, sm.GetDatabase(), sm.GetUid(), sm.GetPassword())
                    dbsc.ShowDialog()
                    If Not dbsc.GetStatus() Then
                        Me.Close()
                        Return
                    End If
                    DatabaseConnection = New DBConnecter(DB_IP, DB_Port, sm.GetDatabase(), sm.GetUid(), sm.GetPassword())
                End If
            Else
                ' Non-zero mode: only case 1 replaces the registry host and port with built-in
                ' values. A failed test blanks both registry values and closes the window.
                Dim sm = New SettingsManager(IsCloud)

                Select Case IsCloud
                    Case 1
                        DB_IP = StringDecryptor.Decrypt("Oq9wQHd1CqlWDJ7ZiT75xw==", 61683)
                        DB_Port = StringDecryptor.Decrypt("ukQiYzKA9tc=", 59563)
                End Select

                DatabaseConnection = New DBConnecter(DB_IP, DB_Port, sm.GetDatabase(), sm.GetUid(), sm.GetPassword())
                If Not DatabaseConnection.testConnection() Then
                    My.Computer.Registry.SetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("DBServer", 61324), "")
                    My.Computer.Registry.SetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("DBServerPort", 60167), "")
                    MsgBox(StringDecryptor.Decrypt("EoywqyCmC/2kf8m3twQWAItijAG5E0LFlkqyz7srh/uQTSVm47ZAbWCiunXDpookJkcB2LMbzwN/x3LqWNP0HF8OJJ1qRE6kRtPkL8iIeHxLbW9HnS7s3fOD/wEZBMp+qKC2HJ9JBeYRCLC74ey5zSgiZHK3O8i9N5nw5hzPcu5sy3ymlc0MbSBZIzgWbU7M", 61681))
                    Me.Close()
                    Return
                End If

                ' After a successful test, the host and port written back are the case-1
                ' constants, whatever non-zero value IsCloud holds.
                My.Computer.Registry.SetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("DBServer", 61324), StringDecryptor.Decrypt("Oq9wQHd1CqlWDJ7ZiT75xw==", 61683))
                My.Computer.Registry.SetValue(StringDecryptor.Decrypt("sgnFenzyempzng2EvGF3penfLachguilioastOpk", 59823), StringDecryptor.Decrypt("DBServerPort", 60167), StringDecryptor.Decrypt("ukQiYzKA9tc=", 59563))
            End If

            '------------------------------------Login------------------------------------------------------

            Dim loginDialog As New AccountLogin(DatabaseConnection)
            ' The login dialog gets the tested connection. Its account ID, admin name and password
            ' are kept for the label query and for IpaApi.Authenticate, here and in the SMTP
            ' worker.
            loginDialog.ShowDialog()

            If Not loginDialog.getLoginState() Then
                Me.Close()
                Return
            End If
            globalAccountID = loginDialog.getAccountID()
            AdminUsername = loginDialog.getAdminUsername()
            adminPass = loginDialog.getAdminPass()

            ' The label is the localized prefix plus the result of a query built by joining a
            ' fixed prefix, globalAccountID and a suffix that the query at the end of this method
            ' uses too.
            Me.angemeldetAs.Content = CStr(dict(StringDecryptor.Decrypt("locAngemeldetAls", 57404))) & StringDecryptor.Decrypt(": ", 62290) & DatabaseConnection.readField(StringDecryptor.Decrypt("EoywqyCmC/3rNn1RrY0G4w1Q0ckUq6ULtuOeaMS8jlErB2GnKuiYYdNy9bVFF+6nVsL1l7srO2sbvWZex2TjiTRtS/nLqCPxW6Ch9rm0AuXdiTK1fnKtyRj82xRXPbK6w2UTc+dy9ULt8nwL7DctL61EJaWiLwP7c0SOkqFgfQImHyxL", 62873) & globalAccountID & StringDecryptor.Decrypt("fHLHChilfBsdw1GHY+cpRzkPCgqhBFCWHV5bHWqvrWk=", 60719))

            ' Set when local selection fails the first time. It allows exactly one retry and later
            ' triggers a second LoadUsers.
            Dim sendLocalDatabaseEmpty As Boolean = False

            ' For local mode the loop runs at most twice. A first SetLocalDB failure launches the
            ' updater shortcut and restarts a service. A second failure closes the window. Values
            ' other than 0 and 1 leave without selecting any database.
            Do
                Select Case IsCloud
                    Case 1
                        IpaApi.SetCloudDB(1)
                        Exit Do
                    Case 0
                        If IpaApi.SetLocalDB(DB_IP, DB_Port, True) Then
                            Exit Do
                        End If
                        If sendLocalDatabaseEmpty Then
                            Me.Close()
                            Return
                        End If
                        sendLocalDatabaseEmpty = True
                        ' The updater shortcut starts with no window, and its output and error
                        ' streams are redirected.
                        Process.Start(New ProcessStartInfo(appPath & StringDecryptor.Decrypt("utils\updater.vbs.lnk", 57581)) With {
                                          .RedirectStandardError = True,
                                          .RedirectStandardOutput = True,
                                          .CreateNoWindow = True,
                                          .WindowStyle = ProcessWindowStyle.Hidden,
                                          .UseShellExecute = False
                                              })

                        ' Restarts the service: stop it if running, then start it, waiting one
                        ' second after each step on the calling thread. If anything in this block
                        ' throws, the same steps are tried with a second service name, and
                        ' failures there are ignored.
                        Try
                            ' Angabe des Namens des Services
                            Dim serviceName As String = StringDecryptor.Decrypt("lraXyq/MFkN1JCH8K0xMf68esXghRWTXVkwTxdUaKaE=", 61004)

                            ' Erstellen eines ServiceControllers für den angegebenen Dienst
                            Dim serviceController As New ServiceProcess.ServiceController(serviceName)

                            ' Überprüfen des Status des Dienstes
                            If serviceController.Status = ServiceProcess.ServiceControllerStatus.Running Then
                                ' Dienst stoppen, wenn er bereits ausgeführt wird
                                serviceController.[Stop]()
                                Thread.Sleep(1000)
                            End If

                            ' Dienst starten
                            serviceController.Start()
                            Thread.Sleep(1000)

                            ' Ressourcen freigeben
                            serviceController.Close()
                        Catch ex As Exception
                            Try
                                ' Angabe des Namens des Services
                                Dim serviceName As String = StringDecryptor.Decrypt("oSb3/iId/LF5lSOC2vANvg==", 61358)

                                ' Erstellen eines ServiceControllers für den angegebenen Dienst
                                Dim serviceController As New ServiceProcess.ServiceController(serviceName)

                                ' Überprüfen des Status des Dienstes
                                If serviceController.Status = ServiceProcess.ServiceControllerStatus.Running Then
                                    ' Dienst stoppen, wenn er bereits ausgeführt wird
                                    serviceController.[Stop]()
                                    Thread.Sleep(1000)
                                End If

                                ' Dienst starten
                                serviceController.Start()
                                Thread.Sleep(1000)

                                ' Ressourcen freigeben
                                serviceController.Close()
                            Catch ex2 As Exception
                            End Try
                        End Try
                    Case Else
                        Exit Do
                End Select
            Loop
            ' Authentication runs after the database selection, since the loop above decides which
            ' database IpaApi uses.
            IpaApi.Authenticate(AdminUsername, adminPass)

            ' Takes the first settings entry. An empty list throws, and the outer Catch shows the
            ' message.
            _accountSettings = IpaApi.GetGlobalAccountSettings().ResultObjectList(0)

            Try
                ' DoWork runs ApplyPendingSmtpConfig on a worker thread. RunWorkerCompleted then
                ' calls LoadSmtpSettings after it, so the fields show any configuration just
                ' written.
                AddHandler bgwSmtp.DoWork, AddressOf ApplyPendingSmtpConfig
                AddHandler bgwSmtp.RunWorkerCompleted, AddressOf LoadSmtpSettings
                bgwSmtp.RunWorkerAsync()
            Catch ex As Exception
            End Try

            ' The window stays disabled unless the license is valid. A license that is valid but
            ' not in the database opens the licensing dialog while the window is still enabled.
            Me.IsEnabled = False

            Dim licMan As New LicenseService(IpaApi)
            myLicense = licMan.RefreshLicense()
            ' Or evaluates both checks, and either a missing database entry or an invalid license
            ' hides the deactivate and refresh buttons.
            If myLicense.LizenzInDb = False Or myLicense.IstGueltig = False Then
                btnLicDeactivateLicense.Visibility = Visibility.Collapsed
                btnLicRefreshLicense.Visibility = Visibility.Collapsed
                diaHostLizenzierung.IsOpen = True
            Else
                btnLicDeactivateLicense.Visibility = Visibility.Visible
                btnLicRefreshLicense.Visibility = Visibility.Visible
            End If

            If myLicense.IstGueltig = True Then
                Me.IsEnabled = True
                ' Writes the license key to the account again. Errors here are ignored.
                Try
                    'edits Licencekey to account just for making sure DB value and codeverwaltde gleich sind.
                    IpaApi.EditLicenseKeyToAccount(myLicense.Lizenzschluessel)
                Catch
                End Try

            End If

            ' Each list is replaced before its Load call. The combo boxes are filled only after
            ' all three loads.
            globalUserList = New List(Of String)
            LoadUsers()

            globalBoxList = New List(Of String)
            LoadBoxes()

            globalRoomList = New List(Of String)
            LoadRooms()

            FillBoxComboBox()
            FillRoomComboBox()

            ' After the updater and service restart path, users are loaded a second time.
            If sendLocalDatabaseEmpty Then
                LoadUsers()
            End If

            DatabaseConnection.getAllFields(StringDecryptor.Decrypt("Eoyw4AUMhec8+8iOqw8E3nFQzetrlvtERH7vZ2tM39SIj0gA9gyP+nE5rM3pX1iXZN/Bim2m1uYTcLo7+zMKTc1CwX62OiDV5F22udCy99t7M2lQybXL4eD8pI2pxODDhSuEMpKk1j5oHeBHb6oOTQlgOMGhiUH2bvosjebkSAusN+eAgoHsJRphUn8Rr+ht", 60556) & globalAccountID & StringDecryptor.Decrypt("fHLHChilfBsdw1GHY+cpRzkPCgqhBFCWHV5bHWqvrWk=", 60719))
            ' The refresh and storage workers start last, after the data above is loaded.
            StartValueRefresh()
            StartStorageUsageWorker()
        Catch ex As Exception
            ' Shows the message only, and the window stays in whatever state the failed step left
            ' it.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the BackgroundWorker thread and does nothing unless smtpnew.txt exists under
    ''' appPath. The file is deleted only after IpaApi.SetSMTP succeeds, so a failed attempt is
    ''' retried on the next start.
    ''' </summary>
    Private Sub ApplyPendingSmtpConfig(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            If File.Exists(appPath & StringDecryptor.Decrypt("smtpnew.txt", 59235)) Then
                Dim path = appPath & StringDecryptor.Decrypt("smtpnew.txt", 59235)
                Dim hostname As String = ""
                Dim username As String = ""
                Dim passwort As String = ""
                Dim adminmail As String = ""
                Dim port As String = ""
                Dim ssl As String = ""
                If File.Exists(path) Then
                    Dim reader As System.IO.StreamReader = New StreamReader(path)
                    ' Six lines are read in this fixed order, each decrypted with the same key:
                    ' host, user, password, SSL, port, admin address.
                    hostname = DecryptString(reader.ReadLine(), StringDecryptor.Decrypt("bLN+U6evUdAiy1p82pFPiF==", 61733))
                    username = DecryptString(reader.ReadLine(), StringDecryptor.Decrypt("bLN+U6evUdAiy1p82pFPiF==", 61733))
                    passwort = DecryptString(reader.ReadLine(), StringDecryptor.Decrypt("bLN+U6evUdAiy1p82pFPiF==", 61733))
                    ssl = DecryptString(reader.ReadLine(), StringDecryptor.Decrypt("bLN+U6evUdAiy1p82pFPiF==", 61733))
                    port = DecryptString(reader.ReadLine(), StringDecryptor.Decrypt("bLN+U6evUdAiy1p82pFPiF==", 61733))
                    adminmail = DecryptString(reader.ReadLine(), StringDecryptor.Decrypt("bLN+U6evUdAiy1p82pFPiF==", 61733))
                    reader.Close()
                End If
                ' Selects the database and authenticates again with the stored login, using the
                ' same IsCloud rules as the startup loop.
                Select Case IsCloud
                    Case 0
                        IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                    Case 1
                        IpaApi.SetCloudDB(1)
                End Select
                IpaApi.Authenticate(AdminUsername, adminPass)

                Dim sc As New SMTPConfig_Object()
                ' The auth type is a fixed constant. The password read in plain form is encrypted
                ' again with a separate key before it is stored.
                sc.AuthType = StringDecryptor.Decrypt("qGJKLG64nZinLNI4Vwdqlw==", 60492)
                sc.Host = hostname
                sc.Port = port
                ' CBool takes text such as "True" or "1" and throws on other text, which the Catch
                ' reports.
                sc.SSL = CBool(ssl)
                sc.User = username
                sc.stdEmail = adminmail
                Dim lwl As String = pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(passwort, StringDecryptor.Decrypt("eQgWJGlbtqAJaDKLmNIp3P==", 61876))
                sc.Password = lwl

                If IpaApi.SetSMTP(sc) Then
                    File.Delete(appPath & StringDecryptor.Decrypt("smtpnew.txt", 59235))
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the worker finishes and fills the SMTP fields from IpaApi.GetSMTP. If that call
    ''' fails it leaves quietly, and an AuthType matching neither branch leaves the fields
    ''' untouched.
    ''' </summary>
    Private Sub LoadSmtpSettings(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Try
            Try
                smtpConfig = IpaApi.GetSMTP()
            Catch
                Exit Sub
            End Try

            ' OAuth branch: client ID, token and user name are read by key from the OAuth2 JSON. A
            ' non-empty client ID triggers the connect handler as if its button had been clicked.
            ' Errors in that part are ignored.
            If smtpConfig.AuthType = StringDecryptor.Decrypt("TaqRLj135mL0bAgDcTicyg==", 63444) Then
                Dim tmp As Object = Newtonsoft.Json.JsonConvert.DeserializeObject(smtpConfig.OAuth2)

                Try
                    o365OAuth2Object.clientID = tmp(StringDecryptor.Decrypt("4+YYPEK9cvj2BYecEPNeTQ==", 60459))
                    o365OAuth2Object.token = tmp(StringDecryptor.Decrypt("7dP0CjjI7spXhDvV1ZvU0g==", 58348))
                    o365OAuth2Object.username = tmp(StringDecryptor.Decrypt("iy0AAdo22ecFN0NzvkyjQw==", 59614))

                    txbSmtpO365ClientId.Text = o365OAuth2Object.clientID

                    If Not String.IsNullOrEmpty(txbSmtpO365ClientId.Text) Then
                        btnSmtpO365Connect_Click(Nothing, Nothing)
                    End If
                Catch
                End Try

                txbSmtpServer.Text = smtpConfig.Host
                ' In this branch the user box is cleared rather than filled from the stored user.
                txbSmtpUser.Text = ""
                txbSmtpStdemail.Text = smtpConfig.stdEmail

                ' Reverses the stored password encryption with its own key before putting it in
                ' the password box.
                Dim myAppointedPw As String = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, StringDecryptor.Decrypt("J/HJN0TXWj0lsekAC+6Twv==", 60074))
                txbSmtpPass.Password = myAppointedPw

                chbSmtpSsl.IsChecked = smtpConfig.SSL
                txbSmtpPort.Text = smtpConfig.Port


                'OAUTH KONFIGURATION -> passiert weiter oben
            ElseIf smtpConfig.AuthType = StringDecryptor.Decrypt("IYU0/I4MWkIo9fOgo6mH7w==", 58235) Or smtpConfig.AuthType = "" Then
                txbSmtpServer.Text = smtpConfig.Host
                txbSmtpUser.Text = smtpConfig.User
                txbSmtpStdemail.Text = smtpConfig.stdEmail

                Dim myAppointedPw As String = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, StringDecryptor.Decrypt("J/HJN0TXWj0lsekAC+6Twv==", 60074))
                txbSmtpPass.Password = myAppointedPw

                chbSmtpSsl.IsChecked = smtpConfig.SSL
                txbSmtpPort.Text = smtpConfig.Port

                smtpConfig.OAuth2 = ""
                'OAUTH KONFIGURATION DEINSTALLIEREN
            End If


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
