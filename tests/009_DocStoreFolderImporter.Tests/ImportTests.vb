Imports ipa_api.sellenex.ipadbconnect.objects

''' <summary>The folder importer's jobs through the classes its window calls: IPA_API (log-in, account settings, the
''' import per Dokument in the docstore the settings choose, the report on the new document) and Dokument.</summary>
Public Class ImportTests
    Implements IClassFixture(Of ImporterDb)

    Private ReadOnly db As ImporterDb

    Public Sub New(fixture As ImporterDb)
        db = fixture
    End Sub

    Private Function LoggedIn(ByRef accountID As Integer) As ipa_api.sellenex.ipadbconnect.IPA_API
        Dim accountName = db.NewAccount(accountID)
        Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, db.Name, db.Secret, db.Name, False))
        Assert.False(api.Authenticate(accountName, "wrong"))
        Assert.True(api.Authenticate(accountName, "pw" & accountName))
        Return api
    End Function

    Private Function Scan(folder As String, name As String) As String
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, name)
        Using image As New System.Drawing.Bitmap(30, 40)
            image.Save(file, System.Drawing.Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ''' <summary>As BGW_DoWork: the branch the account settings choose, success counted, the new ID taken for the report.</summary>
    Private Function Import(api As ipa_api.sellenex.ipadbconnect.IPA_API, doc As DocStore_Folder_Importer.Dokument) As pelvozo.logging.OperationalResult(Of String)
        Dim gAccountDetails As GlobalAccountSettings = api.GetGlobalAccountSettings.ResultObjectList(0)
        Dim res = If(gAccountDetails.DocStoreInDB,
            api.AddFileToCloudDocStore(doc.pointer, doc.box, doc.Raum, doc.doctype, doc.status, "", "", False, 4000000L, ""),
            api.AddFileToDocStore(doc.pointer, doc.box, doc.Raum, doc.doctype, doc.status, "", ""))
        If res.Success Then api.AddReportForDocID(CInt(res.ResultMessage), 102, False, "")
        Return res
    End Function

    <Fact>
    Public Sub Import_FileDocStoreAccount_StoresTheDocumentInRoomAndDoctypeWithStatus1000000()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        db.Run(db.Name, "INSERT INTO ext_docstore_gruppen (Acc_ID, Active) VALUES (" & accountID & ", 1)")
        Dim file = Scan(Path.Combine(db.Store, "in" & accountID, "Rechnungen"), "Rechnung 7.png")
        Dim doc As New DocStore_Folder_Importer.Dokument With {.pointer = file, .Pfad = Path.GetDirectoryName(file), .Raum = 4, .doctype = 9, .box = -1, .status = 1000000}

        Dim res = Import(api, doc)

        Assert.True(res.Success, res.ResultMessage & res.ExceptionMessage)
        Dim id = CInt(res.ResultMessage)
        Assert.Equal("Rechnung 7.png|1000000|4|9|" & accountID,
                     CStr(db.Scalar("SELECT CONCAT_WS('|', originalname, status, isinroom, doctypesID, accountID) FROM Doc WHERE ID = " & id)))
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM Doc WHERE ID = " & id & " AND isinbox IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub Import_DatabaseDocStoreAccount_StoresTheDocumentInTheCloudDocStore()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        db.Run(db.Name, "INSERT INTO partner (accountid, passphrase) VALUES (" & accountID & ", 'k20240917')") ' the account's file key
        Dim file = Scan(Path.Combine(db.Store, "in" & accountID), "Lieferschein.png")
        Dim doc As New DocStore_Folder_Importer.Dokument With {.pointer = file, .Raum = 2, .doctype = 3, .box = 6, .status = 1000000}

        Dim res = Import(api, doc)

        Assert.True(res.Success, res.ResultMessage & res.ExceptionMessage)
        Assert.Equal("Lieferschein.png|6|3|2|1000000", CStr(db.Scalar("SELECT CONCAT_WS('|', originalname, box_id_link, doctype_id_link, room_id_link, processing_state) FROM cloud_doc_file WHERE id = " & CInt(res.ResultMessage) & " AND account_id_link = " & accountID)))
    End Sub

    <Fact>
    Public Sub Import_MissingFile_IsNotCountedAndStoresNothing()
        Dim accountID As Integer
        Dim api = LoggedIn(accountID)
        db.Run(db.Name, "INSERT INTO ext_docstore_gruppen (Acc_ID, Active) VALUES (" & accountID & ", 1)")
        Dim doc As New DocStore_Folder_Importer.Dokument With {.pointer = Path.Combine(db.Store, "gone.pdf"), .Raum = 1, .doctype = 1, .box = -1, .status = 1000000}

        Assert.False(Import(api, doc).Success)
        Assert.Equal(0L, CLng(db.Scalar("SELECT COUNT(*) FROM Doc WHERE accountID = " & accountID)))
    End Sub
End Class
