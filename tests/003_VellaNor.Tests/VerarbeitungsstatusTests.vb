''' <summary>Processed markers under the state folder and the clean-up of orphaned ones.</summary>
Public Class VerarbeitungsstatusTests
    Public Sub New()
        ' Runs the module's constructor so GlobalSettings points at the scratch folder.
        Umgebung.Init()
    End Sub

    <Fact>
    Public Sub Marker_wird_geschrieben_und_verwaiste_Marker_werden_bereinigt()
        ' The GUID in the content makes the hash unique per run, so this marker cannot collide
        ' with one from another test.
        Dim quelle = Umgebung.Datei("temp/07/rechnung.pdf", "inhalt " & Guid.NewGuid().ToString())
        Dim bleibt = Umgebung.Datei("efach/07/rechnung.pdf", "final")
        Dim weg = Umgebung.Datei("efach/07/alt.pdf", "final")
        Dim quelle2 = Umgebung.Datei("temp/07/alt.pdf", "inhalt " & Guid.NewGuid().ToString())

        ' Arguments: source, target, an empty string, and the result to record. The marker is
        ' keyed by the hash of the source but placed by the target.
        Assert.True(ProcessedStateStore.Markiere(quelle, bleibt, "", True))
        Assert.True(ProcessedStateStore.Markiere(quelle2, weg, "", False))
        Dim hash = ProcessedStateStore.BerechneHash(quelle)
        Dim marker = ProcessedStateStore.MarkerPfadFuer(bleibt, hash)
        ' Marker layout as asserted: state folder, then the name of the target's parent folder
        ' ("07"), then hash plus ".processed".
        Assert.Equal(Path.Combine(GlobalSettings.IPA_RA_StateOrdner, "07", hash & ".processed"), marker)
        Assert.True(ProcessedStateStore.IstVerarbeitet(bleibt, hash))
        ' The marker file records the result passed to Markiere.
        Assert.Contains("Ergebnis=True", File.ReadAllText(marker))

        Dim marker2 = ProcessedStateStore.MarkerPfadFuer(weg, ProcessedStateStore.BerechneHash(quelle2))
        ' Deleting the target leaves marker2 orphaned.
        File.Delete(weg)
        ' A fresh orphan survives a clean-up call. Backdating by one hour below is enough to pass
        ' the value 600, which is consistent with seconds.
        ProcessedStateStore.BereinigeVerwaiste(600)
        Assert.True(File.Exists(marker2)) ' within the grace time

        ' The kept marker is backdated too, to show that age alone does not remove a marker whose
        ' target still exists.
        File.SetLastWriteTime(marker, Date.Now.AddHours(-1))
        File.SetLastWriteTime(marker2, Date.Now.AddHours(-1))
        ProcessedStateStore.BereinigeVerwaiste(600)
        Assert.False(File.Exists(marker2))
        Assert.True(File.Exists(marker)) ' its target still exists
    End Sub

    <Fact>
    Public Sub Gesperrte_Temp_Datei_bleibt_fuer_den_naechsten_Durchlauf_liegen()
        ' Both settings are saved and restored in Finally, so later tests still see the module's
        ' paths.
        Dim tempVorher As String = GlobalSettings.TempBasisOrdner
        Dim efachVorher As String = GlobalSettings.RA_Folder_Posteingang
        ' A private folder, so temp files left by other tests are not picked up by this pass.
        Dim lauf As String = Path.Combine(Umgebung.Wurzel, "gesperrt_" & Guid.NewGuid().ToString("N"))
        GlobalSettings.TempBasisOrdner = Path.Combine(lauf, "temp") & Path.DirectorySeparatorChar
        GlobalSettings.RA_Folder_Posteingang = Path.Combine(lauf, "efach")
        Try
            Dim tempDatei As String = Path.Combine(lauf, "temp", "05", "brief.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(tempDatei))
            File.WriteAllText(tempDatei, "%PDF in Arbeit")
            Dim verarbeiter As New TempDokumentProcessor()

            ' the file is still being written: this pass leaves it where it is
            Using schreiber As New FileStream(tempDatei, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                ' Runs one pass of the private temp-folder method by reflection, with no
                ' arguments.
                GetType(TempDokumentProcessor).GetMethod("VerarbeiteEinenTempOrdner_MailV2", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(verarbeiter, Nothing)
            End Using

            Assert.True(File.Exists(tempDatei))
            ' Nothing may reach the target folder "05" while the source is locked.
            Assert.False(File.Exists(Path.Combine(lauf, "efach", "05", "brief.pdf")))
        Finally
            GlobalSettings.TempBasisOrdner = tempVorher
            GlobalSettings.RA_Folder_Posteingang = efachVorher
        End Try
    End Sub
End Class
