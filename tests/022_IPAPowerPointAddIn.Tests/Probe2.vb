Public Class Probe2
    Implements IClassFixture(Of AddInDb)
    Private ReadOnly db As AddInDb
    Public Sub New(fixture As AddInDb)
        db = fixture
    End Sub
    <Fact>
    Public Sub P2()
        Dim ipa = db.Api()
        Console.WriteLine("auth " & ipa.AuthAsUserWithToken("anna", "pw-anna", db.Token))
        Dim g = ipa.GetGlobalAccountSettings()
        Console.WriteLine("gas " & g.Success & " " & g.ResultMessage & " " & g.ResultObjectList(0).DocStoreInDB)
        Dim f = Path.Combine(Path.GetTempPath(), "p2test.pdf")
        File.WriteAllText(f, "%PDF-1.4 hello")
        Dim r = ipa.AddFileToCloudDocStore(f, -1, db.RoomID, db.DoctypeID, 1000000, "", "", False, 4000000, "")
        Console.WriteLine("cloud " & r.Success & " msg=" & r.ResultMessage & " ex=" & r.ExceptionMessage & " files=" & db.Scalar("SELECT COUNT(*) FROM cloud_doc_file").ToString() & " texts=" & db.Scalar("SELECT COUNT(*) FROM cloud_doc_file_detail_text").ToString() & " chunks=" & db.Scalar("SELECT COUNT(*) FROM cloud_doc_file_chunk").ToString())
        Dim r2 = ipa.AddFileToDocStore(f, -1, db.RoomID, db.DoctypeID, 1000000, "", "")
        Console.WriteLine("docstore " & r2.Success & " msg=" & r2.ResultMessage)
        Dim r3 = ipa.AddDocToAkte(db.AkteID, CInt(Val(r.ResultMessage)))
        Console.WriteLine("akte " & r3.Success & " msg=" & r3.ResultMessage)
        Dim rl = ipa.GetRoomList() : Console.WriteLine("rooms " & rl.Success & " " & rl.ResultMessage)
        Dim ak = ipa.GetAllAkten() : Console.WriteLine("akten " & ak.Success & " " & ak.ResultObjectList.Count)
    End Sub
End Class
