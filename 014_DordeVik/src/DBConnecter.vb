' Wraps one MySQL connection built from server, port, database and login details, and runs
' caller-supplied SQL text through it. Each query method opens the shared connection, runs its
' command and closes it again in a Finally block, so every call starts from a closed connection.
' Result rows are flattened into lists of strings. Errors are caught inside the methods, so
' callers see only empty or partial results, False, or nothing.
Imports System.Text.RegularExpressions
Imports Devart.Data.MySql

Public Class DBConnecter
    ''' <summary>
    ''' This one connection is shared by every method and stays open only for the length of a single
    ''' call.
    ''' </summary>
    Private myConnection As MySqlConnection

    ''' <summary>
    ''' Built once per type from Base64 text decoded as UTF-16, and shared by all instances.
    ''' </summary>
    Public Shared AntiSQLi As Regex = New Regex(System.Text.Encoding.Unicode.GetString(System.Convert.FromBase64String("W1x4MDBcLVx4MjBAXHgwMFwtLVx4MjBYJw==")))

    '[\x00\-\x20@\x00\-\-\x20X'", erlaubt nur \x20 (blank) , alle Zeichen mit dem ASCII-Code zwischen 1 und 32 sind verboten!
    Sub New(ByVal servername As String, ByVal port As Integer, ByVal dbname As String, ByVal loginuser As String, ByVal password As String)
        Dim mycs As MySqlConnectionStringBuilder = New MySqlConnectionStringBuilder()
        mycs.Port = port
        mycs.Host = servername
        mycs.UserId = loginuser
        mycs.Password = password
        mycs.Direct = True 'Geschwindigkeitsoptimierung https://www.devart.com/dotconnect/oracle/docs/Performance.html
        mycs.Compress = True 'alles was über Netzwerk geht komprimieren
        mycs.Database = dbname
        ' With pooling on, Close returns the physical connection to a pool of up to 150, so
        ' opening and closing on every call stays cheap.
        mycs.MaxPoolSize = 150
        mycs.ConnectionTimeout = 30
        mycs.Protocol = MySqlProtocol.Memory 'Geschwindigkeitsoptimierung https://www.devart.com/dotconnect/oracle/docs/Performance.html
        mycs("Command Timeout") = "500" 'Sekunden
        mycs("Pooling") = "True"
        myConnection = New MySqlConnection(mycs.ConnectionString)

    End Sub

    ''' <summary>
    ''' Returns True only if an open and a close both succeed. Any exception, such as a wrong host
    ''' or login, gives False.
    ''' </summary>
    Function testConnection() As Boolean

        Try
            myConnection.Open()
            myConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Takes the first flattened value, which is the first column of the first row. For example,
    ''' rows (a,b),(c,d) give "a". No rows or an error give "".
    ''' </summary>
    Function readField(ByVal sql As String) As String
        Dim result As String = ""
        Try
            Dim returnList As List(Of String) = getAllFields(sql)
            If (returnList.Count > 0) Then
                result = returnList.Item(0)
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function
    ''' <summary>
    ''' Adds each column's value as text in row order, so rows (1,x),(2,y) become [1,x,2,y] and the
    ''' row boundaries are lost. After an error, it returns whatever values it had read so far.
    ''' </summary>
    Function getAllFields(ByVal sql As String) As List(Of String)
        Dim result As List(Of String) = New List(Of String)
        Try
            myConnection.Open()
            Dim myCommand As MySqlCommand = myConnection.CreateCommand
            myCommand.CommandText = sql
            Using dataReader As MySqlDataReader = myCommand.ExecuteReader()
                Do While dataReader.Read()
                    For i As Integer = 0 To dataReader.FieldCount - 1
                        result.Add(dataReader.GetValue(i).ToString())
                    Next
                Loop
            End Using
        Catch ex As Exception
        Finally
            ' Closing here lets the next call open the connection again, since opening a
            ' connection that is already open throws.
            myConnection.Close()
        End Try


        Return result
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows. Errors are swallowed, so the caller gets no error and
    ''' no affected-row count.
    ''' </summary>
    Sub execute(ByVal sql As String)
        Dim myCommand As MySqlCommand = New MySqlCommand
        myCommand.CommandText = sql
        myCommand.Connection = myConnection
        Try
            myConnection.Open()
            myCommand.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            myConnection.Close()
        End Try
    End Sub

    Function getDocStoreFolder(ByVal sql As String) As List(Of String)
        Dim result As List(Of String) = New List(Of String)
        Try
            myConnection.Open()
            Dim myCommand As MySqlCommand = myConnection.CreateCommand
            myCommand.CommandText = sql
            Using dataReader As MySqlDataReader = myCommand.ExecuteReader()
                Do While dataReader.Read()
                    For i As Integer = 0 To dataReader.FieldCount - 1
                        result.Add(dataReader.GetValue(i).ToString())
                    Next
                Loop
            End Using
        Catch ex As Exception
        Finally
            myConnection.Close()
        End Try


        Return result
    End Function

    Public Function replaceCharacters(ByVal str As String) As String
        ' For example, "50%='x'" becomes "50moduloGleichheitszeichenApostrophxApostroph".
        Return str.Replace("%", "modulo").Replace("&", "Ampersand").Replace("'", "Apostroph").Replace("*", "Sternchen").Replace("=", "Gleichheitszeichen")
    End Function

    Public Function getNormalCharacter(ByVal str As String) As String
        ' Turns each word back into its character, undoing replaceCharacters.
        Return str.Replace("modulo", "%").Replace("Ampersand", "&").Replace("Apostroph", "'").Replace("Sternchen", "*").Replace("Gleichheitszeichen", "=")
    End Function
End Class
