' Seeds three AKTEN rows with the case numbers N120/24, N125/24 and N126/24 directly through
' MySqlConnector, then checks what AktenErkennungService makes of texts that cite them. A
' four-digit year, a hyphen or one mistyped digit still lead to N120/24. A number one digit away
' from several rows, or no number at all, gives no match. The constructor writes the database
' settings file, calls SelvoLioDbHelper.Initialize, inserts the rows, and restarts
' SelvoLioCacheService only once the rows exist. Dispose stops the service and deletes the rows by
' the GUIDs kept in _guids.
Imports MySqlConnector
Imports Newtonsoft.Json

''' <summary>
''' Case-number recognition against the SELVOLIO tables (MariaDB through stubs/SqlServer, schema
''' 003_VellaNor/src/Schema/selvolio_mariadb.sql loaded by CI). Rows use random numbers and are removed.
''' </summary>
Public Class AktenErkennungTests
    Implements IDisposable

    ''' <summary>
    ''' The generator is shared, so every test instance draws from it. Next(100, 999) yields 100 to
    ''' 998; for example, 457 gives _basis 457120 and the rows 457120/24, 457125/24 and 457126/24.
    ''' </summary>
    Private Shared ReadOnly Zufall As New Random()
    ' numbers ABC120, ABC125, ABC126
    Private ReadOnly _basis As Integer = Zufall.Next(100, 999) * 1000 + 120
    Private ReadOnly _guids As New List(Of String)

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test seeds its own three rows with a
    ''' fresh _basis, and Dispose removes them again.
    ''' </summary>
    Public Sub New()
        Umgebung.Init()
        ' The settings file is written before SelvoLioDbHelper.Initialize is called. Its server
        ' entry is the local MariaDB, with the same user and password that the direct inserts
        ' below use.
        File.WriteAllText(GlobalSettings.DbConfigurationFile, JsonConvert.SerializeObject(New With {
            .SqlServer = New With {.Server = "127.0.0.1", .Port = 3306, .Benutzer = "ipa", .Passwort = "ipa_test",
                                   .ConnectionTimeoutSekunden = 10, .Encrypt = False, .TrustServerCertificate = True},
            .Datenbanken = New Dictionary(Of String, String) From {{"ELOKAMM", "raEloakte"}, {"RAKALENDER", "raKalender"}, {"SELVOLIO", "SELVOLIO"}}}))
        SelvoLioDbHelper.Initialize()
        Using conn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;Database=SELVOLIO")
            conn.Open()
            For Each nummer In {_basis, _basis + 5, _basis + 6}
                Dim g As String = Guid.NewGuid().ToString()
                _guids.Add(g)
                Using cmd As New MySqlCommand("INSERT INTO AKTEN (GUIDAkte, ANr, Kurzbez, SBKurzel, Mandant) VALUES (@g, @anr, 'Test', @sb, 'Mandant A')", conn)
                    cmd.Parameters.AddWithValue("@g", g)
                    cmd.Parameters.AddWithValue("@anr", nummer.ToString() & "/24")
                    cmd.Parameters.AddWithValue("@sb", "SB" & nummer.ToString())
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        SelvoLioCacheService.StopService()
        SelvoLioCacheService.Start()
    End Sub

    <Fact>
    Public Sub Aktennummer_wird_exakt_und_fehlertolerant_erkannt()
        SelvoLioDbHelper.TestAllConnections()

        Dim exakt = AktenErkennungService.FindBestMatch("Ihr Zeichen: " & _basis & "/2024, Schreiben vom 1.2.")
        Assert.NotNull(exakt)
        Assert.Equal(_basis & "/24", exakt.Aktennummer)
        Assert.Equal("SB" & _basis, exakt.SachbearbeiterKuerzel)
        Assert.Equal("SB" & _basis, exakt.Sachbearbeiter.Kuerzel)

        ' ABC020: one digit mistyped, only ABC120 is one step away
        Dim vertippt As String = (_basis \ 1000).ToString() & "020"
        ' With _basis 457120, vertippt is 457020, which is one digit off 457120 but two digits off
        ' both 457125 and 457126.
        Assert.Equal(_basis & "/24", AktenErkennungService.FindBestAktennummer("Az. " & vertippt & "/24"))
    End Sub

    <Fact>
    Public Sub Aktennummer_mit_Bindestrich_und_zweistelligem_Jahr_wird_erkannt()
        Assert.Equal(_basis & "/24", AktenErkennungService.FindBestAktennummer("Ihr Zeichen: " & _basis & "-24, Schreiben vom 1.2."))
    End Sub

    <Fact>
    Public Sub Mehrdeutige_oder_fehlende_Nummern_ergeben_keinen_Treffer()
        ' ABC127 is one step away from ABC120, ABC125 and ABC126
        Assert.Null(AktenErkennungService.FindBestMatch("Az. " & (_basis + 7) & "/24"))
        ' A text without any number gives String.Empty from FindBestAktennummer, while
        ' FindBestMatch on an empty string gives Nothing.
        Assert.Equal(String.Empty, AktenErkennungService.FindBestAktennummer("Kein Aktenzeichen im Text"))
        Assert.Null(AktenErkennungService.FindBestMatch(""))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SelvoLioCacheService.StopService()
        Using conn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;Database=SELVOLIO")
            conn.Open()
            For Each g In _guids
                Using cmd As New MySqlCommand("DELETE FROM AKTEN WHERE GUIDAkte = @g", conn)
                    cmd.Parameters.AddWithValue("@g", g)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub
End Class
