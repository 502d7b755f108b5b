' Stand-in for Devart dotConnect for MySQL (not served): the connection-string builder and the
' protocol enum the callers (012 DBConnector, 006 and 014 DBConnecter) use. The string it builds
' keeps the callers' keywords; MySqlConnection hands it on to MySqlConnector.
Imports System.Data.Common

Namespace Devart.Data.MySql

    ''' <summary>Transport of a connection. The callers try Ssl (3) first and fall back to Tcp (1).</summary>
    Public Enum MySqlProtocol
        Tcp = 1
        Memory = 2
        Ssl = 3
    End Enum

    Public Class MySqlConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Private Function GetText(key As String, fallback As String) As String
            Dim value As Object = Nothing
            If TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value.ToString()
            Return fallback
        End Function

        Public Property Host As String
            Get
                Return GetText("Host", "")
            End Get
            Set(value As String)
                Me("Host") = value
            End Set
        End Property

        Public Property Port As Integer
            Get
                Return CInt(GetText("Port", "3306"))
            End Get
            Set(value As Integer)
                Me("Port") = value
            End Set
        End Property

        Public Property UserId As String
            Get
                Return GetText("User Id", "")
            End Get
            Set(value As String)
                Me("User Id") = value
            End Set
        End Property

        Public Property Password As String
            Get
                Return GetText("Password", "")
            End Get
            Set(value As String)
                Me("Password") = value
            End Set
        End Property

        Public Property Database As String
            Get
                Return GetText("Database", "")
            End Get
            Set(value As String)
                Me("Database") = value
            End Set
        End Property

        ''' <summary>
        ''' Direct is stored but ToConnectorString never reads it, so setting it to False does not
        ''' route through the MySQL client library as it does in Devart; every link goes through
        ''' MySqlConnector.
        ''' </summary>
        Public Property Direct As Boolean
            Get
                Return CBool(GetText("Direct", "True"))
            End Get
            Set(value As Boolean)
                Me("Direct") = value
            End Set
        End Property

        Public Property Compress As Boolean
            Get
                Return CBool(GetText("Compress", "False"))
            End Get
            Set(value As Boolean)
                Me("Compress") = value
            End Set
        End Property

        Public Property MaxPoolSize As Integer
            Get
                Return CInt(GetText("Max Pool Size", "100"))
            End Get
            Set(value As Integer)
                Me("Max Pool Size") = value
            End Set
        End Property

        Public Property ConnectionTimeout As Integer
            Get
                Return CInt(GetText("Connection Timeout", "15"))
            End Get
            Set(value As Integer)
                Me("Connection Timeout") = value
            End Set
        End Property

        Public Property Protocol As MySqlProtocol
            Get
                Return CType([Enum].Parse(GetType(MySqlProtocol), GetText("Protocol", "Tcp")), MySqlProtocol)
            End Get
            Set(value As MySqlProtocol)
                Me("Protocol") = value.ToString()
            End Set
        End Property

        ''' <summary>TLS versions allowed for Ssl, as a comma list ("Tls12, Tls11, Tls").</summary>
        Public Property SslTlsProtocol As String
            Get
                Return GetText("SslTlsProtocol", "")
            End Get
            Set(value As String)
                Me("SslTlsProtocol") = value
            End Set
        End Property

    End Class

End Namespace
