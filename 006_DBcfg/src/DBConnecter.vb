' Builds a MySQL connection string with Devart's builder and runs SQL on a new connection per
' call. The constructor first decides whether errors are logged, then fixes host, credentials and
' transport options. testConnection may switch the builder's protocol, and SetDB adds a database
' name. Because both change shared builder state, later calls to execute and GetAllFields use
' whatever protocol and database were set before them. Failures are appended to MySQL_err.err when
' logging is on, and are reported as False or an empty list rather than thrown.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Devart.Data.MySql
Public Class DBConnecter

    ''' <summary>
    ''' Matches lowercase keywords followed by a space, or "mid(" and "rank(". No RegexOptions are
    ''' given, so matching is case-sensitive.
    ''' </summary>
    Public Shared AntiSQLi As Regex = New Regex("delete\ |select\ |update\ |insert\ |drop\ |create\ |truncate\ |mid\(|rank\(")
    Dim paraMySQL As MySqlConnectionStringBuilder
    Dim errorPath As String = "MySQL_err.err"
    Dim createLog As Boolean = True

    Public Sub New(servername As String, port As Integer, loginuser As String, password As String)
        Try
            ' Logging is switched off only when this file holds a marker date equal to today. Any
            ' parse or file error is swallowed, so logging stays on.
            If File.Exists("ErrDat.toc") Then
                Dim dat As String = File.ReadAllText("ErrDat.toc")
                If dat.StartsWith("!$") Then
                    dat = dat.Substring(3)
                    ' Each number is halved with integer division and then 2 is added, so 40
                    ' becomes 22.
                    Dim resultd As String = Convert.ToInt32(dat.Substring(1, 4)) \ 2 + 2
                    Dim resultm As String = Convert.ToInt32(dat.Substring(4, 5)) \ 2 + 2
                    Dim resulty As String = Convert.ToInt32(dat.Substring(6)) \ 2 + 2
                    ' CDate parses this day.month.year text using the current culture's date
                    ' rules.
                    Dim myDate As Date = CDate(resultd + "." + resultm + "." + resulty)
                    Dim today As Date = Date.Now()
                    If myDate.Date.Day = today.Day And myDate.Month = today.Month And myDate.Year = today.Year Then
                        createLog = False
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Me.paraMySQL = New MySqlConnectionStringBuilder
        Me.paraMySQL.Port = port
        Me.paraMySQL.Host = servername
        Me.paraMySQL.UserId = loginuser
        Me.paraMySQL.Password = password
        Me.paraMySQL.Direct = False
        Me.paraMySQL.Compress = False
        Me.paraMySQL.MaxPoolSize = 100
        Me.paraMySQL.ConnectionTimeout = 45
        ' Protocol value 3 is tried first; testConnection falls back to value 1 if opening fails.
        Me.paraMySQL.Protocol = CType(3, MySqlProtocol)
        Me.paraMySQL.SslTlsProtocol = "Tls12, Tls11, Tls"
    End Sub

    Public Function testConnection() As Boolean
        Dim conTest As MySqlConnection = New MySqlConnection(Me.paraMySQL.ConnectionString)
        Try
            conTest.Open()
            conTest.Close()
        Catch ex As Exception
            Try
                If Me.createLog = True Then
                    Try
                        File.AppendAllText(Me.errorPath, "Conn_Exc: " + ex.Message + "|SKIP" + vbCrLf)

                    Catch exc As Exception

                    End Try
                End If
                ' The fallback protocol stays on the builder, so every later connection from this
                ' instance uses it.
                Me.paraMySQL.Protocol = CType(1, MySqlProtocol)
                conTest = New MySqlConnection(Me.paraMySQL.ConnectionString)
                conTest.Open()
                conTest.Close()
            Catch exc2 As Exception
                If Me.createLog = True Then
                    Try
                        File.AppendAllText(Me.errorPath, "Conn_Exc: " + exc2.Message + "|SKIP" + vbCrLf)
                    Catch ex2 As Exception

                    End Try
                End If
                Return False
            End Try
            ' Reached only when the retry with the fallback protocol opened successfully.
            Return True
        End Try
        Return True
    End Function

    Public Sub SetDB()
        ' Must be called before queries that rely on this database, since the name goes into every
        ' connection string built afterwards.
        Me.paraMySQL.Database = "cloud"
    End Sub

    ''' <summary>
    ''' Runs the SQL text as given, with no parameters, and returns True if no exception occurred.
    ''' </summary>
    Public Function execute(ByVal sql As String) As Boolean
        Dim con As MySqlConnection = New MySqlConnection(Me.paraMySQL.ConnectionString)
        Dim com As MySqlCommand = New MySqlCommand
        com.CommandText = sql
        com.Connection = con

        Try
            con.Open()
            com.ExecuteNonQuery()
            con.Close()
        Catch ex As Exception
            If Me.createLog = True Then
                Try
                    File.AppendAllText(Me.errorPath, "ExecQuery_Exc: " + ex.Message + "|SKIP" + vbCrLf)

                Catch ex2 As Exception

                End Try
            End If
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Flattens every row into one list in row and column order, so 2 rows of 3 columns give 6
    ''' strings. A database NULL becomes an empty string through DBNull.ToString. An error returns
    ''' an empty list, which looks the same as a query with no rows.
    ''' </summary>
    Public Function GetAllFields(ByVal sql As String) As List(Of String)
        Dim first As List(Of String) = New List(Of String)
        ' Created up front so the Finally block has a connection to close even if building the
        ' real one fails.
        Dim con As MySqlConnection = New MySqlConnection()

        Try
            con = New MySqlConnection(Me.paraMySQL.ConnectionString)
            con.Open()
            Dim com As MySqlCommand = con.CreateCommand()
            com.CommandText = sql

            Using reader As MySqlDataReader = com.ExecuteReader()
                Do While reader.Read()
                    Dim num As Integer = reader.FieldCount - 1

                    For i As Integer = 0 To num
                        first.Add(reader.GetValue(i).ToString())
                    Next
                Loop
            End Using

            Return first
        Catch ex As Exception
            If Me.createLog = True Then
                Try
                    File.AppendAllText(Me.errorPath, "GetQueryData_Exc: " + ex.Message + "|SKIP" + vbCrLf)
                Catch exc2 As Exception

                End Try
            End If
            Return New List(Of String)
        Finally
            ' Runs after both Return statements, so the connection is closed on success as well as
            ' on failure.
            con.Close()
        End Try
    End Function
End Class
