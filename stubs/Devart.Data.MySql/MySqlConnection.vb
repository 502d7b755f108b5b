' Stand-in for Devart dotConnect for MySQL (not served): connection, command and data reader with
' the members the callers use, handing on to MySqlConnector. Values reach the callers as the
' columns hold them: TINYINT stays a number ("0"/"1"), CHAR(36) stays text.
Imports Connector = MySqlConnector

Namespace Devart.Data.MySql

    Public Class MySqlConnection
        Implements IDisposable

        Private _inner As Connector.MySqlConnection

        Public Sub New()
            Me.New("")
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>The connection string in the callers' keywords.</summary>
        Public Property ConnectionString As String

        ''' <summary>Unicode (utf8mb4) text on the wire; MySqlConnector always talks utf8mb4.</summary>
        Public Property Unicode As Boolean

        Friend ReadOnly Property Inner As Connector.MySqlConnection
            Get
                ' Inner is built only once from ConnectionString, so a later change to
                ' ConnectionString is not picked up until Dispose clears it; Devart's connection
                ' instead uses the new string on its next Open.
                If _inner Is Nothing Then _inner = New Connector.MySqlConnection(ToConnectorString(ConnectionString))
                Return _inner
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            If _inner IsNot Nothing Then _inner.Close()
        End Sub

        Public Function CreateCommand() As MySqlCommand
            Dim cmd As New MySqlCommand
            cmd.Connection = Me
            Return cmd
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _inner IsNot Nothing Then _inner.Dispose()
            _inner = Nothing
        End Sub

        ''' <summary>Translates the callers' keywords into MySqlConnector's.</summary>
        Friend Shared Function ToConnectorString(connectionString As String) As String
            Dim source As New MySqlConnectionStringBuilder(If(connectionString, ""))
            Dim target As New Connector.MySqlConnectionStringBuilder With {
                .Server = source.Host,
                .Port = CUInt(source.Port),
                .UserID = source.UserId,
                .Password = source.Password,
                .Database = source.Database,
                .UseCompression = source.Compress,
                .MaximumPoolSize = CUInt(source.MaxPoolSize),
                .ConnectionTimeout = CUInt(source.ConnectionTimeout),
                .TreatTinyAsBoolean = False,
                .GuidFormat = Connector.MySqlGuidFormat.None,
                .CharacterSet = "utf8mb4"
            }
            ' Ssl requires an encrypted link; Tcp and Memory (a local Windows transport) go over plain TCP.
            target.SslMode = If(source.Protocol = MySqlProtocol.Ssl, Connector.MySqlSslMode.Required, Connector.MySqlSslMode.None)
            If source.Protocol = MySqlProtocol.Ssl AndAlso source.SslTlsProtocol <> "" Then
                target.TlsVersion = source.SslTlsProtocol.Replace("Tls13", "TLS 1.3").Replace("Tls12", "TLS 1.2").Replace("Tls11", "TLS 1.1").Replace("Tls", "TLS 1.0")
            End If
            Dim value As Object = Nothing
            If source.TryGetValue("Command Timeout", value) Then target.DefaultCommandTimeout = CUInt(value)
            If source.TryGetValue("Pooling", value) Then target.Pooling = CBool(value)
            Return target.ConnectionString
        End Function

    End Class

    Public Class MySqlCommand
        Implements IDisposable

        Private _inner As Connector.MySqlCommand

        Public Sub New()
        End Sub

        Public Property CommandText As String
        Public Property Connection As MySqlConnection

        Private Function Prepare() As Connector.MySqlCommand
            If _inner Is Nothing Then _inner = New Connector.MySqlCommand()
            _inner.Connection = If(Connection Is Nothing, Nothing, Connection.Inner)
            _inner.CommandText = CommandText
            Return _inner
        End Function

        Public Function ExecuteReader() As MySqlDataReader
            Return New MySqlDataReader(Prepare().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepare().ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _inner IsNot Nothing Then _inner.Dispose()
            _inner = Nothing
        End Sub

    End Class

    Public Class MySqlDataReader
        Implements IDisposable

        Private ReadOnly _inner As Connector.MySqlDataReader

        Friend Sub New(inner As Connector.MySqlDataReader)
            _inner = inner
        End Sub

        Public Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Function GetValue(i As Integer) As Object
            Return _inner.GetValue(i)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _inner.Dispose()
        End Sub

    End Class

End Namespace
