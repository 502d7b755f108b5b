' Exercises the zalratec library's PDF, barcode, OCR, blank-check, MRZ and fingerprint routines on
' inputs generated at run time. xUnit builds a new instance per test, so each test gets its own
' folder under the temp path, created in the constructor and deleted with all its contents by
' Dispose. TextPdf turns text into a PDF through the library itself, Page draws lines of text into
' a white bitmap, and Tiff300 stores any bitmap as a 300 dpi TIFF via GdPicture. The tests chain
' these helpers and then assert on the result object the routine returns.
Imports System.Drawing.Imaging
Imports zalratec

' Jobs of the OCR and PDF library, each on files the test makes in a temporary folder.
Public Class ZalratecTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "zalratec_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleanup errors are swallowed, so a file still held open cannot fail a test that has
        ' already passed.
        Try : Directory.Delete(_dir, True) : Catch : End Try
    End Sub

    ''' <summary>A text file made into a PDF by the library's own ConvertXmlToPDF.</summary>
    Private Function TextPdf(name As String, text As String) As String
        Dim txt = Path.Combine(_dir, name & ".txt")
        File.WriteAllText(txt, text)
        Assert.True(gd_routines.ConvertXmlToPDF(txt).Success)
        ' The returned path swaps ".txt" for ".l.pdf", the name the test expects ConvertXmlToPDF
        ' to write beside the text file; for "invoice" that is invoice.l.pdf in the test folder.
        Return Path.ChangeExtension(txt, ".l.pdf")
    End Function

    ''' <summary>A 300 dpi TIFF page, white, with the lines drawn in a monospace font when given.</summary>
    Private Function Page(name As String, width As Integer, height As Integer, fontSize As Single, ParamArray lines As String()) As String
        Using b As New Bitmap(width, height), g = Graphics.FromImage(b), f As New Font(FontFamily.GenericMonospace, fontSize, FontStyle.Regular, GraphicsUnit.Pixel)
            g.Clear(Color.White)
            For i = 0 To lines.Length - 1
                ' Lines start 40 pixels from the top and are spaced 1.6 times the pixel font size
                ' apart; at size 60 the second line starts at 40 + 96 = 136 pixels.
                g.DrawString(lines(i), f, Brushes.Black, 40, 40 + i * fontSize * 1.6F)
            Next
            Return Tiff300(name, b)
        End Using
    End Function

    ''' <summary>Saves the bitmap as a TIFF that states 300 dpi (Mono's own TIFF encoder writes no resolution).</summary>
    Private Function Tiff300(name As String, b As Bitmap) As String
        Dim png = Path.Combine(_dir, name & ".png"), tif = Path.Combine(_dir, name & ".tif")
        ' The bitmap is first written as PNG so GdPicture can load it, then given 300 dpi on both
        ' axes before it is saved as TIFF.
        b.Save(png, ImageFormat.Png)
        Using im As New GdPicture14.GdPictureImaging
            Dim id = im.CreateGdPictureImageFromFile(png)
            im.SetHorizontalResolution(id, 300)
            im.SetVerticalResolution(id, 300)
            Assert.Equal(GdPicture14.GdPictureStatus.OK, im.SaveAsTIFF(id, tif, GdPicture14.TiffCompression.TiffCompressionAUTO))
            im.ReleaseGdPictureImage(id)
        End Using
        Return tif
    End Function

    <Fact>
    Public Sub PdfWithText_GivesItsText()
        Dim pdf = TextPdf("invoice", "Rechnung 4711 Betrag 99.50 EUR")

        Assert.Equal("True", OCR_routines.PDFhasText(pdf).Result)
        Dim all = gd_routines.GetAllTextinPdfFile(pdf)
        Assert.True(all.Success)
        Assert.Contains("Rechnung 4711 Betrag 99.50 EUR", all.ResultMessage)
    End Sub

    <Fact>
    Public Sub TwoPdfs_MergeIntoTheSumOfTheirPages()
        Dim one = TextPdf("one", "first document")
        Dim two = TextPdf("two", New String("x"c, 162 * 75))   ' 75 lines of 162 characters: two pages
        Dim merged = Path.Combine(_dir, "merged.pdf")

        Assert.True(gd_routines.MergePDFs(one, two, merged, False).Success)

        Using pdf = UglyToad.PdfPig.PdfDocument.Open(merged)
            ' One page from the short text plus two from the long one gives three; PdfPig, a
            ' reader separate from the library, does the counting.
            Assert.Equal(3, pdf.NumberOfPages)
        End Using
        ' Merging must leave both inputs in place.
        Assert.True(File.Exists(one) AndAlso File.Exists(two))
    End Sub

    <Fact>
    Public Sub ImageWithQrCode_GivesItsValue()
        ' ZXing draws a 400 by 400 QR code with a margin of 4, which Tiff300 then marks as 300
        ' dpi.
        Dim writer As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.QR_CODE, .Options = New ZXing.Common.EncodingOptions With {.Width = 400, .Height = 400, .Margin = 4}}
        Dim file As String
        Using b = writer.Write("SPC-QR-4711")
            file = Tiff300("qr", b)
        End Using

        Dim r = gd_routines.ReadQrCodes(file)

        Assert.True(r.Success)
        ' Exactly one code is expected, and the encoded text is its only list entry.
        Assert.Equal({"SPC-QR-4711"}, r.ResultList.ToArray())
    End Sub

    <Fact>
    Public Sub PdfPageWithQrCode_IsRenderedAndGivesItsValue()
        Dim writer As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.QR_CODE, .Options = New ZXing.Common.EncodingOptions With {.Width = 400, .Height = 400, .Margin = 4}}
        Dim tif As String
        Using b = writer.Write("SPC-QR-PDF")
            tif = Tiff300("qrpage", b)
        End Using
        ' The conversion is expected to write a PDF of the same name beside the TIFF, which the
        ' next call reads.
        Assert.True(gd_routines.ConvertImagefileToXXX(tif, "pdf").Success)

        Dim r = gd_routines.ReadQrCodes(Path.ChangeExtension(tif, ".pdf"))

        Assert.True(r.Success)
        Assert.Equal({"SPC-QR-PDF"}, r.ResultList.ToArray())
    End Sub

    <Fact>
    Public Sub BlankCheck_TellsBlankFromWrittenArea()
        Dim blank = Page("blank", 1200, 900, 60)
        Dim written = Page("written", 1200, 900, 60, "WRITTEN AREA", "SECOND LINE")

        ' Both images get the same region arguments, so only the drawn text tells the two results
        ' apart.
        Assert.Equal("IMAGE IN TARGET AREA BLANK", OCR_routines.CheckIfRoiOfImageIsBlank(blank, 1, 0, 0, 3, 1, 99).Result)
        Assert.Equal("IMAGE IN TARGET AREA NOT BLANK", OCR_routines.CheckIfRoiOfImageIsBlank(written, 1, 0, 0, 3, 1, 99).Result)
    End Sub

    <Fact>
    Public Sub MrzLines_AreRead()
        Dim file = Page("passport", 2200, 400, 48, "P<UTOERIKSSON<<ANNA<MARIA<<<<<<<<<<<<<<<<<<<", "L898902C36UTO7408122F1204159ZE184226B<<<<<10")

        Dim r = MRZ.Get_MRZ(file, 1, "mrz=0=0=2200=400", 300, "")

        Assert.True(r.Success, r.ExceptionMessage)
        ' Result may separate lines with CR, LF or both, and OCR may insert spaces, so the text is
        ' split on either character and spaces are removed before the prefixes are compared.
        Dim lines = r.Result.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Replace(" ", "")).ToArray()
        Assert.Contains(lines, Function(l) l.StartsWith("P<UTOERIKSSON<<ANNA<MARIA"))
        Assert.Contains(lines, Function(l) l.StartsWith("L898902C36") AndAlso l.Contains("7408122F1204159ZE184226B"))
    End Sub

    <Fact>
    Public Sub OcrOfRenderedText_GivesTheText()
        Dim file = Page("letter", 1500, 600, 64, "HELLO WORLD 2024", "Sehr geehrte Damen")

        Dim r = OCR_routines.OCR_Zone_Tif(file, "", "German", "", "", 1, 0, 0, 5, 2, "Best quality, slow")

        Assert.True(r.Success, r.ResultMessage & r.ExceptionMessage)
        Assert.Contains("HELLO WORLD 2024", r.Result)
        Assert.Contains("Sehr geehrte Damen", r.Result)
    End Sub

    <Fact>
    Public Sub OcrOfPdf_WhoseResultCannotBeSaved_KeepsTheOriginal()
        Dim pdf = TextPdf("scan", "already searchable")
        Directory.CreateDirectory(pdf & ".t")   ' a folder where the temporary result would go

        ' The expected outcome is failure, with the source PDF left in place rather than removed
        ' or replaced.
        Dim r = OCR_routines.OcrImagePDF(pdf, "", "eng", "", 300, True)

        Assert.False(r.Success)
        Assert.True(File.Exists(pdf))
    End Sub

    <Fact>
    Public Sub PageExtraction_ThatFails_LeavesTheSourceWhole()
        Dim pdf = TextPdf("twopages", New String("x"c, 162 * 75))
        ' ConvertPdfToTif is expected to write a TIFF of the same name beside the PDF; the
        ' two-page text gives a two-page TIFF.
        Assert.True(gd_routines.ConvertPdfToTif(pdf).Success)
        Dim tif = Path.ChangeExtension(pdf, ".tif")

        ' Index 0 exists and 5 does not, so the extraction fails; the TIFF must still have both of
        ' its pages afterwards.
        Dim r = gd_routines.ExtractPagesFromTifToNewTif(tif, New List(Of Integer) From {0, 5})   ' there is no sixth page

        Assert.False(r.Success)
        Using im As New GdPicture14.GdPictureImaging
            Dim id = im.CreateGdPictureImageFromFile(tif)
            Assert.Equal(2, im.GetPageCount(id))
            im.ReleaseGdPictureImage(id)
        End Using
    End Sub

    <Fact>
    Public Sub BlankCheck_OfPdfAndTiff_TellsBlankFromWrittenArea()
        Dim pdf = TextPdf("written", New String("W"c, 162 * 20))   ' 20 full lines
        Dim tiff = Path.Combine(_dir, "blank.tiff")
        ' The blank page is copied to a ".tiff" name, so the four-letter extension is also tested
        ' as an image input.
        File.Copy(Page("blank", 1200, 900, 60), tiff)

        ' A PDF of 20 full lines must read as not blank, and the plain white TIFF as blank.
        Assert.Equal("IMAGE IN TARGET AREA NOT BLANK", OCR_routines.CheckIfRoiOfImageIsBlank(pdf, 1, 0, 0, 8, 3, 99).Result)
        Assert.Equal("IMAGE IN TARGET AREA BLANK", OCR_routines.CheckIfRoiOfImageIsBlank(tiff, 1, 0, 0, 3, 1, 99).Result)
    End Sub

    <Fact>
    Public Sub Fingerprint_OfAFileThatGivesNoImage_IsNotReportedAsAdded()
        Dim db = Path.Combine(_dir, "fingerprints.db")
        Dim png = Path.Combine(_dir, "scan.png")
        ' A new Bitmap is fully transparent, so the saved PNG holds no visible content.
        Using b As New Bitmap(200, 200)
            b.Save(png, ImageFormat.Png)
        End Using

        Dim r = zalratec.TemplateMananger.TemplateManagerRoutines.CreateNewFingerprint(db, png, "Rechnung")

        ' The call must report failure and must not create the fingerprint database file.
        Assert.False(r.Success)
        Assert.False(File.Exists(db))
    End Sub
End Class
