' Centralizes SQL Server access for three logical databases: Initialize reads a JSON file into the
' nested config classes, validates it and stores one connection string per database in
' GlobalSettings, and later calls look those strings up by a logical key. The public Execute*
' methods check their SQL text, then hand a lambda to ExecuteWithRetry, which opens a fresh
' connection for each attempt, runs the lambda without a transaction and repeats it after
' transient SqlExceptions. ExecuteInTransaction uses the same wrapper but opens its own
' transaction around the caller's action. The *InTransaction methods run single commands on a
' caller's open connection and transaction, without retrying. CreateSqlCommand, AddParameters and
' ConvertTo are shared by all paths; CreateConnection rejects an empty connection string with a
' hint that Initialize must run first.
Option Strict On
Option Explicit On
Imports SqlClientStandIn
Imports System.IO
Imports Newtonsoft.Json
''' <summary>
''' Zentraler Datenbankzugriff für ELOakte, RAKalender und SELVOLIO.
''' Alle SQL-Zugriffe müssen über diese Klasse laufen.
''' </summary>
Public NotInheritable Class SelvoLioDbHelper
#Region "Konstanten"
    ''' <summary>
    ''' Seconds a single command may run before the client cancels it; used as the default by every
    ''' Execute* method that accepts commandTimeoutSeconds.
    ''' </summary>
    Private Const DefaultCommandTimeoutSeconds As Integer = 30
    ''' <summary>
    ''' Number of extra attempts after the first one, so the default allows up to three executions
    ''' of an operation that keeps failing transiently.
    ''' </summary>
    Private Const DefaultRetryCount As Integer = 2
    ''' <summary>
    ''' Fixed pause between attempts; it does not grow from one attempt to the next, so two retries
    ''' add at most 2000 ms of waiting.
    ''' </summary>
    Private Const DefaultRetryDelayMilliseconds As Integer = 1000
#End Region
    ''' <summary>
    ''' The private constructor blocks instantiation, so the class is used only through its Shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub
