' The migrator's background job: it runs IPA_API's conversion on the logged-in API and keeps the outcome for the
' final message. The tests log in as Main does (020's 6-argument SetLocalDB, here as ipatoken, then Authenticate) on
' a database of their own, made from the part's schema file (024_My/sql/itscom_schema.sql), on the shared MariaDB
' (127.0.0.1:3306); Main itself needs a terminal.
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports MySqlConnector

Public Class DocStoreMigratorTests
    Implements IDisposable

    Private ReadOnly db As String = "t024" & Guid.NewGuid().ToString("N").Substring(0, 12)

    Public Sub New()
        Sql(Nothing, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "itscom_schema.sql")).Replace("`itscom.local`", db))
    End Sub

    ' Runs one statement in the given database; the values go in as its parameters @p0, @p1, ...
    Private Shared Sub Sql(database As String, statement As String, ParamArray values As Object())
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test" & If(database Is Nothing, "", ";Database=" & database)),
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
        Sql(db, "INSERT INTO accounts (id, accountname, password) VALUES (1, 'demo024', @p0)", hash)
        Dim api = CType(Field("ipa_api_").GetValue(Nothing), ipa_api.sellenex.ipadbconnect.IPA_API)
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, "ipatoken", "ipatoken", db, False))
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
        Sql(db, "INSERT INTO partner (accountid, passphrase) VALUES (1, 'k12345678')")
        Assert.True(RunWork())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Sql(Nothing, "DROP DATABASE IF EXISTS " & db)
    End Sub

End Class
