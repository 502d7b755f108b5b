' Runs DBConnector against a real MariaDB database on 127.0.0.1. DbFixture creates an empty
' database t012 once for the test class and drops it at the end; it also builds the encrypted
' connect tokens that DBConnector decrypts to get its log-in. xUnit builds a new DBConnectorTests
' for every test, so each test gets its own DBConnector, joined as IPA_API does through Connect.
' The database itself is shared, so each test that makes a table uses its own table name. The
' tests cover plain and logging queries, a wrong password and a token that is not encrypted at
' all.
Imports connect.sellenex.connect
Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa), and tokens for the user ipatoken
''' (.ci/run), whose name and password hold no "_", because DBConnector splits the token on "_".</summary>
Public Class DbFixture
    Implements IDisposable

    Public Const Server As String = "127.0.0.1"
    Public Const Port As Integer = 3306
    ''' <summary>
    ''' Same text as the user name written into Token, so Token(Password) gives the account's real
    ''' log-in.
    ''' </summary>
    Public Const Password As String = "ipatoken"

    Public Sub New()
        ' Both statements run in order on one admin connection, so a t012 left behind by an
        ' aborted run is replaced by an empty one.
        Admin("DROP DATABASE IF EXISTS t012", "CREATE DATABASE t012")
    End Sub

    ''' <summary>The connect token DBConnector decrypts, made with the project's own Cryptography.</summary>
    Public Function Token(password As String) As String
        ' For example, Token("ipatoken") encrypts "ipatoken_ipatoken_t012": the user, the password
        ' and the database, in that order.
        Return New Cryptography("CONNECT_TOKEN_KEY_PLACEHOLDER").EncryptFile("ipatoken_" & password & "_t012")
    End Function

    Private Shared Sub Admin(ParamArray sql As String())
        ' No Database in the connection string, because this connection has to drop and create
        ' t012 itself.
        Using con As New MySqlConnection("Server=" & Server & ";Port=" & Port & ";User ID=ipa;Password=ipa_test")
            con.Open()
            For Each s In sql
                Using cmd As New MySqlCommand(s, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes this process's pooled connections before the drop, so no idle pooled session is
        ' still using t012.
        MySqlConnection.ClearAllPools()
        Admin("DROP DATABASE IF EXISTS t012")
    End Sub
End Class

Public Class DBConnectorTests
    Implements IClassFixture(Of DbFixture)

    Private ReadOnly db As DbFixture
    Private ReadOnly dbc As DBConnector

    Public Sub New(fixture As DbFixture)
        db = fixture
        dbc = Connect(db.Token(DbFixture.Password))
    End Sub

    ''' <summary>As IPA_API joins it: SSL first, TCP where the server offers no SSL.</summary>
    Private Shared Function Connect(token As String) As DBConnector
        Dim c As New DBConnector(DbFixture.Server, DbFixture.Port, token)
        ' If SSL fails, TCP is tried and its result is ignored here; the tests that use the
        ' connection fail at their own asserts instead.
        If Not c.TestConnectionSSL() Then c.TestConnectionTCP()
        Return c
    End Function

    <Fact>
    Public Sub TestConnectionTCP_OpensWithTheDecryptedToken()
        ' A new connector with no SSL attempt first, so TCP alone has to open with the decrypted
        ' token.
        Assert.True(New DBConnector(DbFixture.Server, DbFixture.Port, db.Token(DbFixture.Password)).TestConnectionTCP())
    End Sub

    <Fact>
    Public Sub Execute_GetAllFields_ReadField_RoundTrip()
        dbc.Execute("CREATE TABLE docs (id INT PRIMARY KEY, name VARCHAR(20), active TINYINT(1))")
        dbc.Execute("INSERT INTO docs VALUES (1, 'Rechnung', 1), (2, 'Lieferschein', 0)")

        Dim fields = dbc.GetAllFields("SELECT id, name, active FROM docs ORDER BY id")
        ' GetAllFields flattens every row into one list of strings, row after row and column after
        ' column, so two rows of three columns give six entries; TINYINT(1) comes back as "1" or
        ' "0".
        Assert.Equal(New List(Of String) From {"1", "Rechnung", "1", "2", "Lieferschein", "0"}, fields)
        Assert.Equal("Lieferschein", dbc.ReadField("SELECT name FROM docs WHERE id = 2"))
        ' A query with no row gives the text "notfound", not Nothing.
        Assert.Equal("notfound", dbc.ReadField("SELECT name FROM docs WHERE id = 99"))
    End Sub

    <Fact>
    Public Sub LoggingVariants_ReportSuccessAndErrors()
        Dim created = dbc.ExecuteLogging("CREATE TABLE logs (id INT, txt VARCHAR(20))")
        Assert.True(created.Success)
        Assert.True(dbc.ExecuteLogging("INSERT INTO logs VALUES (7, 'a'), (8, 'b')").Success)

        Dim read = dbc.GetAllFieldsLogging("SELECT id, txt FROM logs ORDER BY id")
        Assert.True(read.Success)
        Assert.Equal(New List(Of String) From {"7", "a", "8", "b"}, read.ResultList)

        ' An unknown column is reported in the result object rather than thrown, and the server's
        ' message names the column.
        Dim badRead = dbc.GetAllFieldsLogging("SELECT nocolumn FROM logs")
        Assert.False(badRead.Success)
        Assert.True(badRead.HasError AndAlso badRead.HasException)
        Assert.Contains("nocolumn", badRead.ExceptionMessage)

        Dim badExec = dbc.ExecuteLogging("INSERT INTO missingtable VALUES (1)")
        Assert.False(badExec.Success)
        Assert.True(badExec.HasError AndAlso badExec.HasException)
        Assert.Contains("missingtable", badExec.ExceptionMessage)
    End Sub

    <Fact>
    Public Sub WrongPassword_FailsThroughTheErrorPaths()
        ' The wrong password goes into the token, so Connect's SSL and TCP attempts both fail.
        Dim wrong = Connect(db.Token("wrong" & DbFixture.Password))
        Assert.False(wrong.TestConnectionTCP())
        ' Without a connection these give the same values as a query with no rows: an empty list
        ' and "notfound".
        Assert.Empty(wrong.GetAllFields("SELECT 1"))
        Assert.Equal("notfound", wrong.ReadField("SELECT 1"))

        Dim result = wrong.GetAllFieldsLogging("SELECT 1")
        Assert.False(result.Success)
        Assert.True(result.HasError AndAlso result.HasException)
        ' The server's own denial text comes through in ExceptionMessage.
        Assert.Contains("Access denied", result.ExceptionMessage)
        Assert.False(wrong.ExecuteLogging("SELECT 1").Success)
    End Sub

    <Fact>
    Public Sub TokenThatIsNotBase64_LogsInWithoutUserNamePasswordOrDatabase()
        ' 020 hands in a plain text: the failed decryption gives an empty user name, with no password and no database,
        ' which the server's anonymous account takes over TLS (.ci/run; its init_connect starts the session in ipadb).
        Dim plain As New DBConnector(DbFixture.Server, DbFixture.Port, "ipa_system")
        Assert.True(plain.TestConnectionSSL())
        ' The user part of CURRENT_USER() lies between the brackets, so "[]ipadb" means an empty
        ' user name and a session in ipadb.
        Assert.Equal("[]ipadb", plain.ReadField("SELECT CONCAT('[', SUBSTRING_INDEX(CURRENT_USER(), '@', 1), ']', DATABASE())"))
    End Sub
End Class
