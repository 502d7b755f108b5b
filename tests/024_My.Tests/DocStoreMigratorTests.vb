' The migrator's background job: it runs IPA_API's conversion on the logged-in API and keeps the outcome for the
' final message. The tests log in as Main does (020's 6-argument SetLocalDB, Authenticate) on a database of
' their own (020's schema) on the shared MariaDB (127.0.0.1:3306, ipa/ipa_test); Main itself needs a terminal.
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports MySqlConnector

Public Class DocStoreMigratorTests
    Implements IDisposable

    Private ReadOnly db As String = "t024" & Guid.NewGuid().ToString("N").Substring(0, 12)

    Public Sub New()
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql")).
            Replace("CREATE DATABASE IF NOT EXISTS ipadb", "CREATE DATABASE " & db).Replace("USE ipadb;", "USE " & db & ";")
        Sql(schema, "CREATE USER '" & db & "'@'localhost' IDENTIFIED BY '" & db & "'", "CREATE USER '" & db & "'@'%' IDENTIFIED BY '" & db & "'",
            "GRANT ALL ON " & db & ".* TO '" & db & "'@'localhost'", "GRANT ALL ON " & db & ".* TO '" & db & "'@'%'")
    End Sub

    Private Shared Sub Sql(ParamArray statements As String())
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;AllowUserVariables=true")
            con.Open()
            For Each s In statements
                Using cmd As New MySqlCommand(s, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ' An account, logged in on the migrator's own API instance.
    Private Sub LogIn()
        Dim hash = String.Concat(SHA512.Create().ComputeHash(Encoding.UTF8.GetBytes("pw024")).Select(Function(b) b.ToString("x2")))
        Sql("INSERT INTO " & db & ".accounts (id, accountname, accountmail, password, max_clients) VALUES (1, 'demo024', 'demo024@example.org', '" & hash & "', 1)")
        Dim api = CType(Field("ipa_api_").GetValue(Nothing), ipa_api.sellenex.ipadbconnect.IPA_API)
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, db, db, db, False))
        Assert.True(api.Authenticate("demo024", "pw024"))
    End Sub

    Private Shared Function Field(name As String) As FieldInfo
        Return GetType(DocStoreMigrator).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static)
    End Function

    Private Shared Function RunWork() As Boolean
        Field("bIsOK").SetValue(Nothing, True)
        GetType(DocStoreMigrator).GetMethod("dobackgroundworker_DoWork", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Nothing, Nothing})
        Return CBool(Field("bIsOK").GetValue(Nothing))
    End Function

    <Fact>
    Public Sub ConversionOfTheAccountReportsSuccessOrIncomplete()
        LogIn()
        ' without the account's key row the conversion cannot encrypt and throws: the copy is incomplete
        Assert.False(RunWork())
        Sql("INSERT INTO " & db & ".partner (accountid, passphrase) VALUES (1, 'k12345678')")
        Assert.True(RunWork())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Sql("DROP USER IF EXISTS '" & db & "'@'localhost'", "DROP USER IF EXISTS '" & db & "'@'%'", "DROP DATABASE IF EXISTS " & db)
    End Sub

End Class
