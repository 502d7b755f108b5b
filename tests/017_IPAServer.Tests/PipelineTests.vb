' Runs the temp-folder job and several service helpers, part of it against a live MariaDB. The
' database test seeds its own account and folder configuration, builds scanned-looking PDFs from
' bitmaps, calls a Service1 method and checks the files it leaves. Configure inserts the rows,
' logs an IPA_API in and stores it in the shared Service1.IpaApi, so it must run before
' StartProcess; Unconfigure removes the rows again in a Finally block. The remaining tests need no
' database and check the exchanger lookup, the AI split XML and XRechnung detection.
Imports System.Drawing
Imports MySqlConnector
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

' The temp-folder job (WatchTemp → StartProcess) with the folder's configuration from the IPA database
' (konfig_alt through IPA_API, as ConfigLoadFromDB reads it). Needs the MariaDB of 020's schema
' (database ipadb, user ipatoken on 127.0.0.1:3306).
Public Class PipelineTests

    Private Shared Function Sql(text As String, ParamArray values() As Object) As Long
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipatoken;Password=ipatoken;Database=ipadb")
            con.Open()
            Using cmd As New MySqlCommand(text, con)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
                Return cmd.LastInsertedId
            End Using
        End Using
    End Function

    ' The Dropbox token as the admin program (013 Form1.5) stores it, also when empty: AES with the SHA-256 of its key.
    Private Shared Function AdminEncrypted(plain As String) As String
        ' The key is the 32-byte SHA-256 digest of a fixed passphrase. The cipher bytes are
        ' returned as Base64 text so they fit the token column.
        Dim key = System.Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes("w9OO2x4kEslq1jh0eWfu"))
        Return Convert.ToBase64String(pelvozo.encryption.encryption.AES_Encrypt(System.Text.Encoding.UTF8.GetBytes(plain), key))
    End Function

    ' An account of its own with one folder configuration that splits at the barcode "SEPARATOR" (the numbers and the
    ' token the admin program always writes), logged in as OnStart does.
    Friend Shared Function Configure(folder As String) As Long
        ' The GUID suffix keeps accounts from separate runs apart, so deleting by id touches only
        ' this run's rows.
        Dim name = "ipa017_" & Guid.NewGuid().ToString("N")
        Dim hash As String
        Using h = System.Security.Cryptography.SHA512.Create()
            ' The password column takes the SHA-512 of the password as lowercase hex (64 bytes,
            ' 128 characters); Authenticate must accept it for "pw017" further down.
            hash = String.Concat(h.ComputeHash(System.Text.Encoding.UTF8.GetBytes("pw017")).Select(Function(b) b.ToString("x2")))
        End Using
        Dim account = Sql("INSERT INTO accounts (accountname, password) VALUES (@p0, @p1)", name, hash)
        ' konfig_alt is keyed by the account id as text, every number is passed as a string, and
        ' the Dropbox token is the encrypted empty string.
        Sql("INSERT INTO konfig_alt (_Id, FolderToWatch, AddBarcodeFactorWidth, folderCounterDigits, mainCounterDigits, totalpageCounterDigits, DPIConvert2TIF, Dropbox_AccessToken, BarcodeSplitting, BarcodeValue) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
            account.ToString(), folder, "1", "4", "4", "4", "100", AdminEncrypted(""), "1", "SEPARATOR")
        Dim api As New ipa_api.sellenex.ipadbconnect.IPA_API()
        Assert.True(api.SetLocalDB("127.0.0.1", 3306, "ipatoken", "ipatoken", "ipadb", False), "MariaDB on 127.0.0.1:3306 (ipatoken, ipadb)")
        Assert.True(api.Authenticate(name, "pw017"))
        ' StartProcess finds this folder's configuration through the shared IpaApi. Because tests
        ' run one after another, no other test replaces it in the meantime.
        Service1.IpaApi = api
        Return account
    End Function

    Friend Shared Sub Unconfigure(account As Long)
        Sql("DELETE FROM konfig_alt WHERE _Id = @p0", account.ToString())
        Sql("DELETE FROM accounts WHERE id = @p0", account)
    End Sub

    ' A PDF of scanned pages (page images, no text): "QR:value" is a separator page with that QR code,
    ' any other entry a page with these lines of text (split at "|").
    Friend Shared Sub ScannedPdf(file As String, ParamArray pages As String())
        Using doc As New PdfDocument()
            For Each p In pages
                Using b As New Bitmap(1654, 2339)
                    Using g = Graphics.FromImage(b), f As New Font(FontFamily.GenericMonospace, 64, FontStyle.Regular, GraphicsUnit.Pixel)
                        g.Clear(Color.White)
                        If p.StartsWith("QR:") Then
                            ' ZXing returns 600×600 pixels of four bytes each. A first byte below
                            ' 128 at (y×Width+x)×4 marks a dark module, which is copied as a
                            ' single pixel to the page at offset (500, 800).
                            Dim qr = New ZXing.BarcodeWriterPixelData With {.Format = ZXing.BarcodeFormat.QR_CODE, .Options = New ZXing.Common.EncodingOptions With {.Width = 600, .Height = 600}}.Write(p.Substring(3))
                            For y = 0 To qr.Height - 1
                                For x = 0 To qr.Width - 1
                                    If qr.Pixels((y * qr.Width + x) * 4) < 128 Then g.FillRectangle(Brushes.Black, 500 + x, 800 + y, 1, 1)
                                Next
                            Next
                        Else
                            Dim lines = p.Split("|"c)
                            For i = 0 To lines.Length - 1
                                g.DrawString(lines(i), f, Brushes.Black, 120, 200 + i * 110)
                            Next
                        End If
                    End Using
                    ' At 200 dpi the 1654×2339 bitmap comes to about 595×842 points, the size of
                    ' an A4 page.
                    b.SetResolution(200, 200)
                    ' The PNG passes through memory, so no image file is left beside the PDF.
                    Using ms As New MemoryStream()
                        b.Save(ms, Imaging.ImageFormat.Png)
                        ms.Position = 0
                        Using img = XImage.FromStream(ms)
                            Dim page = doc.AddPage()
                            page.Width = PdfSharp.Drawing.XUnit.FromPoint(img.PointWidth)
                            page.Height = PdfSharp.Drawing.XUnit.FromPoint(img.PointHeight)
                            Using gfx = XGraphics.FromPdfPage(page)
                                gfx.DrawImage(img, 0, 0)
                            End Using
                        End Using
                    End Using
                End Using
            Next
            doc.Save(file)
        End Using
    End Sub

    Private Shared Function NewFolder(name As String) As String
        Dim d = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"), name)
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub Barcode_separation_hands_a_queued_pdf_back_to_its_folder_as_a_tiff()
        Dim watched = NewFolder("in")
        Dim temp = NewFolder("temp") & Path.DirectorySeparatorChar
        Dim original = Path.Combine(watched, "scan.pdf")
        ' Page 1 is a separator whose QR code carries the configured BarcodeValue, and page 2 is a
        ' page of text.
        ScannedPdf(original, "QR:SEPARATOR", "INVOICE 4711")
        ' A queued job consists of the PDF copied into the temp folder plus a .tmp file of the
        ' same base name whose text is the original's path. That path leads StartProcess to the
        ' watched folder and its configuration.
        File.Copy(original, temp & "scan.pdf")
        File.WriteAllText(temp & "scan.tmp", original)
        Dim account = Configure(watched)
        Try
            Dim svc As New Service1() With {.TempPath = temp}

            svc.StartProcess()

            ' The original PDF is expected to be gone, a two-frame scan.tif to be in the watched
            ' folder, and the temp folder to be empty.
            Assert.False(File.Exists(original))
            Using tif = Image.FromFile(Path.Combine(watched, "scan.tif"))
                Assert.Equal(2, tif.GetFrameCount(Imaging.FrameDimension.Page))
            End Using
            Assert.Empty(Directory.GetFiles(temp))
        Finally
            Unconfigure(account)
        End Try
    End Sub

    ' The exchanger file of "Run_process": a line without a comma (a heading, a blank line) is skipped.
    <Fact>
    Public Sub The_exchanger_file_finds_the_value_past_a_line_without_comma()
        Dim db = Path.Combine(NewFolder("exchanger"), "kunden.csv")
        File.WriteAllText(db, "Rechnungen" & vbLf & vbLf & "RE-47,Kunde A" & vbLf)

        ' No row is keyed "RE-4711", yet the row "RE-47" is expected to answer even though a
        ' heading and a blank line come first. "XY-4711" matches no row and comes back unchanged.
        Assert.Equal("Kunde A", CStr(New Service1().ExchangeASCI(db, "RE-4711", 5, 0)))
        Assert.Equal("XY-4711", CStr(New Service1().ExchangeASCI(db, "XY-4711", 5, 0)))
    End Sub

    ' AI splitting: each part's XML carries the metadata and its own document type only.
    <Fact>
    Public Sub Each_part_of_an_ai_split_gets_its_own_document_type()
        Dim folder = NewFolder("split")
        Dim pdf = Path.Combine(folder, "scan.pdf")
        ' The pages are blank, so only the segment XML decides the split: page 1 becomes Rechnung
        ' and page 2 Lieferschein, and both share the Metadaten block.
        SplittingTests.WritePdf(pdf, 2)
        Dim xml = "<segments><segment><doctype>Rechnung</doctype><start_page>1</start_page><end_page>1</end_page></segment>" &
                  "<segment><doctype>Lieferschein</doctype><start_page>2</start_page><end_page>2</end_page></segment>" &
                  "<Metadaten><feld name=""Kunde"" inhalt=""4711""/></Metadaten></segments>"

        Dim svc As New Service1()

        svc.SplitPdfByXml(xml, pdf, Path.Combine(folder, "out"), 2)

        Dim second = System.Xml.Linq.XDocument.Load(Path.Combine(folder, "out", "page_2_Lieferschein.xml"))
        ' The second part must carry exactly one Dokumentenart field with its own type, plus the
        ' shared Kunde field once.
        Dim types = second.Descendants("feld").Where(Function(f) f.Attribute("name").Value = "Dokumentenart").Select(Function(f) f.Attribute("inhalt").Value)
        Assert.Equal({"Lieferschein"}, types.ToArray())
        Assert.Single(second.Descendants("feld").Where(Function(f) f.Attribute("name").Value = "Kunde"))
    End Sub

    ' An XRechnung in UBL syntax names its standard and version in cbc:CustomizationID.
    <Fact>
    Public Sub A_ubl_xrechnung_is_recognised()
        Dim file = Path.Combine(NewFolder("xrechnung"), "rechnung.xml")
        System.IO.File.WriteAllText(file,
            "<Invoice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">" &
            "<cbc:CustomizationID>urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0</cbc:CustomizationID>" &
            "<cbc:ProfileID>urn:fdc:peppol.eu:2017:poacc:billing:01:1.0</cbc:ProfileID><cbc:ID>RE-4711</cbc:ID></Invoice>")

        ' For this UBL CustomizationID, GetXRechnungTyp is expected to return "BT-DE-".
        Assert.Equal("BT-DE-", New Service1().GetXRechnungTyp(file))
    End Sub
End Class
