' Checks that files written by the configuration tool round-trip through its own loaders and are
' read the same way by the service's classes. Parallel test runs are turned off for the whole
' assembly because the tests set shared static state (GlobalSettings paths and log level) and one
' test changes the process's current directory. Each test instance works under its own temp root.
' The last test drives two MainForm instances through reflection and button clicks, uses ImDialog
' to answer the modal dialogs they open, and then checks what the second form loads and what the
' service readers see.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the configuration tool writes is read back by its own loader and by the service's (003) readers.
''' </summary>
Public Class KonfigurationTests
    Private ReadOnly _wurzel As String = Path.Combine(Path.GetTempPath(), "selvolio_konfig_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Logging is pointed into the test root at ERROR level before any tool or service class
        ' runs.
        Directory.CreateDirectory(_wurzel)
        GlobalSettings.IPA_Logdatei_Ordner = Path.Combine(_wurzel, "log")
        GlobalSettings.IPA_RA_LogLevel = "ERROR"
    End Sub

    <Fact>
    Public Sub Prompts_und_Standardvariablen_ueberstehen_Laden_und_Speichern()
        Dim quelle As TemplateWertQuelle
        Dim wert As String = Nothing
        Dim variable As String = Nothing

        ' A prompt built by BuildValue must parse back as Prompt, with its question as the value.
        TemplateWertParser.Parse(TemplateWertParser.BuildValue(TemplateWertQuelle.Prompt, "Wer ist der Absender?", ""), quelle, wert, variable)
        Assert.Equal(TemplateWertQuelle.Prompt, quelle)
        Assert.Equal("Wer ist der Absender?", wert)

        ' Text between two § signs parses as a standard variable whose name is the enclosed text;
        ' any other text is a fixed value.
        TemplateWertParser.Parse("§USERID§", quelle, wert, variable)
        Assert.Equal(TemplateWertQuelle.Standardvariable, quelle)
        Assert.Equal("USERID", variable)

        TemplateWertParser.Parse("fester Text", quelle, wert, variable)
        Assert.Equal(TemplateWertQuelle.FesterWert, quelle)
        Assert.Equal("fester Text", wert)
    End Sub

    <Fact>
    Public Sub Nur_zweistellige_Unterordner_sind_Prozessordner()
        ' Of these names only 01 and 07 have exactly two digits: 2 is too short, 123 too long, and
        ' abc has no digits. The expected list is in name order.
        For Each name In {"01", "07", "2", "abc", "123"}
            Directory.CreateDirectory(Path.Combine(_wurzel, "efach", name))
        Next
        Assert.Equal({"01", "07"}, ProzessordnerScanner.GetOrdnerNamen(Path.Combine(_wurzel, "efach")).ToArray())
        ' A base folder that does not exist gives an empty list rather than an error.
        Assert.Empty(ProzessordnerScanner.GetOrdnerNamen(Path.Combine(_wurzel, "fehlt")))
    End Sub

    <Fact>
    Public Sub Ordnerkonfiguration_und_Vorlage_werden_vom_Dienst_gelesen()
        ' base templates as the tool ships them (copied beside the program)
        Dim vorlagen As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Vorlagen")
        Dim template As String = Path.Combine(_wurzel, "SELVOLIO_GF_01.serialized document template")
        ' The base template is copied into the test root, so the edits below never touch the
        ' shipped file.
        File.Copy(Path.Combine(vorlagen, "Basis", "templates_serialized_lokal.xml"), template)

        ' edit the template as the editor does: change one prompt
        Dim felder = SerializedTemplateConfigService.Load(template)
        Dim absender = felder.Felder.Single(Function(f) f.Text = "sAbsender")
        Assert.True(TemplateWertParser.IsPrompt(absender.Wert))
        absender.Wert = TemplateWertParser.BuildValue(TemplateWertQuelle.Prompt, "Name des Absenders", "")
        SerializedTemplateConfigService.Save(template, felder)
        ' After Save and Load, the prompt is stored between an inverted question mark and a
        ' question mark, the form BuildValue produced.
        Assert.Equal("¿Name des Absenders?", SerializedTemplateConfigService.Load(template).Felder.Single(Function(f) f.Text = "sAbsender").Wert)

        Dim konfigPfad As String = Path.Combine(_wurzel, "SELVOLIO_ProzessordnerKonfiguration.json")
        ProzessordnerConfigService.Save(konfigPfad, New ProzessordnerKonfiguration() With {
            .Basisordner = Path.Combine(_wurzel, "efach"),
            .EmailNachrichten = "info@example.org",
            .Ordner = New List(Of ProzessordnerEintrag) From {
                New ProzessordnerEintrag With {.OrdnerName = "01", .Typ = "SCAN", .SerializedDocumentTemplatePfad = template,
                                               .SelvoLioTemplateXmlPfad = Path.Combine(vorlagen, "SELVOLIO", "selvolio_template_lokal.xml")}}})
        Assert.Equal("info@example.org", ProzessordnerConfigService.Load(konfigPfad).EmailNachrichten)

        ' the service's readers
        Assert.Equal("info@example.org", New ProzessordnerKonfigurationLesen(konfigPfad).Konfiguration.EmailNachrichten)
        ' The global path is set before the template provider is built, because the provider
        ' receives only the folder name and the type.
        GlobalSettings.ProzessordnerKonfigurationFile = konfigPfad
        Dim dienst As New ProzessordnerKonfigurationService(konfigPfad)
        Assert.Equal("SCAN", dienst.GetTyp("01"))
        Assert.Equal(template, dienst.GetSerializedTemplatePfad("01"))
        Dim vorlage = New SerializedDocumentTemplateProvider("01", "SCAN").LoadTemplate()
        ' On the service side, the stored prompt comes back in the ${{...}} form with the same
        ' question text.
        Assert.Equal("${{Name des Absenders}}", vorlage.sAbsender)
        Assert.Equal("{FILE_NAME}", vorlage.DMSArchDateiname)
    End Sub

    <Fact>
    Public Sub Aus_dem_Programmordner_findet_das_Werkzeug_wieder_was_es_schrieb_und_der_Dienst_liest_es()
        ' started from its program folder: the shipped Vorlagen and the files at C:\sellenex\… lie below the working folder
        Dim vorlagen As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Vorlagen")
        ' Copies every shipped file, keeping its relative subpath, to Vorlagen under the test
        ' root, which becomes the working directory below.
        For Each datei In Directory.GetFiles(vorlagen, "*", SearchOption.AllDirectories)
            Dim ziel As String = Path.Combine(_wurzel, "Vorlagen", datei.Substring(vorlagen.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(ziel))
            File.Copy(datei, ziel)
        Next
        Dim efach As String = Path.Combine(_wurzel, "efach")
        Directory.CreateDirectory(Path.Combine(efach, "01"))
        Dim sqlPfad As String = Nothing
        Dim arbeitsordner As String = Environment.CurrentDirectory
        ' The current directory is a process-wide setting; Finally restores it even when an
        ' assertion fails.
        Environment.CurrentDirectory = _wurzel
        Try
            ' first run: choose the e-fach folder and a type, create the folder's configuration, save the SQL settings
            Using erster As New MainForm()
                erster.Show()
                Feld(Of TextBox)(erster, "_txtBasisordner").Text = efach
                ' Rescanning the base folder gives one grid row, for the only two-digit subfolder,
                ' 01.
                Knopf(erster, "Neu einlesen").PerformClick()
                Dim grid As DataGridView = Feld(Of DataGridView)(erster, "_grid")
                ' The type is set on the row's bound object rather than through the cell, so no
                ' grid editing event runs.
                CType(grid.Rows(0).DataBoundItem, ProzessordnerEintragRow).Typ = "lokal"
                Knopf(erster, "Änderungen speichern").PerformClick()
                Assert.True(File.Exists(TypOptionen.GetBasisSerializedTemplatePfad("lokal")))   ' else "Konfig. erstellen" stops at its message box
                ' The cell-click handler is private, so reflection calls it for column 3 of row 0,
                ' as a click on that row's cell would.
                GetType(MainForm).GetMethod("OnGridCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                    Invoke(erster, {grid, New DataGridViewCellEventArgs(3, 0)})
                ImDialog(Knopf(erster, "SQL-Konfiguration"),
                         Sub(dialog)
                             ' The dialog's private config path is kept so that the database
                             ' helper can read the same file after the forms are closed.
                             sqlPfad = Feld(Of String)(dialog, "_configPfad")
                             Feld(Of TextBox)(dialog, "_txtServer").Text = "127.0.0.1"
                             Feld(Of NumericUpDown)(dialog, "_numPort").Value = 3306
                             Feld(Of TextBox)(dialog, "_txtBenutzer").Text = "ipa"
                             Feld(Of TextBox)(dialog, "_txtPasswort").Text = "ipa_test"
                             Knopf(dialog, "Speichern").PerformClick()
                         End Sub)
            End Using

            ' restart: the saved folder, type, template and SQL settings come back
            Using zweiter As New MainForm()
                zweiter.Show()
                Dim zeile = CType(Feld(Of DataGridView)(zweiter, "_grid").Rows(0).DataBoundItem, ProzessordnerEintragRow)
                Assert.Equal({"01", "lokal"}, {zeile.OrdnerName, zeile.Typ})
                Assert.True(File.Exists(zeile.SerializedDocumentTemplatePfad))
                Dim server As String = Nothing
                ImDialog(Knopf(zweiter, "SQL-Konfiguration"),
                         Sub(dialog)
                             server = Feld(Of TextBox)(dialog, "_txtServer").Text & ":" & Feld(Of NumericUpDown)(dialog, "_numPort").Value.ToString()
                             ' Cancelling closes the dialog without saving, so only the values it
                             ' loaded are compared.
                             Knopf(dialog, "Abbrechen").PerformClick()
                         End Sub)
                Assert.Equal("127.0.0.1:3306", server)

                ' the service's readers take the same files
                Dim dienst As New ProzessordnerKonfigurationService(Feld(Of TextBox)(zweiter, "_txtConfigDatei").Text)
                Assert.Equal(zeile.SerializedDocumentTemplatePfad, dienst.GetSerializedTemplatePfad("01"))
                Assert.True(File.Exists(dienst.GetBasisXmlPfad("01")))
            End Using
        Finally
            Environment.CurrentDirectory = arbeitsordner
        End Try
        ' With the SQL file saved by the dialog, the helper must reach the database; this runs
        ' after the working directory is restored.
        GlobalSettings.DbConfigurationFile = sqlPfad
        SelvoLioDbHelper.Initialize()
        SelvoLioDbHelper.TestAllConnections()
    End Sub

    Private Shared Function Feld(Of T)(objekt As Object, name As String) As T
        ' Reads a private instance field by name. A wrong name makes GetField return Nothing, and
        ' the GetValue call then throws NullReferenceException.
        Return CType(objekt.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objekt), T)
    End Function

    Private Shared Function Knopf(steuerelement As Control, text As String) As Button
        ' Searches the control tree depth first for a Button whose caption matches exactly,
        ' returning the first match or Nothing.
        For Each kind As Control In steuerelement.Controls
            Dim gefunden As Button = If(TypeOf kind Is Button AndAlso kind.Text = text, CType(kind, Button), Knopf(kind, text))
            If gefunden IsNot Nothing Then Return gefunden
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks the button that opens a modal dialog and, once the dialog shows, hands it to the user's steps.</summary>
    Private Shared Sub ImDialog(oeffnen As Button, schritte As Action(Of Form))
        ' This Windows Forms timer ticks on the UI thread, whose message loop keeps running while
        ' the modal dialog waits, so it must be started before the click that blocks. Every 200 ms
        ' it looks for a visible modal form. Once one appears, the timer stops itself, so the
        ' steps run only once. The dialog is then closed if the steps did not close it, which lets
        ' PerformClick return.
        Using takt As New Timer With {.Interval = 200}
            AddHandler takt.Tick,
                Sub()
                    Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                    If dialog Is Nothing Then Return
                    takt.Stop()
                    Try
                        schritte(dialog)
                    Finally
                        If dialog.Visible Then dialog.Close()
                    End Try
                End Sub
            takt.Start()
            oeffnen.PerformClick()
        End Using
    End Sub
End Class
