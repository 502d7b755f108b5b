' Writes a process-folder configuration with two folders that share one JSON template of
' placeholders and one Basis XML. It checks that SerializedDocumentBuilder fills a document's
' fields from that template and that SerializedXmlService writes them into the Basis XML layout as
' an .ipa.xml file. It also checks which output targets and folders are refused, and how
' Hilfsfunktionen.GetProcessFolder reads the folder name from a path.
Imports System.Xml
Imports Newtonsoft.Json

''' <summary>Template fill from the folder configuration and XML output into the folder's Basis XML.</summary>
Public Class SerialisierungTests
    Public Sub New()
        Umgebung.Init()
        Dim template = Umgebung.Datei("vorlagen/SELVOLIO_GF_01.json",
            "{ ""Property"": """", ""sFullpath"": ""{FULL_PATH}"", ""DMSArchDateiname"": ""{FILE_NAME}"", ""sBemerkung"": ""Eingang {FILE_NAME_WITHOUT_EXT} am {TIMESTAMP}"" }")
        Dim basis = Umgebung.Datei("vorlagen/basis.xml",
            "<SELVOLIO><Property name=""Fullpath"" /><Property name=""Akte"" /><Property name=""Notiz"" /><Property name=""DMSArchDateiname"" /></SELVOLIO>")
        ' Folder 01 has type scan and folder 02 has type lokal, both with the same template and
        ' Basis XML. Folder 55 is absent, which the rejection test relies on.
        File.WriteAllText(GlobalSettings.ProzessordnerKonfigurationFile, JsonConvert.SerializeObject(New With {
            .Basisordner = GlobalSettings.RA_Folder_Posteingang,
            .Ordner = New Object() {
                New With {.OrdnerName = "01", .Typ = "scan", .SerializedDocumentTemplatePfad = template, .SelvoLioTemplateXmlPfad = basis},
                New With {.OrdnerName = "02", .Typ = "lokal", .SerializedDocumentTemplatePfad = template, .SelvoLioTemplateXmlPfad = basis}}}))
    End Sub

    <Fact>
    Public Sub Dokument_wird_aus_Vorlage_gefuellt_und_als_ipa_xml_geschrieben()
        Dim dokument As New FileInfo(Umgebung.Datei("efach/01/brief.pdf", "%PDF"))

        ' For brief.pdf, {FILE_NAME} gives brief.pdf and {FILE_NAME_WITHOUT_EXT} gives brief, so
        ' sBemerkung starts with "Eingang brief am " followed by a timestamp beginning with
        ' today's yyyyMMdd. The type scan comes back as DocumentType SCAN.
        Dim daten = New SerializedDocumentBuilder("01").Build(dokument, "Text ohne Aktenzeichen")
        Assert.Equal("SCAN", daten.DocumentType)
        Assert.Equal("brief.pdf", daten.DMSArchDateiname)
        Assert.StartsWith("Eingang brief am " & Date.Now.ToString("yyyyMMdd"), daten.sBemerkung)
        Assert.Contains("01", daten.sFullpath.Substring(GlobalSettings.RA_Folder_Posteingang.Length))

        ' The test creates the archive subfolder itself before the .ipa.xml is written into it.
        Dim ziel As String = Path.Combine(GlobalSettings.RA_Folder_Posteingang, "01", "#Archiv_Temppfad_Zusammenfassungen_und_Notizen", "brief_pdf.ipa.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(ziel))
        Dim geschrieben As String = New SerializedXmlService().CreateSerializedFile(daten, ziel)

        Dim xml As New XmlDocument()
        xml.Load(geschrieben)
        Assert.Equal("brief.pdf", xml.SelectSingleNode("/SELVOLIO/Property[@name='DMSArchDateiname']").InnerText)
        ' The template's sBemerkung field lands in the Basis XML's Notiz property.
        Assert.Equal(daten.sBemerkung, xml.SelectSingleNode("/SELVOLIO/Property[@name='Notiz']").InnerText)
    End Sub

    <Fact>
    Public Sub Falsche_Ausgabe_oder_Ordnertypen_werden_abgewiesen()
        Dim daten As New SerializedDocumentData() With {.DMSArchDateiname = "x"}
        Dim datZiel As String = Path.Combine(GlobalSettings.RA_Folder_Posteingang, "01", "brief_pdf.dat")
        Assert.ThrowsAny(Of Exception)(Function() New SerializedXmlService().CreateSerializedFile(daten, datZiel))

        ' Folder 02 is configured but has type lokal; folder 55 is not configured at all.
        Assert.ThrowsAny(Of Exception)(Function() New SerializedDocumentBuilder("02"))
        Assert.ThrowsAny(Of Exception)(Function() New SerializedDocumentBuilder("55"))
    End Sub

    <Fact>
    Public Sub Prozessordner_wird_aus_dem_Pfad_gelesen()
        ' The folder directly above the file names the process folder, and this also holds when
        ' the path uses backslashes. A parent such as ohne yields String.Empty.
        Assert.Equal("07", Hilfsfunktionen.GetProcessFolder(Path.Combine(Umgebung.Wurzel, "temp", "07", "a.pdf")))
        Assert.Equal("07", Hilfsfunktionen.GetProcessFolder("C:\IPA_D\Temp\Mail\07\a.pdf"))
        Assert.Equal(String.Empty, Hilfsfunktionen.GetProcessFolder("/tmp/ohne/ordner.pdf"))
    End Sub
End Class
