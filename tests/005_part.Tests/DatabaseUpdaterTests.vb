' The set-up tool's database jobs (create from the encrypted definition file, apply the update scripts) and its
' encrypted log. Its settings are hidden defaults, so the tests set the module's fields as the command line would.
' The database tests use the shared MariaDB (127.0.0.1:3306, ipa/ipa_test) and a database of their own (t005_create, t005_update).
Imports System.Reflection
Imports DBcfg

Public Class DatabaseUpdaterTests

    Private Shared Sub SetField(name As String, value As Object)
        GetType(DatabaseUpdater).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, value)
    End Sub

    Private Shared Sub Invoke(name As String, ParamArray args As Object())
        GetType(DatabaseUpdater).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Sub

    Private Shared Function Tables(sql As String) As List(Of String)
        Dim con As New DBConnecter("127.0.0.1", 3306, "ipa", "ipa_test")
        con.testConnection()
        Return con.GetAllFields(sql)
    End Function

    Private Shared Sub Connect(port As String)
        SetField("_server", "127.0.0.1")
        SetField("_port", port)
        SetField("_user", "ipa")
        SetField("_password", "ipa_test")
        SetField("_activeConnector", Nothing)
    End Sub

    Private Shared Sub Drop(sql As String)
        Dim con As New DBConnecter("127.0.0.1", 3306, "ipa", "ipa_test")
        con.testConnection()
        con.execute(sql)
    End Sub

    ' the key of the tool's Cryptography is a hidden string (empty here), so the files are encrypted with it
    Private Shared ReadOnly Crypt As New Cryptography("")

    <Fact>
    Public Sub RunCreatesTheDatabaseFromTheEncryptedFileFallingBackToPort3306()
        Dim file = Path.GetTempFileName()
        Drop("DROP DATABASE IF EXISTS t005_create")
        IO.File.WriteAllText(file, Crypt.EncryptData("CREATE DATABASE t005_create; CREATE TABLE t005_create.kunden (id INT);"))
        Try
            Connect("1")
            SetField("_database", file)
            Invoke("Run")
            Assert.Equal(New List(Of String) From {"kunden"}, Tables("SHOW TABLES FROM t005_create"))
        Finally
            Drop("DROP DATABASE IF EXISTS t005_create")
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub RunDatabaseUpdateAppliesTheScriptsInOrderAndStopsAtTheFirstFailure()
        Drop("DROP DATABASE IF EXISTS t005_update")
        ' the folder "update" beside the program (My.Application.Info.DirectoryPath: here the folder the runner loaded it from)
        Dim updateDir = Path.Combine(Path.GetDirectoryName(GetType(DatabaseUpdater).Assembly.Location), "update")
        Directory.CreateDirectory(updateDir)
        Try
            IO.File.WriteAllText(Path.Combine(updateDir, "01.sql"), Crypt.EncryptData("CREATE DATABASE t005_update; CREATE TABLE t005_update.a (id INT);"))
            IO.File.WriteAllText(Path.Combine(updateDir, "02.sql"), Crypt.EncryptData("CREATE TABLE t005_update.b (id INT);"))
            IO.File.WriteAllText(Path.Combine(updateDir, "03.sql"), Crypt.EncryptData("DROP TABLE t005_update.missing;"))
            IO.File.WriteAllText(Path.Combine(updateDir, "04.sql"), Crypt.EncryptData("CREATE TABLE t005_update.d (id INT);"))
            Connect("3306")
            Invoke("RunDatabaseUpdate")
            Assert.Equal(New List(Of String) From {"a", "b"}, Tables("SHOW TABLES FROM t005_update"))
        Finally
            Drop("DROP DATABASE IF EXISTS t005_update")
            Directory.Delete(updateDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub WriteLogAppendsTheMessageAndTheEncryptedDetails()
        Dim log = Path.GetTempFileName()
        Try
            SetField("_logPath", log)
            Invoke("WriteLog", "確認", "details 1")
            Invoke("WriteLog", "エラー" & vbCrLf, "details 2")
            Dim lines = IO.File.ReadAllLines(log)
            Assert.Equal(6, lines.Length)
            Assert.Equal("確認", lines(1))
            Assert.Equal("details 1", Crypt.DecryptData(lines(2)))
            Assert.Equal("エラー", lines(4))
            Assert.Equal("details 2", Crypt.DecryptData(lines(5)))
        Finally
            SetField("_logPath", "")
            IO.File.Delete(log)
        End Try
    End Sub

End Class
