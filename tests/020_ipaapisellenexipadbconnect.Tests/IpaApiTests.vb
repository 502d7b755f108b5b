' Runs IPA_API against a real MariaDB database. IpaDbFixture recreates the t020 database from
' ipadb_schema.sql once for the test class, and IpaApiTests receives that one fixture from xUnit.
' Each test creates a fresh account, so tests share the database without relying on each other's
' rows. A test logs in through LoggedIn (SetLocalDB, then Authenticate), seeds rows with the
' fixture's parameterized Run, calls one API member, and checks both the result and the table
' contents with Scalar. Many tests also add a row for the account id plus 100000 to check that the
' API keeps to the logged-in account's data. Dispose clears pooled connections and drops the
' database.
Imports System.Security.Cryptography
Imports System.Text
Imports MySqlConnector
Imports ipa_api.sellenex.ipadbconnect.objects

''' <summary>A database of this test run on the MariaDB test server (127.0.0.1, ipa), made from 020's schema file (its ipadb part).
''' The API logs in to it as ipatoken (.ci/run), whose name and password hold no "_" (the connect token is split on "_").</summary>
Public Class IpaDbFixture
    Implements IDisposable

    Public Const Server As String = "127.0.0.1"
    Public Const Port As Integer = 3306
    Public Const Name As String = "t020"

    Public Sub New()
        ' Dropping first means rows left by an earlier run cannot leak into this one.
        Admin("DROP DATABASE IF EXISTS t020", "CREATE DATABASE t020")
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ipadb_schema.sql"))
        ' Splits the script at each semicolon that ends a line and removes lines starting with
        ' "--". It then skips empty pieces, CREATE DATABASE and USE statements, and any piece
        ' mentioning " docs.", so the remaining tables are created in t020. For example, "USE x;"
        ' followed by a newline is dropped, while a CREATE TABLE statement runs.
        Dim statements = schema.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(s) String.Join(vbLf, s.Split(ControlChars.Lf).Where(Function(l) Not l.TrimStart().StartsWith("--")))).
            Where(Function(s) s.Trim() <> "" AndAlso Not s.Trim().StartsWith("CREATE DATABASE") AndAlso Not s.Trim().StartsWith("USE ") AndAlso Not s.Contains(" docs.")).ToArray()
        For Each s In statements
            Run(s)
        Next
    End Sub

    ''' <summary>Runs SQL in this run's database (test data the API then reads), with the values as parameters @p0, @p1, ...</summary>
    Public Sub Run(sql As String, ParamArray values As Object())
        ' Each call opens its own connection, and Using disposes the command and the connection
        ' together.
        Using con As New MySqlConnection(ConnectionString(Name)), cmd = Command(con, sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using con As New MySqlConnection(ConnectionString(Name)), cmd = Command(con, sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Command(con As MySqlConnection, sql As String, values As Object()) As MySqlCommand
        ' Opens the connection and binds the values in order as @p0, @p1 and so on, so Run("...
        ' @p0 ...", id) sets @p0 to id.
        con.Open()
        Dim cmd As New MySqlCommand(sql, con)
        For i = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    Private Shared Function ConnectionString(database As String) As String
        ' Passing Nothing leaves out the Database part, which the server-level statements in Admin
        ' need.
        Return "Server=" & Server & ";Port=" & Port & ";User ID=ipa;Password=ipa_test" & If(database Is Nothing, "", ";Database=" & database)
    End Function

    Private Shared Sub Admin(ParamArray sql As String())
        ' All statements run in order on one connection with no default database.
        Using con As New MySqlConnection(ConnectionString(Nothing))
            con.Open()
            For Each s In sql
                Using cmd As New MySqlCommand(s, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Shared Function PasswordHash(text As String) As String
        ' Gives the SHA-512 hash of the UTF-8 bytes as 128 lowercase hex characters, two per byte;
        ' test accounts store their passwords in this form.
        Using h = SHA512.Create()
            Return String.Concat(h.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ''' <summary>An account of its own for each test; returns its id.</summary>
    Public Function NewAccount(accountName As String, password As String, Optional maxClients As Integer = 0) As Integer
        Using con As New MySqlConnection(ConnectionString(Name))
            con.Open()
            ' The insert and LAST_INSERT_ID run in one command on one connection, so the id
            ' returned belongs to this insert.
            Using cmd As New MySqlCommand("INSERT INTO accounts (accountname, accountmail, password, max_clients) VALUES (@n, @m, @p, @c); SELECT LAST_INSERT_ID();", con)
                cmd.Parameters.AddWithValue("@n", accountName)
                cmd.Parameters.AddWithValue("@m", accountName & "@example.org")
                cmd.Parameters.AddWithValue("@p", PasswordHash(password))
                cmd.Parameters.AddWithValue("@c", maxClients)
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        MySqlConnection.ClearAllPools()
        Admin("DROP DATABASE IF EXISTS t020")
    End Sub
