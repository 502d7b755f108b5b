' Starts the Windows service by reading an optional log level and function name from the start
' arguments, building an NLog file configuration from them and registering the GdPicture license.
' It then loads credentials and database settings from the registry and authenticates through
' _ipaApi. The background workers are queued on the thread pool only after a successful login, a
' free-space check on C:\ and a version sync. Shared fields such as loglevel, username, DB_IP,
' DB_Port, isCloud and _globalAccountSettings are set here before any worker is queued, so the
' workers can read them. An exception after logging setup is logged and ends startup without
' queuing the workers.
Imports System.IO
Imports System.ServiceProcess
Imports System.Text
Imports System.Threading
Imports GdPicture14
Imports ipa_api
Imports pelvozo
Imports pelvozo.ipa_api_addin
Imports NLog
Imports NLog.Targets

Partial Public Class Service1
    Inherits ServiceBase

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            MyBase.OnStart(args)
            ' Argument 0 is the log level and argument 1 the function name; a missing argument
            ' leaves that field's prior value. Exceptions here are swallowed so that logging setup
            ' still runs.
            If args.Length > 0 Then
                loglevel = args(0)
            End If
            If args.Length > 1 Then
                functionToLog = args(1)
            End If
        Catch ex As Exception
        End Try
        Dim config As New NLog.Config.LoggingConfiguration()
        Dim logfile As FileTarget = New NLog.Targets.FileTarget($"{nlogName}")
        logfile.FileName = $"{AppPath}\logs\test.log"
        logfile.ArchiveEvery = NLog.Targets.FileArchivePeriod.Day
        logfile.ArchiveFileName = $"{AppPath}\logs\archive\{nlogName}_{{#####}}.log"
        logfile.ArchiveSuffixFormat = "_{0:yyyyMMdd}"
        logfile.MaxArchiveFiles = 5
        ' Only "trace" adds the callsite to the layout. The match is case-insensitive, and an
        ' unrecognised level sets no layout here.
        Select Case loglevel.ToLower
            Case "fatal"
                logfile.Layout = "${longdate}|${level:uppercase=true}|${message}"
            Case "error"
                logfile.Layout = "${longdate}|${level:uppercase=true}|${message}"
            Case "warn"
                logfile.Layout = "${longdate}|${level:uppercase=true}|${message}"
            Case "info"
                logfile.Layout = "${longdate}|${level:uppercase=true}|${message}"
            Case "debug"
                logfile.Layout = "${longdate}|${level:uppercase=true}|${message}"
            Case "trace"
                logfile.Layout = "${longdate}|${level:uppercase=true}|${message}|${callsite}"
        End Select
        logfile.KeepFileOpen = False
        logfile.Encoding = Encoding.UTF8

        ' The queue holds at most 5000 events, and events beyond that are discarded rather than
        ' blocking the caller.
        Dim wrapper As New NLog.Targets.Wrappers.AsyncTargetWrapper()
        wrapper.WrappedTarget = logfile
        wrapper.QueueLimit = 5000
        wrapper.OverflowAction = NLog.Targets.Wrappers.AsyncTargetWrapperOverflowAction.Discard

        ' Each rule covers the chosen level up to Fatal, only for the logger named nlogName; for
        ' example "warn" writes Warn, Error and Fatal. An unrecognised level adds no rule, so
        ' nothing reaches the file.
        Select Case loglevel.ToLower
            Case "fatal"
                config.AddRule(NLog.LogLevel.Fatal, NLog.LogLevel.Fatal, logfile, $"{nlogName}")
            Case "error"
                config.AddRule(NLog.LogLevel.Error, NLog.LogLevel.Fatal, logfile, $"{nlogName}")
            Case "warn"
                config.AddRule(NLog.LogLevel.Warn, NLog.LogLevel.Fatal, logfile, $"{nlogName}")
            Case "info"
                config.AddRule(NLog.LogLevel.Info, NLog.LogLevel.Fatal, logfile, $"{nlogName}")
            Case "debug"
                config.AddRule(NLog.LogLevel.Debug, NLog.LogLevel.Fatal, logfile, $"{nlogName}")
            Case "trace"
                config.AddRule(NLog.LogLevel.Trace, NLog.LogLevel.Fatal, logfile, $"{nlogName}")
        End Select


        ' Assigning the configuration activates it, so Logger calls made before this line are not
        ' written to the file.
        NLog.LogManager.Configuration = config
        Logger.Info("DocStore Service gestartet")
        Logger.Info("Loglevel: " & loglevel)
        Logger.Info("Function to Log: " & functionToLog)

        Dim key As New GdPicture14.LicenseManager
        key.RegisterKEY("<GDPICTURE_LICENSE_KEY>")
        Logger.Trace(" GdLicense in Constructor registriert")

        Try
            ' If Login.txt exists, it is split at carriage returns into user and password, for
            ' example "abc" CR "def" gives two parts. Only exactly two parts are written to the
            ' registry, and the file is deleted in either case.
            If System.IO.File.Exists(AppPath & "\Login.txt") Then
                Logger.Trace("Logindaten Datei vorhanden")
                Dim logindata As String() = File.ReadAllText(AppPath & "\Login.txt").Split(Chr(13))
                If logindata.Length = 2 Then
                    My.Computer.Registry.LocalMachine.CreateSubKey("1e02e3ec-f5e9-4b9d-9b4a-855c9d378c9e")
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\IPA\", "user", logindata(0))
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\IPA\", "pass", logindata(1))
                End If
                File.Delete(AppPath & "\Login.txt")
            End If
            ' Both stored values are decrypted with StringEntschluesseln; if either is absent,
            ' both fall back to the default credentials.
            Dim login As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IPA\", "user", Nothing)
            Dim storedPassword As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IPA\", "pass", Nothing)
            If Not IsNothing(login) AndAlso Not IsNothing(storedPassword) Then
                username = encryption.StringVerschlusseln.StringEntschluesseln(login, "<LOGIN_DECRYPTION_KEY>")
                password = encryption.StringVerschlusseln.StringEntschluesseln(storedPassword, "<PASSWORD_DECRYPTION_KEY>")
            Else
                Logger.Debug("Kein Login in Registry gefunden. Übergebe Default Zugangsdaten")
                username = "administrator"
                password = "<DEFAULT_PASSWORD>"
            End If

            DB_IP = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IPA\Local", "ip", "127.0.0.1")
            Dim tempDB_Port As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IPA\Local", "modus", "3308")
            If Not String.IsNullOrEmpty(tempDB_Port) Then
                DB_Port = Convert.ToSingle(tempDB_Port)
            Else
                DB_Port = 3308
            End If

            isCloud = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\IPA\Local", "cloud", "0")
            Logger.Debug("DB_IP: " & DB_IP)
            Logger.Debug("DB_PORT: " & DB_Port)
            Logger.Debug("isCloud: " & isCloud)

            ' An isCloud of 0 selects the local database at DB_IP and DB_Port; any other value is
            ' passed to SetCloudDB.
            If isCloud = 0 Then
                Dim result = _ipaApi.SetLocalDB(DB_IP, DB_Port, True)
            Else
                Dim result = _ipaApi.SetCloudDB(isCloud)
            End If
            Adminlogin = _ipaApi.Authenticate(username, password)
            Logger.Info("Loginstatus: " & Adminlogin)
            ' A failed login returns from OnStart without queuing any worker.
            If Adminlogin = False Then
                Return
            End If
            Dim gasjson = _ipaApi.GetGlobalAccountSettings
            ' The first result object is taken as the account settings; an empty list throws and
            ' ends up in the catch below.
            _globalAccountSettings = gasjson.ResultObjectList(0)
            Logger.Debug("gas.DocStoreInDB: " & _globalAccountSettings.DocStoreInDB)
            Logger.Debug("gas.DeactivateUserNotifications: " & _globalAccountSettings.DeactivateUserNotifications)
            Logger.Info("Eigenschaften -> Username: " & username & " || DB-IP: " & DB_IP & " || Port: " & CStr(DB_Port) & " || DatenImDatenbankerlaubt:" & _globalAccountSettings.DocStoreInDB)

            Dim drives() As IO.DriveInfo = IO.DriveInfo.GetDrives()

            ' With less than 10,000,000 bytes free on C:\ the process exits with code 0. Below
            ' 100,000,000 bytes it only logs and continues.
            For Each drive As IO.DriveInfo In drives
                If drive.Name.ToLower = "c:\" Then
                    If drive.AvailableFreeSpace < 10000000 Then
                        Logger.Info("Bereich <10 mb: Abbruch")
                        System.Environment.Exit(0)
                        Return
                    ElseIf drive.AvailableFreeSpace < 100000000 Then
                        Logger.Info("Bereich <100 mb")
                    End If
                End If

            Next
            _ipaApi.WriteVersionUpgradeLog("Programm geöffnet: " & My.Application.Info.Version.ToString)
            Dim version = My.Application.Info.Version.ToString
            Dim version_ipa = _ipaApi.GetVersion
            ' The version stored through _ipaApi is overwritten only when it differs from the
            ' running assembly version.
            If version <> version_ipa Then
                _ipaApi.SetVersion(version)
            End If

            ' The presence of Lock.txt keeps ProcessDocumentTemplates and RunDocumentSyncLoop from
            ' being queued below.
            If System.IO.File.Exists(AppPath & "\Lock.txt") Then
                disableBackgroundTemplateProcessing = True
            End If

            ' Template counts are loaded before any worker is queued, so the workers start with
            ' them already set.
            LoadTemplateCount()
            LoadDocTypeTemplateCount()

            ' Each worker is handed to a pool thread, and OnStart returns without waiting for any
            ' of them.
            ThreadPool.QueueUserWorkItem(Sub() ProcessDocumentQueue())
            ThreadPool.QueueUserWorkItem(Sub() ProcessDocuments())
            ThreadPool.QueueUserWorkItem(Sub() RunDocumentTemplateMatching())
            ThreadPool.QueueUserWorkItem(Sub() SyncDocuments())
            If disableBackgroundTemplateProcessing = False Then
                ThreadPool.QueueUserWorkItem(Sub() ProcessDocumentTemplates())
                ThreadPool.QueueUserWorkItem(Sub() RunDocumentSyncLoop())
            End If
            ThreadPool.QueueUserWorkItem(Sub() StartAsyncLoop())
            ThreadPool.QueueUserWorkItem(Sub() RunOneTimeAppointmentLoop())
            ThreadPool.QueueUserWorkItem(Sub() RunRecurringAppointmentLoop())
            ThreadPool.QueueUserWorkItem(Sub() RunDocDeletionLoop())
            ThreadPool.QueueUserWorkItem(Sub() RunOfflineUserCleanupLoop())
            ThreadPool.QueueUserWorkItem(Sub() RunTemplateCleanupLoop())
            ThreadPool.QueueUserWorkItem(Sub() ProcessPendingDocuments())
            ThreadPool.QueueUserWorkItem(Sub() ProcessBoxFiles())
            ThreadPool.QueueUserWorkItem(Sub() DeleteDocsWithStatusLoop())
            ThreadPool.QueueUserWorkItem(Sub() StartDocSyncStateMachine())
            ThreadPool.QueueUserWorkItem(Sub() StartBoxSyncStateMachine())
        Catch ex As Exception
            ' Error records the exception with its context, and Trace repeats its message for
            ' trace-level logs.
            Logger.Error(ex, "Initialisieren des Service")
            Logger.Trace(ex, "gesamte Fehlermeldung: " & ex.Message)
        End Try
    End Sub


End Class
