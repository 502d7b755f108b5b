Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, user ipa), made from 020's schema file; the
''' service's API logs in to it as ipatoken (.ci/run), whose name and password hold no "_" (020's connect token is split on "_").</summary>
Public Class IpaDb
    Implements IDisposable

    Public Const Name As String = "t007"

    Public Sub New()
        RunIn(Nothing, "DROP DATABASE IF EXISTS t007")
        RunIn(Nothing, "CREATE DATABASE t007")
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql"))
        For Each s In schema.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(t) String.Join(vbLf, t.Split(ControlChars.Lf).Where(Function(l) Not l.TrimStart().StartsWith("--")))).
            Where(Function(t) t.Trim() <> "" AndAlso Not t.Trim().StartsWith("CREATE DATABASE") AndAlso Not t.Trim().StartsWith("USE ") AndAlso Not t.Contains(" docs."))
            RunIn(Name, s)
        Next
    End Sub

    ''' <summary>Runs SQL in the database (Nothing: none), with the values as parameters @p0, @p1, ...</summary>
    Public Shared Sub RunIn(database As String, sql As String, ParamArray values As Object())
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test" & If(database Is Nothing, "", ";Database=" & database)),
              cmd = Command(con, sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function ScalarIn(database As String, sql As String, ParamArray values As Object()) As Object
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;Database=" & database), cmd = Command(con, sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Command(con As MySqlConnection, sql As String, values As Object()) As MySqlCommand
        con.Open()
        Dim cmd As New MySqlCommand(sql, con)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    Public Sub Run(sql As String, ParamArray values As Object())
        RunIn(Name, sql, values)
    End Sub

    Public Function Scalar(sql As String, ParamArray values As Object()) As Object
        Return ScalarIn(Name, sql, values)
    End Function

    ''' <summary>The SHA-512 hex digest that IPA_API stores as an account's password.</summary>
    Public Shared Function PasswordHash(password As String) As String
        Using h = Security.Cryptography.SHA512.Create()
            Return String.Concat(h.ComputeHash(Text.Encoding.UTF8.GetBytes(password)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ''' <summary>A new account and an IPA_API logged in to it, as OnStart leaves _ipaApi.</summary>
    Public Function LoggedIn(ByRef accountID As Integer) As ipa_api.sellenex.ipadbconnect.IPA_API
        Dim account = "acc" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Run("INSERT INTO accounts (accountname, accountmail, password) VALUES (@p0, 'a@example.org', @p1)", account, PasswordHash("pw-" & account))
        accountID = CInt(Scalar("SELECT id FROM accounts WHERE accountname = @p0", account))
        Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API()
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, "ipatoken", "ipatoken", Name, False))
        Assert.True(api.Authenticate(account, "pw-" & account))
        Return api
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        RunIn(Nothing, "DROP DATABASE IF EXISTS t007")
    End Sub
End Class