End Class

''' <summary>IPA_API as the hosts use it: New, SetLocalDB, Authenticate, then the members of each job group.</summary>
Public Class IpaApiTests
    Implements IClassFixture(Of IpaDbFixture)

    ''' <summary>
    ''' The single fixture instance that xUnit shares across every test of this class.
    ''' </summary>
    Private ReadOnly db As IpaDbFixture

    Public Sub New(fixture As IpaDbFixture)
        db = fixture
    End Sub

    ''' <summary>A logged-in API for a new account of this test.</summary>
    Private Function LoggedIn(ByRef accountID As Integer, Optional maxClients As Integer = 0) As ipa_api.sellenex.ipadbconnect.IPA_API
        ' A 10-character hex suffix keeps account names unique across tests and free of
        ' underscores. The password is derived from the name, so an account "acc1a2b3c4d5e" gets
        ' the password "pw-acc1a2b3c4d5e".
        Dim accountName = "acc" & Guid.NewGuid().ToString("N").Substring(0, 10)
        accountID = db.NewAccount(accountName, "pw-" & accountName, maxClients)
        Dim api = Connected()
        Assert.True(api.Authenticate(accountName, "pw-" & accountName))
        Return api
    End Function

    Private Function Connected() As ipa_api.sellenex.ipadbconnect.IPA_API
        Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API()
        ' Every API instance, logged in or not, connects to the fixture's database as the ipatoken
        ' user.
        Assert.True(api.SetLocalDB(IpaDbFixture.Server, IpaDbFixture.Port, "ipatoken", "ipatoken", IpaDbFixture.Name, False))
        Return api
    End Function

    <Fact>
    Public Sub Authenticate_AcceptsTheAccountPasswordOnly()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        Dim accountName = api.GetMyAccountName()
        Assert.StartsWith("acc", accountName)

        Dim other = Connected()
        ' A fresh connection that has not logged in must refuse both a wrong password and an
        ' unknown account name.
        Assert.False(other.Authenticate(accountName, "wrong"))
        Assert.False(other.Authenticate("nobody" & accountName, "pw-" & accountName))
    End Sub

    <Fact>
    Public Sub AuthAsUser_NeedsTheUsersPassword()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' The user belongs to the account through Branch, which holds the account id, and is given
        ' Status 1.
        db.Run("INSERT INTO USERS (Username, Branch, Password, Status) VALUES ('carl', @p0, 'carl-pw', 1)", accountID)

        Assert.True(api.AuthAsUser("carl", "carl-pw"))
        Assert.False(api.AuthAsUser("carl", "wrong"))
        ' An empty password must also be refused.
        Assert.False(api.AuthAsUser("carl", ""))
    End Sub

    <Fact>
    Public Sub CreateUser_AddsUsersUpToTheLicensedClientCount()
        Dim accountID As Integer
        ' This account is licensed for a single client.
        Dim api = LoggedIn(accountID, maxClients:=1)

        Assert.True(api.CreateUser("anna", "anna@example.org").Success)
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM Users WHERE Branch = @p0 AND Username = 'anna'", accountID)))

        ' one client connected: the licence allows no more
        db.Run("INSERT INTO Connected_User (UserID, AccountID) VALUES (1, @p0)", accountID)
        ' Once one connected client is recorded, a second user must be refused and must not be
        ' written.
        Assert.False(api.CreateUser("bert", "bert@example.org").Success)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM Users WHERE Branch = @p0 AND Username = 'bert'", accountID)))

        Dim annaID = CInt(db.Scalar("SELECT Usercode FROM Users WHERE Branch = @p0 AND Username = 'anna'", accountID))
        ' DeleteUser takes the Usercode key read back from the table.
        Assert.True(api.DeleteUser(annaID).Success)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM Users WHERE Branch = @p0", accountID)))
    End Sub

    <Fact>
    Public Sub Boxes_ListInfoAndDeleteStayInTheAccount()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        db.Run("INSERT INTO ipa_boxes (account_id, box_name, inputpath, outputpath, view, changeMeta, edit_doc, send_doc, change_doctyp, create_workflow) VALUES (@p0, 'Eingang', '/in', '/out', 1, 0, 1, 0, 1, 0)", accountID)
        ' A box of another account (id plus 100000) is there to show that listing and deletion
        ' stay within this account.
        db.Run("INSERT INTO ipa_boxes (account_id, box_name) VALUES (@p0, 'fremd')", accountID + 100000)
        Dim boxID = CInt(db.Scalar("SELECT box_id FROM ipa_boxes WHERE account_id = @p0", accountID))

        Assert.Equal({boxID}, api.GetAllBoxesOfAccount().Select(Function(b) CInt(b)).ToArray())
        Dim box = api.GetBoxInfo(boxID)
        Assert.Equal("Eingang", box.boxname)
        Assert.Equal("/in", box.inputpath)
        ' The 1 and 0 flag columns map to Boolean properties: view 1 gives True, changeMeta 0
        ' False, edit_doc 1 True, change_doctyp 1 True and create_workflow 0 False.
        Assert.True(box.view)
        Assert.False(box.changeMeta)
        Assert.True(box.editDoc)
        Assert.True(box.changeDoctyp)
        Assert.False(box.createWF)

        Dim foreignID = CInt(db.Scalar("SELECT box_id FROM ipa_boxes WHERE account_id = @p0", accountID + 100000))
        ' The result of deleting the other account's box is ignored; what matters is that its row
        ' still exists afterwards.
        api.DeleteBox(foreignID)
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM ipa_boxes WHERE box_id = @p0", foreignID)))
        Assert.True(api.DeleteBox(boxID).Success)
        Assert.Empty(api.GetAllBoxesOfAccount())
    End Sub

    <Fact>
    Public Sub Rooms_CreateRoomStoresItForTheAccount_GetRoomInfoReadsIt()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        Assert.True(api.CreateRoom("Besprechung").Success)
        Assert.Equal("Besprechung", CStr(db.Scalar("SELECT ROOMNAME FROM ROOMS WHERE BRANCH = @p0", accountID)))

        db.Run("INSERT INTO rooms (roomname, accountsID) VALUES ('Archiv', @p0)", accountID)
        Dim roomID = CInt(db.Scalar("SELECT ID FROM rooms WHERE accountsID = @p0", accountID))
        ' Listed ids are compared as integers and must equal the seeded room's id alone.
        Assert.Equal({roomID}, api.GetAllRoomsOfAccount().Select(Function(r) CInt(r)).ToArray())
        Assert.Equal("Archiv", api.GetRoomInfo(roomID).roomname)
    End Sub

    <Fact>
    Public Sub DocTypeMetadata_ReadEditAndDeleteOnlyInTheAccount()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        db.Run("INSERT INTO dbdoctypes_metadata (AccountID, Name, Datentyp, Required, Aktiv, Runcode, Digits, CheckDuplicate, NodeNameFromXML) VALUES (@p0, 'Rechnungsnummer', 0, 1, 1, '', 2, 0, 'InvoiceNo')", accountID)
        Dim metaID = CInt(db.Scalar("SELECT ID FROM dbdoctypes_metadata WHERE AccountID = @p0", accountID))
        ' The metadata row is linked to doctype 77 through dbdoctypes_deflink, which
        ' GetAllMetadataFromDoctype reads below.
        db.Run("INSERT INTO dbdoctypes_deflink (DoctypeID, MetadataID) VALUES (77, @p0)", metaID)

        ' Two doctypes belong to this account and one to another account; the API must return only
        ' the two, in the order they were inserted.
        db.Run("INSERT INTO doctypes (name, DeleteAfter, accountsID) VALUES ('Rechnung', '365', @p0), ('Lieferschein', '0', @p0), ('fremd', '0', @p1)", accountID, accountID + 100000)
        Dim types = api.GetDocTypes()
        Assert.Equal({"Rechnung", "Lieferschein"}, types.Select(Function(t) t.Name).ToArray())
        ' DeleteAfter comes back as the stored string.
        Assert.Equal("365", types(0).DeleteAfter)

        Dim read = api.GetAllMetadataFromDoctype(77)
        Assert.True(read.Success)
        Dim meta = Assert.IsType(Of DocTypeMetadataObject)(Assert.Single(read.ResultObjectList))
        Assert.Equal(metaID, meta.ID)
        Assert.Equal("Rechnungsnummer", meta.name)
        Assert.True(meta.Required)
        Assert.Equal(2, meta.Digits)
        Assert.Equal("InvoiceNo", meta.NodeNameFromXML)
        ' A doctype with no linked metadata counts as a failure rather than an empty success.
        Assert.False(api.GetAllMetadataFromDoctype(78).Success)

        ' Type and active keep the values just read, and the new name and digit count are checked
        ' in the table afterwards.
        Assert.True(api.EditMetadataFromDoctype(metaID, "Belegnummer", meta.Typ, False, meta.Aktiv, "", 4, True).Success)
        Assert.Equal("Belegnummer", CStr(db.Scalar("SELECT Name FROM dbdoctypes_metadata WHERE ID = @p0", metaID)))
        Assert.Equal(4, CInt(db.Scalar("SELECT Digits FROM dbdoctypes_metadata WHERE ID = @p0", metaID)))

        Dim otherID As Integer
        Dim other = LoggedIn(otherID)
        ' A second logged-in account must not be able to delete this metadata, while its owner
        ' can.
        Assert.False(other.DeleteMetadataFromDoctype(metaID).Success)
        Assert.True(api.DeleteMetadataFromDoctype(metaID).Success)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM dbdoctypes_metadata WHERE ID = @p0", metaID)))
    End Sub

    <Fact>
    Public Sub AddFileToDocStore_StoresTheFileEncryptedWithItsRowAndText()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        Dim store = Path.Combine(Path.GetTempPath(), "t020store" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(store, "5"))
        ' In the Account row, usercode names the current folder under the store path held in
        ' maxindocfolder, and maxdocfolder is a counter that rises by one for each stored file.
        db.Run("INSERT INTO Account (ID, usercode, maxdocfolder, maxindocfolder) VALUES (@p0, '5', 3, @p1)", accountID, store)
        Dim source = Path.Combine(Path.GetTempPath(), "t020 Rechnung " & Guid.NewGuid().ToString("N") & ".jpg")
        Using scan As New System.Drawing.Bitmap(40, 60)
            scan.Save(source, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim content = File.ReadAllBytes(source)
        Try
            ' The text contains an apostrophe, which must reach doctext unchanged.
            Dim stored = api.AddFileToDocStore(source, 3, -1, 9, 100, "Kopf", "Rechnung Nr. 42 von O'Neill")
            Assert.True(stored.Success, stored.ResultMessage & stored.ExceptionMessage)
            ' On success, ResultMessage carries the new Doc id.
            Dim docID = CInt(stored.ResultMessage)

            Assert.Equal(Path.GetFileName(source), CStr(db.Scalar("SELECT originalname FROM Doc WHERE ID = @p0 AND accountID = @p1", docID, accountID)))
            ' The folder counter goes from 3 to 4 for one stored file.
            Assert.Equal(4, CInt(db.Scalar("SELECT maxdocfolder FROM Account WHERE ID = @p0", accountID)))
            Assert.Equal("Rechnung Nr. 42 von O'Neill", CStr(db.Scalar("SELECT text FROM doctext WHERE docID = @p0", docID)))

            Dim storedName = CStr(db.Scalar("SELECT filename FROM Doc WHERE ID = @p0", docID))
            Dim storedFile = Path.Combine(store, "5", storedName)
            ' The stored bytes differ from the source, and FileEncryption.Entschluesseln must
            ' restore them exactly.
            Assert.NotEqual(content, File.ReadAllBytes(storedFile))
            Dim back = Path.Combine(store, "back.jpg")
            Call New ipa_api.sellenex.ipadbconnect.FileEncryption().Entschluesseln(storedFile, back)
            Assert.Equal(content, File.ReadAllBytes(back))
        Finally
            File.Delete(source)
            Directory.Delete(store, True)
        End Try
    End Sub

    <Fact>
    Public Sub SearchInDocTextAndFilename_FindsDocumentsOfTheAccountByFilenameAndText()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' the document tree of the account: one leaf of the user (-1 until a user logs in) holding two documents
        db.Run("INSERT INTO LeafData (UserId) VALUES (-1)")
        Dim leafID = CInt(db.Scalar("SELECT MAX(Id) FROM LeafData"))
        ' Property 7, the one the Akten search uses, with the value "acc:" plus the id ties the
        ' leaf to the account.
        db.Run("INSERT INTO LeafPropertyLookup (LeafId, PropertyId, Value) VALUES (@p0, 7, @p1)", leafID, "acc:" & accountID)
        db.Run("INSERT INTO TreeData (AccountId) VALUES (@p0), (@p0), (@p1)", accountID, accountID + 100000)
        ' Ids are auto-incremented in insertion order and GROUP_CONCAT lists them ascending, so
        ' trees(0) and trees(1) belong to this account and trees(2) to the other.
        Dim trees = CStr(db.Scalar("SELECT GROUP_CONCAT(Id ORDER BY Id) FROM TreeData WHERE AccountId IN (@p0, @p1)", accountID, accountID + 100000)).Split(","c)
        db.Run("INSERT INTO DocTreeLookup (TreeId, LeafId, Filename) VALUES (@p0, @p1, 'Mietvertrag 2024.pdf')", trees(0), leafID)
        ' trees(0) matches by filename through the leaf and trees(1) by its property-11 text; the
        ' other account's tree holds the same word but must not be found.
        db.Run("INSERT INTO PropertyLookupTree (treeid, propertyid, value) VALUES (@p0, 11, 'Nebenkosten Mietvertrag'), (@p1, 11, 'Mietvertrag fremd')", trees(1), trees(2))

        Dim found = api.SearchInDocTextAndFilenameAktenAsResult("Mietvertrag")
        ' Ids come back as strings in no fixed order, so they are sorted numerically before the
        ' comparison.
        Assert.Equal({trees(0), trees(1)}, found.ResultList.OrderBy(Function(t) CInt(t)).ToArray())
        Assert.Empty(api.SearchInDocTextAndFilenameAktenAsResult("Kaufvertrag").ResultList)
    End Sub

    <Fact>
    Public Sub GetAllConfigs_alt_ReadsTheScanJobConfigurationsOfTheAccount()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' _Id holds the account id as text, and the text values must come back typed: '15' becomes
        ' 15 and '1' becomes True.
        db.Run("INSERT INTO konfig_alt (_Id, Sleeptime, IgnorePDFfinishedFlag, FolderToWatch, ocrlanguage) VALUES (@p0, '15', '1', '/scan/in', 'deu')", CStr(accountID))
        db.Run("INSERT INTO konfig_alt (_Id, FolderToWatch) VALUES (@p0, '/fremd')", CStr(accountID + 100000))

        ' The other account's row must not appear, which leaves exactly one.
        Dim config = Assert.Single(api.GetAllConfigs_alt())
        Assert.Equal(15, config.Sleeptime)
        Assert.True(config.IgnorePDFfinishedFlag)
        Assert.Equal("/scan/in", config.FolderToWatch)
        Assert.Equal("deu", config.ocrlanguage)
    End Sub

    <Fact>
    Public Sub ChatGptCostLog_MonthlySummaryTotalsThisMonthOfTheAccount()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' Four rows: two of this account in the current month (costs 0.25 and 0.5, pages 2 and 3),
        ' one 400 days old, and one of another account.
        db.Run("INSERT INTO chat_gpt_cost_log (timestamp, inputfilename, model, prompt_tokens, completion_tokens, total_tokens, documentCost, AnzahlSeiten, accountid, username, usermail) VALUES " &
               "(NOW() - INTERVAL 1 SECOND, 'a.pdf', 'gpt', 10, 5, 15, 0.25, 2, @p0, 'anna', 'anna@example.org'), " &
               "(NOW(), 'b.pdf', 'gpt', 20, 5, 25, 0.5, 3, @p0, 'anna', 'anna@example.org'), " &
               "(NOW() - INTERVAL 400 DAY, 'c.pdf', 'gpt', 1, 1, 2, 9, 9, @p0, 'anna', 'anna@example.org'), " &
               "(NOW(), 'd.pdf', 'gpt', 1, 1, 2, 7, 7, @p1, 'fremd', 'f@example.org')", accountID, accountID + 100000)

        Dim month = api.GetAllChatGptCOSTLogsOfActualMonth()
        Dim summary = Assert.IsType(Of ChatGPTCOSTLogMonthlySummary)(Assert.Single(month.ResultObjectList))
        Assert.Equal("anna", summary.AccountName)
        ' Only the two current rows count: 0.25 + 0.5 = 0.75 in cost, compared to 3 decimals, and
        ' 2 + 3 = 5 pages.
        Assert.Equal(0.75, summary.TotalCost, 3)
        Assert.Equal(5, summary.TotalPages)
        Assert.Equal({"anna"}, summary.userList.ToArray())

        Dim all = api.GetAllChatGptCOSTLogs()
        ' The full log must list b.pdf first, since it has the newest timestamp of this account's
        ' rows.
        Dim newest = Assert.IsType(Of ChatGptCOSTLog_Object)(all.ResultObjectList(0))
        Assert.Equal("b.pdf", newest.inputfilename)
    End Sub

    <Fact>
    Public Sub GetGlobalAccountSettings_StoresDefaultsAndKnowsAnOutsideDocStore()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' The first read of the settings must store a row of defaults for the account, which the
        ' count just below confirms.
        Dim settings = Assert.IsType(Of GlobalAccountSettings)(Assert.Single(api.GetGlobalAccountSettings().ResultObjectList))
        Assert.True(settings.DocStoreInDB)
        Assert.False(settings.StoreFilesEncrypted)
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM accountsettings WHERE ForAccount = @p0 AND DocStoreInDB = 1", accountID)))

        Dim otherID As Integer
        Dim other = LoggedIn(otherID)
        ' An active outside doc store group must make DocStoreInDB come back False for that
        ' account.
        db.Run("INSERT INTO ext_docstore_gruppen (Acc_ID, Active) VALUES (@p0, 1)", otherID)
        Dim otherSettings = Assert.IsType(Of GlobalAccountSettings)(Assert.Single(other.GetGlobalAccountSettings().ResultObjectList))
        Assert.False(otherSettings.DocStoreInDB)
    End Sub

    <Fact>
    Public Sub TemplateMetadata_AddAndSetOnlyInTheAccountsTemplates()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        db.Run("INSERT INTO template (account_id) VALUES (@p0)", accountID)
        Dim ownTemplate = CInt(db.Scalar("SELECT ID FROM template WHERE account_id = @p0", accountID))
        db.Run("INSERT INTO template (account_id) VALUES (@p0)", accountID + 100000)
        Dim foreignTemplate = CInt(db.Scalar("SELECT ID FROM template WHERE account_id = @p0", accountID + 100000))
        db.Run("INSERT INTO templatemetadata (template_id, name, wert, typ) VALUES (@p0, 'Kunde', 'fremd', 'Text')", foreignTemplate)
        Dim foreignRow = CInt(db.Scalar("SELECT ID FROM templatemetadata WHERE template_id = @p0", foreignTemplate))

        ' The object names the foreign template but the first argument is this account's template;
        ' the row must land under ownTemplate, and the foreign template must keep its single row.
        api.AddMetadataForTemplateID(ownTemplate, New TemplateMetadata_Object With {.TemplateID = foreignTemplate, .Name = "Kunde", .Wert = "eigen", .Typ = "Text"})
        Dim ownRow = CInt(db.Scalar("SELECT ID FROM templatemetadata WHERE template_id = @p0", ownTemplate))
        Assert.Equal(1L, CLng(db.Scalar("SELECT COUNT(*) FROM templatemetadata WHERE template_id = @p0", foreignTemplate)))

        api.SetMetadataForTemplate(New TemplateMetadata_Object With {.ID = ownRow, .TemplateID = ownTemplate, .Name = "Kunde", .Wert = "neu", .Typ = "Text"})
        Assert.Equal("neu", CStr(db.Scalar("SELECT wert FROM templatemetadata WHERE ID = @p0", ownRow)))
        ' Addressing the other account's row id through this account's template must leave that
        ' row's value unchanged.
        api.SetMetadataForTemplate(New TemplateMetadata_Object With {.ID = foreignRow, .TemplateID = ownTemplate, .Name = "Kunde", .Wert = "neu", .Typ = "Text"})
        Assert.Equal("fremd", CStr(db.Scalar("SELECT wert FROM templatemetadata WHERE ID = @p0", foreignRow)))
    End Sub

    <Fact>
    Public Sub SearchInDocTextAndFilenameAsResult_ReportsSuccessWithWhatItFinds()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' one leaf of the user (-1) that the Akten (7), room (17) and box (11) searches all take as the account's
        db.Run("INSERT INTO LeafData (UserId) VALUES (-1)")
        Dim leafID = CInt(db.Scalar("SELECT MAX(Id) FROM LeafData"))
        ' One leaf carries the account under all three property ids, so each of the three searches
        ' finds the same tree.
        db.Run("INSERT INTO LeafPropertyLookup (LeafId, PropertyId, Value) VALUES (@p0, 7, @p1), (@p0, 17, @p1), (@p0, 11, @p1)", leafID, "acc:" & accountID)
        db.Run("INSERT INTO TreeData (AccountId) VALUES (@p0)", accountID)
        Dim treeID = CStr(db.Scalar("SELECT MAX(Id) FROM TreeData WHERE AccountId = @p0", accountID))
        db.Run("INSERT INTO DocTreeLookup (TreeId, LeafId, Filename) VALUES (@p0, @p1, 'Pachtvertrag.pdf')", treeID, leafID)

        For Each found In {api.SearchInDocTextAndFilenameAktenAsResult("Pachtvertrag"), api.SearchInDocTextAndFilenameRoomAsResult("Pachtvertrag"), api.SearchInDocTextAndFilenameBoxAsResult("Pachtvertrag")}
            Assert.True(found.Success)
            ' Each search must report Success and return the one tree id as its only entry.
            Assert.Equal({treeID}, found.ResultList.ToArray())
        Next
    End Sub

    <Fact>
    Public Sub AddFileToDocStore_AFullFolderMovesOnToTheNextFolderOnce()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        Dim store = Path.Combine(Path.GetTempPath(), "t020store" & Guid.NewGuid().ToString("N"))
        For Each folder In {"5", "6", "7"}
            Directory.CreateDirectory(Path.Combine(store, folder))
        Next
        ' A maxdocfolder of 1001 marks folder 5 as full. The first upload therefore moves to
        ' folder 6 and restarts the count, and the second stays there: afterwards usercode is 6
        ' and the counter is 2.
        db.Run("INSERT INTO Account (ID, usercode, maxdocfolder, maxindocfolder) VALUES (@p0, '5', 1001, @p1)", accountID, store)
        Dim source = Path.Combine(Path.GetTempPath(), "t020 Scan " & Guid.NewGuid().ToString("N") & ".jpg")
        Using scan As New System.Drawing.Bitmap(40, 60)
            scan.Save(source, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Try
            For Each upload In {1, 2}
                Dim stored = api.AddFileToDocStore(source, -1, -1, -1, 100, "", "Scan")
                Assert.True(stored.Success, stored.ResultMessage & stored.ExceptionMessage)
                Assert.Equal("6", CStr(db.Scalar("SELECT usercode FROM Doc WHERE ID = @p0", CInt(stored.ResultMessage))))
            Next
            Assert.Equal("6", CStr(db.Scalar("SELECT usercode FROM Account WHERE ID = @p0", accountID)))
            Assert.Equal(2, CInt(db.Scalar("SELECT maxdocfolder FROM Account WHERE ID = @p0", accountID)))
        Finally
            File.Delete(source)
            Directory.Delete(store, True)
        End Try
    End Sub

    <Fact>
    Public Sub GetUniqueFileForSlave_ReservesANewJobAndReadsItsColumns()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        ' Two jobs of this account are due, with NextTry a day in the past; a.pdf sorts first by
        ' name.
        db.Run("INSERT INTO files_alt (ConfigID, OriginalFile, Hash, Processname, ScanDateTime, Tries, NextTry, Priority, AccountID) VALUES " &
               "(3, '/scan/b.pdf', 'h1', 'OCR', '2024-05-06 07:08:09', 2, NOW() - INTERVAL 1 DAY, 4, @p0), " &
               "(3, '/scan/a.pdf', 'h2', 'Split', '2024-05-07 07:08:09', 1, NOW() - INTERVAL 1 DAY, 6, @p0)", accountID)

        ' The first call must return b.pdf with its columns read back, and with the server name
        ' recorded as ReservedByServer.
        Dim job = api.GetUniqueFileForSlave("srv-one")
        Assert.Equal("/scan/b.pdf", job.OriginalFile)
        Assert.Equal("OCR", job.Processname)
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), job.ScanDateTime)
        Assert.Equal(2, job.Tries)
        Assert.Equal("srv-one", job.ReservedByServer)
        Assert.Equal(4, job.Priority)

        ' The name-sorted call for a second server must return a.pdf, which sorts before b.pdf,
        ' reserved under that server's name.
        Dim sorted = api.GetUniqueFileForSlaveSortedByName("srv-two")
        Assert.Equal("/scan/a.pdf", sorted.OriginalFile)
        Assert.Equal("Split", sorted.Processname)
        Assert.Equal(1, sorted.Tries)
        Assert.Equal("srv-two", sorted.ReservedByServer)
        Assert.Equal(6, sorted.Priority)
    End Sub
End Class
