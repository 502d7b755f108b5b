' Drives the private loops of JalveTo.Service1 against a MariaDB test database supplied by the
' IpaDb fixture, and checks how box input files become Doc rows and how document status codes
' change. Each test gets a logged-in API object and an account ID from the fixture and creates its
' own rows and folders for that account. It then puts the API into a new service through the
' private _ipaApi field and runs one loop on a background thread with RunLoop, polling the
' database until the expected change appears or the time runs out. ServiceStartTests instead
' writes the database address into the registry, calls OnStart itself, and checks the version row
' and a stored box file.
Imports System.Reflection
Imports System.Threading

''' <summary>The DocStore service's loops, run on a thread as OnStart queues them, against a MariaDB database of 020's schema.</summary>
Public Class DocStoreServiceTests
    Implements IClassFixture(Of IpaDb)

    ''' <summary>
    ''' With IClassFixture, xUnit creates one IpaDb for the whole class and passes it to each test's
    ''' constructor.
    ''' </summary>
    Private ReadOnly db As IpaDb

    Public Sub New(fixture As IpaDb)
        db = fixture
    End Sub

    Private Shared Function Service(api As ipa_api.sellenex.ipadbconnect.IPA_API) As JalveTo.Service1
        Dim svc As New JalveTo.Service1()
        ' Setting the API directly skips the service's own log-in, so the loops run as the
        ' fixture's account.
        GetType(JalveTo.Service1).GetField("_ipaApi", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(svc, api)
        Return svc
    End Function

    ''' <summary>Runs the named loop of the service on a thread until done() holds or the time is up, then ends it.</summary>
    Private Shared Function RunLoop(svc As JalveTo.Service1, loopName As String, done As Func(Of Boolean), seconds As Integer) As Boolean
        ' The loops are private, parameterless instance methods, so they are found and called by
        ' reflection.
        Dim m = GetType(JalveTo.Service1).GetMethod(loopName, BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim t As New Thread(Sub()
                                ' Exceptions escaping the loop, which reflection wraps in
                                ' TargetInvocationException, are swallowed so they do not end the
                                ' test host.
                                Try
                                    m.Invoke(svc, Nothing)
                                Catch ex As Exception
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
        Dim until = DateTime.Now.AddSeconds(seconds)
        Dim ok = False
        While DateTime.Now < until
            ' The first check comes only after 500 ms, and a met condition can be noticed up to
            ' half a second late.
            Thread.Sleep(500)
            If done() Then ok = True : Exit While
        End While
        ' The loop thread is ended in both cases; the return value only tells whether done() held
        ' in time.
        t.Abort()
        Return ok
    End Function

    Private Shared Function NewFolder() As String
        ' A new GUID-named folder per call keeps tests from sharing input or store folders.
        Dim dir = Path.Combine(Path.GetTempPath(), "t007-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Sub WritePng(file As String)
        ' A blank 40×60 bitmap saved as PNG gives a real image file for the box to take in.
        Using bmp As New Drawing.Bitmap(40, 60)
            bmp.Save(file, Drawing.Imaging.ImageFormat.Png)
        End Using
    End Sub

    <Fact>
    Public Sub BoxSync_StoresTheFilesOfABoxInputFolderAsNewDocumentsOfThatBox()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim store = NewFolder(), input = NewFolder()
        ' The store holds a subfolder named after the account's usercode "7", and the Account row
        ' below points maxindocfolder at the store.
        Directory.CreateDirectory(Path.Combine(store, "7"))
        ' @p0, @p1 and so on take the trailing arguments in order.
        db.Run("INSERT INTO Account (ID, usercode, maxdocfolder, maxindocfolder) VALUES (@p0, '7', 0, @p1)", accountID, store)
        db.Run("INSERT INTO ipa_boxes (account_id, box_name, inputpath) VALUES (@p0, 'Eingang', @p1)", accountID, input)
        Dim boxID = CInt(db.Scalar("SELECT box_id FROM ipa_boxes WHERE account_id = @p0", accountID))
        WritePng(Path.Combine(input, "invoice.png"))

        ' Done as soon as any Doc row exists for the account.
        Dim stored = RunLoop(Service(api), "StartBoxSyncStateMachine",
                             Function() CLng(db.Scalar("SELECT COUNT(*) FROM Doc WHERE accountID = @p0", accountID)) > 0, 30)

        Assert.True(stored)
        ' CONCAT_WS joins name, box and status with "|", so box 5 would give
        ' "invoice.png|5|1000000".
        Assert.Equal("invoice.png|" & boxID & "|1000000", CStr(db.Scalar("SELECT CONCAT_WS('|', originalname, isinbox, status) FROM Doc WHERE accountID = @p0", accountID)))
        ' The row can appear before the input file is removed, so the loop gets a moment to finish
        ' before the check.
        Thread.Sleep(500)
        Assert.False(File.Exists(Path.Combine(input, "invoice.png")))
    End Sub

    <Fact>
    Public Sub BoxSync_LeavesAFileThatTheDocStoreRefusesInTheInputFolder()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim input = NewFolder()
        ' no Account row: the DocStore has no folder for this account, so AddFileToDocStore fails
        db.Run("INSERT INTO ipa_boxes (account_id, box_name, inputpath) VALUES (@p0, 'Eingang', @p1)", accountID, input)
        WritePng(Path.Combine(input, "letter.png"))

        ' The condition never holds, so the loop runs the full 13 seconds; the result is ignored.
        RunLoop(Service(api), "StartBoxSyncStateMachine", Function() False, 13)

        ' A refused file must stay in the input folder and leave no Doc row.
        Assert.True(File.Exists(Path.Combine(input, "letter.png")))
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM Doc WHERE accountID = @p0", accountID)))
    End Sub
    ''' <summary>A document as AddFileToDocStore leaves it in doc (which the lists and GetDocInfo read), with its text.</summary>
    Private Sub AddDocument(accountID As Integer, docID As Integer, status As Integer, Optional doctypeID As Integer = 0, Optional text As String = "Rechnung 42")
        ' Filename and md5 are fixed placeholders. Only status, doctype and text vary between
        ' tests.
        db.Run("INSERT INTO doc (ID, accountID, originalname, insertdate, status, md5, doctypesID, usercode, filename) VALUES (@p0, @p1, 'scan.pdf', NOW(), @p2, 'h', @p3, '0', 'f.jpg')",
               docID, accountID, status, doctypeID)
        ' The same text goes into both text and headertext.
        db.Run("INSERT INTO doctext (docID, text, headertext) VALUES (@p0, @p1, @p1)", docID, text)
    End Sub

    <Fact>
    Public Sub DocSync_HandsAwaitingDocumentsOnToTheTemplateMatching()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        ' IDs are derived from the account ID so tests do not collide: account 3 gives 700030,
        ' 700031 and 700032.
        Dim awaiting = 700000 + accountID * 10, locked = awaiting + 1, other = awaiting + 2
        AddDocument(accountID, awaiting, 2220000)
        AddDocument(accountID, locked, 1220000)
        AddDocument(accountID, other, 1020000)
        ' The locking row marks the 1220000 document as held. Only the 2220000 document is
        ' expected to change, to 2222000.
        db.Run("INSERT INTO Documents_Locking (fk_DocumentID, fk_AccountID) VALUES (@p0, @p1)", locked, accountID)

        Dim moved = RunLoop(Service(api), "StartDocSyncStateMachine",
                            Function() CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", awaiting)) <> 2220000, 25)

        Assert.True(moved)
        Assert.Equal(2222000, CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", awaiting)))
        Assert.Equal(1220000, CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", locked)))
        Assert.Equal(1020000, CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", other)))
    End Sub
    <Fact>
    Public Sub AwaitingCleanup_ResetsTheLockDigitOfTypedDocumentsThatNoOneHolds()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        ' Both documents start at 1221500. Only the one with doctype 3 is expected to become
        ' 1220500, a drop of 1000 (the thousands digit goes from 1 to 0); the one with doctype 0
        ' stays.
        Dim typed = 800000 + accountID * 10, untyped = typed + 1
        AddDocument(accountID, typed, 1221500, doctypeID:=3)
        AddDocument(accountID, untyped, 1221500)

        Dim changed = RunLoop(Service(api), "ProcessDocuments",
                              Function() CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", typed)) <> 1221500, 20)

        Assert.True(changed)
        Assert.Equal(1220500, CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", typed)))
        Assert.Equal(1221500, CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", untyped)))
    End Sub
    <Fact>
    Public Sub TemplateMatching_SendsADocumentWithoutTextToManualReview()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim blank = 600000 + accountID * 10
        ' An empty text with status 1222000 is expected to end at 1222200, the hundreds digit
        ' going from 0 to 2.
        AddDocument(accountID, blank, 1222000, doctypeID:=3, text:="")

        Dim changed = RunLoop(Service(api), "RunDocumentTemplateMatching",
                              Function() CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", blank)) <> 1222000, 25)

        Assert.True(changed)
        Assert.Equal(1222200, CInt(db.Scalar("SELECT status FROM doc WHERE ID = @p0", blank)))
    End Sub

    <Fact>
    Public Sub RunCodeSync_GoesOnAfterACycleThatThrows()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        ' a field of the doctype without Digits: reading the doctype's fields throws (CInt of an empty value) in every cycle
        db.Run("INSERT INTO doctypes (name, accountsID) VALUES ('Rechnung', @p0)", accountID)
        Dim doctypeID = CInt(db.Scalar("SELECT ID FROM doctypes WHERE accountsID = @p0", accountID))
        db.Run("INSERT INTO dbdoctypes_metadata (AccountID, Name, Datentyp) VALUES (@p0, 'Betrag', 1)", accountID)
        db.Run("INSERT INTO dbdoctypes_deflink (DoctypeID, MetadataID) SELECT @p0, ID FROM dbdoctypes_metadata WHERE AccountID = @p1", doctypeID, accountID)
        ' This loop is started without RunLoop because there is no database change to wait for;
        ' the test only checks that the thread survives.
        Dim m = GetType(JalveTo.Service1).GetMethod("SyncDocTypeRunCodes", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim svc = Service(api)
        ' The Invoke is not wrapped in Try, so an exception escaping the loop would end the thread
        ' and make IsAlive false.
        Dim t As New Thread(Sub() m.Invoke(svc, Nothing)) With {.IsBackground = True}
        t.Start()

        Thread.Sleep(66000) ' one cycle of 60 s
        Dim running = t.IsAlive
        t.Abort()

        Assert.True(running)
    End Sub
End Class

''' <summary>The service from its start: OnStart reads the database address from Mono's registry, logs in through 020's
''' 3-argument SetLocalDB (taken by the server's anonymous account, whose session starts in ipadb: see .ci/run) with the
''' account it uses when the registry holds none, writes its version and queues its loops.</summary>
Public Class ServiceStartTests
    <Fact>
    Public Sub OnStart_LogsInWithTheDefaultAccount_AndItsLoopsStoreABoxFile()
        ' OnStart reads the address from the "ip" value and, in this setup, the port 3306 from
        ' "modus".
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\IPA\Local", "ip", "127.0.0.1")
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\IPA\Local", "modus", "3306")
        Dim input = Path.Combine(Path.GetTempPath(), "t007-start-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(input)
        ' the account data: the default log-in of Service1.2.vb, its customer row, the passphrase of its DocStore key, a box
        Dim accountID = CInt(IpaDb.ScalarIn("ipadb", "INSERT INTO accounts (accountname, accountmail, password) VALUES ('administrator', 'a@example.org', @p0); SELECT LAST_INSERT_ID();",
                                            IpaDb.PasswordHash("<DEFAULT_PASSWORD>")))
        ' @p0 is reused across several statements in one batch, and the box's input folder is @p1.
        IpaDb.RunIn("ipadb", "INSERT INTO docs.customers (customerinfo) VALUES (@p0); INSERT INTO partner (accountid, passphrase) VALUES (@p0, 'start-test'); " &
                    "INSERT INTO ipa_boxes (account_id, box_name, inputpath) VALUES (@p0, 'Eingang', @p1)", accountID, input)
        Using bmp As New Drawing.Bitmap(40, 60)
            bmp.Save(Path.Combine(input, "start.png"), Drawing.Imaging.ImageFormat.Png)
        End Using
        Try
            ' OnStart is protected, so it is called by reflection with one string-array argument.
            GetType(JalveTo.Service1).GetMethod("OnStart", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New JalveTo.Service1(), {New String() {"info"}})

            ' The service must write its own assembly version into the customer row for the
            ' account.
            Assert.Equal(GetType(JalveTo.Service1).Assembly.GetName().Version.ToString(),
                         CStr(IpaDb.ScalarIn("ipadb", "SELECT version FROM docs.customers WHERE customerinfo = @p0", accountID)))
            Dim until = DateTime.Now.AddSeconds(40)
            ' Waits up to 40 seconds for the box loop to move the file out of the input folder.
            While File.Exists(Path.Combine(input, "start.png")) AndAlso DateTime.Now < until
                Thread.Sleep(500)
            End While
            ' The stored file carries processing state 1000000, the same code the Doc status has
            ' in the box-sync test.
            Assert.Equal(1000000, CInt(IpaDb.ScalarIn("ipadb", "SELECT processing_state FROM cloud_doc_file WHERE account_id_link = @p0 AND originalname = 'start.png'", accountID)))
        Finally
            ' Removes the rows the test created and the rows the service writes for the account
            ' (settings, log), so a repeated run starts from the same state.
            IpaDb.RunIn("ipadb", "DELETE FROM accounts WHERE id = @p0; DELETE FROM docs.customers WHERE customerinfo = @p0; DELETE FROM partner WHERE accountid = @p0; " &
                        "DELETE FROM ipa_boxes WHERE account_id = @p0; DELETE FROM cloud_doc_file WHERE account_id_link = @p0; DELETE FROM accountsettings WHERE ForAccount = @p0; DELETE FROM docs.log WHERE customerinfo = @p0", accountID)
        End Try
    End Sub
End Class
