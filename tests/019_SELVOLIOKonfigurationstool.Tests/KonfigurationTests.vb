Imports Newtonsoft.Json

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the configuration tool writes is read back by its own loader and by the service's (003) readers.
''' </summary>
Public Class KonfigurationTests
    Private ReadOnly _wurzel As String = Path.Combine(Path.GetTempPath(), "selvolio_konfig_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_wurzel)
        GlobalSettings.IPA_Logdatei_Ordner = Path.Combine(_wurzel, "log")
        GlobalSettings.IPA_RA_LogLevel = "ERROR"
    End Sub

    <Fact>
    Public Sub Prompts_und_Standardvariablen_ueberstehen_Laden_und_Speichern()
        Dim quelle As TemplateWertQuelle
        Dim wert As String = Nothing
        Dim variable As String = Nothing

        TemplateWertParser.Parse(TemplateWertParser.BuildValue(TemplateWertQuelle.Prompt, "Wer ist der Absender?", ""), quelle, wert, variable)
        Assert.Equal(TemplateWertQuelle.Prompt, quelle)
        Assert.Equal("Wer ist der Absender?", wert)

        TemplateWertParser.Parse("§USERID§", quelle, wert, variable)
        Assert.Equal(TemplateWertQuelle.Standardvariable, quelle)
        Assert.Equal("USERID", variable)

        TemplateWertParser.Parse("fester Text", quelle, wert, variable)
        Assert.Equal(TemplateWertQuelle.FesterWert, quelle)
        Assert.Equal("fester Text", wert)
    End Sub

    <Fact>
    Public Sub Nur_zweistellige_Unterordner_sind_Prozessordner()
        For Each name In {"01", "07", "2", "abc", "123"}
            Directory.CreateDirectory(Path.Combine(_wurzel, "efach", name))
        Next
        Assert.Equal({"01", "07"}, ProzessordnerScanner.GetOrdnerNamen(Path.Combine(_wurzel, "efach")).ToArray())
        Assert.Empty(ProzessordnerScanner.GetOrdnerNamen(Path.Combine(_wurzel, "fehlt")))
    End Sub

    <Fact>
    Public Sub Ordnerkonfiguration_und_Vorlage_werden_vom_Dienst_gelesen()
        ' base templates as the tool ships them (copied beside the program)
        Dim basisTemplate As String = TypOptionen.GetBasisSerializedTemplatePfad("lokal").Replace("\"c, Path.DirectorySeparatorChar)
        Dim basisXml As String = TypOptionen.GetSelvoLioTemplateXmlPfad("lokal").Replace("\"c, Path.DirectorySeparatorChar)
        Dim programmOrdner As String = AppDomain.CurrentDomain.BaseDirectory
        Dim template As String = Path.Combine(_wurzel, "SELVOLIO_GF_01.serialized document template")
        File.Copy(Path.Combine(programmOrdner, basisTemplate), template)

        ' edit the template as the editor does: change one prompt
        Dim felder = SerializedTemplateConfigService.Load(template)
        Dim absender = felder.Felder.Single(Function(f) f.Text = "sAbsender")
        Assert.True(TemplateWertParser.IsPrompt(absender.Wert))
        absender.Wert = TemplateWertParser.BuildValue(TemplateWertQuelle.Prompt, "Name des Absenders", "")
        SerializedTemplateConfigService.Save(template, felder)
        Assert.Equal("¿Name des Absenders?", SerializedTemplateConfigService.Load(template).Felder.Single(Function(f) f.Text = "sAbsender").Wert)

        Dim konfigPfad As String = Path.Combine(_wurzel, "SELVOLIO_ProzessordnerKonfiguration.json")
        ProzessordnerConfigService.Save(konfigPfad, New ProzessordnerKonfiguration() With {
            .Basisordner = Path.Combine(_wurzel, "efach"),
            .EmailNachrichten = "info@example.org",
            .Ordner = New List(Of ProzessordnerEintrag) From {
                New ProzessordnerEintrag With {.OrdnerName = "01", .Typ = "SCAN", .SerializedDocumentTemplatePfad = template,
                                               .SelvoLioTemplateXmlPfad = Path.Combine(programmOrdner, basisXml)}}})
        Assert.Equal("info@example.org", ProzessordnerConfigService.Load(konfigPfad).EmailNachrichten)

        ' the service's readers
        Assert.Equal("info@example.org", New ProzessordnerKonfigurationLesen(konfigPfad).Konfiguration.EmailNachrichten)
        GlobalSettings.ProzessordnerKonfigurationFile = konfigPfad
        Dim dienst As New ProzessordnerKonfigurationService(konfigPfad)
        Assert.Equal("SCAN", dienst.GetTyp("01"))
        Assert.Equal(template, dienst.GetSerializedTemplatePfad("01"))
        Dim vorlage = New SerializedDocumentTemplateProvider("01", "SCAN").LoadTemplate()
        Assert.Equal("${{Name des Absenders}}", vorlage.sAbsender)
        Assert.Equal("{FILE_NAME}", vorlage.DMSArchDateiname)
    End Sub

    <Fact>
    Public Sub Sql_Konfiguration_wird_vom_Dienst_angenommen()
        Dim pfad As String = Path.Combine(_wurzel, "SELVOLIO_SqlKonfiguration.json")
        File.WriteAllText(pfad, JsonConvert.SerializeObject(New SqlKonfigurationRoot() With {
            .SqlServer = New SqlServerKonfiguration() With {.Server = "127.0.0.1", .Port = 3306, .Benutzer = "ipa", .Passwort = "ipa_test", .ConnectionTimeoutSekunden = 15},
            .Datenbanken = New SqlDatenbankenKonfiguration() With {.raEloakte = "raEloakte", .raKalender = "raKalender", .SELVOLIO = "SELVOLIO"}}))

        GlobalSettings.DbConfigurationFile = pfad
        SelvoLioDbHelper.Initialize()
        Assert.Contains("Initial Catalog=SELVOLIO", SelvoLioDbHelper.GetConnectionString("SELVOLIO"))
        Assert.Contains("Initial Catalog=raEloakte", SelvoLioDbHelper.GetConnectionString("ELOKAMM"))
        Assert.Contains("Initial Catalog=raKalender", SelvoLioDbHelper.GetConnectionString("RAKALENDER"))
    End Sub
End Class
