' Runs as a Windows service that, on start, reads database settings and credentials from the
' registry, connects and authenticates a shared IPA client, loads the inbox folder configuration,
' and checks the license entries and the current month's AI spending before it launches its
' background workers. Any failed check logs an error and ends the whole process with
' Environment.Exit(0) instead of returning from OnStart. Once every check passes, the cache
' service and three worker objects are started; OnStop disposes those workers and then stops the
' cache service. DebugStart and DebugStop expose the same two steps for running outside the
' service host.
Imports ipa_api.sellenex.ipadbconnect
Imports Newtonsoft.Json
Imports Syncfusion.Licensing

Public Class VellaNor
    Inherits System.ServiceProcess.ServiceBase

    Private DB_IP As String = ""
    Private DB_Port As String = "Usually: 502?7"
    Private username As String = ""
    Private password As String = ""
    ''' <summary>
    ''' Shared, so one client exists per process and stays connected for as long as the process
    ''' runs; other code can reach it as VellaNor.IpaClient.
    ''' </summary>
    Public Shared IpaClient As New ipa_api.sellenex.ipadbconnect.IPA_API

    ''' <summary>
    ''' The three worker objects are created and started only at the end of a successful OnStart,
    ''' and OnStop disposes and clears them.
    ''' </summary>
    Private _eingangsService As DateiVerarbeitungService
    Private _tempProcessor As TempDokumentProcessor
    Private _processedMarkerCleanup As ProcessedMarkerCleanupService

    ''' <summary>
    ''' Sets the service name and declares that the service can stop but not pause; with AutoLog
    ''' off, start and stop are recorded only through WorkingLogger.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ServiceName = "VellaNor"
        CanStop = True
        CanPauseAndContinue = False
        AutoLog = False
    End Sub


    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            ' The inner Try handles a null args array: DebugStart passes Nothing, so args.Length
            ' throws, the message is logged and the default log level stays. When the host passes
            ' arguments, the first one becomes the log level.
            Try
                MyBase.OnStart(args)
                If args.Length > 0 Then
                    GlobalSettings.IPA_RA_LogLevel = args(0)
                End If
            Catch ex As Exception
                WorkingLogger.LogNormal("parameter konnte nicht gelesen werden - automatisches starten des services - Standardwerte werden übernommen ")
            End Try


            ' The temp base folder is created first, so it already exists when the workers start.
            If Not System.IO.Directory.Exists(GlobalSettings.TempBasisOrdner) Then
                System.IO.Directory.CreateDirectory(GlobalSettings.TempBasisOrdner)
            End If

            WorkingLogger.LogNormal("IPA_RA_LogLevel=" & GlobalSettings.IPA_RA_LogLevel)

            WorkingLogger.LogNormal("****************** Service wird gestartet ******************")
            WorkingLogger.LogNormal("App-Version: " & My.Application.Info.Version.ToString)

            ' syncfusionlicense 
            SyncfusionLicenseProvider.RegisterLicense("MzI4NDQzMUAzMjM5MmUzMDJlMzBMTTkxeCtGQ2JxRFE1cVRvNkVUUnpJaTdLZWRTVHJqeUhySjN2TXM1dERnPQ==")

            '  GD License
            LicenseGD()
            WorkingLogger.LogNormal("read IPA Database parameters")

            ' Registry.GetValue returns the given default when the value is missing under an
            ' existing key, and Nothing when the key itself is absent.
            DB_IP = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\brisara\Acompanio", "SQL_Server_IP3", "127.0.0.1")

            Dim portValue As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\brisara\Acompanio", "SQL_Server_Port", "Usually: 502?7")
            If Not String.IsNullOrEmpty(portValue) Then
                DB_Port = Convert.ToSingle(portValue)
            Else
                DB_Port = "Usually: 502?7"
            End If

            'Authentication
            Dim connectionstatus As Boolean = IpaClient.SetLocalDB(DB_IP, DB_Port, True)
            If connectionstatus = False Then
                connectionstatus = IpaClient.SetLocalDB(DB_IP, DB_Port, False)
            End If

            Dim usernameValue As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\brisara\ACompanio", "username", Nothing)
            Dim passwordValue As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\brisara\ACompanio", "password", Nothing)

            ' Stored credentials are used only if both values are present; if either one is
            ' missing, the built-in fallback pair is used instead.
            If Not IsNothing(usernameValue) AndAlso Not IsNothing(passwordValue) Then
                ' Entschlüsseln
                username = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(usernameValue, "dir sind die Daten noch nicht angekommen")
                password = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(passwordValue, "cht saugen ist soooo uncool")
            Else
                ' Wenn Schlüssel fehlen, benutze Default-Zugangsdaten
                username = "Verena"
                password = "7451"
            End If

            ' Exit(0) ends the process at once, so the service host sees no exception from
            ' OnStart.
            Dim connectionstatus2 As Boolean = IpaClient.Authenticate(username, password)
            If connectionstatus2 = False Then
                WorkingLogger.LogError("Verbindung zur IPA-Datenbank kann nicht hergestellt werden.")
                WorkingLogger.LogDebug($"Parameter aus Register => DB_IP: {DB_IP}, DB_Port: {DB_Port}, UserName {username}, ServerConnect_Datenbank: {connectionstatus.ToString}, Authentication: {connectionstatus2.ToString}")
                System.Environment.Exit(0)
            End If
            WorkingLogger.LogNormal("Datenbankverbindung ist hergestellt")


            ' die Einstellungen des Programmverzeichnisses werden eingelesen
            Dim _ProzessordnerKonfiguration As New ProzessordnerKonfigurationLesen(GlobalSettings.ProzessordnerKonfigurationFile)
            ' The configured base folder becomes the inbox in GlobalSettings only if it exists;
            ' otherwise the process exits.
            Dim _displayFolder As String = _ProzessordnerKonfiguration.Konfiguration.Basisordner
            GlobalSettings.EmailFuerKundenNachrichten = _ProzessordnerKonfiguration.Konfiguration.EmailNachrichten

            If System.IO.Directory.Exists(_displayFolder) Then
                GlobalSettings.RA_Folder_Posteingang = _displayFolder
                WorkingLogger.LogNormal($"Postfach: {_displayFolder} ist geladen")
            Else
                WorkingLogger.LogError("Postfach existiert nicht.")
                System.Environment.Exit(0)
            End If

            ' The license string is split on "|" and each part is tested with Contains in turn, so
            ' a later matching part overwrites settings made by an earlier one.
            Dim myLicense = IpaClient.GetLicenseFunction().Split("|"c)
            Dim TemporaryLicenseEndDate As Date
            Dim LicenseFound As Boolean = False
            For Each item In myLicense
                If item.Contains("AC-RA0") Then
                    LicenseFound = True
                End If
                If item.Contains("AC-IA3") Then
                    GlobalSettings.AiBudget = 7
                End If
                If item.Contains("AC-IA10") Then
                    GlobalSettings.AiBudget = 30
                End If
                ' "AC-IA30" also contains "AC-IA3", so such an item first sets 7 and then 125.
                ' This check must stay after the AC-IA3 check for the larger budget to win.
                If item.Contains("AC-IA30") Then
                    GlobalSettings.AiBudget = 125
                End If

                If item.Contains("AC-KAI-") Then
                    Dim doubleValue = item.Substring(item.IndexOf("-") + 1)
                    If CDbl(doubleValue) > 0 Then
                        GlobalSettings.AiBudget = CInt(doubleValue)
                    End If
                End If

                ' Only the text after the first hyphen is kept, so an item "AC-lkABC" stores the
                ' key "lkABC".
                If item.Contains("AC-lk") Then
                    ' Wichtig kein "-" im Lizenzkey.. wurde bei Generierung ausgeschlossen da es bei der Eingabe ebenfalls zu einem Abzug des Satzzeichens kommt...!
                    GlobalSettings.LicensekeyString = item.Substring(item.IndexOf("-") + 1)
                End If
                ' Same rule as above: the cut is at the first hyphen, so the stored value still
                ' begins with "DMS-lic-".
                If item.Contains("DE-DMS-lic-") Then
                    GlobalSettings.LicenseLicensedUserEmail = item.Substring(item.IndexOf("-") + 1)
                End If

                If item.Contains("DE-DMS-e1-") Then
                    item = item.Trim()
                    Try
                        ' The eight characters after the "DE-DMS-e1-" marker are read as a
                        ' four-digit year, a two-digit month and a two-digit day. A shorter or
                        ' non-numeric value throws and ends the process.
                        Dim datumString = item.Substring(item.IndexOf("DE-DMS-e1-") + "DE-DMS-e1-".Length)
                        TemporaryLicenseEndDate = Date.ParseExact(datumString.Substring(0, 4) & "-" & datumString.Substring(4, 2) & "-" & datumString.Substring(6, 2), "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        WorkingLogger.LogError("Fehler beim Datumsformat in der Lizenz.")
                        System.Environment.Exit(0)
                    End Try


                End If

            Next


            If Not LicenseFound Then
                WorkingLogger.LogError("Lizenz für SELVOLIO nicht gefunden.")
                System.Environment.Exit(0)
            End If
            Try
                ' If no "DE-DMS-e1-" item was found, the date keeps its default of 1 January of
                ' year 1, so DateDiff is negative and the process exits; that item is therefore
                ' required. On the end day itself DateDiff is 0, so that day still passes.
                If DateDiff(DateInterval.Day, Now, TemporaryLicenseEndDate) < 0 Then
                    WorkingLogger.LogError("Lizenz ist abgelaufen.")
                    System.Environment.Exit(0)
                End If
            Catch ex As Exception
                WorkingLogger.LogError("Lizenz ist abgelaufen.")
                System.Environment.Exit(0)
            End Try

            Try
                If IsNothing(TemporaryLicenseEndDate) Then
                    WorkingLogger.LogError("Lizenz ist abgelaufen.")
                    System.Environment.Exit(0)
                End If
            Catch ex As Exception
                WorkingLogger.LogError("Lizenz ist abgelaufen.")
                System.Environment.Exit(0)
            End Try

            ' AiBudget stays 0 unless one of the AI items set it, so a license without any of them
            ' stops startup here.
            If GlobalSettings.AiBudget = 0 Then
                WorkingLogger.LogError("Lizenz für KI-Techniken bei SELVOLIO-Dokumentenverwaltung nicht gefunden.")
                System.Environment.Exit(0)
            End If

            If Not String.IsNullOrEmpty(GlobalSettings.LicensekeyString) Then
                WorkingLogger.LogNormal($"Lizenzkey wurde gefunden: {GlobalSettings.LicensekeyString}")
            Else
                WorkingLogger.LogError("Lizenzkey wurde nicht gefunden.")
                System.Environment.Exit(0)
            End If


            '' AI Budgetcontroll 
            Dim allCosts = IpaClient.GetAllChatGptCOSTLogsOfActualMonth()
            ' Only the first entry of the result list is read, and because it is typed as Object
            ' its members are resolved at run time.
            If allCosts.ResultObjectList.Count = 0 Then
                WorkingLogger.LogNormal("Keine AI-Kosten im aktuellen Monat gefunden. Der Dienst wird gestartet.")
            Else
                Dim costItem As Object = allCosts.ResultObjectList(0)

                ' Example: with a budget of 30 and a monthly TotalCost of 31, the warning payload
                ' is posted and awaited, and then the process exits. A TotalCost of exactly 30
                ' takes the other branch.
                If costItem.TotalCost > GlobalSettings.AiBudget Then
                    Dim _payload = New Dictionary(Of String, String) From {
                        {"Budget", CStr(GlobalSettings.AiBudget)},
                        {"AIkosten", CStr(costItem.TotalCost)},
                        {"Threshold", "100"},
                        {"Email", GlobalSettings.EmailFuerKundenNachrichten},
                        {"LicenseKey", GlobalSettings.LicensekeyString},
                        {"LicenseEmail", GlobalSettings.LicenseLicensedUserEmail}
                    }
                    Hilfsfunktionen.SendJsonToWebhook(JsonConvert.SerializeObject(_payload), GlobalSettings.webhookUrl_WarningAiOverlimit).Wait()
                    WorkingLogger.LogError("Der Dienst wird nicht gestartet.")
                    System.Environment.Exit(0)
                Else
                    Dim _webhook = New BudgetWebhookNotifier(GlobalSettings.webhookUrl_WarningAiOverlimit, GlobalSettings.AiBudget, GlobalSettings.EmailFuerKundenNachrichten, GlobalSettings.LicenseLicensedUserEmail, CStr(costItem.TotalPages), CStr(costItem.AccountName))

                    ' Wait blocks OnStart until the notifier has made its decision and, if needed,
                    ' sent its message.
                    _webhook.CheckAndSendAsync(costItem.TotalCost).Wait()

                End If

            End If
            Try
                ' Lizenzsperre must return True for startup to go on. False ends the process,
                ' while an exception is only logged at debug level and startup continues.
                If Hilfsfunktionen.Lizenzsperre() = True Then
                    WorkingLogger.LogNormal("Lizenz ist gültig. Lizenzsperre kann nicht aktiviert werden.")
                Else
                    WorkingLogger.LogError("Lizenz ist gültig. Lizenzsperre kann nicht aktiviert werden. Der Dienst wird gestartet.")
                    System.Environment.Exit(0)
                End If
            Catch ex As Exception
                WorkingLogger.LogDebug($"IPA-Lizenzsperre kann nicht aktiviert werden. Der Dienst wird gestartet. {ex.Message}")
            End Try

            '' Start der wichtigen GISA geschützen Datenbanken
            Try
                ' A failed database test is only logged; startup still goes on to the cache
                ' service and the workers.
                SelvoLioDbHelper.Initialize()
                SelvoLioDbHelper.TestAllConnections()
                WorkingLogger.LogNormal("DB-Test für GISA- und Archiv-Datenbank abgeschlossen.")
            Catch ex As Exception
                WorkingLogger.LogError("DB-Test fehlgeschlagen: " & ex.Message)
            End Try
            ' SelvoLioCacheService starten
            SelvoLioCacheService.Start()

            ' The workers start in this order: inbox processing, temp document processing, then
            ' marker cleanup, all after the cache service.
            _eingangsService = New DateiVerarbeitungService()
            _eingangsService.Start()

            _tempProcessor = New TempDokumentProcessor()
            _tempProcessor.Start()

            _processedMarkerCleanup = New ProcessedMarkerCleanupService
            _processedMarkerCleanup.Start()

            WorkingLogger.LogNormal("****************** Service ist gestartet ******************")
        Catch ex As Exception
            WorkingLogger.LogError("Fehler beim Starten des Services:" & ex.ToString())
            Throw
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        Try
            WorkingLogger.LogNormal("Service wird gestoppt.")
            ' Each worker is disposed and its field set to Nothing, so a second call finds nothing
            ' to dispose. The cache service is stopped last, after all three workers.
            If Not _tempProcessor Is Nothing Then
                _tempProcessor.Dispose()
                _tempProcessor = Nothing
            End If

            If Not _eingangsService Is Nothing Then
                _eingangsService.Dispose()
                _eingangsService = Nothing
            End If

            If Not _processedMarkerCleanup Is Nothing Then
                _processedMarkerCleanup.Dispose()
                _processedMarkerCleanup = Nothing
            End If

            SelvoLioCacheService.StopService()
            WorkingLogger.LogNormal("****************** Service wurde gestoppt ******************")
        Catch ex As Exception
            WorkingLogger.LogError("Error stopping service" & ex.ToString())
            ' Rethrowing lets the service host see the failed stop after it has been logged.
            Throw
        End Try
    End Sub

    Public Sub LicenseGD()

        Try
            ' Any exception while the key is registered is swallowed, so startup goes on whether
            ' or not registration succeeded.
            Dim GdPicture As New GdPicture14.LicenseManager
            GdPicture.RegisterKEY("895737406102590222893409352")
        Catch ex As Exception

        End Try

    End Sub

    ' Offener Debug-Start
    Public Sub DebugStart()
        ' Calls OnStart with Nothing, so the log-level argument is skipped as described in
        ' OnStart.
        Me.OnStart(Nothing)
    End Sub

    ' Offener Debug-Stopp
    Public Sub DebugStop()
        Me.OnStop()
    End Sub
End Class
