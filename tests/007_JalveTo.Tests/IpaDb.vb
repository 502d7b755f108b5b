Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, user ipa), made from 020's schema file,
''' with a login whose name holds no "_" (020's connect token is split on "_"), and an account in it.</summary>
Public Class IpaDb
    Implements IDisposable

    Public ReadOnly Name As String = "t007" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Public ReadOnly Secret As String = Guid.NewGuid().ToString("N")

    Public Sub New()
        Run(Nothing, "CREATE DATABASE `" & Name & "`",
            "CREATE USER '" & Name & "'@'%' IDENTIFIED BY '" & Secret & "'",
            "CREATE USER '" & Name & "'@'localhost' IDENTIFIED BY '" & Secret & "'",
            "GRANT ALL ON `" & Name & "`.* TO '" & Name & "'@'%'",
            "GRANT ALL ON `" & Name & "`.* TO '" & Name & "'@'localhost'")
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql"))
        Run(Name, schema.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(s) String.Join(vbLf, s.Split(ControlChars.Lf).Where(Function(l) Not l.TrimStart().StartsWith("--")))).
            Where(Function(s) s.Trim() <> "" AndAlso Not s.Trim().StartsWith("CREATE DATABASE") AndAlso Not s.Trim().StartsWith("USE ") AndAlso Not s.Contains(" docs.")).ToArray())
    End Sub

    Public Sub Run(database As String, ParamArray sql As String())
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test" & If(database Is Nothing, "", ";Database=" & database))
            con.Open()
            For Each s In sql
                Using cmd As New MySqlCommand(s, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Scalar(sql As String) As Object
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;Database=" & Name)
            con.Open()
            Using cmd As New MySqlCommand(sql, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A new account and an IPA_API logged in to it, as OnStart leaves _ipaApi.</summary>
    Public Function LoggedIn(ByRef accountID As Integer) As ipa_api.sellenex.ipadbconnect.IPA_API
        Dim account = "acc" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Dim hash As String
        Using h = Security.Cryptography.SHA512.Create()
            hash = String.Concat(h.ComputeHash(Text.Encoding.UTF8.GetBytes("pw-" & account)).Select(Function(b) b.ToString("x2")))
        End Using
        Run(Name, "INSERT INTO accounts (accountname, accountmail, password) VALUES ('" & account & "', 'a@example.org', '" & hash & "')")
        accountID = CInt(Scalar("SELECT id FROM accounts WHERE accountname = '" & account & "'"))
        Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API()
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, Name, Secret, Name, False))
        Assert.True(api.Authenticate(account, "pw-" & account))
        Return api
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Run(Nothing, "DROP USER IF EXISTS '" & Name & "'@'%'", "DROP USER IF EXISTS '" & Name & "'@'localhost'", "DROP DATABASE IF EXISTS `" & Name & "`")
    End Sub
End Class
