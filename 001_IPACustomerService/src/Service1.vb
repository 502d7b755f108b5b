' Runs as a Windows service that sets up file logging when started, connects the ipa client to a
' database, logs in, and then starts two endless polling workers that turn files dropped into
' folders into database updates and document uploads. OnStart reads the log level from the first
' start argument, credentials and connection settings from the registry, and account values
' through GetDictionaryFromSettings. Only after a successful login and a matching account entry
' does it queue the two workers on the thread pool, each receiving a value from that dictionary as
' its customer server id. Both workers share the single ipa instance and the shared Logger, sleep
' five seconds before each pass, and collect each pass's messages in a list that is written at
' Trace level when the pass ends. The first worker reads two comma-separated values per file and
' renames the file by outcome; the second parses the file name into four parts, uploads the file,
' sets metadata and then deletes or archives it.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports System.Text.RegularExpressions

Imports ipa_api.sellenex.ipadbconnect
Imports NLog

Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging

Imports pelvozo.encryption
Imports NLog.Config
Imports NLog.Targets
Imports NLog.Targets.Wrappers
Imports System.Text

''' <summary>
''' The fields declared after OnStart are still initialised when the instance is constructed, so
''' their defaults are in place before OnStart overwrites them.
''' </summary>
Public Class Service1

    ''' <summary>
    ''' Shared, so OnStart and both worker threads write through this one instance; what it writes,
    ''' and where, depends on the configuration assigned at the end of the logging setup in OnStart.
    ''' </summary>
    Private Shared ReadOnly Logger As Logger = LogManager.GetLogger(StringDecoder.DecodeText("", 58184))

    ''' <summary>
    ''' Default level text used when the service is started without arguments. It is lowercased and
    ''' matched against the same six decoded labels in both Select blocks in OnStart; a value
    ''' matching none of them leaves the layout unchanged and adds no logging rule, so nothing is
    ''' written to the log file.
    ''' </summary>
    Private configuredLogLevel As String = StringDecoder.DecodeText("", 63435)

    Private AppPath = AppDomain.CurrentDomain.BaseDirectory + StringDecoder.DecodeText("", 58821)

    ''' <summary>
    ''' Order matters here: logging is configured first so later steps can log, and the database
    ''' target must be chosen before Authenticate. The workers are queued last because they call ipa
    ''' without checking the login themselves, and returning from this method does not stop them.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            MyBase.OnStart(args)
            ' The first start argument, when given, replaces the default level text; the Try
            ' swallows any exception here, including one from the base call, so the logging setup
            ' still runs.
            If args.Length > 0 Then
                configuredLogLevel = args(0)
            End If
        Catch ex As Exception

        End Try


        Dim config As LoggingConfiguration = New LoggingConfiguration()
        ' The target's name, file name and archive naming all come from StringDecoder; archives
        ' roll once per day and at most five are kept.
        Dim logfile As FileTarget = New FileTarget(StringDecoder.DecodeText("", 60461))
        logfile.FileName = StringDecoder.DecodeText("", 63005)

        logfile.ArchiveEvery = FileArchivePeriod.Day
        logfile.ArchiveFileName = StringDecoder.DecodeText("", 62864)
        logfile.ArchiveSuffixFormat = StringDecoder.DecodeText("", 60539)

        logfile.MaxArchiveFiles = 5

        ' Picks the layout for the chosen level: four labels share one layout and the remaining
        ' two each get their own, while Case Else keeps the target's default layout.
        Select Case configuredLogLevel.ToLower
            Case StringDecoder.DecodeText("", 63577)
                logfile.Layout = StringDecoder.DecodeText("", 57729)

            Case StringDecoder.DecodeText("", 61776)
                logfile.Layout = StringDecoder.DecodeText("", 57729)

            Case StringDecoder.DecodeText("", 62138)
                logfile.Layout = StringDecoder.DecodeText("", 57729)

            Case StringDecoder.DecodeText("", 59157)
                logfile.Layout = StringDecoder.DecodeText("", 57729)

            Case StringDecoder.DecodeText("", 59449)
                logfile.Layout = StringDecoder.DecodeText("", 59040)

            Case StringDecoder.DecodeText("", 61428)
                logfile.Layout = StringDecoder.DecodeText("", 57741)

            Case Else

        End Select

        ' The file is opened and closed around each write instead of being held open for the life
        ' of the service, and text is written as UTF-8.
        logfile.KeepFileOpen = False
        logfile.Encoding = Encoding.UTF8


        Dim wrapper = New AsyncTargetWrapper()
        wrapper.WrappedTarget = logfile
        wrapper.QueueLimit = 5000
        wrapper.OverflowAction = AsyncTargetWrapperOverflowAction.Discard


        ' Adds exactly one rule from the chosen minimum level up to Fatal, targeting the file
        ' directly. Example: when the argument matches the third label, the rule covers Warn,
        ' Error and Fatal, so the Info, Debug and Trace calls below and in the workers produce
        ' nothing, including the per-pass Trace lists.
        Select Case configuredLogLevel.ToLower
            Case StringDecoder.DecodeText("", 63577)
                config.AddRule(LogLevel.Fatal, LogLevel.Fatal, logfile, StringDecoder.DecodeText("", 62033))
            Case StringDecoder.DecodeText("", 61776)
                config.AddRule(LogLevel.Error, LogLevel.Fatal, logfile, StringDecoder.DecodeText("", 62033))
            Case StringDecoder.DecodeText("", 62138)
                config.AddRule(LogLevel.Warn, LogLevel.Fatal, logfile, StringDecoder.DecodeText("", 62033))
            Case StringDecoder.DecodeText("", 59157)
                config.AddRule(LogLevel.Info, LogLevel.Fatal, logfile, StringDecoder.DecodeText("", 62033))
            Case StringDecoder.DecodeText("", 59449)
                config.AddRule(LogLevel.Debug, LogLevel.Fatal, logfile, StringDecoder.DecodeText("", 62033))
            Case StringDecoder.DecodeText("", 61428)
                config.AddRule(LogLevel.Trace, LogLevel.Fatal, logfile, StringDecoder.DecodeText("", 62033))
        End Select

        ' Assigning the configuration activates the rule; Logger calls made from here on follow
        ' it.
        LogManager.Configuration = config

        Logger.Info(StringDecoder.DecodeText("", 62232))

        Logger.Trace(StringDecoder.DecodeText("", 61573))

        ' Both values come from the same registry key; with Nothing as the default, a missing
        ' value yields Nothing, which CStr passes through so the check below can detect it.
        Dim usernameobj As Object = My.Computer.Registry.GetValue(StringDecoder.DecodeText("", 59512), StringDecoder.DecodeText("", 61870), Nothing)
        Dim passwordobj As Object = My.Computer.Registry.GetValue(StringDecoder.DecodeText("", 59512), StringDecoder.DecodeText("", 58959), Nothing)

        username = CStr(usernameobj)
        password = CStr(passwordobj)

        ' Both values must be present to be used: if either is missing, both fall back to the
        ' built-in defaults below rather than mixing a stored value with a default.
        If IsNothing(username) = False AndAlso IsNothing(password) = False Then

            ' Each stored value is passed through StringEntschluesseln with its own key, and the
            ' result replaces the raw registry text, so username and password hold the values used
            ' for the login from here on.
            Dim decryptedUsername As String = StringVerschlusseln.StringEntschluesseln(username, StringDecoder.DecodeText("", 59661))
            Dim decryptedPassword As String = StringVerschlusseln.StringEntschluesseln(password, StringDecoder.DecodeText("", 59644))

            username = decryptedUsername
            password = decryptedPassword
        Else
            Logger.Debug(StringDecoder.DecodeText("", 58598))

            username = StringDecoder.DecodeText("", 60474)
            password = StringDecoder.DecodeText("", 59452)
        End If


        ' get registry settings 
        Dim regDB_IP As Object = My.Computer.Registry.GetValue(StringDecoder.DecodeText("", 58624), StringDecoder.DecodeText("", 61914), StringDecoder.DecodeText("", 63711))
        ' convert in string
        DB_IP = CStr(regDB_IP)
        ' The third argument of each GetValue call is the value returned when the registry entry
        ' is missing.
        Dim regDB_Port As Object = My.Computer.Registry.GetValue(StringDecoder.DecodeText("", 58624), StringDecoder.DecodeText("", 58630), StringDecoder.DecodeText("", 63636))
        Dim disDB_Port As String = CStr(regDB_Port)
        ' An empty or missing port falls back to 3308, the same value the field starts with; text
        ' that Convert.ToSingle cannot parse throws, and nothing in OnStart catches it, so startup
        ' ends before the login.
        If String.IsNullOrEmpty(disDB_Port) = False Then
            DB_Port = Convert.ToSingle(disDB_Port)
        Else
            DB_Port = 3308
        End If
        ' isCloud selects the database target below: 0 means the local database at DB_IP and
        ' DB_Port, and any other number is handed to SetCloudDB. The registry text is converted
        ' with CType, so non-numeric text throws.
        isCloud = CType(My.Computer.Registry.GetValue(StringDecoder.DecodeText("", 58624), StringDecoder.DecodeText("", 61146), StringDecoder.DecodeText("", 62864)), Integer)

        Logger.Debug(StringDecoder.DecodeText("", 58993) & DB_IP)
        Logger.Debug(StringDecoder.DecodeText("", 61299) & CStr(DB_Port))
        Logger.Debug(StringDecoder.DecodeText("", 60199) & CStr(isCloud))

        ' The database target has to be set before Authenticate, which runs against it.
        If isCloud = 0 Then
            Dim ok = ipa.SetLocalDB(DB_IP, DB_Port, True)
        Else
            ipa.SetCloudDB(isCloud)
        End If

        ' When the login fails, OnStart ends after logging the result; the service keeps running
        ' but no worker is ever queued.
        Adminlogin = ipa.Authenticate(username, password)
        Logger.Info(StringDecoder.DecodeText("", 61637) & CStr(Adminlogin))

        If Adminlogin = True Then

            ' The first element of ResultObjectList is taken as the account settings, so an empty
            ' list throws here.
            Dim gasResult = ipa.GetGlobalAccountSettings()
            gas = gasResult.ResultObjectList(0)
            Logger.Debug(StringDecoder.DecodeText("", 63632) & gas.DocStoreInDB)
            Logger.Debug(StringDecoder.DecodeText("", 59093) & gas.DeactivateUserNotifications)
            Logger.Info(StringDecoder.DecodeText("", 61178) & username & StringDecoder.DecodeText("", 59242) & DB_IP & StringDecoder.DecodeText("", 58558) & DB_Port & StringDecoder.DecodeText("", 59651) & gas.DocStoreInDB)
            ' Records the application's version, behind a decoded prefix, through the ipa client.
            ipa.WriteVersionUpgradeLog(StringDecoder.DecodeText("", 62066) + My.Application.Info.Version.ToString)


            ' The dictionary is empty when the enabling account flag is false or its lookup
            ' throws, and then no worker starts.
            Dim CustomerValueDictionary As Dictionary(Of String, String) = GetDictionaryFromSettings()

            If CustomerValueDictionary.Count > 0 Then

                ' Workers start only when the dictionary holds the expected key with the expected
                ' value; a second pass over the same dictionary then picks the two values that
                ' become the workers' ids, and Exit For ends the outer scan after that.
                For Each keyvalue In CustomerValueDictionary
                    If keyvalue.Key = StringDecoder.DecodeText("", 63259) AndAlso keyvalue.Value = StringDecoder.DecodeText("", 59021) Then
                        ' "-1" marks a value that was not found. The tests below compare it
                        ' numerically, and each worker turns its state object into the customer
                        ' server id with CInt, so the account values must be numeric text.
                        Dim Servicepfad As String = -1
                        Dim Servicestatuspfad As String = -1
                        For Each KeyValueKundenServiceSettings In CustomerValueDictionary

                            Select Case KeyValueKundenServiceSettings.Key
                                Case StringDecoder.DecodeText("", 60993)
                                    Servicepfad = KeyValueKundenServiceSettings.Value
                                Case StringDecoder.DecodeText("", 63093)
                                    Servicestatuspfad = KeyValueKundenServiceSettings.Value
                                Case Else

                            End Select

                        Next

                        If Servicepfad <> -1 Then
                            Logger.Info(StringDecoder.DecodeText("", 57731) & Servicepfad)

                            ' QueueUserWorkItem returns at once, so both workers run side by side
                            ' on pool threads; each receives its value as the state object.
                            ThreadPool.QueueUserWorkItem(AddressOf CustomerServerActionAsynchron, Servicepfad)
                        Else
                            ' Only the worker whose value is missing is skipped; the other one may
                            ' still start.
                            Logger.Error(StringDecoder.DecodeText("", 58628))
                        End If

                        If Servicestatuspfad <> -1 Then
                            Logger.Info(StringDecoder.DecodeText("", 58041) & Servicestatuspfad)

                            ThreadPool.QueueUserWorkItem(AddressOf CustomerServerStatusActionAsynchron, Servicestatuspfad)
                        Else
                            Logger.Error(StringDecoder.DecodeText("", 57914))
                        End If

                        Exit For


                    End If
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Shutdown flushes and closes the NLog targets, so the stop message is the last one written.
    ''' </summary>
    Protected Overrides Sub OnStop()

        Logger.Info(StringDecoder.DecodeText("", 59106))
        LogManager.Shutdown()
    End Sub


    ''' <summary>
    ''' Connection defaults kept until OnStart reads the registry: isCloud 0 selects the local
    ''' database, and 3308 matches the port fallback in OnStart.
    ''' </summary>
    Dim DB_IP As String = StringDecoder.DecodeText("", 60247)
    Dim DB_Port As Integer = 3308
    Dim isCloud As Integer = 0

    Private gas As New GlobalAccountSettings

    ''' <summary>
    ''' One client instance is shared by OnStart and both worker threads; every database call in
    ''' this class goes through it.
    ''' </summary>
    Private ipa As New ipa_api.sellenex.ipadbconnect.IPA_API

    ''' <summary>
    ''' Set by Authenticate in OnStart and only read there.
    ''' </summary>
    Private Adminlogin As Boolean = False


    ''' <summary>
    ''' Hold the raw registry text first and the values passed to Authenticate after OnStart has
    ''' processed them.
    ''' </summary>
    Private username As String = ""
    Private password As String = ""

    Private CustomerValueDictionary As New Dictionary(Of String, String)

    ''' <summary>
    ''' Worker that applies the values from the files in FolderPath. The outer loop restarts the
    ''' inner loop after any exception that escapes a pass, so such errors are logged and polling
    ''' continues; only the missing-folder Return ends the worker for good. x is the state object
    ''' from QueueUserWorkItem, converted with CInt.
    ''' </summary>
    Private Sub CustomerServerActionAsynchron(x As Object)


        Dim customerserverid As Integer = CInt(x)


        ' Milliseconds to sleep before every pass, so the first scan starts five seconds after the
        ' worker is queued.
        Dim sleepvalue = 5000

        Dim FolderPath = StringDecoder.DecodeText("", 58899)

        While True
            Try

                Logger.Debug(StringDecoder.DecodeText("", 60284) & sleepvalue.ToString)

                While True
                    ' Collects the messages of one pass; they are written at Trace level only
                    ' after all files have been handled, so an exception that escapes the pass
                    ' discards the ones gathered so far.
                    Dim Logticketlist As New List(Of String)

                    Thread.Sleep(sleepvalue)

                    ' A missing folder ends this worker permanently; nothing in this class queues
                    ' it again.
                    If Directory.Exists(FolderPath) = False Then
                        Logger.Error(StringDecoder.DecodeText("", 60560) & FolderPath & StringDecoder.DecodeText("", 59087))
                        Return
                    Else
                        Logticketlist.Add(StringDecoder.DecodeText("", 61371))
                    End If

                    ' Only files matching the decoded search pattern are picked up, in the order
                    ' Directory.GetFiles returns them.
                    Dim Files = Directory.GetFiles(FolderPath, StringDecoder.DecodeText("", 62938))
                    Logticketlist.Add(StringDecoder.DecodeText("", 60331) & Files.Length)

                    If IsNothing(Files) = False Then
                        If Files.Length > 0 Then
                            For Each CurrentFile In Files

                                ' The lowercased name is used only to pick the branch below.
                                Dim Filename = Path.GetFileNameWithoutExtension(CurrentFile).ToLower

                                Try

                                    ' Three branches by file name: one marker selects the first
                                    ' update call, a second marker selects the other update call,
                                    ' and a name with neither is treated as a status file whose
                                    ' name without extension is passed as Metadaten. In the two
                                    ' marker branches the name with the marker removed becomes
                                    ' Globalvalue; for a file named with the marker followed by
                                    ' 4711, Globalvalue is 4711.
                                    If Filename.Contains(StringDecoder.DecodeText("", 61389)) Then
                                        Dim Globalvalue As String = Path.GetFileNameWithoutExtension(CurrentFile).Replace(StringDecoder.DecodeText("", 61389), "")

                                        ' The content must hold exactly one comma. Example: "A1,
                                        ' B2" gives searchvalue A1 and writevalue B2 after
                                        ' trimming, while "A1,B2,C3" splits into three parts and
                                        ' goes to the error branch.
                                        Dim FileContentarray = File.ReadAllText(CurrentFile).Split(","c)

                                        If FileContentarray.Length = 2 Then
                                            Dim searchvalue = FileContentarray(0).Trim()
                                            Dim writevalue = FileContentarray(1).Trim()

                                            ' Both parts of the result are used below: Success
                                            ' decides the rename, and a positive Result is used as
                                            ' the document id for the report.
                                            Dim OR_Rewrite = ipa.EVVOZO_UpdateFibuDatum2(customerserverid, searchvalue, Globalvalue, writevalue)

                                            Logticketlist.Add(StringDecoder.DecodeText("", 63358) & CStr(OR_Rewrite.Success))


                                            ' On success the file is renamed in place to its own
                                            ' name with the success suffix; any earlier file of
                                            ' that name is deleted first because File.Move throws
                                            ' when the target exists.
                                            If OR_Rewrite.Success = True Then
                                                'file löschen'

                                                If File.Exists(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806)) Then
                                                    File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))
                                                End If

                                                File.Move(CurrentFile, Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))

                                            Else
                                                'file zu kundenfehler
                                                If File.Exists(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138)) Then
                                                    File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138))
                                                End If
                                                ' A failed update renames the file with the error
                                                ' suffix instead, again replacing any earlier file
                                                ' of that name, and the failure is logged at Error.
                                                File.Move(CurrentFile, Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138))

                                                Logticketlist.Add(StringDecoder.DecodeText("", 63155) & CurrentFile & StringDecoder.DecodeText("", 60228))
                                                Logger.Error(StringDecoder.DecodeText("", 63155) & CurrentFile & StringDecoder.DecodeText("", 60228))
                                            End If


                                            ' The report is added only when the update succeeded
                                            ' with a positive Result. Once the report is stored,
                                            ' the renamed success file is deleted, so a fully
                                            ' handled file leaves nothing behind, while a zero
                                            ' Result or a failed report keeps the renamed copy.
                                            If OR_Rewrite.Success = True AndAlso OR_Rewrite.Result > 0 Then

                                                ' The decoded prefix plus writevalue forms the
                                                ' report text; 311 and False are passed unchanged.
                                                Dim OR_Report = ipa.AddReportForDocID(OR_Rewrite.Result, 311, False, StringDecoder.DecodeText("", 59772) & writevalue)

                                                Logticketlist.Add(StringDecoder.DecodeText("", 62954) & CStr(OR_Report.Success))
                                                If OR_Report.Success = True Then
                                                    File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))
                                                End If

                                            End If

                                        Else

                                            ' With the wrong part count the file is neither moved
                                            ' nor deleted, so the next pass reads it again.
                                            Logticketlist.Add(StringDecoder.DecodeText("", 57575) & CurrentFile & StringDecoder.DecodeText("", 61597))
                                            Logger.Error(StringDecoder.DecodeText("", 57575) & CurrentFile & StringDecoder.DecodeText("", 61597))
                                        End If

                                        'datum fall 


                                    ElseIf Filename.Contains(StringDecoder.DecodeText("", 60818)) Then

                                        ' Same flow as the first marker branch, with the other
                                        ' update call and its own report text prefix.
                                        Dim Globalvalue As String = Path.GetFileNameWithoutExtension(CurrentFile).Replace(StringDecoder.DecodeText("", 60818), "")

                                        Dim FileContentarray = File.ReadAllText(CurrentFile).Split(","c)

                                        If FileContentarray.Length = 2 Then
                                            Dim searchvalue = FileContentarray(0).Trim()
                                            Dim writevalue = FileContentarray(1).Trim()

                                            Dim OR_Rewrite = ipa.EVVOZO_UpdateFaelligkeitDatum2(customerserverid, searchvalue, Globalvalue, writevalue)

                                            Logticketlist.Add(StringDecoder.DecodeText("", 59726) & CStr(OR_Rewrite.Success))


                                            If OR_Rewrite.Success = True Then
                                                'file löschen'

                                                If File.Exists(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806)) Then
                                                    File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))
                                                End If

                                                File.Move(CurrentFile, Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))

                                            Else
                                                'file zu kundenfehler
                                                If File.Exists(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138)) Then
                                                    File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138))
                                                End If
                                                File.Move(CurrentFile, Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138))

                                                Logticketlist.Add(StringDecoder.DecodeText("", 60058) & CurrentFile & StringDecoder.DecodeText("", 60228))
                                                Logger.Error(StringDecoder.DecodeText("", 60058) & CurrentFile & StringDecoder.DecodeText("", 60228))
                                            End If


                                            If OR_Rewrite.Success = True AndAlso OR_Rewrite.Result > 0 Then

                                                Dim OR_Report = ipa.AddReportForDocID(OR_Rewrite.Result, 311, False, StringDecoder.DecodeText("", 59985) & writevalue)

                                                Logticketlist.Add(StringDecoder.DecodeText("", 62954) & CStr(OR_Report.Success))
                                                If OR_Report.Success = True Then
                                                    File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))
                                                End If

                                            End If

                                        Else

                                            Logticketlist.Add(StringDecoder.DecodeText("", 57575) & CurrentFile & StringDecoder.DecodeText("", 61597))
                                            Logger.Error(StringDecoder.DecodeText("", 57575) & CurrentFile & StringDecoder.DecodeText("", 61597))
                                        End If

                                    Else

                                        ' This branch has its own Try so its errors carry their
                                        ' own message; searchvalue keeps its spacing here, while
                                        ' writevalue has the decoded text removed and is then
                                        ' trimmed.
                                        Try
                                            Dim Metadaten = Path.GetFileNameWithoutExtension(CurrentFile)

                                            Dim FileContentarray = File.ReadAllText(CurrentFile).Split(","c)

                                            If FileContentarray.Length = 2 Then
                                                Dim searchvalue = FileContentarray(0)
                                                Dim writevalue = FileContentarray(1).Replace(StringDecoder.DecodeText("", 59616), "").Trim()

                                                ' Metadaten, the whole file name without extension,
                                                ' is passed where the marker branches pass
                                                ' Globalvalue.
                                                Dim OR_Rewrite = ipa.EVVOZO_UpdateDocumentStatus(customerserverid, searchvalue, Metadaten, writevalue)

                                                Logticketlist.Add(StringDecoder.DecodeText("", 58583) & CStr(OR_Rewrite.Success))

                                                If OR_Rewrite.Success = True Then
                                                    'file löschen'

                                                    If File.Exists(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806)) Then
                                                        File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))
                                                    End If
                                                    File.Move(CurrentFile, Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))

                                                Else
                                                    'file zu kundenfehler

                                                    If File.Exists(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138)) Then
                                                        File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138))
                                                    End If
                                                    File.Move(CurrentFile, Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 59138))


                                                    Logticketlist.Add(StringDecoder.DecodeText("", 60574) & CurrentFile & StringDecoder.DecodeText("", 60228))
                                                    Logger.Error(StringDecoder.DecodeText("", 60574) & CurrentFile & StringDecoder.DecodeText("", 60228))
                                                End If


                                                If OR_Rewrite.Success = True AndAlso OR_Rewrite.Result > 0 Then

                                                    ' The report for a status update is added with 506
                                                    ' instead of 311.
                                                    Dim OR_Report = ipa.AddReportForDocID(OR_Rewrite.Result, 506, False, StringDecoder.DecodeText("", 57707) & writevalue)

                                                    Logticketlist.Add(StringDecoder.DecodeText("", 62954) & CStr(OR_Report.Success))
                                                    If OR_Report.Success = True Then
                                                        File.Delete(Path.GetDirectoryName(CurrentFile) & StringDecoder.DecodeText("", 62065) & Path.GetFileNameWithoutExtension(CurrentFile) & StringDecoder.DecodeText("", 60806))
                                                    End If


                                                End If


                                            Else

                                                ' As in the marker branches, a file with the wrong
                                                ' part count stays in place and is read again on the
                                                ' next pass.
                                                Logticketlist.Add(StringDecoder.DecodeText("", 61867) & CurrentFile)
                                                Logger.Error(StringDecoder.DecodeText("", 61867) & CurrentFile)
                                            End If

                                        Catch ex As Exception
                                            Logticketlist.Add(StringDecoder.DecodeText("", 60091) & CurrentFile & StringDecoder.DecodeText("", 63113) & ex.Message)
                                            Logger.Error(StringDecoder.DecodeText("", 60091) & CurrentFile)

                                        End Try

                                    End If

                                Catch ex As Exception

                                    ' Errors from one file are logged with the exception message
                                    ' and the loop continues with the next file; the file stays
                                    ' wherever it was when the error occurred.
                                    Logticketlist.Add(StringDecoder.DecodeText("", 59172) & CurrentFile & StringDecoder.DecodeText("", 63113) & ex.Message)
                                    Logger.Error(StringDecoder.DecodeText("", 59172) & CurrentFile)

                                End Try

                            Next
                        End If
                    End If


                    ' Written at Trace level, so these entries appear only when the configured
                    ' level admits Trace.
                    For Each log In Logticketlist
                        Logger.Trace(log)
                    Next

                End While


            Catch ex As Exception

                ' Reached for errors outside the per-file handling, such as a failing directory
                ' listing; after logging, the outer loop starts a new pass and logs the sleep
                ' value again.
                Logger.Error(ex, StringDecoder.DecodeText("", 58350))
                Logger.Trace(ex, StringDecoder.DecodeText("", 62999) & ex.Message)
            End Try
        End While


    End Sub

    ''' <summary>
    ''' Worker that uploads each file in FolderPath as a document and fills its metadata from the
    ''' file name. It follows the same restart loop as the other worker, and the missing-folder
    ''' Return likewise ends it for good; each file handled here is either deleted after upload or
    ''' moved to ArchivPath.
    ''' </summary>
    Private Sub CustomerServerStatusActionAsynchron(x As Object)


        Dim customerserverid As Integer = CInt(x)


        Dim sleepvalue = 5000

        Dim FolderPath = StringDecoder.DecodeText("", 58632)
        Dim ArchivPath = StringDecoder.DecodeText("", 58734)

        ' Document type passed unchanged to every upload.
        Dim DokumentType = 7

        While True
            Try

                Logger.Debug(StringDecoder.DecodeText("", 62815) & sleepvalue.ToString)

                While True
                    Dim Logticketlist As New List(Of String)

                    Thread.Sleep(sleepvalue)

                    If Directory.Exists(FolderPath) = False Then
                        Logger.Error(StringDecoder.DecodeText("", 61843) & FolderPath & StringDecoder.DecodeText("", 58275))
                        Return
                    End If

                    ' The archive folder is created on demand. Archive paths are built by
                    ' appending the file name directly to ArchivPath, so that value must end with
                    ' a path separator for files to land inside the folder.
                    If Directory.Exists(ArchivPath) = False Then
                        Directory.CreateDirectory(ArchivPath)
                    End If

                    Logticketlist.Add(StringDecoder.DecodeText("", 57467))


                    Dim Files = Directory.GetFiles(FolderPath, StringDecoder.DecodeText("", 59067))

                    Logticketlist.Add(StringDecoder.DecodeText("", 61063) & Files.Length)


                    If IsNothing(Files) = False Then
                        If Files.Length > 0 Then


                            For Each CurrentFile In Files

                                Try

                                    ' The name without extension must split on single spaces into
                                    ' exactly four parts: document type id, a part matched by the
                                    ' regular expression, user id and status. A double space or a
                                    ' fifth word changes the count, for example "A  B C D" yields
                                    ' five parts, and the file is archived without being read.
                                    Dim Dateinamesplit = Path.GetFileNameWithoutExtension(CurrentFile).Split(" "c)
                                    If Dateinamesplit.Length <> 4 Then
                                        Logticketlist.Add(StringDecoder.DecodeText("", 61061) & CurrentFile & StringDecoder.DecodeText("", 62998))
                                        If File.Exists(ArchivPath & Path.GetFileName(CurrentFile)) = False Then
                                            File.Move(CurrentFile, ArchivPath & Path.GetFileName(CurrentFile))
                                        Else

                                            ' On a name clash the archived copy gets a prefix
                                            ' built from the decoded separator and the current
                                            ' year, month, day, hour, minute, second and
                                            ' millisecond as plain numbers, so the earlier
                                            ' archived file is kept.
                                            File.Move(CurrentFile, ArchivPath & StringDecoder.DecodeText("", 62461) & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & StringDecoder.DecodeText("", 62461) & Path.GetFileName(CurrentFile))

                                        End If

                                        Continue For
                                    End If

                                    Dim DokumentTypID = Dateinamesplit(0)

                                    Dim ProzessId = ""
                                    Dim EVVOZOProzessId = ""
                                    Dim checkstring As String = StringDecoder.DecodeText("", 59310)
                                    ' Group 1 of the match becomes ProzessId and group 2 the other
                                    ' process id; a part that does not match is archived like a
                                    ' malformed name.
                                    Dim regexMatch = Regex.Match(Dateinamesplit(1), checkstring)

                                    If regexMatch.Success Then

                                        ProzessId = regexMatch.Groups(1).Value
                                        EVVOZOProzessId = regexMatch.Groups(2).Value
                                    Else
                                        Logticketlist.Add(StringDecoder.DecodeText("", 57738) & CurrentFile & StringDecoder.DecodeText("", 62998))

                                        If File.Exists(ArchivPath & Path.GetFileName(CurrentFile)) = False Then
                                            File.Move(CurrentFile, ArchivPath & Path.GetFileName(CurrentFile))
                                        Else

                                            File.Move(CurrentFile, ArchivPath & StringDecoder.DecodeText("", 62461) & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & StringDecoder.DecodeText("", 62461) & Path.GetFileName(CurrentFile))

                                        End If
                                        Continue For
                                    End If

                                    Dim Usernameid = Dateinamesplit(2)
                                    Dim CustomerServerStatus = Dateinamesplit(3)
                                    Logticketlist.Add(StringDecoder.DecodeText("", 62053) & CurrentFile)
                                    Logticketlist.Add(StringDecoder.DecodeText("", 62271) & DokumentTypID)
                                    Logticketlist.Add(StringDecoder.DecodeText("", 57882) & ProzessId)
                                    Logticketlist.Add(StringDecoder.DecodeText("", 61926) & EVVOZOProzessId)
                                    Logticketlist.Add(StringDecoder.DecodeText("", 63362) & Usernameid)
                                    Logticketlist.Add(StringDecoder.DecodeText("", 60544) & CustomerServerStatus)

                                    ' Any empty part also sends the file to the archive; for
                                    ' example a name starting with a space splits into four parts
                                    ' with an empty first one, and a regular-expression group can
                                    ' match empty text.
                                    If String.IsNullOrEmpty(DokumentTypID) = True Or String.IsNullOrEmpty(ProzessId) = True Or String.IsNullOrEmpty(EVVOZOProzessId) = True Or String.IsNullOrEmpty(Usernameid) = True Or String.IsNullOrEmpty(CustomerServerStatus) = True Then
                                        Logticketlist.Add(StringDecoder.DecodeText("", 60379) & CurrentFile & StringDecoder.DecodeText("", 62998))

                                        If File.Exists(ArchivPath & Path.GetFileName(CurrentFile)) = False Then
                                            File.Move(CurrentFile, ArchivPath & Path.GetFileName(CurrentFile))
                                        Else

                                            File.Move(CurrentFile, ArchivPath & StringDecoder.DecodeText("", 62461) & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & StringDecoder.DecodeText("", 62461) & Path.GetFileName(CurrentFile))

                                        End If
                                        Continue For

                                    End If

                                    ' The file may have gone since Directory.GetFiles listed it;
                                    ' it is then skipped without further action.
                                    If File.Exists(CurrentFile) = False Then
                                        Logticketlist.Add(StringDecoder.DecodeText("", 58139) & CurrentFile & StringDecoder.DecodeText("", 58062))
                                        Continue For
                                    End If

                                    ' Apart from the path, DokumentType and the customer server
                                    ' id, the arguments are the same for every file.
                                    Dim OR_Dokumentenupload = ipa.AddFileToCloudDocStore(CurrentFile, -1, DokumentType, customerserverid, 1000000, String.Empty, String.Empty, False, 4000000L, "")

                                    Logticketlist.Add(StringDecoder.DecodeText("", 58323) & CStr(OR_Dokumentenupload.Success) & StringDecoder.DecodeText("", 62448) & OR_Dokumentenupload.ResultMessage)

                                    ' ResultMessage is converted to the document id before Success
                                    ' is checked; text that is not a number throws, and the catch
                                    ' below archives the file.
                                    Dim DokumentenID As Integer = CType(OR_Dokumentenupload.ResultMessage, Integer)


                                    ' A failed upload archives the file and skips the metadata
                                    ' step.
                                    If OR_Dokumentenupload.Success = False Then

                                        Logticketlist.Add(StringDecoder.DecodeText("", 63227) & CurrentFile & StringDecoder.DecodeText("", 57543))

                                        If File.Exists(ArchivPath & Path.GetFileName(CurrentFile)) = False Then
                                            File.Move(CurrentFile, ArchivPath & Path.GetFileName(CurrentFile))
                                        Else

                                            File.Move(CurrentFile, ArchivPath & StringDecoder.DecodeText("", 62461) & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & StringDecoder.DecodeText("", 62461) & Path.GetFileName(CurrentFile))

                                        End If
                                        Continue For
                                    End If


                                    Dim EVVOZO_Typeresult = ipa.GetAllMetadataFromDoctype(customerserverid)

                                    Logticketlist.Add(StringDecoder.DecodeText("", 59995) & CStr(EVVOZO_Typeresult.Success))

                                    ' When the metadata definitions cannot be read, the file is
                                    ' moved to the archive without the name-clash check; if an
                                    ' archived file of that name exists, the move throws and the
                                    ' catch below archives it with the timestamp prefix instead.
                                    If EVVOZO_Typeresult.Success = False Then
                                        File.Move(CurrentFile, ArchivPath & Path.GetFileName(CurrentFile))
                                        Continue For

                                    End If


                                    ' Each metadata definition whose lowercased name matches one
                                    ' of the five labels receives the matching part of the file
                                    ' name on the uploaded document; other definitions are
                                    ' ignored, and a failed edit is only logged and does not stop
                                    ' the loop.
                                    For Each EVVOZO_Type As DocTypeMetadataObject In EVVOZO_Typeresult.ResultObjectList

                                        Select Case EVVOZO_Type.name.ToLower
                                            Case StringDecoder.DecodeText("", 59196)
                                                Dim OR_EditMetadata_Value = ipa.EditWertForMetadataAndDoc(EVVOZO_Type.ID, DokumentenID, DokumentTypID)

                                                If OR_EditMetadata_Value.Success = True Then
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 61941) & DokumentTypID)
                                                Else
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 60484))
                                                End If
                                            Case StringDecoder.DecodeText("", 60336)
                                                Dim OR_EditMetadata_Value = ipa.EditWertForMetadataAndDoc(EVVOZO_Type.ID, DokumentenID, ProzessId)

                                                If OR_EditMetadata_Value.Success = True Then
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 58715) & ProzessId)
                                                Else
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 62703))
                                                End If
                                            Case StringDecoder.DecodeText("", 57416)
                                                Dim OR_EditMetadata_Value = ipa.EditWertForMetadataAndDoc(EVVOZO_Type.ID, DokumentenID, EVVOZOProzessId)

                                                If OR_EditMetadata_Value.Success = True Then
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 61633) & EVVOZOProzessId)
                                                Else
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 58521))
                                                End If

                                            Case StringDecoder.DecodeText("", 62332)
                                                Dim OR_EditMetadata_Value = ipa.EditWertForMetadataAndDoc(EVVOZO_Type.ID, DokumentenID, Usernameid)

                                                If OR_EditMetadata_Value.Success = True Then
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 57999) & Usernameid)
                                                Else
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 62114))
                                                End If

                                            Case StringDecoder.DecodeText("", 57543)
                                                Dim OR_EditMetadata_Value = ipa.EditWertForMetadataAndDoc(EVVOZO_Type.ID, DokumentenID, CustomerServerStatus)

                                                If OR_EditMetadata_Value.Success = True Then
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 61206) & CustomerServerStatus)

                                                Else
                                                    Logticketlist.Add(StringDecoder.DecodeText("", 59587))

                                                End If

                                        End Select

                                    Next

                                    ' The source file is deleted once the loop has run, whether or
                                    ' not the individual metadata edits succeeded.
                                    File.Delete(CurrentFile)
                                Catch ex As Exception

                                    ' Any error for one file ends up here; if the file still
                                    ' exists it is archived with the same clash handling as above,
                                    ' so it is not read again on the next pass.
                                    Logticketlist.Add((StringDecoder.DecodeText("", 58724) & CurrentFile & StringDecoder.DecodeText("", 59925) & ex.Message))
                                    Logger.Error((StringDecoder.DecodeText("", 58724) & CurrentFile))

                                    If File.Exists(CurrentFile) = True Then
                                        If File.Exists(ArchivPath & Path.GetFileName(CurrentFile)) = False Then
                                            File.Move(CurrentFile, ArchivPath & Path.GetFileName(CurrentFile))
                                        Else

                                            File.Move(CurrentFile, ArchivPath & StringDecoder.DecodeText("", 62461) & Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & Now.Millisecond & StringDecoder.DecodeText("", 62461) & Path.GetFileName(CurrentFile))

                                        End If

                                    End If

                                End Try


                            Next

                        End If

                    End If



                    ' As in the other worker, the pass's messages appear only when Trace is
                    ' admitted.
                    For Each log In Logticketlist
                        Logger.Trace(log)
                    Next

                End While


            Catch ex As Exception

                ' Errors outside the per-file handling are logged here, and the outer loop then
                ' starts a new pass that logs the sleep value again.
                Logger.Error(ex, StringDecoder.DecodeText("", 60988))
                Logger.Trace(ex, StringDecoder.DecodeText("", 60164) & ex.Message)
            End Try
        End While


    End Sub

    ''' <summary>
    ''' Builds the account settings that decide whether the workers start. The first account value
    ''' is converted with CBool; when it is true, the flag entry and five more account values are
    ''' added in order. Any exception ends the additions and the entries added before it are still
    ''' returned; when the flag is false or its lookup throws, the dictionary is empty.
    ''' </summary>
    Private Function GetDictionaryFromSettings() As Dictionary(Of String, String)
        Dim dictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        Try
            If CBool(ipa.GetValueOfAccount(StringDecoder.DecodeText("", 60597)).Result) = True Then

                dictionary.Add(StringDecoder.DecodeText("", 60597), StringDecoder.DecodeText("", 59553))
                dictionary.Add(StringDecoder.DecodeText("", 61646), ipa.GetValueOfAccount(StringDecoder.DecodeText("", 61646)).Result)
                dictionary.Add(StringDecoder.DecodeText("", 58962), ipa.GetValueOfAccount(StringDecoder.DecodeText("", 58962)).Result)
                dictionary.Add(StringDecoder.DecodeText("", 58115), ipa.GetValueOfAccount(StringDecoder.DecodeText("", 58115)).Result)
                dictionary.Add(StringDecoder.DecodeText("", 63283), ipa.GetValueOfAccount(StringDecoder.DecodeText("", 63283)).Result)
                dictionary.Add(StringDecoder.DecodeText("", 58375), ipa.GetValueOfAccount(StringDecoder.DecodeText("", 58375)).Result)
            End If
        Catch ex As Exception
        End Try

        Return dictionary
    End Function

End Class
