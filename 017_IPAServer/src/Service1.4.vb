' Starts the Windows service. It reads the start parameters, connects to the database, signs in,
' loads the watch configurations and their mailboxes, and evaluates the license feature string. It
' then logs environment details and hands control to StartWatching. Parameters are read first from
' the registry value named after the service and then from OnStart's args, so non-empty args
' override the registry ones. The shared fields set here (loglevel, username, password, license
' flags, AiBudget, ConfigListe, EmailboxenListe, smtpConfig) are read by the rest of the class.
' ThreadID "1" does most of the one-time logging and housekeeping, and any unhandled error or
' license failure ends the process through Environment.Exit(0).
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Globalization
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The order of steps matters. Parameters and credentials are resolved before authentication,
    ''' and the license flags are settled before the enterprise check and before StartWatching,
    ''' which runs only if nothing above has exited the process.
    ''' </summary>
    Protected Overrides Sub OnStart(args As String())
        Try
            ' These stay empty unless exactly four start parameters are supplied. An empty user
            ' name later selects the registry or default credentials instead of these values.
            Dim mySO365UserName As String = String.Empty
            Dim mySO365Password As String = String.Empty
            Dim myFolderToWatch As String = String.Empty

            'Load start command line args
            Try
                ' The registry value named after this service holds a stored command line, and its
                ' first token is dropped. For example, the remaining tokens "3 user pw
                ' D:\Data\IPAdocs" give log level "3", user "user", password "pw" and watch folder
                ' "D:\Data".
                Dim cmdLine As String = ReadMachineRegistryValue(GetMyServiceName())
                Dim cmdParts As String() = GetArgumentsWithoutFirst(cmdLine)
                If cmdParts.Length > 0 Then
                    loglevel = cmdParts(0)
                    OcrSettings.m_Loglevel = loglevel
                    Logging("Start-Cmdline: " & loglevel, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    ' Credentials and the folder are taken only when there are exactly four parts.
                    ' Three or five parts set just the log level.
                    If cmdParts.Length = 4 Then
                        mySO365UserName = cmdParts(1)
                        Logging("Start-Username: " & mySO365UserName, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                        mySO365Password = cmdParts(2)
                        ' Replace removes every occurrence of "\IPAdocs", not only a trailing one,
                        ' so a path with that segment in the middle is changed too.
                        myFolderToWatch = cmdParts(3).Replace("\IPAdocs", "")
                        Logging("Start-FolderToWatch: " & myFolderToWatch, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    End If
                End If
            Catch ex As Exception
                ' A failure here is only logged. Start continues with the args or the stored
                ' credentials.
                Logging("Start-Cmdline-Error", LogIPAErrorDatei, MethodBase.GetCurrentMethod().Name)
            End Try

            ' This block runs after the registry block, so args given at start win. With fewer
            ' than four args, the credentials taken from the registry command line survive.
            Try
                MyBase.OnStart(args)
                If args.Length > 0 Then
                    loglevel = args(0)
                    OcrSettings.m_Loglevel = loglevel
                    Logging("Start-Commandline: " & loglevel, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    If args.Length = 4 Then
                        mySO365UserName = args(1)
                        Logging("Start-Username: " & mySO365UserName, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                        mySO365Password = args(2)
                        myFolderToWatch = args(3).Replace("\IPAdocs", "")
                        Logging("Start-FolderToWatch: " & myFolderToWatch, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    End If
                End If
            Catch ex As Exception
                Logging("Start-MyBased-Error", LogIPAErrorDatei, MethodBase.GetCurrentMethod().Name)
            End Try

            ' Only instance "1" writes the version banner. Other instances log their thread id
            ' with every "X" removed.
            If ThreadID = "1" Then
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Service version...: " & My.Application.Info.Version.ToString, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            Else
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Service Thread....: " & ThreadID.Replace("X", "") & " gestartet", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            ' The license and the start ini are loaded before the database connection, which reads
            ' isCloud, DB_IP and DB_Port.
            LicenseGD()
            ConfigLoadStartIni(AppPath)

            Dim ipadbcon As Object
            ' With isCloud 0 a local database is used. It is tried first with the flag True and
            ' then once more with False if that returns False. Any other value selects the cloud
            ' database by that number. The result in ipadbcon is not checked again after this.
            If isCloud = 0 Then
                ipadbcon = IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                If ipadbcon = False Then ipadbcon = IpaApi.SetLocalDB(DB_IP, DB_Port, False)
            Else
                ipadbcon = IpaApi.SetCloudDB(isCloud)
            End If

            ' A two-line ipa.dbc file is a one-time import of two stored values into the registry
            ' as Key1 and Key2. Blank lines are dropped by RemoveEmptyEntries, so they do not
            ' count toward the two. The file is deleted even when it has the wrong number of
            ' lines.
            If File.Exists(AppPath & "\ipa.dbc") Then
                Dim tmp() As String = File.ReadAllText(AppPath & "\ipa.dbc").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                If tmp.Length = 2 Then
                    My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\dorvirio")
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\dorvirio", "Key1", tmp(0))
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\dorvirio", "Key2", tmp(1))
                End If
                File.Delete(AppPath & "\ipa.dbc")
            End If

            ' Each value is Nothing when the registry value is absent, and both must be present to
            ' be used below.
            Dim regKey1 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\dorvirio", "Key1", Nothing)
            Dim regKey2 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\dorvirio", "Key2", Nothing)

            ' Credential precedence is start parameters first, then the decrypted registry pair,
            ' then a built-in default. Only the start-parameter path sets RootFolderToWatch and
            ' CloudThreadID.
            If mySO365UserName = "" Then
                If Not IsNothing(regKey1) AndAlso Not IsNothing(regKey2) Then
                    ' Both registry values are decrypted with fixed keys. If either one is
                    ' missing, the default pair is used instead.
                    username = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(regKey1, "<DECRYPTION_KEY_1>")
                    password = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(regKey2, "<DECRYPTION_KEY_2>")
                Else
                    username = "defaultuser"
                    password = "<DEFAULT_PASSWORD>"
                End If
            ElseIf mySO365UserName <> "" Then
                username = mySO365UserName
                password = mySO365Password
                RootFolderToWatch = myFolderToWatch
                CloudThreadID = GetMyServiceName()
                Logging("ThreadID: " & CloudThreadID, LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If
            ' The authentication result is only logged here. Startup goes on either way, and only
            ' the license checks below can stop it.
            Dim userOK = IpaApi.Authenticate(username, password)

            If ThreadID = "1" Then
                If userOK = False Then
                    Logging("User............: " & userOK & ", Lizenzierung prüfen", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Else
                    Logging("User............: " & userOK, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    If mySO365UserName <> "" Then
                        Logging("Benutzer........: " & username, LogIPADatei, MethodBase.GetCurrentMethod().Name) 'Sensibel Benutzername
                    End If
                End If
            End If

            ' Only the first entry of the global account settings is used. An empty list throws
            ' into the outer catch, which ends the process.
            gas = CType(IpaApi.GetGlobalAccountSettings.ResultObjectList(0), GlobalAccountSettings)
            Logging("DocStoreInDB....: " & CStr(gas.DocStoreInDB), LogIPADatei, MethodBase.GetCurrentMethod().Name)

            ' Mailboxes are collected only for configs whose watch folder exists on this machine.
            ' EmailboxenListe is appended to and never cleared here.
            ConfigListe = IpaApi.GetAllConfigs_alt()
            If ThreadID = "1" Then Logging("--------> Anzahl Configs: " & CStr(ConfigListe.Count) & " <--------", LogIPADatei, MethodBase.GetCurrentMethod().Name)

            For Each conf In ConfigListe
                If System.IO.Directory.Exists(conf.FolderToWatch) Then
                    For Each e In IpaApi.GetAllEmailByConfID(conf.ID)
                        EmailboxenListe.Add(e)
                    Next
                End If
            Next

            If ThreadID = "1" Then Logging("--------> Anzahl Emailboxen: " & EmailboxenListe.Count & " <--------", LogIPADatei, MethodBase.GetCurrentMethod().Name)

            If ThreadID = "1" Then Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)

            'Check version
            Try
                ' When the running assembly version differs from the version stored on the server,
                ' this instance writes its own version. All errors are swallowed, so a version
                ' mismatch never blocks start.
                If ThreadID = "1" Then
                    Dim myVersion As String = My.Application.Info.Version.ToString
                    Logging("myVersion........: " & myVersion, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    Dim serverversion As String = IpaApi.GetVersion()
                    Logging("serverVersion....: " & serverversion, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    If myVersion <> serverversion Then
                        Dim versionresult As pelvozo.logging.OperationalResult(Of String) = IpaApi.SetVersion(myVersion)
                        Logging("SetVersion.......: " & CStr(versionresult.Success), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    End If
                End If
            Catch ex As Exception
            End Try

            If ThreadID = "1" Then Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)

            Try
                ' The license is evaluated only when the server license check passes for this host
                ' name. Otherwise Lizenz_aktiviert is cleared and the process exits below.
                If IpaApi.CheckServerlicense(Dns.GetHostName) Then
                    Dim licFeautures As String()
                    Dim tmplzdate As DateTime
                    Try
                        Dim licresult As pelvozo.logging.OperationalResult(Of String) = IpaApi.GetLicenseKeyFromAccount()
                        If licresult.ResultList.Count > 0 Then
                            Licensekey = licresult.ResultList.Item(0)
                        Else
                            Licensekey = ""
                        End If
                        ' The key is masked in the log. It shows either nothing or asterisks.
                        Logging("Licensekey.......: " & If(String.IsNullOrEmpty(Licensekey), "", "********"), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                    Catch ex As Exception
                        Logging("Licensekey-Error.", LogIPAErrorDatei, MethodBase.GetCurrentMethod().Name)
                    End Try
                    ' The license starts as active. Every later check in this block can only clear
                    ' the flag, never set it again.
                    Lizenz_aktiviert = True
                    ' The feature string is split on "|", and each token is tested with Contains,
                    ' so these are substring matches checked in order. "IsAI1000" also contains
                    ' "IsAI100": the IsAI100 block runs first and the IsAI1000 block then
                    ' overrides it, leaving isAI1000 True and the AI1000 budget. "IsAI10000"
                    ' matches all three, so it ends on AI10000. A later token overrides the tier
                    ' flags set by an earlier one.
                    licFeautures = IpaApi.GetLicenseFunction.Split("|")
                    For Each feature In licFeautures

                        If feature.Contains("IsEnterprise") Then
                            IsEnterprise = True
                            isAI100 = False
                            isAI1000 = False
                            isAI10000 = False
                        End If
                        If feature.Contains("IsNormal") Then
                            IsEnterprise = False
                            isAI100 = False
                            isAI1000 = False
                            isAI10000 = False
                        End If
                        If feature.Contains("IsLite") Then
                            IsEnterprise = False
                            isAI100 = False
                            isAI1000 = False
                            isAI10000 = False
                        End If
                        If feature.Contains("IsAI100") Then
                            IsEnterprise = True
                            isAI100 = True
                            isAI1000 = False
                            isAI10000 = False
                            GlobalSettings.AiBudget = GlobalSettings.AI100
                        End If
                        If feature.Contains("IsAI1000") Then
                            IsEnterprise = True
                            isAI100 = False
                            isAI1000 = True
                            isAI10000 = False
                            GlobalSettings.AiBudget = GlobalSettings.AI1000
                        End If
                        If feature.Contains("IsAI10000") Then
                            IsEnterprise = True
                            isAI100 = False
                            isAI1000 = False
                            isAI10000 = True
                            GlobalSettings.AiBudget = GlobalSettings.AI10000
                        End If

                        ' "IsAiActivate=250" replaces the tier budget with 250. A value of zero
                        ' keeps the tier budget. A non-numeric value throws into the outer catch,
                        ' which clears the license.
                        If feature.Contains("IsAiActivate") Then
                            Dim numStr As String = feature.Substring(feature.IndexOf("=") + 1)
                            If CDbl(numStr) > 0 Then GlobalSettings.AiBudget = CInt(numStr)
                        End If

                        If feature.Contains("LicensekeyString") Then
                            GlobalSettings.LicensekeyString = feature.Substring(feature.IndexOf("=") + 1)
                        End If

                        If feature.Contains("LicensedUserEmail") Then
                            GlobalSettings.LicenseLicensedUserEmail = feature.Substring(feature.IndexOf("=") + 1)
                        End If

                        ' This token is itself a list of comma-separated key=value pairs, and
                        ' items without "=" are skipped. For example, CurrentConsumption=500 with
                        ' MaxConsumption=400 disables the feature because 500 > 400. A missing key
                        ' leaves the earlier field value, and a duplicate key makes Add throw into
                        ' the outer catch.
                        If feature.Contains("IsAbbyyActivate") Then
                            AbbyActivate = True
                            Dim items As String() = feature.Split(",")
                            Dim dic As Dictionary(Of String, String) = New Dictionary(Of String, String)
                            For Each item In items
                                If item.Contains("=") Then
                                    item = item.Trim
                                    dic.Add(item.Substring(0, item.IndexOf("=")), item.Substring(item.IndexOf("=") + 1))
                                End If
                            Next
                            If dic.ContainsKey("CurrentConsumption") Then AbbyCurrentConsumption = CInt(dic.Item("CurrentConsumption"))
                            If dic.ContainsKey("MaxConsumption") Then AbbyMaxConsumption = CInt(dic.Item("MaxConsumption"))
                            If AbbyCurrentConsumption > AbbyMaxConsumption Then AbbyActivate = False
                        End If

                        ' The date is expected as yyyyMMdd after "=". For example,
                        ' "IsValidThrough=20301231" becomes "2030-12-31" and is parsed with the
                        ' invariant culture. A short or bad value clears the license.
                        If feature.Contains("IsValidThrough") Then
                            feature = feature.Trim()
                            Try
                                Dim str As String = feature.Substring(feature.IndexOf("=") + 1)
                                Dim dd As String = str.Substring(0, 4) & "-" & str.Substring(4, 2) & "-" & str.Substring(6, 2)
                                tmplzdate = DateTime.ParseExact(dd, "yyyy-MM-dd", CultureInfo.InvariantCulture)
                            Catch ex As Exception
                                Lizenz_aktiviert = False
                            End Try
                        End If

                        If feature.Contains("AllUpgradesIncluded") Then
                            AllUpgradesIncluded = True
                        End If

                    Next

                    ' A trial license is a single token containing TRIALLICENSE. Its date after
                    ' "=" is parsed with Convert.ToDateTime under the current culture. A trial
                    ' forces enterprise and demo mode, turns off the Abbyy feature, and uses the
                    ' trial AI budget.
                    If licFeautures.Count = 1 Then
                        If licFeautures(0).Contains("TRIALLICENSE") Then
                            licFeautures(0) = licFeautures(0).Trim()
                            Try
                                Dim numStr As String = licFeautures(0).Substring(licFeautures(0).IndexOf("="))
                                tmplzdate = Convert.ToDateTime(licFeautures(0).Substring(licFeautures(0).IndexOf("=") + 1))
                            Catch ex As Exception
                                Lizenz_aktiviert = False
                            End Try
                            IsEnterprise = True
                            AbbyActivate = False
                            IsDemomode = True
                            GlobalSettings.AiBudget = GlobalSettings.AITrial
                        End If
                    End If

                    Try
                        ' DateDiff is negative when the expiry date is before today. If no date
                        ' was parsed, tmplzdate keeps the DateTime default of year 1, which is
                        ' also negative. In effect, a license needs either a valid-through date or
                        ' a trial date to stay active.
                        If DateDiff(DateInterval.Day, Now, tmplzdate) < 0 Then
                            Lizenz_aktiviert = False
                        End If
                    Catch ex As Exception
                        Lizenz_aktiviert = False
                    End Try

                    Try
                        ' An empty feature string splits into one empty token, which clears the
                        ' license.
                        If licFeautures.Count < 1 Or licFeautures(0) = "" Then
                            Lizenz_aktiviert = False
                        End If
                    Catch ex As Exception
                        Lizenz_aktiviert = False
                    End Try

                    Try
                        If IsNothing(tmplzdate) Then
                            Lizenz_aktiviert = False
                        End If
                    Catch ex As Exception
                        Lizenz_aktiviert = False
                    End Try

                Else
                    Lizenz_aktiviert = False
                End If
            Catch ex As Exception
                Lizenz_aktiviert = False
            End Try

            ' An invalid license is written to the event log and the error log, and the process
            ' exits with code 0. StartWatching is never reached.
            If Lizenz_aktiviert = False Then
                WriteToEventLog("Ungültige Lizenz.", EventLogDisplayName, EventLogEntryType.Error, EventLogProtokoll)
                Logging("Ungültige Lizenz.", LogIPAErrorDatei, MethodBase.GetCurrentMethod().Name)
                Environment.Exit(0)
            End If

            ' Instances "A" and "H" also need enterprise. Any AI tier and a trial license both set
            ' IsEnterprise to True.
            If ThreadID = "A" Or ThreadID = "H" Then
                If IsEnterprise = False Then
                    WriteToEventLog("Service ist nicht aktiviert.", EventLogDisplayName, EventLogEntryType.Error, EventLogProtokoll)
                    Logging("Service ist nicht aktiviert.", LogIPAErrorDatei, MethodBase.GetCurrentMethod().Name)
                    Environment.Exit(0)
                End If
            End If

            If ThreadID = "1" Then
                Logging("IsMasterServer...: " & CStr(IsMasterServer), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("IsSlaveServer....: " & CStr(IsSlaveServer), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Lizenz...........: ", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("IsDemomode.......: " & CStr(IsDemomode), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("IsEnterprise.....: " & CStr(IsEnterprise), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("AllUpgrade.......: " & CStr(AllUpgradesIncluded), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Dim counter As String = IpaApi.GetTotalPagesCounter().ToString()
                Logging("Seitenzähler.....: " & counter, LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If
            ' Every instance writes its version to the upgrade log, prefixed with "N ".
            IpaApi.WriteVersionUpgradeLog("N " & My.Application.Info.Version.ToString)

            'Reading O365OAuth2 JSON
            smtpConfig = IpaApi.GetSMTP()
            ' The OAuth2 field holds a JSON object with clientID, username and token. It is read
            ' late-bound from the deserialized object and copied into the shared OAuth2 settings.
            If Not String.IsNullOrEmpty(smtpConfig.OAuth2) Then
                Dim json As Object = JsonConvert.DeserializeObject(smtpConfig.OAuth2)
                SmtpO365OAuth2Object.clientID = json("clientID")
                SmtpO365OAuth2Object.username = json("username")
                SmtpO365OAuth2Object.token = json("token")
            End If

            If ThreadID = "1" Then
                Logging("AUTH Type................: " & smtpConfig.AuthType, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            ' Error notifications go to the standard address from the SMTP configuration.
            GlobalSettings.notificationErrorTo = smtpConfig.stdEmail

            'Check Server sperre
            Dim serverSperre As Integer = 0
            ' The server lock count comes from GetMainCounter and is only logged. It does not stop
            ' startup.
            serverSperre = serverSperre + IpaApi.GetMainCounter()
            ' The Chilkat unlock result is turned only into a log text, and a failure does not
            ' stop start.
            Dim bcUnlocked As Boolean = New Chilkat.Global().UnlockBundle("<CHILKAT_UNLOCK_CODE>")
            Dim chilkatUnlocked As String
            If bcUnlocked = False Then
                chilkatUnlocked = "nicht erfolgreich"
            Else
                chilkatUnlocked = "erfolgreich"
            End If

            If ThreadID = "1" Then
                Logging("Server Sperren anzahl....: " & CStr(serverSperre), LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            If ThreadID = "1" Then
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            If ThreadID = "1" Then
                Logging("Evl Dir...........................: ", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            If ThreadID = "1" Then
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            If ThreadID = "1" Then
                Logging("Rest-API-Server: ", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("LIMILABS Lizenzkey...............: " & Limilabs.Mail.Licensing.LicenseHelper.GetLicenseStatus().ToString(), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("CHILKAT Lizenzkey................: " & chilkatUnlocked, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Environment.UserDomainName.......: " & Environment.UserDomainName & "\" & Environment.UserName & " IsUserInteractive: " & Environment.UserInteractive, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Environment.Is64BitOperatingSystem: " & Environment.Is64BitOperatingSystem & " " & "Is64BitProcess: " & Environment.Is64BitProcess, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Environment.PrcesseCount.........: " & Environment.ProcessorCount, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                ' Available bytes are divided by 1000 three times, which gives decimal gigabytes.
                ' For example, 8,589,934,592 bytes is logged as 8.59.
                Logging("Verfügbarer RAM..................: " & Math.Round((My.Computer.Info.AvailablePhysicalMemory / 1000 / 1000 / 1000), 2), LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Platform (ServicePack)...........: " & Environment.OSVersion.VersionString, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Platform (Enum PlatformID).......: " & Environment.OSVersion.Platform, LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                Logging("Temp-Verzeichnis.................: ", LogIPADatei, MethodBase.GetCurrentMethod().Name)
                ' Temp file cleanup runs only in instance "1".
                CleanTempFiles()
                Logging("", LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            'Create Service Folders
            CreateMyFolders()

            'Delete logfile daily
            Try
                ' Only instance "1" reads this flag, from the file's text through CBool, so "True"
                ' or "False" is expected. Unreadable text sets True, and a missing file keeps the
                ' current value.
                If ThreadID = "1" AndAlso IO.File.Exists(AppPath & "\DeleteLogfileDaily.ipacfg") Then
                    Try
                        DeleteLogfileDaily = CBool(File.ReadAllText(AppPath & "\DeleteLogfileDaily.ipacfg"))
                    Catch ex As Exception
                        DeleteLogfileDaily = True
                    End Try
                End If
            Catch
                DeleteLogfileDaily = True
            End Try

            If ThreadID = "1" Then
                Logging("DeleteLogfileDaily: " & CStr(DeleteLogfileDaily), LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            'Create config daily backup
            Try
                ' Unlike the log flag, every instance reads the backup flag. Unreadable content
                ' sets it to False.
                If IO.File.Exists(AppPath & "\DailyConfigBackup.ipacfg") Then
                    DailyConfigBackupCreate = CBool(File.ReadAllText(AppPath & "\DailyConfigBackup.ipacfg"))
                End If
            Catch
                DailyConfigBackupCreate = False
            End Try

            If ThreadID = "1" Then
                Logging("ConfigBackupCreate: " & CStr(DailyConfigBackupCreate), LogIPADatei, MethodBase.GetCurrentMethod().Name)
            End If

            Try
                ' The stop marker file is removed on a successful start, and failures here are
                ' ignored.
                If File.Exists(AppPath & "\Service_Stoped.txt") Then
                    File.Delete(AppPath & "\Service_Stoped.txt")
                End If
            Catch
            End Try

        Catch ex As Exception
            ' Any error not caught by the inner blocks ends the process, so a partly started
            ' service never reaches StartWatching.
            WriteToEventLog("Dienst konnte nicht gestartet werden.", EventLogDisplayName, EventLogEntryType.Error, EventLogProtokoll)
            Logging("Fehler beim Starten: " & ex.Message.ToString & " Programm wird beendet", LogIPAErrorDatei, MethodBase.GetCurrentMethod().Name)
            Environment.Exit(0)
        End Try

        'Start watching the-Service
        StartWatching()
    End Sub

End Class
