' The maintenance tool's MySQL access, its 3DES text crypto and its start.
' The database tests use the shared MariaDB (127.0.0.1:3306, ipa/ipa_test) and a database of their own.
Imports DBcfg

' Mono's test host crashed now and then in its class loading with the test classes running side by side: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DBConnecterTests

    Private Const Server As String = "127.0.0.1"
    Private Const User As String = "ipa"
    Private Const Pwd As String = "ipa_test"

    <Fact>
    Public Sub TestConnectionTellsWhetherTheCredentialsWork()
        Assert.True(New DBConnecter(Server, 3306, User, Pwd).testConnection())
        Assert.False(New DBConnecter(Server, 3306, User, "wrong_pw").testConnection())
    End Sub

    <Fact>
    Public Sub ExecuteAndGetAllFieldsRunTheSqlAndReportFailure()
        Dim con As New DBConnecter(Server, 3306, User, Pwd)
        Try
            ' as the jobs do: the connection test first (it falls back from SSL to TCP, which this server needs)
            Assert.True(con.testConnection())
            con.execute("DROP DATABASE IF EXISTS t006_exec")
            Assert.True(con.execute("CREATE DATABASE t006_exec; CREATE TABLE t006_exec.t (a INT); CREATE TABLE t006_exec.u (a INT);"))
            Assert.Equal(New List(Of String) From {"t", "BASE TABLE", "u", "BASE TABLE"}, con.GetAllFields("SHOW FULL TABLES FROM t006_exec"))
            Assert.False(con.execute("DROP TABLE t006_exec.missing"))
            Assert.Empty(con.GetAllFields("SELECT nothing FROM t006_exec.missing"))
        Finally
            con.execute("DROP DATABASE IF EXISTS t006_exec")
        End Try
    End Sub

End Class

Public Class CryptographyTests

    <Fact>
    Public Sub EncryptedTextComesBackOnlyWithTheSameKey()
        Dim stored = New Cryptography("key-006").EncryptData("SELECT 'ü';")
        Assert.Equal("SELECT 'ü';", New Cryptography("key-006").DecryptData(stored))
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() New Cryptography("other").DecryptData(stored))
        ' the token variant reports the failure as its result instead of throwing
        Assert.NotEqual("SELECT 'ü';", New Cryptography("other", "0").DecryptDataConnectToken(stored))
    End Sub

End Class

Public Class StartTests

    ' The repair job: runs db_fix.bat in the given folder with the port, then reads the tables (needs MONO_IOMAP=all for the "\" path).
    <Fact>
    Public Sub RepairJobRunsTheScriptWithThePort()
        Dim dir = Path.Combine(Path.GetTempPath(), "t006_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "db_fix.bat"), "#!/bin/sh" & vbLf & "echo ""$@"" > ran.txt" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "db_fix.bat")).WaitForExit()
        Dim args = GetType(AppSettings).GetField("_commandLineArgs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim oldArgs = args.GetValue(Nothing)
        Dim oldOut = Console.Out, oldIn = Console.In
        Dim out As New StringWriter()
        Try
            args.SetValue(Nothing, New String() {"DBcfg.exe", "repair", dir, "-server", "127.0.0.1", "-port", "3306", "-user", "ipa", "-password", "ipa_test"})
            Console.SetOut(out)
            Console.SetIn(New StringReader(""))
            ' the table list it then reads comes back empty here (no database selected), and the job stops on it
            Record.Exception(Sub() AppSettings.Main())
        Finally
            Console.SetOut(oldOut)
            Console.SetIn(oldIn)
            args.SetValue(Nothing, oldArgs)
        End Try
        Assert.Equal("-u3306 -h localhost", File.ReadAllText(Path.Combine(dir, "ran.txt")).Trim())
        Assert.Contains("数据库修复完成", out.ToString())
        Directory.Delete(dir, True)
    End Sub

End Class
