' Gives each test class a fresh MariaDB database on the local test server, containing a
' User_in_Box table, and tests DordeVik.DBConnecter against it. AdminDbFixture creates the
' database before the first test of AdminToolTests and drops it in Dispose after the last. Tests
' seed rows through Run with bound parameters, then check that getAllFields returns every row as
' one flat field list and readField returns one value. They also cover execute, the encoding of
' stored names, and empty results when no server answers. The IbanHelper checks of IBAN and BIC
' need no database.
Imports MySqlConnector

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa) holding one of the admin tool's
''' tables (User_in_Box), for its DBConnecter.</summary>
Public Class AdminDbFixture
    Implements IDisposable

    ''' <summary>
    ''' A random 12 hex character suffix keeps the databases of different runs apart. Since the name
    ''' holds only letters and digits, it can be put straight into the CREATE and DROP statements.
    ''' </summary>
    Public ReadOnly Name As String = "t014" & Guid.NewGuid().ToString("N").Substring(0, 12)

    Public Sub New()
        Run(Nothing, "CREATE DATABASE `" & Name & "`")
        Run(Name, "CREATE TABLE User_in_Box (Username VARCHAR(100), Boxname VARCHAR(100))")
    End Sub

    Public Sub Run(database As String, sql As String, ParamArray values As String())
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test" & If(database Is Nothing, "", ";Database=" & database))
            con.Open()
            Using cmd As New MySqlCommand(sql, con)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The tool's DBConnecter on this run's database.</summary>
    Public Function Connecter() As DordeVik.DBConnecter
        Return New DordeVik.DBConnecter("127.0.0.1", 3306, Name, "ipa", "ipa_test")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears pooled connections first, so none of the tool's connections is left open on the
        ' database when it is dropped.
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

    ' The lists' loaders step through getAllFields by the number of columns (LoadBoxes by three, LoadUsers by nine),
    ' and the look-ups take readField's first field, "" when no row answers.
    <Fact>
    Public Sub DBConnecter_ReadsRowsAsOneListOfFields_AndExecutes()
        ' The apostrophe in "o'neill" goes in through a parameter, so the read-back checks that
        ' the tool returns it unchanged.
        db.Run(db.Name, "INSERT INTO User_in_Box (Username, Boxname) VALUES (@p0, @p1), (@p2, @p3)", "o'neill", "Eingang", "bert", "Archiv")
        Dim dbc = db.Connecter()

        Assert.True(dbc.testConnection())
        ' Rows come back one after another as a single list: two rows of two columns give four
        ' entries, in the query's order.
        Assert.Equal({"bert", "Archiv", "o'neill", "Eingang"}, dbc.getAllFields("SELECT Username, Boxname FROM User_in_Box ORDER BY Username").ToArray())
        ' readField returns the first field of the first row; descending order puts "o'neill"
        ' first.
        Assert.Equal("o'neill", dbc.readField("SELECT Username FROM User_in_Box ORDER BY Username DESC"))

        dbc.execute("DELETE FROM User_in_Box")
        Assert.Empty(dbc.getAllFields("SELECT * FROM User_in_Box"))
        ' When no row answers, readField returns "" and getAllFields an empty list.
        Assert.Equal("", dbc.readField("SELECT Username FROM User_in_Box"))
    End Sub

    <Fact>
    Public Sub StoredUserNames_EncodeAndDecodeTheSpecialCharacters()
        Dim dbc = db.Connecter()
        Dim name = "50% & O'Neill *=1"
        ' The stored form must contain no apostrophe or percent sign, and getNormalCharacter must
        ' turn it back into the exact original name.
        Dim stored = dbc.replaceCharacters(name)
        Assert.DoesNotContain("'", stored)
        Assert.DoesNotContain("%", stored)
        Assert.Equal(name, dbc.getNormalCharacter(stored))
    End Sub

    <Fact>
    Public Sub DBConnecter_WithoutServer_ReportsNoConnectionAndEmptyResults()
        ' Nothing listens on port 1. testConnection gives false, the reads give "" and an empty
        ' list, and execute must return without throwing.
        Dim dbc As New DordeVik.DBConnecter("127.0.0.1", 1, "keine", "ipa", "ipa_test")
        Assert.False(dbc.testConnection())
        Assert.Equal("", dbc.readField("SELECT 1"))
        Assert.Empty(dbc.getAllFields("SELECT 1"))
        dbc.execute("DELETE FROM Admin")
    End Sub

    <Fact>
    Public Sub Iban_ValidatesChecksumCharactersAndLength()
        ' Lowercase letters and spaces are accepted, and NormalizeIban trims the text, removes the
        ' spaces and turns it to uppercase.
        Assert.True(DordeVik.IbanHelper.IsValidIban("de89 3704 0044 0532 0130 00"))
        Assert.Equal("DE89370400440532013000", DordeVik.IbanHelper.NormalizeIban(" de89 3704 0044 0532 0130 00 "))
        ' The same IBAN with check digits 88 instead of 89 fails, as do hyphens and a number too
        ' short for its country.
        Assert.False(DordeVik.IbanHelper.IsValidIban("DE88370400440532013000"))
        Assert.False(DordeVik.IbanHelper.IsValidIban("DE89-3704-0044-0532-0130-00"))
        Assert.False(DordeVik.IbanHelper.IsValidIban("DE8937040044"))
        Assert.False(DordeVik.IbanHelper.IsValidIban(""))
    End Sub

    <Fact>
    Public Sub Bic_AcceptsEightOrElevenCharacters()
        ' A BIC has 8 or 11 characters and is accepted in lowercase. Seven characters fail, and so
        ' does a digit zero among the first letters.
        Assert.True(DordeVik.IbanHelper.IsValidBic("cobadeffxxx"))
        Assert.True(DordeVik.IbanHelper.IsValidBic("COBADEFF"))
        Assert.False(DordeVik.IbanHelper.IsValidBic("COBADEF"))
        Assert.False(DordeVik.IbanHelper.IsValidBic("C0BADEFF"))
    End Sub
End Class
