' Stand-in for the SQL Server client (System.Data.SqlClient) that the SELVOLIO code uses.
' SQL Server cannot be had here: these classes keep the SqlClient names and members the callers use
' and hand every call on to MariaDB through MySqlConnector. TsqlNachMariaDb turns the few T-SQL forms
' the callers write ([name] quoting, WITH (NOLOCK), TOP n, INFORMATION_SCHEMA per database) into MariaDB's.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace SqlClientStandIn

    Public NotInheritable Class TsqlNachMariaDb
        Private Sub New()
        End Sub

        Public Shared Function Umwandeln(sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            Dim result As String = Regex.Replace(sql, "\s+WITH\s*\(\s*NOLOCK\s*\)|\s*\(\s*NOLOCK\s*\)", String.Empty, RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "\[([^\]]+)\]", "`$1`")
            ' Only a TOP directly after the opening SELECT or SELECT DISTINCT is rewritten: any
            ' trailing semicolon is dropped, and "SELECT TOP (5) a FROM t;" becomes "SELECT a FROM
            ' t LIMIT 5".
            Dim top As Match = Regex.Match(result, "^\s*SELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase)
            If top.Success Then
                result = "SELECT " & top.Groups(1).Value & result.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(2).Value
            End If
            result = Regex.Replace(result, "FROM\s+INFORMATION_SCHEMA\.COLUMNS\s+WHERE\s+", "FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND ", RegexOptions.IgnoreCase)
            Return result
        End Function
    End Class

    ''' <summary>SQL Server connection string keys, turned into MySqlConnector's by SqlConnection.</summary>
    Public Class SqlConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Keys are kept as written, with no synonyms and no checks. "Server=" or "Database="
        ''' therefore leaves DataSource and InitialCatalog empty here, and unknown keys are kept.
        ''' SqlClient's builder, by contrast, maps those synonyms and throws ArgumentException for
        ''' unknown keywords.
        ''' </summary>
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Private Function Lese(key As String) As String
            Dim value As Object = Nothing
            If TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value.ToString()
            Return String.Empty
        End Function

        Public Property DataSource As String
            Get
                Return Lese("Data Source")
            End Get
            Set(value As String)
                Me("Data Source") = value
            End Set
        End Property
        Public Property InitialCatalog As String
            Get
                Return Lese("Initial Catalog")
            End Get
            Set(value As String)
                Me("Initial Catalog") = value
            End Set
        End Property
        Public Property UserID As String
            Get
                Return Lese("User ID")
            End Get
            Set(value As String)
                Me("User ID") = value
            End Set
        End Property
        Public Property Password As String
            Get
                Return Lese("Password")
            End Get
            Set(value As String)
                Me("Password") = value
            End Set
        End Property
        Public Property IntegratedSecurity As Boolean
            Get
                ' Only "True" (in any case) counts as set here, while SqlClient's builder also
                ' accepts "yes" and "sspi".
                Return String.Equals(Lese("Integrated Security"), "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                Me("Integrated Security") = value
            End Set
        End Property
        Public Property ConnectTimeout As Integer
            Get
                Dim n As Integer
                Return If(Integer.TryParse(Lese("Connect Timeout"), n), n, 15)
            End Get
            Set(value As Integer)
                Me("Connect Timeout") = value
            End Set
        End Property
        Public Property Encrypt As Boolean
            Get
                Return String.Equals(Lese("Encrypt"), "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                Me("Encrypt") = value
            End Set
        End Property
        Public Property TrustServerCertificate As Boolean
            Get
                Return String.Equals(Lese("TrustServerCertificate"), "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                Me("TrustServerCertificate") = value
            End Set
        End Property
        Public Property PersistSecurityInfo As Boolean
            Get
                Return String.Equals(Lese("Persist Security Info"), "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                Me("Persist Security Info") = value
            End Set
        End Property
        Public Property MultipleActiveResultSets As Boolean
            Get
                Return String.Equals(Lese("MultipleActiveResultSets"), "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                Me("MultipleActiveResultSets") = value
            End Set
        End Property
        Public Property ApplicationName As String
            Get
                Return Lese("Application Name")
            End Get
            Set(value As String)
                Me("Application Name") = value
            End Set
        End Property

        ''' <summary>The same settings as a MySqlConnector connection string ("server,port" split).</summary>
        Public Function AlsMariaDb() As String
            ' Integrated Security, TrustServerCertificate, Persist Security Info and
            ' MultipleActiveResultSets are not carried into the MariaDB string, so unlike with
            ' SqlClient they have no effect on the connection. Encrypt=False turns TLS off
            ' entirely (SslMode None).
            Dim ziel As New MySqlConnectionStringBuilder()
            Dim quelle As String = DataSource
            Dim komma As Integer = quelle.LastIndexOf(","c)
            If komma > 0 Then
                ziel.Server = quelle.Substring(0, komma).Trim()
                ziel.Port = CUInt(quelle.Substring(komma + 1).Trim())
            Else
                ziel.Server = quelle
            End If
            ziel.Database = InitialCatalog
            ziel.UserID = UserID
            ziel.Password = Password
            ziel.ConnectionTimeout = CUInt(Math.Max(1, ConnectTimeout))
            ziel.SslMode = If(Encrypt, MySqlSslMode.Required, MySqlSslMode.None)
            If Not String.IsNullOrEmpty(ApplicationName) Then ziel.ApplicationName = ApplicationName
            Return ziel.ConnectionString
        End Function
    End Class

    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Inner As MySqlConnection

        Public Sub New(connectionString As String)
            Inner = New MySqlConnection(New SqlConnectionStringBuilder(connectionString).AlsMariaDb())
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Try
                Inner.Open()
            Catch ex As MySqlException
                Throw New SqlException(ex)
            End Try
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As SqlTransaction
            Return New SqlTransaction(Me, Inner.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlTransaction
        Implements IDisposable

        Friend ReadOnly Inner As MySqlTransaction

        Friend Sub New(connection As SqlConnection, inner As MySqlTransaction)
            Me.Connection = connection
            Me.Inner = inner
        End Sub

        Public ReadOnly Property Connection As SqlConnection

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlParameter
        Implements ICloneable
        Friend ReadOnly Inner As MySqlParameter

        Private Sub New(innerParameter As MySqlParameter, dbType As SqlDbType)
            Inner = innerParameter
            SqlDbType = dbType
        End Sub

        ' a copy that a second command can hold, as SqlClient's parameters belong to one collection at a time
        Private Function Clone() As Object Implements ICloneable.Clone
            Return New SqlParameter(Inner.Clone(), SqlDbType)
        End Function

        Public Sub New(parameterName As String, value As Object)
            Inner = New MySqlParameter(parameterName, value)
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType)
            Inner = New MySqlParameter(parameterName, Nothing)
            Me.SqlDbType = dbType
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, size As Integer)
            Me.New(parameterName, dbType)
            Inner.Size = size
        End Sub

        ''' <summary>
        ''' The type is only stored here: the MySqlParameter is not given it and infers its type
        ''' from Value, whereas SqlClient sends the value as the SqlDbType that is set.
        ''' </summary>
        Public Property SqlDbType As SqlDbType

        Public ReadOnly Property ParameterName As String
            Get
                Return Inner.ParameterName
            End Get
        End Property

        Public Property Value As Object
            Get
                Return Inner.Value
            End Get
            Set(v As Object)
                Inner.Value = v
            End Set
        End Property
    End Class

    Public Class SqlParameterCollection
        Private ReadOnly _inner As MySqlParameterCollection

        Friend Sub New(inner As MySqlParameterCollection)
            _inner = inner
        End Sub

        Public Function Add(parameter As SqlParameter) As SqlParameter
            _inner.Add(parameter.Inner)
            Return parameter
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As SqlParameter
            Return Add(New SqlParameter(parameterName, value))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _inner.Count
            End Get
        End Property
    End Class

    Public Class SqlCommand
        Implements IDisposable

        Friend ReadOnly Inner As MySqlCommand
        Private _transaction As SqlTransaction

        Public Sub New(cmdText As String, connection As SqlConnection)
            ' Unlike SqlClient, which sends the command text as written, the text is rewritten
            ' once here, at construction, by TsqlNachMariaDb.
            Inner = New MySqlCommand(TsqlNachMariaDb.Umwandeln(cmdText), connection.Inner)
            Parameters = New SqlParameterCollection(Inner.Parameters)
        End Sub

        Public ReadOnly Property Parameters As SqlParameterCollection

        Public Property CommandType As CommandType
            Get
                Return Inner.CommandType
            End Get
            Set(value As CommandType)
                Inner.CommandType = value
            End Set
        End Property

        Public Property CommandTimeout As Integer
            Get
                Return Inner.CommandTimeout
            End Get
            Set(value As Integer)
                Inner.CommandTimeout = value
            End Set
        End Property

        Public Property Transaction As SqlTransaction
            Get
                Return _transaction
            End Get
            Set(value As SqlTransaction)
                _transaction = value
                Inner.Transaction = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Try
                Return Inner.ExecuteNonQuery()
            Catch ex As MySqlException
                Throw New SqlException(ex)
            End Try
        End Function

        Public Function ExecuteScalar() As Object
            Try
                Return Inner.ExecuteScalar()
            Catch ex As MySqlException
                Throw New SqlException(ex)
            End Try
        End Function

        Public Function ExecuteReader() As SqlDataReader
            Try
                Return New SqlDataReader(Inner.ExecuteReader())
            Catch ex As MySqlException
                Throw New SqlException(ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlDataReader
        Implements IDisposable

        Private ReadOnly _inner As MySqlDataReader

        Friend Sub New(inner As MySqlDataReader)
            _inner = inner
        End Sub

        Public Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public Function GetOrdinal(name As String) As Integer
            Return _inner.GetOrdinal(name)
        End Function

        Public Function IsDBNull(ordinal As Integer) As Boolean
            Return _inner.IsDBNull(ordinal)
        End Function

        Public Function GetValue(ordinal As Integer) As Object
            Return _inner.GetValue(ordinal)
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return _inner(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return _inner(ordinal)
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            _inner.Dispose()
        End Sub
    End Class

    Public Class SqlDataAdapter
        Implements IDisposable

        Private ReadOnly _inner As MySqlDataAdapter

        Public Sub New(selectCommand As SqlCommand)
            _inner = New MySqlDataAdapter(selectCommand.Inner)
        End Sub

        Public Function Fill(dataTable As DataTable) As Integer
            Try
                Return _inner.Fill(dataTable)
            Catch ex As MySqlException
                Throw New SqlException(ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _inner.Dispose()
        End Sub
    End Class

    ''' <summary>A server error; Number carries MariaDB's error number (timeouts as -2, as SqlClient reports them).</summary>
    Public Class SqlError
        Friend Sub New(number As Integer, message As String)
            Me.Number = number
            Me.Message = message
        End Sub

        Public ReadOnly Property Number As Integer
        Public ReadOnly Property Message As String
    End Class

    Public Class SqlException
        Inherits Exception

        Friend Sub New(inner As MySqlException)
            MyBase.New(inner.Message, inner)
            Dim nummer As Integer = If(inner.ErrorCode = MySqlErrorCode.CommandTimeoutExpired, -2, inner.Number)
            Errors = New List(Of SqlError) From {New SqlError(nummer, inner.Message)}
        End Sub

        Public ReadOnly Property Errors As List(Of SqlError)

        Public ReadOnly Property Number As Integer
            Get
                Return Errors(0).Number
            End Get
        End Property
    End Class

End Namespace
