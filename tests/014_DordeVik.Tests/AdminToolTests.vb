Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa) holding the tables the admin
''' tool's own SQL reads and writes through DBConnecter.</summary>
Public Class AdminDbFixture
    Implements IDisposable

    Public ReadOnly Name As String = "t014" & Guid.NewGuid().ToString("N").Substring(0, 12)

    Public Sub New()
        Run(Nothing, "CREATE DATABASE `" & Name & "`")
        Run(Name, "CREATE TABLE Admin (id INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(100), password VARCHAR(128))",
            "CREATE TABLE sellenex_customer_admintool_acl (id_customer_admintool_acl INT PRIMARY KEY, admin_pass VARCHAR(128))",
            "CREATE TABLE User_in_Box (Username VARCHAR(100), Boxname VARCHAR(100))")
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

    ''' <summary>The tool's DBConnecter on this run's database.</summary>
    Public Function Connecter() As DordeVik.DBConnecter
        Return New DordeVik.DBConnecter("127.0.0.1", 3306, Name, "ipa", "ipa_test")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Run(Nothing, "DROP DATABASE IF EXISTS `" & Name & "`")
    End Sub
End Class

Public Class AdminToolTests
    Implements IClassFixture(Of AdminDbFixture)

    Private ReadOnly db As AdminDbFixture

    Public Sub New(fixture As AdminDbFixture)
        db = fixture
    End Sub

    ' The licence gate comes first: the licence server stand-in refuses, so the tool stays disabled.
    ' (ActivateLicense holds a WPF file dialog and cannot be compiled under Mono; its refusal is not run here.)
    <Fact>
    Public Sub LicenceGate_RefusedLicenceLeavesTheToolDisabled()
        Dim service As New DordeVik.LicenseService(New ipa_api.sellenex.ipadbconnect.IPA_API())

        Dim atStart = service.RefreshLicense()
        Assert.False(atStart.IstGueltig)
        Assert.False(String.IsNullOrEmpty(atStart.ExceptionMessage))
        Assert.Equal("", atStart.Lizenzschluessel)

        Dim refreshed = service.VerifyLicense(atStart)
        Assert.False(refreshed.IstGueltig)
        Assert.False(String.IsNullOrEmpty(refreshed.ExceptionMessage))
    End Sub

    <Fact>
    Public Sub Login_FindsTheAdminBySha512PasswordOnly()
        Dim dbc = db.Connecter()
        dbc.execute("INSERT INTO Admin (name, password) VALUES ('chef', '" & DordeVik.SHA.GenerateSHA512String("geheim") & "')")

        Assert.NotEqual("", dbc.readField("SELECT id FROM Admin WHERE name = 'chef' AND password = '" & DordeVik.SHA.GenerateSHA512String("geheim") & "';"))
        ' a wrong password finds no row: readField answers "" (what AccountLogin tests for)
        Assert.Equal("", dbc.readField("SELECT id FROM Admin WHERE name = 'chef' AND password = '" & DordeVik.SHA.GenerateSHA512String("falsch") & "';"))
    End Sub

    <Fact>
    Public Sub PasswordChange_StoresTheSha512OfTheNewPassword()
        Assert.Equal("B109F3BBBC244EB82441917ED06D618B9008DD09B3BEFD1B5E07394C706A8BB980B1D7785E5976EC049B46DF5F1326AF5A2EA6D103FD07C95385FFAB0CACBC86",
                     DordeVik.SHA.GenerateSHA512String("password"))

        Dim dbc = db.Connecter()
        dbc.execute("INSERT INTO sellenex_customer_admintool_acl VALUES (7, '" & DordeVik.SHA.GenerateSHA512String("alt") & "')")
        Dim stored = Function() dbc.readField("SELECT sellenex_customer_admintool_acl.`admin_pass` FROM `sellenex_customer_admintool_acl` WHERE sellenex_customer_admintool_acl.id_customer_admintool_acl = 7")

        ' pw_changer: the old password must hash to the stored value, then the new hash replaces it
        Assert.Equal(DordeVik.SHA.GenerateSHA512String("alt"), stored())
        dbc.execute("UPDATE sellenex_customer_admintool_acl SET admin_pass = '" & DordeVik.SHA.GenerateSHA512String("neu") & "' WHERE id_customer_admintool_acl =7")
        Assert.Equal(DordeVik.SHA.GenerateSHA512String("neu"), stored())
        Assert.NotEqual(DordeVik.SHA.GenerateSHA512String("alt"), stored())
    End Sub

    <Fact>
    Public Sub BoxAssignment_UserIsAddedOnceAndRemoved()
        Dim dbc = db.Connecter()
        Dim exists = Function() dbc.getAllFields("SELECT * FROM User_in_Box WHERE Username = 'o''neill' AND Boxname = 'Eingang';").Count > 0

        Assert.False(exists())
        dbc.execute("INSERT INTO User_in_Box (Username, Boxname) VALUES ('o''neill', 'Eingang');")
        Assert.True(exists())
        Assert.Equal({"o'neill", "Eingang"}, dbc.getAllFields("SELECT * FROM User_in_Box WHERE Boxname = 'Eingang';").ToArray())

        dbc.execute("DELETE FROM User_in_Box WHERE User_in_Box.Username = 'o''neill' AND User_in_Box.Boxname = 'Eingang';")
        Assert.False(exists())
    End Sub

    <Fact>
    Public Sub StoredUserNames_EncodeAndDecodeTheSpecialCharacters()
        Dim dbc = db.Connecter()
        Dim name = "50% & O'Neill *=1"
        Dim stored = dbc.replaceCharacters(name)
        Assert.DoesNotContain("'", stored)
        Assert.DoesNotContain("%", stored)
        Assert.Equal(name, dbc.getNormalCharacter(stored))
    End Sub

    <Fact>
    Public Sub DBConnecter_WithoutServer_ReportsNoConnectionAndEmptyResults()
        Dim dbc As New DordeVik.DBConnecter("127.0.0.1", 1, "keine", "ipa", "ipa_test")
        Assert.False(dbc.testConnection())
        Assert.Equal("", dbc.readField("SELECT 1"))
        Assert.Empty(dbc.getAllFields("SELECT 1"))
        dbc.execute("DELETE FROM Admin")
    End Sub

    <Fact>
    Public Sub Iban_ValidatesChecksumCharactersAndLength()
        Assert.True(DordeVik.IbanHelper.IsValidIban("de89 3704 0044 0532 0130 00"))
        Assert.Equal("DE89370400440532013000", DordeVik.IbanHelper.NormalizeIban(" de89 3704 0044 0532 0130 00 "))
        Assert.False(DordeVik.IbanHelper.IsValidIban("DE88370400440532013000"))
        Assert.False(DordeVik.IbanHelper.IsValidIban("DE89-3704-0044-0532-0130-00"))
        Assert.False(DordeVik.IbanHelper.IsValidIban("DE8937040044"))
        Assert.False(DordeVik.IbanHelper.IsValidIban(""))
    End Sub

    <Fact>
    Public Sub Bic_AcceptsEightOrElevenCharacters()
        Assert.True(DordeVik.IbanHelper.IsValidBic("cobadeffxxx"))
        Assert.True(DordeVik.IbanHelper.IsValidBic("COBADEFF"))
        Assert.False(DordeVik.IbanHelper.IsValidBic("COBADEF"))
        Assert.False(DordeVik.IbanHelper.IsValidBic("C0BADEFF"))
    End Sub
End Class