#Region "Konfiguration / Initialisierung"
    ''' <summary>
    ''' Liest die Konfiguration einmalig aus und wirft Exception bei Fehlern.
    ''' </summary>
    Public Shared Sub Initialize()
        ' The order matters: load, then validate, then build. ValidateConfig also writes a default
        ' connect timeout into the loaded object, which BuildConnectionString reads afterwards.
        Dim config As DbConfig = LoadDatabaseConfig(GlobalSettings.DbConfigurationFile)

        ValidateConfig(config)

        ' The config key ELOKAMM feeds the field named for Eloakte; GetConnectionString maps both
        ' names back to this string.
        GlobalSettings.connStrEloakte = BuildConnectionString(config, "ELOKAMM")
        GlobalSettings.connStrKalender = BuildConnectionString(config, "RAKALENDER")
        ' The results go into shared fields, so a second call to Initialize re-reads the file and
        ' overwrites all three strings for every later caller.
        GlobalSettings.connStrSelvoLio = BuildConnectionString(config, "SELVOLIO")

        WorkingLogger.LogNormal("SelvoLioDbHelper: Initialisierung erfolgreich.")
    End Sub
    ''' <summary>
    ''' Lädt die gemeinsame JSON-Konfigurationsdatei.
    ''' </summary>
    Private Shared Function LoadDatabaseConfig(ByVal filePath As String) As DbConfig
        ' Each failure here throws instead of returning Nothing, so Initialize either gets a
        ' usable DbConfig or stops with an error that names the file.
        If String.IsNullOrWhiteSpace(filePath) Then
            Throw New Exception("SelvoLioDbHelper.LoadDatabaseConfig: Kein Konfigurationsdateipfad gesetzt.")
        End If

        If Not File.Exists(filePath) Then
            Throw New FileNotFoundException("SelvoLioDbHelper: Konfigurationsdatei nicht gefunden: " & filePath)
        End If

        ' The whole file is read at once. A file containing only whitespace is rejected before
        ' Json.NET sees it.
        Dim json As String = File.ReadAllText(filePath)

        If String.IsNullOrWhiteSpace(json) Then
            Throw New Exception("SelvoLioDbHelper: Konfigurationsdatei ist leer: " & filePath)
        End If

        ' Json.NET maps the top-level properties SqlServer and Datenbanken onto the nested classes
        ' at the end of this type. Missing properties stay Nothing or 0, and the later checks
        ' catch them.
        Dim config As DbConfig = JsonConvert.DeserializeObject(Of DbConfig)(json)

        ' Json.NET returns Nothing for input such as the literal null, which passed the empty
        ' check above.
        If config Is Nothing Then
            Throw New Exception("SelvoLioDbHelper: Konfigurationsdatei konnte nicht gelesen werden: " & filePath)
        End If

        Return config
    End Function
    ''' <summary>
    ''' Prüft, ob alle benötigten Datenbankschlüssel vorhanden sind.
    ''' </summary>
    Private Shared Sub ValidateConfig(ByVal config As DbConfig)
        ' Both sections are checked before any member access, so the later lines cannot
        ' dereference a missing section.
        If config.SqlServer Is Nothing Then
            Throw New Exception("SelvoLioDbHelper.ValidateConfig: Bereich 'SqlServer' fehlt in der Konfiguration.")
        End If

        If config.Datenbanken Is Nothing Then
            Throw New Exception("SelvoLioDbHelper.ValidateConfig: Bereich 'Datenbanken' fehlt in der Konfiguration.")
        End If

        If String.IsNullOrWhiteSpace(config.SqlServer.Server) Then
            Throw New Exception("SelvoLioDbHelper.ValidateConfig: SqlServer.Server ist nicht konfiguriert.")
        End If

        If String.IsNullOrWhiteSpace(config.SqlServer.Benutzer) Then
            Throw New Exception("SelvoLioDbHelper.ValidateConfig: SqlServer.Benutzer ist nicht konfiguriert.")
        End If

        If String.IsNullOrWhiteSpace(config.SqlServer.Passwort) Then
            Throw New Exception("SelvoLioDbHelper.ValidateConfig: SqlServer.Passwort ist nicht konfiguriert.")
        End If

        ' A missing or non-positive timeout (0 when the JSON omits it) is replaced with 15 seconds
        ' directly in the loaded object, so BuildConnectionString never receives 0 or less.
        If config.SqlServer.ConnectionTimeoutSekunden <= 0 Then
            config.SqlServer.ConnectionTimeoutSekunden = 15
        End If

        ' The dictionary is the one Json.NET created, so keys are compared case-sensitively and
        ' the JSON must spell these keys exactly in upper case.
        ValidateDatabaseKey(config, "ELOKAMM")
        ValidateDatabaseKey(config, "RAKALENDER")
        ValidateDatabaseKey(config, "SELVOLIO")
    End Sub
    ''' <summary>
    ''' Prüft einen einzelnen Datenbankschlüssel.
    ''' </summary>
    Private Shared Sub ValidateDatabaseKey(ByVal config As DbConfig, ByVal databaseKey As String)
        ' OrElse keeps the indexer from running on a missing key, which would otherwise throw
        ' KeyNotFoundException instead of this message.
        If Not config.Datenbanken.ContainsKey(databaseKey) OrElse String.IsNullOrWhiteSpace(config.Datenbanken(databaseKey)) Then
            Throw New Exception("SelvoLioDbHelper.ValidateDatabaseKey: Datenbankkonfiguration für '" & databaseKey & "' fehlt oder ist leer.")
        End If
    End Sub
    ''' <summary>
    ''' Baut einen sicheren ConnectionString aus den Konfigurationswerten.
    ''' </summary>
    Private Shared Function BuildConnectionString(ByVal config As DbConfig, ByVal databaseKey As String) As String
        ' This repeats the key check from ValidateDatabaseKey, so the function also fails clearly
        ' if it is called without prior validation.
        If Not config.Datenbanken.ContainsKey(databaseKey) Then
            Throw New Exception("SelvoLioDbHelper.BuildConnectionString: Unbekannter Datenbankschlüssel: " & databaseKey)
        End If

        Dim databaseName As String = config.Datenbanken(databaseKey)
        Dim sqlConfig As SqlServerSettings = config.SqlServer

        Dim builder As New SqlConnectionStringBuilder

        ' With Server "host" and Port 1433 the data source becomes "host,1433". A port of 0 or
        ' less, such as an omitted Port, leaves the server value as written.
        If sqlConfig.Port > 0 Then
            builder.DataSource = sqlConfig.Server & "," & sqlConfig.Port.ToString
        Else
            builder.DataSource = sqlConfig.Server
        End If
        builder.InitialCatalog = databaseName
        builder.UserID = sqlConfig.Benutzer
        builder.Password = sqlConfig.Passwort
        ' SQL Server authentication is always used with the configured user and password; Windows
        ' authentication is switched off explicitly.
        builder.IntegratedSecurity = False
        builder.ConnectTimeout = sqlConfig.ConnectionTimeoutSekunden
        builder.Encrypt = sqlConfig.Encrypt
        builder.TrustServerCertificate = sqlConfig.TrustServerCertificate
        ' With PersistSecurityInfo off, the password is dropped from the connection's
        ' ConnectionString property once the connection is open.
        builder.PersistSecurityInfo = False
        ' Without MARS only one open reader is allowed per connection, so inside a transaction
        ' action each reader must be closed before the next command runs.
        builder.MultipleActiveResultSets = False
        ' This name appears in the server's session information for connections opened from any of
        ' the three strings.
        builder.ApplicationName = "IPA-SELVOLIO-Service"


        Return builder.ConnectionString
    End Function
#End Region
#Region "Öffentliche Verbindungsmethoden"
    ''' <summary>
    ''' Gibt den ConnectionString anhand eines logischen Datenbankschlüssels zurück.
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal databaseKey As String) As String
        If String.IsNullOrWhiteSpace(databaseKey) Then
            Throw New Exception("SelvoLioDbHelper.GetConnectionString: Kein Datenbankschlüssel angegeben.")
        End If

        Dim connectionString As String

        ' Keys are trimmed and upper-cased, so " eloakte " and "ELOKAMM" both select the same
        ' string. The aliases here are wider than the three keys required in the config file.
        Select Case databaseKey.Trim.ToUpperInvariant
            Case "ELOKAMM", "ELOAKTE"
                connectionString = GlobalSettings.connStrEloakte

            Case "RAKALENDER", "KALENDER"
                connectionString = GlobalSettings.connStrKalender

            Case "SELVOLIO"
                connectionString = GlobalSettings.connStrSelvoLio

            Case Else
                Throw New Exception("SelvoLioDbHelper.GetConnectionString: Unbekannter Datenbankschlüssel: " & databaseKey)
        End Select

        ' The field's current value is returned unchecked, so it can be empty if Initialize has
        ' not run; CreateConnection performs that check.
        Return connectionString
    End Function
    ''' <summary>
    ''' Erstellt eine neue SqlConnection anhand eines logischen Datenbankschlüssels.
    ''' Die Connection wird bewusst nicht geöffnet.
    ''' </summary>
    Public Shared Function CreateConnection(ByVal databaseKey As String) As SqlConnection
        ' The connection is returned closed. ExecuteWithRetry opens it for each attempt and
        ' disposes it through its Using block.
        Dim connectionString As String = GetConnectionString(databaseKey)

        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New Exception("SelvoLioDbHelper.CreateConnection: ConnectionString ist leer für: " & databaseKey & ". Wurde Initialize() aufgerufen?")
        End If

        Return New SqlConnection(connectionString)
    End Function
#End Region
#Region "ExecuteNonQuery"
    ''' <summary>
    ''' Führt ein SQL-Statement aus, das keine Rückgabewerte liefert.
    ''' Beispiele: INSERT, UPDATE, DELETE, MERGE.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal databaseKey As String,
                                           ByVal sql As String,
                                           Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                           Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                           Optional ByVal retryCount As Integer = DefaultRetryCount,
                                           Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As Integer

        ' Blank SQL is rejected before the retry wrapper, so the error is raised without opening a
        ' connection.
        ValidateSqlText(sql)

        Return ExecuteWithRetry(Of Integer)(databaseKey,
                                            sql,
                                            Function(conn, tran)
                                                ' A new command is built on every attempt, and
                                                ' AddParameters clones the caller's parameters, so
                                                ' the same list can be reused across retries.
                                                Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
                                                    ' Returns the affected row count reported by the
                                                    ' server; ADO.NET reports -1 when the batch runs
                                                    ' with SET NOCOUNT ON.
                                                    Return cmd.ExecuteNonQuery()
                                                End Using
                                            End Function,
                                            retryCount,
                                            retryDelayMilliseconds)
    End Function
