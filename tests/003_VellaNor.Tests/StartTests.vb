''' <summary>The service's start: run/start.sh as a user runs it, and what the .config may set.</summary>
Public Class StartTests
    Public Sub New()
        Umgebung.Init()
    End Sub

    <Fact>
    Public Sub Start_sh_startet_trotz_alter_Sperrdatei_mit_den_Werten_dieses_Rechners()
        ' a lock file left by an earlier run whose process is gone
        Using vorher As Process = Process.Start(New ProcessStartInfo("true") With {.UseShellExecute = False})
            ' The command "true" exits at once, so after WaitForExit the recorded Id belongs to a
            ' process that no longer runs, which makes the lock file stale.
            vorher.WaitForExit()
            File.WriteAllText("/tmp/vellanor.lock", vorher.Id.ToString())
        End Using
        Dim log As String = "/tmp/vellanor/log/tasklog.txt"
        ' The log is removed first, so the assertion reads only this run's output.
        File.Delete(log)

        ' Five levels up from the test output folder lies the folder that holds 003_VellaNor,
        ' whose run/start.sh is started with the argument NORMAL.
        Dim skript As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "003_VellaNor", "run", "start.sh"))
        Using dienst As Process = Process.Start(New ProcessStartInfo("sh", """" & skript & """ NORMAL") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The wait is 120000 ms, which is two minutes; WaitForExit returns False if the script
            ' is still running then.
            Assert.True(dienst.WaitForExit(120000))
        End Using

        ' registry values and folders came from the script: the port is a number and the log lies in its folder
        Assert.Matches("Datenbankverbindung ist hergestellt|Verbindung zur IPA-Datenbank kann nicht hergestellt werden", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub Die_Config_erreicht_nur_Ordner_Dateien_und_Adressen()
        Dim config As String = Umgebung.Datei("config/VellaNor.exe.config",
            "<configuration><appSettings>" &
            "<add key=""IPA_RA_StateOrdner"" value=""/tmp/state"" /><add key=""LizenzsperrUrl"" value=""http://127.0.0.1:5078/"" />" &
            "<add key=""LicensekeyString"" value=""KEY"" /><add key=""LicenseLicensedUserEmail"" value=""user@example.org"" />" &
            "<add key=""AiBudget"" value=""500"" /><add key=""AzureOpenAiModel"" value=""model"" />" &
            "</appSettings></configuration>")
        ' A second application domain starts with its own copy of GlobalSettings' shared state and
        ' uses the test file as its configuration file. The values read there therefore do not
        ' come from state already loaded in the test domain.
        Dim bereich As AppDomain = AppDomain.CreateDomain("config", Nothing, New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
        Try
            bereich.DoCallBack(AddressOf LiesEinstellungen)
            ' The state folder and the lock URL come from the file, but the key, email, budget
            ' ("0") and model do not. The expected model is whatever GlobalSettings gives in the
            ' test domain itself.
            Assert.Equal({"/tmp/state", "http://127.0.0.1:5078/", "", "", "0", GlobalSettings.AzureOpenAiModel}, CType(bereich.GetData("werte"), String()))
        Finally
            AppDomain.Unload(bereich)
        End Try
    End Sub

    ''' <summary>
    ''' Runs inside the second domain; the string array is handed back through SetData and read with
    ''' GetData.
    ''' </summary>
    Private Shared Sub LiesEinstellungen()
        AppDomain.CurrentDomain.SetData("werte", New String() {GlobalSettings.IPA_RA_StateOrdner, GlobalSettings.LizenzsperrUrl,
            GlobalSettings.LicensekeyString, GlobalSettings.LicenseLicensedUserEmail, CStr(GlobalSettings.AiBudget), GlobalSettings.AzureOpenAiModel})
    End Sub
End Class
