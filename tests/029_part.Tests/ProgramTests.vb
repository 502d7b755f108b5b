' The migration's background job: it runs IPA_API's two conversions (files, then versions) on the logged-in API,
' writes their messages to its log file beside the program and keeps the outcome for the final message.
' Main logs in through the 3-argument SetLocalDB (the server's anonymous account, whose session starts in ipadb) and
' needs a terminal; the tests log the program's own API instance in through 020's 6-argument SetLocalDB instead, on a
' database of their own (020's schema) on the shared MariaDB (127.0.0.1:3306, as ipatoken).
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports MySqlConnector

Public Class ProgramTests
    Implements IDisposable

    Private ReadOnly db As String = "t029" & Guid.NewGuid().ToString("N").Substring(0, 12)

    Public Sub New()
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql")).
            Replace("CREATE DATABASE IF NOT EXISTS ipadb", "CREATE DATABASE " & db).Replace("USE ipadb;", "USE " & db & ";")
        Sql(Nothing, schema)
    End Sub

    ' Runs one statement in the given database; the values go in as its parameters @p0, @p1, ...
    Private Shared Sub Sql(database As String, statement As String, ParamArray values As Object())
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;AllowUserVariables=true" & If(database Is Nothing, "", ";Database=" & database)),
              cmd As New MySqlCommand(statement, con)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' An account, logged in on the migrator's own API instance.
    Private Sub LogIn()
        Dim hash = String.Concat(SHA512.Create().ComputeHash(Encoding.UTF8.GetBytes("pw024")).Select(Function(b) b.ToString("x2")))
        Sql(db, "INSERT INTO accounts (id, accountname, accountmail, password, max_clients) VALUES (1, 'demo024', 'demo024@example.org', @p0, 1)", hash)
        Dim api = CType(Field("dbApi").GetValue(Nothing), ipa_api.sellenex.ipadbconnect.IPA_API)
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, "ipatoken", "ipatoken", db, False))
        Assert.True(api.Authenticate("demo024", "pw024"))
    End Sub

    Private Shared Function Field(name As String) As FieldInfo
        Return GetType(Program).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static)
    End Function

    Private Shared Function RunWork() As Boolean
        Field("isSuccess").SetValue(Nothing, True)
        GetType(Program).GetMethod("Worker_DoWork", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Nothing, Nothing})
        Return CBool(Field("isSuccess").GetValue(Nothing))
    End Function

    <Fact>
    Public Sub ConversionWritesItsLogAndReportsSuccessOrFailure()
        LogIn()
        ' without the account's key row the conversion cannot encrypt and throws: failure, no log
        Dim log = AppDomain.CurrentDomain.BaseDirectory & "bytesString"
        File.Delete(log)
        Assert.False(RunWork())
        Assert.False(File.Exists(log))
        Sql(db, "INSERT INTO partner (accountid, passphrase) VALUES (1, 'k12345678')")
        Assert.True(RunWork())
        Dim text = File.ReadAllText(log)
        Assert.Contains("bytesResultString", text)
        Assert.Equal(2, text.Split({"Got 0 versions to convert"}, StringSplitOptions.None).Length - 1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Sql(Nothing, "DROP DATABASE IF EXISTS " & db)
    End Sub

End Class
