Imports System.Reflection
Imports System.Threading

''' <summary>The DocStore service's loops, run on a thread as OnStart queues them, against a MariaDB database of 020's schema.</summary>
Public Class DocStoreServiceTests
    Implements IClassFixture(Of IpaDb)

    Private ReadOnly db As IpaDb

    Public Sub New(fixture As IpaDb)
        db = fixture
    End Sub

    Private Shared Function Service(api As ipa_api.sellenex.ipadbconnect.IPA_API) As JalveTo.Service1
        Dim svc As New JalveTo.Service1()
        GetType(JalveTo.Service1).GetField("_ipaApi", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(svc, api)
        Return svc
    End Function

    ''' <summary>Runs the named loop of the service on a thread until done() holds or the time is up, then ends it.</summary>
    Private Shared Function RunLoop(svc As JalveTo.Service1, loopName As String, done As Func(Of Boolean), seconds As Integer) As Boolean
        Dim m = GetType(JalveTo.Service1).GetMethod(loopName, BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim t As New Thread(Sub()
                                Try
                                    m.Invoke(svc, Nothing)
                                Catch ex As Exception
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
        Dim until = DateTime.Now.AddSeconds(seconds)
        Dim ok = False
        While DateTime.Now < until
            Thread.Sleep(500)
            If done() Then ok = True : Exit While
        End While
        t.Abort()
        Return ok
    End Function

    Private Shared Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "t007-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Sub WritePng(file As String)
        Using bmp As New Drawing.Bitmap(40, 60)
            bmp.Save(file, Drawing.Imaging.ImageFormat.Png)
        End Using
    End Sub

    <Fact>
    Public Sub BoxSync_StoresTheFilesOfABoxInputFolderAsNewDocumentsOfThatBox()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim store = NewFolder(), input = NewFolder()
        Directory.CreateDirectory(Path.Combine(store, "7"))
        db.Run(db.Name, "INSERT INTO Account (ID, usercode, maxdocfolder, maxindocfolder) VALUES (" & accountID & ", '7', 0, '" & store & "')",
               "INSERT INTO ipa_boxes (account_id, box_name, inputpath) VALUES (" & accountID & ", 'Eingang', '" & input & "')")
        Dim boxID = CInt(db.Scalar("SELECT box_id FROM ipa_boxes WHERE account_id = " & accountID))
        WritePng(Path.Combine(input, "invoice.png"))

        Dim stored = RunLoop(Service(api), "StartBoxSyncStateMachine",
                             Function() CLng(db.Scalar("SELECT COUNT(*) FROM Doc WHERE accountID = " & accountID)) > 0, 30)

        Assert.True(stored)
        Assert.Equal("invoice.png", CStr(db.Scalar("SELECT originalname FROM Doc WHERE accountID = " & accountID)))
        Assert.Equal(boxID, CInt(db.Scalar("SELECT isinbox FROM Doc WHERE accountID = " & accountID)))
        Assert.Equal(1000000, CInt(db.Scalar("SELECT status FROM Doc WHERE accountID = " & accountID)))
        Thread.Sleep(500)
        Assert.False(File.Exists(Path.Combine(input, "invoice.png")))
    End Sub

    <Fact>
    Public Sub BoxSync_LeavesAFileThatTheDocStoreRefusesInTheInputFolder()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim input = NewFolder()
        ' no Account row: the DocStore has no folder for this account, so AddFileToDocStore fails
        db.Run(db.Name, "INSERT INTO ipa_boxes (account_id, box_name, inputpath) VALUES (" & accountID & ", 'Eingang', '" & input & "')")
        WritePng(Path.Combine(input, "letter.png"))

        RunLoop(Service(api), "StartBoxSyncStateMachine", Function() False, 13)

        Assert.True(File.Exists(Path.Combine(input, "letter.png")))
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM Doc WHERE accountID = " & accountID)))
    End Sub
    ''' <summary>A document as 020 keeps it on MariaDB: read from documents (and VI_documents), edited in doc.</summary>
    Private Sub AddDocument(accountID As Integer, docID As Integer, status As Integer, Optional doctypeID As Integer = 0, Optional text As String = "Rechnung 42")
        db.Run(db.Name, "INSERT INTO documents (ID, accountsID, originalname, createdate, status, createhash, isinbox, IsInWorkflow, IsInDocTypes, inSubfolder, dropboxpath, thumbnailpath, isinroom, IsInViewDataset) " &
               "VALUES (" & docID & ", " & accountID & ", 'scan.pdf', NOW(), " & status & ", 'h', 0, 0, " & doctypeID & ", '0', '', '', 0, 0)",
               "INSERT INTO doc (ID, accountID, originalname, status) VALUES (" & docID & ", " & accountID & ", 'scan.pdf', " & status & ")",
               "INSERT INTO logic_doctext (docid, accountid, text, headertext) VALUES (" & docID & ", " & accountID & ", '" & text & "', '" & text & "')")
    End Sub

    <Fact>
    Public Sub DocSync_HandsAwaitingDocumentsOnToTheTemplateMatching()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim awaiting = 700000 + accountID * 10, locked = awaiting + 1, other = awaiting + 2
        AddDocument(accountID, awaiting, 2220000)
        AddDocument(accountID, locked, 1220000)
        AddDocument(accountID, other, 1020000)
        db.Run(db.Name, "INSERT INTO Documents_Locking (fk_DocumentID, fk_AccountID) VALUES (" & locked & ", " & accountID & ")")

        Dim moved = RunLoop(Service(api), "StartDocSyncStateMachine",
                            Function() CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & awaiting)) <> 2220000, 25)

        Assert.True(moved)
        Assert.Equal(2222000, CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & awaiting)))
        Assert.Equal(1220000, CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & locked)))
        Assert.Equal(1020000, CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & other)))
    End Sub
    <Fact>
    Public Sub AwaitingCleanup_ResetsTheLockDigitOfTypedDocumentsThatNoOneHolds()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim typed = 800000 + accountID * 10, untyped = typed + 1
        AddDocument(accountID, typed, 1221500, doctypeID:=3)
        AddDocument(accountID, untyped, 1221500)

        Dim changed = RunLoop(Service(api), "ProcessDocuments",
                              Function() CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & typed)) <> 1221500, 20)

        Assert.True(changed)
        Assert.Equal(1220500, CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & typed)))
        Assert.Equal(1221500, CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & untyped)))
    End Sub
    <Fact>
    Public Sub TemplateMatching_SendsADocumentWithoutTextToManualReview()
        Dim accountID As Integer
        Dim api = db.LoggedIn(accountID)
        Dim blank = 600000 + accountID * 10
        AddDocument(accountID, blank, 1222000, doctypeID:=3, text:="")

        Dim changed = RunLoop(Service(api), "RunDocumentTemplateMatching",
                              Function() CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & blank)) <> 1222000, 25)

        Assert.True(changed)
        Assert.Equal(1222200, CInt(db.Scalar("SELECT status FROM doc WHERE ID = " & blank)))
    End Sub
End Class
