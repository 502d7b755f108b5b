' Tests pelvozo's XML file helpers and its template manager against one temp XML file per test
' instance, deleted in Dispose. The XMLfunctionsGENERAL steps build on each other: a new file is
' written, elements are appended, then values are read, searched and updated. The template tests
' start from a skeleton file with empty Templates and Doctypes nodes and run add, get, update and
' delete in that order, checking that duplicates and missing entries are refused. The missing-file
' tests call the same routines before anything is written, so they reach their error results.
Imports pelvozo
Imports pelvozo.TemplateMananger

Public Class XmlTests
    Implements IDisposable

    ''' <summary>
    ''' Only the name is chosen here; the file exists only once a test writes it, and the
    ''' missing-file tests rely on that.
    ''' </summary>
    Private ReadOnly file As String = Path.Combine(Path.GetTempPath(), "t023_" & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw for a file that does not exist, so tests that never write it
        ' still clean up without error.
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub XmlFileFunctions_WriteAppendReadAndUpdate()
        ' Creates the file with a licenses root and one license element whose values come from the
        ' dictionary.
        XMLfunctionsGENERAL.XMLWriterNewXMLFile(file, "licenses", "license",
            New Dictionary(Of String, String) From {{"name", "Alpha"}, {"seats", "5"}})
        XMLfunctionsGENERAL.XMLWriterAppendToExisitingXML(file, "licenses", "user",
            New Dictionary(Of String, String) From {{"login", "MMuster"}})
        Assert.True(XMLfunctionsGENERAL.XMLWriterAppendLicenseToLicenseDB(file, "license2",
            New Dictionary(Of String, String) From {{"name", "Beta"}}))

        Dim lic = XMLfunctionsGENERAL.XMLgetDicOfEntriesByElementName(file, "license")
        Assert.Equal("Alpha", lic("name"))
        Assert.Equal("5", lic("seats"))
        ' The search ignores case: "MMuster" was written and "mmuster" finds it.
        Assert.True(XMLfunctionsGENERAL.XMLValueExists(file, "login", "mmuster"))
        Assert.False(XMLfunctionsGENERAL.XMLValueExists(file, "login", "nobody"))

        Assert.True(XMLfunctionsGENERAL.XMLUpdateAttribute(file, "license", "seats", "9").Success)
        Assert.Equal("9", XMLfunctionsGENERAL.XMLgetDicOfEntriesByElementName(file, "license")("seats"))

        ' A contains-match, also ignoring case: "alp" finds Alpha and returns the whole value.
        Dim one = XMLfunctionsGENERAL.XMLValueContains(file, "name", "alp")
        Assert.True(one.Success)
        Assert.Equal("Alpha", one.Result)
        Dim none = XMLfunctionsGENERAL.XMLValueContains(file, "name", "gamma")
        Assert.False(none.Success)
        ' When nothing matches, the result text is "Error".
        Assert.Equal("Error", none.Result)
    End Sub

    <Fact>
    Public Sub XmlFileFunctions_MissingFile_TakeTheirErrorPaths()
        Dim result = XMLfunctionsGENERAL.XMLUpdateAttribute(file, "license", "seats", "9")
        Assert.False(result.Success)
        Assert.True(result.HasException)
        Assert.False(XMLfunctionsGENERAL.XMLValueExists(file, "login", "x"))
        ' A missing file gives an empty dictionary rather than an exception.
        Assert.Empty(XMLfunctionsGENERAL.XMLgetDicOfEntriesByElementName(file, "license"))
        Assert.False(XMLfunctionsGENERAL.XMLWriterAppendLicenseToLicenseDB(file, "license", New Dictionary(Of String, String)))
    End Sub

    <Fact>
    Public Sub CheckIfStringIsValid_ReplacesAndRefusesABadReplacer()
        ' The dot and the space become the default replacer "_", so "a.b c" turns into "a_b_c".
        Assert.Equal("a_b_c", XMLfunctionsGENERAL.CheckIfStringIsValid("a.b c").Result)
        ' A "-" replacer is refused with an error result.
        Dim bad = XMLfunctionsGENERAL.CheckIfStringIsValid("a.b", "-")
        Assert.False(bad.Success)
        Assert.True(bad.HasError)
    End Sub

    Private Sub NewTemplateFile()
        ' A skeleton with empty Templates and Doctypes nodes, which the template routines add
        ' into.
        IO.File.WriteAllText(file, "<xmlCfg><cfg><Templates/><Doctypes/></cfg></xmlCfg>")
    End Sub

    <Fact>
    Public Sub TemplateManager_AddGetUpdateDeleteTemplate()
        NewTemplateFile()
        Dim t As New TemplateDetails With {.TemplateID = "T1", .TemplateName = "Rechnung", .Anker1 = "Nr", .Anker2 = "Datum",
            .Doctype = "Eingangsrechnung", .TemplateFile = "Rechnung.PDF", .StaticValues = "", .ImageCoordinates = "1;2", .HeaderText = "Kopf"}
        t.MetaDefinitions.Add("Betrag", "\d+,\d{2}")
        ' A second add with the same TemplateID is refused with the message checked below.
        Assert.True(TemplateManagerRoutines.AddTemplate(file, t).Success)
        Dim again = TemplateManagerRoutines.AddTemplate(file, t)
        Assert.False(again.Success)
        Assert.Equal("Template bereits vorhanden.", again.ResultMessage)
        Assert.Equal({"T1"}, TemplateManagerRoutines.GetListOfTemplates(file).ResultMessages)

        Dim read = TemplateManagerRoutines.GetTemplateDetails(file, "id", "T1")
        Assert.Equal("Rechnung", read.TemplateName)
        ' The file name is read back in lower case: "Rechnung.PDF" becomes "rechnung.pdf".
        Assert.Equal("rechnung.pdf", read.TemplateFile)
        Assert.Equal("\d+,\d{2}", read.MetaDefinitions("Betrag"))

        t.TemplateName = "Gutschrift"
        t.MetaDefinitions.Clear()
        t.MetaDefinitions.Add("Kunde", "K\d+")
        ' The update replaces the meta definitions rather than merging them, so only Kunde is
        ' left.
        Assert.True(TemplateManagerRoutines.UpdateTemplateDetails(file, "T1", t).Success)
        read = TemplateManagerRoutines.GetTemplateDetails(file, "id", "T1")
        Assert.Equal("Gutschrift", read.TemplateName)
        Assert.Equal({"Kunde"}, read.MetaDefinitions.Keys.ToArray())

        Assert.True(TemplateManagerRoutines.DeleteTemplate(file, "T1").Success)
        ' A missing template comes back as details whose TemplateName holds the message.
        Assert.Equal("Template nicht vorhanden!", TemplateManagerRoutines.GetTemplateDetails(file, "id", "T1").TemplateName)
        Assert.False(TemplateManagerRoutines.DeleteTemplate(file, "T1").Success)
    End Sub

    <Fact>
    Public Sub TemplateManager_AddGetUpdateDeleteDoctype()
        NewTemplateFile()
        Dim d As New DoctypeDetails With {.DoctypeName = "Rechnung"}
        ' Metadaten and Metatypen are parallel lists that pair each field with its type by
        ' position.
        d.Metadaten.AddRange({"Betrag", "Datum"})
        d.Metatypen.AddRange({"decimal", "date"})
        Assert.True(TemplateManagerRoutines.AddDoctypeDetails(file, d).Success)
        Assert.False(TemplateManagerRoutines.AddDoctypeDetails(file, d).Success)
        Assert.Equal({"Rechnung"}, TemplateManagerRoutines.GetListOfDoctypes(file).ResultMessages)

        Dim read = TemplateManagerRoutines.GetDoctypeDetails(file, "Rechnung")
        Assert.Equal({"Betrag", "Datum"}, read.Metadaten)
        Assert.Equal({"decimal", "date"}, read.Metatypen)

        d.Metadaten.Add("Kunde")
        d.Metatypen.Add("text")
        ' Adding Kunde with type text makes three fields, which the update stores.
        Assert.True(TemplateManagerRoutines.UpdateDoctype(file, "Rechnung", d).Success)
        Assert.Equal(3, TemplateManagerRoutines.GetDoctypeDetails(file, "Rechnung").Metadaten.Count)

        Assert.True(TemplateManagerRoutines.DeleteDoctype(file, "Rechnung").Success)
        Assert.Equal("Doctype nicht vorhanden!", TemplateManagerRoutines.GetDoctypeDetails(file, "Rechnung").DoctypeName)
    End Sub

    <Fact>
    Public Sub TemplateManager_MissingFile_ReportsTheException()
        Assert.True(TemplateManagerRoutines.GetListOfTemplates(file).HasException)
        Assert.True(TemplateManagerRoutines.AddTemplate(file, New TemplateDetails With {.TemplateID = "x", .TemplateFile = "x"}).HasException)
        ' On a missing file, get returns details whose name field starts with the load error text.
        Assert.StartsWith("Fehler beim Laden", TemplateManagerRoutines.GetTemplateDetails(file, "id", "x").TemplateName)
        Assert.StartsWith("Fehler beim Laden", TemplateManagerRoutines.GetDoctypeDetails(file, "x").DoctypeName)
    End Sub

End Class
