Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa) made from 020's schema file, a login
''' of its own (no "_" in it: the connect token is split on "_"), and an account with a file docstore folder.</summary>
Public Class ImporterDb
    Implements IDisposable

    Public ReadOnly Name As String = "t009" & Guid.NewGuid().ToString("N").Substring(0, 12)
    Public ReadOnly Secret As String = Guid.NewGuid().ToString("N")
    Public ReadOnly Store As String = Path.Combine(Path.GetTempPath(), Name)

    Public Sub New()
        Run(Nothing, "CREATE DATABASE `" & Name & "`", "CREATE USER '" & Name & "'@'%' IDENTIFIED BY '" & Secret & "'",
            "CREATE USER '" & Name & "'@'localhost' IDENTIFIED BY '" & Secret & "'",
            "GRANT ALL ON `" & Name & "`.* TO '" & Name & "'@'%'", "GRANT ALL ON `" & Name & "`.* TO '" & Name & "'@'localhost'")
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

    ''' <summary>A new account (password "pw" & name) whose file docstore folder is Store/5; returns its name and id.</summary>
    Public Function NewAccount(ByRef accountID As Integer) As String
        Dim accountName = "acc" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Dim hash As String
        Using h = System.Security.Cryptography.SHA512.Create()
            hash = String.Concat(h.ComputeHash(System.Text.Encoding.UTF8.GetBytes("pw" & accountName)).Select(Function(b) b.ToString("x2")))
        End Using
        Run(Name, "INSERT INTO accounts (accountname, accountmail, password, max_clients) VALUES ('" & accountName & "', '" & accountName & "@example.org', '" & hash & "', 0)")
        accountID = CInt(Scalar("SELECT ID FROM accounts WHERE accountname = '" & accountName & "'"))
        Directory.CreateDirectory(Path.Combine(Store, "5"))
        Run(Name, "INSERT INTO Account (ID, usercode, maxdocfolder, maxindocfolder) VALUES (" & accountID & ", '5', 1, '" & Store.Replace("\", "\\") & "')")
        Return accountName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Run(Nothing, "DROP USER IF EXISTS '" & Name & "'@'%'", "DROP USER IF EXISTS '" & Name & "'@'localhost'", "DROP DATABASE IF EXISTS `" & Name & "`")
        If Directory.Exists(Store) Then Directory.Delete(Store, True)
    End Sub
End Class
