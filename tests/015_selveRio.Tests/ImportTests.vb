''' <summary>The elneLin importer's import job through the classes its window calls: elneLinDokument as the window fills
''' it from data.xml/fulltext.xml and IPA_API's import into the file docstore with the full text.</summary>
Public Class ImportTests
    Implements IClassFixture(Of ImporterDb)

    Private ReadOnly db As ImporterDb

    Public Sub New(fixture As ImporterDb)
        db = fixture
    End Sub

    <Fact>
    Public Sub Import_StoresTheFullTextWithStatus1200000_AndDocumentsWithoutTextWith1000000()
        Dim accountID As Integer
        Dim accountName = db.NewAccount(accountID)
        db.Run(db.Name, "INSERT INTO ext_docstore_gruppen (Acc_ID, Active) VALUES (" & accountID & ", 1)")
        Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, db.Name, db.Secret, db.Name, False))
        Assert.True(api.Authenticate(accountName, "pw" & accountName))
        Dim settings As ipa_api.sellenex.ipadbconnect.objects.GlobalAccountSettings = api.GetGlobalAccountSettings().ResultObjectList(0)
        Assert.False(settings.DocStoreInDB)

        Dim folder = Path.Combine(db.Store, "elnelin" & accountID)
        Directory.CreateDirectory(folder)
        Dim docs As New List(Of selveRio.elneLinDokument)
        For Each name In {"Vertrag.png", "Foto.png"}
            Dim file = Path.Combine(folder, name)
            Using image As New System.Drawing.Bitmap(20, 20)
                image.Save(file, System.Drawing.Imaging.ImageFormat.Png)
            End Using
            docs.Add(New selveRio.elneLinDokument With {.uuid = name, .pointer = file, .Pfad = folder, .Raum = 3, .doctype = 5, .box = -1, .status = 1200000})
        Next
        docs(0).volltext = "Mietvertrag Ü¸ Wohnung"

        ' as bg_doWork: no full text gives status 1000000; the text is cleaned; the new ID is taken for the report
        Dim ids As New List(Of Integer)
        For Each doc In docs
            If IsNothing(doc.volltext) Then
                doc.status = 1000000
                doc.volltext = ""
            End If
            Dim resp = api.AddFileToDocStore(doc.pointer, doc.box, doc.Raum, doc.doctype, doc.status, "", doc.volltext.Replace("Ü¸ ", "").Replace("Ü ", ""))
            Assert.True(resp.Success, resp.ResultMessage & resp.ExceptionMessage)
            api.AddReportForDocID(resp.ResultMessage, 102, False, "")
            ids.Add(CInt(resp.ResultMessage))
        Next

        Assert.Equal("Vertrag.png|1200000|Mietvertrag Wohnung", CStr(db.Scalar("SELECT CONCAT_WS('|', d.originalname, d.status, t.text) FROM Doc d JOIN doctext t ON t.docID = d.ID WHERE d.ID = " & ids(0))))
        Assert.Equal("Foto.png|1000000|", CStr(db.Scalar("SELECT CONCAT_WS('|', d.originalname, d.status, t.text) FROM Doc d JOIN doctext t ON t.docID = d.ID WHERE d.ID = " & ids(1))))
    End Sub
End Class
