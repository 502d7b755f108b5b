' Drives a command-line database update that runs only under an administrator account, with
' module-level connection settings that start from encoded defaults and can be overridden by
' flag/value argument pairs. Main logs startup, checks the role, parses arguments, then reads the
' installed version and classifies it into a LogMode. When the version matches neither known
' value, the classification comes from trying to connect with the configured port and then port
' 3306. The chosen LogMode decides which of RestartAndReconfigure, RestartService and Run happen
' before the final RunDatabaseUpdate.
Imports DBUpdate

Partial Module DatabaseUpdater
    Private _activeConnector As DBConnecter
    Private _cryptography As Cryptography = New Cryptography(ResourceStringLoader.DecodeString("", 58676))
    Private _commandArgs As String() = Environment.GetCommandLineArgs()
    Private _server As String = ResourceStringLoader.DecodeString("", 59467)
    Private _port As String = ResourceStringLoader.DecodeString("", 57733)
    Private _user As String = ResourceStringLoader.DecodeString("", 60459)
    Private _password As String = ResourceStringLoader.DecodeString("", 60247)
    Private _database As String = ResourceStringLoader.DecodeString("", 59025)
    ''' <summary>
    ''' A zero default makes each error-path Sleep return at once unless a delay argument supplies
    ''' another value.
    ''' </summary>
    Private _errorDelayMs As Int32 = 0
    Private _statusTitle As String = ResourceStringLoader.DecodeString("", 58354)
    Private _logPath As String = ResourceStringLoader.DecodeString("", 58806)

    <STAThread>
    Public Sub Main()
        Dim exResult As LogMode
        WriteLog(ResourceStringLoader.DecodeString("", 61235), ResourceStringLoader.DecodeString("", 61591) & System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString() & ResourceStringLoader.DecodeString("", 61784))
        Dim identity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim principal As System.Security.Principal.WindowsPrincipal = New System.Security.Principal.WindowsPrincipal(identity)

        ' A caller without the Administrator role gets a red console message and a log entry, then
        ' Main returns without touching the database.
        If principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) = False Then
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 62893))
            WriteLog(ResourceStringLoader.DecodeString("", 57763), ResourceStringLoader.DecodeString("", 61275))
            System.Threading.Thread.Sleep(_errorDelayMs)
            Return
        End If

        If _commandArgs.Count() > 1 Then
            ' Index 0 holds the executable path, so scanning starts at 1, and each recognised flag
            ' takes the next element as its value. A flag given twice keeps the later value.
            For i As Integer = 1 To _commandArgs.Count() - 1
                If _commandArgs(i) = ResourceStringLoader.DecodeString("", 57831) Then
                    _server = _commandArgs(i + 1)
                ElseIf _commandArgs(i) = ResourceStringLoader.DecodeString("", 59794) Then
                    _port = _commandArgs(i + 1)
                ElseIf _commandArgs(i) = ResourceStringLoader.DecodeString("", 61704) Then
                    _user = _commandArgs(i + 1)
                ElseIf _commandArgs(i) = ResourceStringLoader.DecodeString("", 61669) Then
                    _password = _commandArgs(i + 1)
                ElseIf _commandArgs(i) = ResourceStringLoader.DecodeString("", 57469) Then
                    _database = _commandArgs(i + 1)
                ElseIf _commandArgs(i) = ResourceStringLoader.DecodeString("", 62431) Then
                    Try
                        ' A delay value that is not a number is swallowed, so _errorDelayMs keeps
                        ' its previous value.
                        _errorDelayMs = Convert.ToInt32(_commandArgs(i + 1))
                    Catch e As Exception
                    End Try
                ElseIf _commandArgs(i) = ResourceStringLoader.DecodeString("", 58399) Then
                    ' This flag makes the version Select below be bypassed.
                    exResult = LogMode.SkipAll
                    WriteLog(ResourceStringLoader.DecodeString("", 59852), ResourceStringLoader.DecodeString("", 62710))
                End If
            Next
        End If
        Dim installedVersion = ReadInstalledVersion()
        WriteLog(ResourceStringLoader.DecodeString("", 59575), ResourceStringLoader.DecodeString("", 62474) & installedVersion & ResourceStringLoader.DecodeString("", 58132))
        If exResult <> LogMode.SkipAll Then

            ' The comparison is made on the lowercased version, so a stored version in any letter
            ' case matches the first two cases.
            Select Case installedVersion.ToLower
                Case ResourceStringLoader.DecodeString("", 57800)
                    WriteLog(ResourceStringLoader.DecodeString("", 57974), ResourceStringLoader.DecodeString("", 57694))
                    exResult = LogMode.SkipConvert
                Case ResourceStringLoader.DecodeString("", 63423)
                    WriteLog(ResourceStringLoader.DecodeString("", 57974), ResourceStringLoader.DecodeString("", 62905))
                    exResult = LogMode.DontSkip
                Case Else
                    Try
                        ' This only checks that the port converts to an integer. A failure ends
                        ' Main before any connection is built.
                        Dim portInt = Convert.ToInt32(_port)
                    Catch exp As Exception
                        Console.ForegroundColor = ConsoleColor.Red
                        Console.WriteLine(ResourceStringLoader.DecodeString("", 61179))
                        WriteLog(ResourceStringLoader.DecodeString("", 57763), ResourceStringLoader.DecodeString("", 62804) & _port & ResourceStringLoader.DecodeString("", 59559))
                        System.Threading.Thread.Sleep(_errorDelayMs)
                        Return
                    End Try

                    ' CInt here cannot fail on format, because the same string has just converted.
                    _activeConnector = New DBConnecter(_server, CInt(_port), _user, _password)
                    If _activeConnector.testConnection() = True Then
                        WriteLog(ResourceStringLoader.DecodeString("", 57974), ResourceStringLoader.DecodeString("", 62905))
                        exResult = LogMode.DontSkip
                    Else
                        ' When the configured port fails, one retry is made on port 3306 with the
                        ' same server and credentials. Only if both attempts fail is the mode
                        ' SkipCreate.
                        _activeConnector = New DBConnecter(_server, 3306, _user, _password)
                        If _activeConnector.testConnection() = True Then
                            WriteLog(ResourceStringLoader.DecodeString("", 57974), ResourceStringLoader.DecodeString("", 62905))
                            exResult = LogMode.DontSkip
                        Else
                            WriteLog(ResourceStringLoader.DecodeString("", 57974), ResourceStringLoader.DecodeString("", 62646))
                            exResult = LogMode.SkipCreate
                        End If


                    End If
            End Select

        End If
        ' Unlike the Select above, this comparison is case-sensitive, and it runs even after the
        ' SkipAll argument. An exact match therefore replaces SkipAll with SkipConvert and brings
        ' back the restart and Run steps.
        If installedVersion = ResourceStringLoader.DecodeString("", 57800) Then
            exResult = LogMode.SkipConvert
        End If

        ' Every mode ends in RunDatabaseUpdate. The modes differ only in the steps before it, and
        ' SkipAll is the one mode that skips Run.
        Select Case exResult
            Case LogMode.SkipConvert
                RestartAndReconfigure()
                Run()
                RunDatabaseUpdate()
            Case LogMode.SkipCreate
                RestartService()
                Run()
                RunDatabaseUpdate()
            Case LogMode.DontSkip
                Run()
                RunDatabaseUpdate()
            Case LogMode.SkipAll
                RunDatabaseUpdate()
        End Select
    End Sub

End Module