#End Region
#Region "ExecuteScalar"
    ''' <summary>
    ''' Führt ein SQL-Statement aus und gibt nur den ersten Wert der ersten Spalte zurück.
    ''' </summary>
    Public Shared Function ExecuteScalar(Of T)(ByVal databaseKey As String,
                                               ByVal sql As String,
                                               Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                               Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                               Optional ByVal retryCount As Integer = DefaultRetryCount,
                                               Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As T

        ValidateSqlText(sql)

        Return ExecuteWithRetry(Of T)(databaseKey,
                                      sql,
                                      Function(conn, tran)
                                          Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
                                              ' ExecuteScalar returns Nothing when there are no
                                              ' rows and DBNull for a SQL NULL; ConvertTo turns
                                              ' both into the default value of T.
                                              Dim result As Object = cmd.ExecuteScalar()
                                              Return ConvertTo(Of T)(result)
                                          End Using
                                      End Function,
                                      retryCount,
                                      retryDelayMilliseconds)
    End Function
#End Region
#Region "ExecuteDataTable"
    ''' <summary>
    ''' Führt ein SQL-Statement aus und gibt das Ergebnis als DataTable zurück.
    ''' </summary>
    Public Shared Function ExecuteDataTable(ByVal databaseKey As String,
                                            ByVal sql As String,
                                            Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                            Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                            Optional ByVal retryCount As Integer = DefaultRetryCount,
                                            Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As DataTable

        ValidateSqlText(sql)

        Return ExecuteWithRetry(Of DataTable)(databaseKey,
                                              sql,
                                              Function(conn, tran)
                                                  ' The table is created inside the lambda, so rows
                                                  ' filled during a failed attempt are discarded and a
                                                  ' retry starts with an empty table.
                                                  Dim dt As New DataTable()

                                                  Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
                                                      Using da As New SqlDataAdapter(cmd)
                                                          ' Fill leaves the already opened connection open; it
                                                          ' is closed when the wrapper's Using block ends.
                                                          da.Fill(dt)
                                                      End Using
                                                  End Using

                                                  Return dt
                                              End Function,
                                              retryCount,
                                              retryDelayMilliseconds)
    End Function
#End Region
#Region "ExecuteReader mit Datensatz-Callback"
    ''' <summary>
    ''' Führt ein SQL-Statement aus und stellt die Rows per Callback zur Verfügung.
    ''' </summary>
    Public Shared Sub ExecuteReader(ByVal databaseKey As String,
                                    ByVal sql As String,
                                    ByVal rowAction As Action(Of SqlDataReader),
                                    Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                    Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                    Optional ByVal retryCount As Integer = DefaultRetryCount,
                                    Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds)

        ValidateSqlText(sql)

        ' The callback is checked only after the SQL text, and both checks run before a connection
        ' is opened.
        If rowAction Is Nothing Then
            Throw New ArgumentNullException("rowAction")
        End If

        ' The Boolean result only satisfies the generic wrapper and is discarded.
        ExecuteWithRetry(Of Boolean)(databaseKey,
                                     sql,
                                     Function(conn, tran)
                                         Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
                                             Using reader As SqlDataReader = cmd.ExecuteReader()
                                                 ' If a transient error occurs after some rows have
                                                 ' been read, the whole query runs again and
                                                 ' rowAction receives those rows a second time. The
                                                 ' reader is valid only during each callback and must
                                                 ' not be kept.
                                                 While reader.Read()
                                                     rowAction(reader)
                                                 End While
                                             End Using
                                         End Using

                                         Return True
                                     End Function,
                                     retryCount,
                                     retryDelayMilliseconds)
    End Sub
#End Region
#Region "Stored Procedures"
    ''' <summary>
    ''' Führt eine Stored Procedure ohne Rückgabetabelle aus.
    ''' </summary>
    Public Shared Function ExecuteStoredProcedureNonQuery(ByVal databaseKey As String,
                                                          ByVal procedureName As String,
                                                          Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                          Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                                          Optional ByVal retryCount As Integer = DefaultRetryCount,
                                                          Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As Integer

        ' The procedure name goes through the same blank check as SQL text, and it also serves as
        ' the text written to the log.
        ValidateSqlText(procedureName)

        Return ExecuteWithRetry(Of Integer)(databaseKey,
                                            procedureName,
                                            Function(conn, tran)
                                                ' With CommandType.StoredProcedure the text is sent
                                                ' as a procedure name and the parameters are bound
                                                ' by name.
                                                Using cmd As SqlCommand = CreateSqlCommand(conn, tran, procedureName, CommandType.StoredProcedure, parameters, commandTimeoutSeconds)
                                                    Return cmd.ExecuteNonQuery()
                                                End Using
                                            End Function,
                                            retryCount,
                                            retryDelayMilliseconds)
    End Function
    ''' <summary>
    ''' Führt eine Stored Procedure aus und gibt nur den ersten Wert der ersten Spalte zurück.
    ''' </summary>
    Public Shared Function ExecuteStoredProcedureScalar(Of T)(ByVal databaseKey As String,
                                                              ByVal procedureName As String,
                                                              Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                              Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                                              Optional ByVal retryCount As Integer = DefaultRetryCount,
                                                              Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As T

        ValidateSqlText(procedureName)

        Return ExecuteWithRetry(Of T)(databaseKey,
                                      procedureName,
                                      Function(conn, tran)
                                          Using cmd As SqlCommand = CreateSqlCommand(conn, tran, procedureName, CommandType.StoredProcedure, parameters, commandTimeoutSeconds)
                                              Dim result As Object = cmd.ExecuteScalar()
                                              ' The same conversion rules as ExecuteScalar apply,
                                              ' so an empty result or NULL becomes the default
                                              ' value of T.
                                              Return ConvertTo(Of T)(result)
                                          End Using
                                      End Function,
                                      retryCount,
                                      retryDelayMilliseconds)
    End Function
    ''' <summary>
    ''' Führt eine Stored Procedure aus und gibt das Ergebnis als DataTable zurück.
    ''' </summary>
    Public Shared Function ExecuteStoredProcedureDataTable(ByVal databaseKey As String,
                                                           ByVal procedureName As String,
                                                           Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                           Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds,
                                                           Optional ByVal retryCount As Integer = DefaultRetryCount,
                                                           Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As DataTable

        ValidateSqlText(procedureName)

        Return ExecuteWithRetry(Of DataTable)(databaseKey,
                                              procedureName,
                                              Function(conn, tran)
                                                  ' As with ExecuteDataTable, the table is created per
                                                  ' attempt so that a retry does not append to rows
                                                  ' from a failed attempt.
                                                  Dim dt As New DataTable()

                                                  Using cmd As SqlCommand = CreateSqlCommand(conn, tran, procedureName, CommandType.StoredProcedure, parameters, commandTimeoutSeconds)
                                                      Using da As New SqlDataAdapter(cmd)
                                                          da.Fill(dt)
                                                      End Using
                                                  End Using

                                                  Return dt
                                              End Function,
                                              retryCount,
                                              retryDelayMilliseconds)
    End Function
#End Region
#Region "Transaktionen"
    ''' <summary>
    ''' Führt mehrere Datenbankbefehle innerhalb einer SQL-Transaktion aus.
    ''' Bei Fehler wird ein Rollback durchgeführt.
    ''' </summary>
    Public Shared Function ExecuteInTransaction(ByVal databaseKey As String,
                                                ByVal action As Func(Of SqlConnection, SqlTransaction, Boolean),
                                                Optional ByVal retryCount As Integer = DefaultRetryCount,
                                                Optional ByVal retryDelayMilliseconds As Integer = DefaultRetryDelayMilliseconds) As Boolean

        If action Is Nothing Then
            Throw New ArgumentNullException("action")
        End If

        ' The label "TRANSACTION" is logged in place of SQL text, since the statements are inside
        ' the caller's action.
        Return ExecuteWithRetry(Of Boolean)(databaseKey,
                                            "TRANSACTION",
                                            Function(conn, tranIgnored)
                                                ' Each attempt gets a new connection and a new
                                                ' transaction. After a transient failure the whole
                                                ' action runs again from the start, so it must be
                                                ' repeatable.
                                                Using tran As SqlTransaction = conn.BeginTransaction()
                                                    Try
                                                        ' The action's result is returned unchanged. A
                                                        ' return value of False still commits; only an
                                                        ' exception leads to rollback.
                                                        Dim result As Boolean = action(conn, tran)

                                                        tran.Commit()

                                                        Return result
                                                    Catch ex As Exception
                                                        Try
                                                            ' Rollback can itself fail, for example when the
                                                            ' server has already ended the transaction. That
                                                            ' failure is logged and swallowed so the original
                                                            ' exception is the one rethrown.
                                                            tran.Rollback()
                                                        Catch ex2 As Exception
                                                            WorkingLogger.LogDebug("SelvoLioDbHelper: Transaktion-Rollback fehlgeschlagen: " & ex2.Message)
                                                        End Try

                                                        ' The rethrown exception reaches ExecuteWithRetry,
                                                        ' which retries only if it is a transient
                                                        ' SqlException.
                                                        Throw
                                                    End Try
                                                End Using
                                            End Function,
                                            retryCount,
                                            retryDelayMilliseconds)
    End Function
#End Region
#Region "Transaktionale Einzeloperationen"
    ''' <summary>
    ''' Führt ein NonQuery innerhalb einer bereits offenen SqlTransaction aus.
    ''' </summary>
    Public Shared Function ExecuteNonQueryInTransaction(ByVal conn As SqlConnection,
                                                        ByVal tran As SqlTransaction,
                                                        ByVal sql As String,
                                                        Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                        Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds) As Integer

        ' These methods do not retry; an error goes to the caller, typically the action inside
        ' ExecuteInTransaction, which then rolls back.
        ValidateSqlText(sql)
        ' The transaction must be set on each command, because ADO.NET refuses commands without it
        ' on a connection that has a pending local transaction.
        ValidateTransactionInput(conn, tran)

        ' Runs on the caller's connection and transaction. Neither is disposed here; only the
        ' command is.
        Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function
    ''' <summary>
    ''' Führt ein Scalar innerhalb einer bereits offenen SqlTransaction aus.
    ''' </summary>
    Public Shared Function ExecuteScalarInTransaction(Of T)(ByVal conn As SqlConnection,
                                                            ByVal tran As SqlTransaction,
                                                            ByVal sql As String,
                                                            Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                            Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds) As T

        ValidateSqlText(sql)
        ValidateTransactionInput(conn, tran)

        Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
            Dim result As Object = cmd.ExecuteScalar()
            ' The conversion matches ExecuteScalar, so NULL or no row yields the default value of
            ' T.
            Return ConvertTo(Of T)(result)
        End Using
    End Function
    ''' <summary>
    ''' Führt eine DataTable-Abfrage innerhalb einer bereits offenen SqlTransaction aus.
    ''' </summary>
    Public Shared Function ExecuteDataTableInTransaction(ByVal conn As SqlConnection,
                                                         ByVal tran As SqlTransaction,
                                                         ByVal sql As String,
                                                         Optional ByVal parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                         Optional ByVal commandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds) As DataTable

        ValidateSqlText(sql)
        ValidateTransactionInput(conn, tran)

        ' The reader behind Fill is closed before returning, which leaves the connection free for
        ' the next command under the non-MARS setting.
        Dim dt As New DataTable()

        Using cmd As SqlCommand = CreateSqlCommand(conn, tran, sql, CommandType.Text, parameters, commandTimeoutSeconds)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using

        Return dt
    End Function
#End Region
#Region "Wartung"
    ''' <summary>
    ''' Testet die Verbindung zu einer Datenbank durch eine leichte Scalar-Prüfung.
    ''' </summary>
    Public Shared Sub TestConnection(ByVal databaseKey As String)
        ' The outcome is reported only through exceptions: a normal return means a round trip
        ' succeeded within the retry limit.
        ExecuteWithRetry(Of Boolean)(databaseKey,
                                     "SELECT 1",
                                     Function(conn, tran)
                                         ' The command is built directly with a fixed 10-second
                                         ' timeout, and the retry settings are fixed at 2 and 1000
                                         ' ms regardless of the class defaults.
                                         Using cmd As New SqlCommand("SELECT 1", conn)
                                             cmd.CommandType = CommandType.Text
                                             cmd.CommandTimeout = 10
                                             cmd.ExecuteScalar()
                                         End Using
                                         Return True
                                     End Function,
                                     2,
                                     1000)
    End Sub

    ''' <summary>
    ''' Testet alle drei benötigten Datenbankverbindungen.
    ''' </summary>
    Public Shared Sub TestAllConnections()
        ' The checks run in this order, and the first failure propagates, so the later databases
        ' are not tested.
        TestConnection("ELOKAMM")
        TestConnection("RAKALENDER")
        TestConnection("SELVOLIO")
    End Sub
#End Region

#Region "Zentraler Retry-Wrapper"
    ''' <summary>
    ''' Führt eine Datenbankoperation mit einer eigenen, geöffneten Verbindung aus
    ''' und wiederholt sie bei vorübergehenden SQL-Fehlern.
    ''' </summary>
    Private Shared Function ExecuteWithRetry(Of TResult)(ByVal databaseKey As String,
                                                         ByVal sqlForLogging As String,
                                                         ByVal operation As Func(Of SqlConnection, SqlTransaction, TResult),
                                                         ByVal retryCount As Integer,
                                                         ByVal retryDelayMilliseconds As Integer) As TResult

        If operation Is Nothing Then
            Throw New ArgumentNullException("operation")
        End If

        ' The counter is incremented at the top of the loop, so the first attempt is logged as 1.
        Dim attempt As Integer = 0

        Dim lastException As Exception = Nothing

        ' The loop is left only by returning a result or rethrowing.
        While True
            attempt += 1

            Try
                ' Return inside the Using still disposes the connection, so no attempt leaves a
                ' connection open, whether it succeeds or fails.
                Using conn As SqlConnection = CreateConnection(databaseKey)
                    conn.Open()

                    ' Kein Transaktionsobjekt durchreichen – das gewünschte Verhalten der Nicht-Transaktions-API
                    Return operation(conn, Nothing)

                End Using

            Catch ex As SqlException
                lastException = ex

                ' Every SqlException is logged, including those that will be retried, so one
                ' operation can produce several log entries.
                Dim isTransient As Boolean = IsTransientSqlException(ex)

                LogSqlException(databaseKey, sqlForLogging, ex, attempt, isTransient)

                ' With retryCount 2, attempts 1 and 2 sleep and retry, and attempt 3 throws (3 >
                ' 2). A retryCount of 0 or less throws after the first attempt. Non-transient
                ' errors throw immediately.
                If Not isTransient OrElse attempt > retryCount Then
                    Throw
                End If

                ' Sleep blocks the calling thread for the full delay between attempts.
                Threading.Thread.Sleep(retryDelayMilliseconds)
            Catch ex As Exception
                lastException = ex
                WorkingLogger.LogError("Datenbankoperation fehlgeschlagen. Datenbank=" & databaseKey & ", Versuch=" & attempt.ToString & ", Fehler=" & ex.Message)
                Throw
            End Try

        End While
    End Function
    ''' <summary>
    ''' Prüft, ob ein SQL-Server-Fehler potenziell vorübergehend ist.
    ''' Beispiele: Timeout, kurzer Verbindungsabbruch, Deadlock.
    ''' </summary>
    Private Shared Function IsTransientSqlException(ByVal ex As SqlException) As Boolean
        ' One matching number among all errors in the collection is enough to treat the whole
        ' exception as transient.
        For Each sqlErr As SqlError In ex.Errors
            Select Case sqlErr.Number
                Case -2, 53, 233, 1205, 4060, 40197, 40501, 40613, 10053, 10054, 10060, 10928, 10929
                    Return True
            End Select
        Next

        Return False
    End Function
    ''' <summary>
    ''' Schreibt einen SQL-Fehler in das Logfile.
    ''' </summary>
    Private Shared Sub LogSqlException(ByVal databaseKey As String,
                                       ByVal sqlForLogging As String,
                                       ByVal ex As SqlException,
                                       ByVal attempt As Integer,
                                       ByVal isTransient As Boolean)

        ' All error numbers are joined with commas, so an exception carrying errors 4060 and 233
        ' logs "4060,233".
        Dim errorNumbers As String = String.Join(",", ex.Errors.Cast(Of SqlError)().Select(Function(e) e.Number.ToString()).ToArray)

        WorkingLogger.LogError("Datenbankfehler. Datenbank=" & databaseKey &
                               ", Versuch=" & attempt.ToString &
                               ", Transient=" & isTransient.ToString &
                               ", SqlNummern=" & errorNumbers &
                               ", SQL=" & SanitizeSqlForLogging(sqlForLogging) &
                               ", Fehler=" & ex.Message)
    End Sub
#End Region
#Region "Command / Parameter / Konvertierung"
    ''' <summary>
    ''' Erstellt ein SqlCommand inklusive optionaler Transaktion und Parameter.
    ''' </summary>
    Private Shared Function CreateSqlCommand(ByVal conn As SqlConnection,
                                             ByVal tran As SqlTransaction,
                                             ByVal sql As String,
                                             ByVal commandTypeValue As CommandType,
                                             ByVal parameters As IEnumerable(Of SqlParameter),
                                             ByVal commandTimeoutSeconds As Integer) As SqlCommand

        Dim cmd As New SqlCommand(sql, conn)

        ' The non-transactional paths pass Nothing, so the command then has no transaction set.
        If tran IsNot Nothing Then
            cmd.Transaction = tran
        End If

        cmd.CommandType = commandTypeValue
        cmd.CommandTimeout = commandTimeoutSeconds

        AddParameters(cmd, parameters)

        Return cmd
    End Function
    ''' <summary>
    ''' Fügt eine Parameterliste sicher zum SqlCommand hinzu.
    ''' </summary>
    Private Shared Sub AddParameters(ByVal cmd As SqlCommand,
                                     ByVal parameters As IEnumerable(Of SqlParameter))

        ' A Nothing list means a command without parameters; Nothing entries inside a list are
        ' skipped.
        If parameters Is Nothing Then Return

        For Each p As SqlParameter In parameters
            If p Is Nothing Then Continue For
            ' A SqlParameter can belong to only one parameter collection, so each command gets
            ' clones. This lets callers reuse one list across calls and retries. Output parameter
            ' values are written to the clones, not to the caller's objects.
            cmd.Parameters.Add(CType(CType(p, ICloneable).Clone(), SqlParameter))
        Next
    End Sub
    ''' <summary>
    ''' Erstellt einen SQL-Parameter; das Präfix "@" wird bei Bedarf ergänzt.
    ''' </summary>
    Public Shared Function CreateParameter(ByVal name As String,
                                           ByVal value As Object) As SqlParameter

        If String.IsNullOrWhiteSpace(name) Then
            Throw New ArgumentException("Parametername fehlt.", "name")
        End If

        ' "id" becomes "@id", while "@id" is kept unchanged.
        If Not name.StartsWith("@") Then
            name = "@" & name
        End If

        ' Nothing becomes DBNull.Value because ADO.NET does not send a parameter whose Value is
        ' Nothing. The type is inferred from the value in this overload.
        Return New SqlParameter(name, If(value Is Nothing, DBNull.Value, value))

    End Function
    ''' <summary>
    ''' Erstellt einen SQL-Parameter mit explizitem SQL-Datentyp.
    ''' </summary>
    Public Shared Function CreateParameter(ByVal name As String,
                                           ByVal sqlDbType As SqlDbType,
                                           ByVal value As Object) As SqlParameter

        If String.IsNullOrWhiteSpace(name) Then
            Throw New ArgumentException("Parametername fehlt.", "name")
        End If

        If Not name.StartsWith("@") Then
            name = "@" & name
        End If

        ' The explicit type fixes the SQL type even when the value is DBNull.
        Return New SqlParameter(name, sqlDbType) With {
            .Value = If(value Is Nothing, DBNull.Value, value)
        }

    End Function
    ''' <summary>
    ''' Erstellt einen SQL-Parameter mit explizitem Datentyp und Größe.
    ''' </summary>
    Public Shared Function CreateParameter(ByVal name As String,
                                           ByVal sqlDbType As SqlDbType,
                                           ByVal size As Integer,
                                           ByVal value As Object) As SqlParameter

        If String.IsNullOrWhiteSpace(name) Then
            Throw New ArgumentException("Parametername fehlt.", "name")
        End If

        If Not name.StartsWith("@") Then
            name = "@" & name
        End If

        ' Size bounds variable-length types, such as the character count for NVarChar.
        Return New SqlParameter(name, sqlDbType, size) With {
            .Value = If(value Is Nothing, DBNull.Value, value)
        }

    End Function
    ''' <summary>
    ''' Konvertiert DBNull.Value sicher in Nothing und wandelt Datentypen sauber um.
    ''' </summary>
    Private Shared Function ConvertTo(Of TResult)(ByVal value As Object) As TResult

        ' Nothing or DBNull returns the default: 0 for Integer, Nothing for reference and Nullable
        ' types. Requesting Integer? tells "no value" apart from a real 0.
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return Nothing
        End If

        Dim targetType As Type = GetType(TResult)
        ' For Integer? the underlying Integer is the conversion target. A non-null result is then
        ' wrapped back into the Nullable by CType.
        Dim underlyingType As Type = Nullable.GetUnderlyingType(targetType)

        If underlyingType IsNot Nothing Then
            targetType = underlyingType
        End If

        If targetType Is GetType(Guid) Then
            ' Going through ToString accepts both a Guid value and its text form. Text that is not
            ' a GUID throws FormatException.
            Return CType(CObj(System.Guid.Parse(value.ToString())), TResult)
        End If

        If targetType.IsEnum Then
            ' The parse is case-insensitive and also accepts numeric text, so a stored 2 or
            ' "Active" both map to enum members.
            Return CType([Enum].Parse(targetType, value.ToString(), True), TResult)
        End If

        ' ChangeType narrows or widens numeric types, so an Int64 42 becomes Integer 42. Text that
        ' cannot be converted throws, and that exception is not retried.
        Return CType(Convert.ChangeType(value, targetType), TResult)
    End Function
#End Region
#Region "Helfer für Konvertierung"
    ''' <summary>
    ''' Wandelt DBNull.Value in String.Empty um.
    ''' Erstellt eine nachträgliche Konvertierung eines Datenbank-Wertes in String.Empty
    ''' </summary>
    Public Shared Function DbValueToString(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return String.Empty
        ' Convert.ToString formats numbers and dates with the current culture.
        Return Convert.ToString(value)
    End Function
    ''' <summary>
    ''' Wandelt DBNull?.Value in 0 oder Default Wert um.
    ''' Erstellt eine nachträgliche Konvertierung eines Datenbank-Wertes in Integer 0
    ''' </summary>
    Public Shared Function DbValueToInteger(ByVal value As Object, Optional ByVal defaultValue As Integer = 0) As Integer
        Dim result As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return defaultValue
        ' Parsing goes through ToString, so a value such as 5.5 or one above Integer.MaxValue
        ' yields defaultValue instead of a rounded or truncated number.
        If Integer.TryParse(value.ToString(), result) Then
            Return result
        Else
            Return defaultValue
        End If
    End Function
    ''' <summary>
    ''' Wandelt DBNull?.Value in False oder Default Wert um.
    ''' Erstellt eine nachträgliche Konvertierung eines Datenbank-Wertes in False
    ''' </summary>
    Public Shared Function DbValueToBoolean(ByVal value As Object, Optional ByVal defaultValue As Boolean = False) As Boolean
        Dim result As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return defaultValue
        ' Boolean.TryParse accepts only "True" or "False" in any case, so a bit column read as
        ' Boolean works, but an integer 1 returns defaultValue.
        If Boolean.TryParse(value.ToString(), result) Then
            Return result
        Else
            Return defaultValue
        End If
    End Function
    ''' <summary>
    ''' Wandelt DBNull?.Value in DateTime.MinValue oder Default Wert um.
    ''' Erstellt eine nachträgliche Konvertierung eines Datenbank-Wertes in Date Wert 1.1.0001 00:00:00 (DateTime.MinValue);
    ''' </summary>
    Public Shared Function DbValueToDateTime(ByVal value As Object, Optional ByVal defaultValue As DateTime = Nothing) As DateTime
        ' An omitted defaultValue is Nothing, which is DateTime.MinValue.
        Dim result As DateTime
        If value Is Nothing OrElse value Is DBNull.Value Then Return defaultValue
        ' The round trip through the default ToString and the current culture drops sub-second
        ' parts of a DateTime value.
        If DateTime.TryParse(value.ToString(), result) Then
            Return result
        Else
            Return defaultValue
        End If
    End Function
    ''' <summary>
    ''' Prüft, ob ein übergebener SQL-Text vorhanden ist.
    ''' </summary>
    Private Shared Sub ValidateSqlText(ByVal sql As String)
        ' Called by every public entry point before any connection work; the message covers both
        ' SQL text and procedure names.
        If String.IsNullOrWhiteSpace(sql) Then
            Throw New Exception("SelvoLioDbHelper.ValidateSqlText: SQL- oder Prozedurname fehlt.")
        End If
    End Sub
    ''' <summary>
    ''' Prüft, ob Connection und Transaktion für eine Einzeloperation vorhanden sind.
    ''' </summary>
    Private Shared Sub ValidateTransactionInput(ByVal conn As SqlConnection,
                                                ByVal tran As SqlTransaction)
        If conn Is Nothing Then
            Throw New ArgumentNullException("conn")
        End If

        If tran Is Nothing Then
            Throw New ArgumentNullException("tran")
        End If

        ' The connection must already be open, because these methods neither open nor close it.
        If conn.State <> ConnectionState.Open Then
            Throw New Exception("SelvoLioDbHelper.ValidateTransactionInput: SqlConnection ist nicht geöffnet.")
        End If
    End Sub
#End Region
    Private Shared Function SanitizeSqlForLogging(ByVal sql As String) As String
        If String.IsNullOrWhiteSpace(sql) Then
            Return String.Empty
        End If

        ' Line breaks become spaces so each log entry stays on one line; the text is trimmed
        ' afterwards.
        sql = sql.Replace(Chr(13), " ").Replace(Chr(10), " ").Trim

        If sql.Length <= 300 Then
            Return sql
        End If

        ' A 450-character statement is logged as its first 300 characters plus " ...", 304
        ' characters in total.
        Return sql.Substring(0, 300) & " ..."
    End Function
#Region "Config-Klassen"
    ''' <summary>
    ''' Mirrors the JSON root: the SqlServer section with shared login settings and Datenbanken
    ''' mapping each logical key to a database name.
    ''' </summary>
    Private Class DbConfig
        Public Property SqlServer As SqlServerSettings
        Public Property Datenbanken As Dictionary(Of String, String)

    End Class
    Private Class SqlServerSettings
        Public Property Server As String
        ''' <summary>
        ''' A value of 0 means no port is appended to the server name.
        ''' </summary>
        Public Property Port As Integer
        Public Property Benutzer As String
        Public Property Passwort As String
        ''' <summary>
        ''' A value of 0 or less is replaced with 15 by ValidateConfig.
        ''' </summary>
        Public Property ConnectionTimeoutSekunden As Integer
        ''' <summary>
        ''' Both flags are False when the JSON omits them and are copied unchanged into the
        ''' connection string.
        ''' </summary>
        Public Property Encrypt As Boolean
        Public Property TrustServerCertificate As Boolean
    End Class
#End Region
End Class
