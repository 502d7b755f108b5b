' Builds a one-page PDF that holds only an image of two text lines and uses GdPicture to confirm
' the page has no readable text. It then runs the service's OCR_PDF on the file and expects both
' lines to be readable at the same path. ScannedPdf draws the lines onto a bitmap and embeds it as
' the page, and PageText reads page 1 back. The assembly attribute makes every test in the project
' run one after another.
Imports System.Drawing
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

' The tests share the service's shared state (IpaApi, GlobalSettings) and native imaging: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' OCR of a scanned PDF (OCR_PDF): the text of the page image ends up in the PDF in place of the original.
Public Class OcrTests

    Private Shared Function ScannedPdf(folder As String, ParamArray lines As String()) As String
        Dim png = Path.Combine(folder, "page.png")
        Using b As New Bitmap(1700, 800), g = Graphics.FromImage(b), f As New Font(FontFamily.GenericMonospace, 64, FontStyle.Regular, GraphicsUnit.Pixel)
            g.Clear(Color.White)
            For i = 0 To lines.Length - 1
                g.DrawString(lines(i), f, Brushes.Black, 40, 60 + i * 110)
            Next
            ' At 200 dpi XImage reports 1700×72/200 = 612 by 800×72/200 = 288 points, so the page
            ' is sized to match the image exactly.
            b.SetResolution(200, 200)
            b.Save(png, Imaging.ImageFormat.Png)
        End Using
        Dim pdf = Path.Combine(folder, "scan.pdf")
        Using doc As New PdfDocument(), img = XImage.FromFile(png)
            Dim page = doc.AddPage()
            page.Width = PdfSharp.Drawing.XUnit.FromPoint(img.PointWidth)
            page.Height = PdfSharp.Drawing.XUnit.FromPoint(img.PointHeight)
            Using gfx = XGraphics.FromPdfPage(page)
                gfx.DrawImage(img, 0, 0)
            End Using
            doc.Save(pdf)
        End Using
        Return pdf
    End Function

    Private Shared Function PageText(pdf As String) As String
        Using p As New GdPicture14.GdPicturePDF()
            Assert.Equal(GdPicture14.GdPictureStatus.OK, p.LoadFromFile(pdf, False))
            p.SelectPage(1)
            Return p.GetPageText()
        End Using
    End Function

    <Fact>
    Public Sub A_scanned_pdf_gets_its_text()
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim pdf = ScannedPdf(folder, "INVOICE NUMBER", "Sehr geehrte Damen")
        ' Before OCR the page is only an image, so none of the drawn text can be read; any text
        ' found later must therefore come from OCR_PDF.
        Assert.DoesNotContain("INVOICE", PageText(pdf))
        Dim svc As New Service1() With {.ocrlanguage = "German", .AppPath = folder & Path.DirectorySeparatorChar}

        svc.OCR_PDF(pdf)

        Assert.True(File.Exists(pdf))
        ' OCR_PDF is expected to replace the PDF in place and leave no "scan.pdf.ocr" file behind.
        Assert.False(File.Exists(pdf & ".ocr"))
        Dim text = PageText(pdf)
        Assert.Contains("INVOICE NUMBER", text)
        Assert.Contains("Sehr geehrte Damen", text)
    End Sub
End Class
