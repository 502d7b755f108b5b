Imports System.Drawing

' Blank pages out of a scanned multipage TIFF (DeleteBlankPagesSub, as OCRMakeSPDF_New calls it):
' the pages that are left go to name_blankpage.tif.
Public Class BlankPageTests

    ' A TIFF of the pages of a PDF: "" is a blank page, any other entry a page with a black bar.
    Friend Shared Sub ScannedTiff(file As String, ParamArray pages As String())
        Dim pdf = file & ".pdf"
        Using doc As New PdfSharp.Pdf.PdfDocument()
            For Each p In pages
                Using g = PdfSharp.Drawing.XGraphics.FromPdfPage(doc.AddPage())
                    If p <> "" Then g.DrawRectangle(PdfSharp.Drawing.XBrushes.Black, 100, 100, 300, 200)
                End Using
            Next
            doc.Save(pdf)
        End Using
        Using c As New GdPicture14.GdPictureDocumentConverter()
            Assert.Equal(GdPicture14.GdPictureStatus.OK, c.LoadFromFile(pdf, GdPicture14.DocumentFormat.DocumentFormatPDF))
            Assert.Equal(GdPicture14.GdPictureStatus.OK, c.SaveAsTIFF(file, GdPicture14.TiffCompression.TiffCompressionAUTO))
        End Using
    End Sub

    <Fact>
    Public Sub Two_blank_pages_in_a_row_are_both_deleted()
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim tif = Path.Combine(folder, "scan.tif")
        ScannedTiff(tif, "page 1", "", "", "page 4")
        Dim svc As New Service1() With {.TempPath = folder & Path.DirectorySeparatorChar, .DeleteBlankPages = True, .BlankPageConfidence = 99}

        svc.DeleteBlankPagesSub(tif)

        Using result = Image.FromFile(Path.Combine(folder, "scan_blankpage.tif"))
            Assert.Equal(2, result.GetFrameCount(Imaging.FrameDimension.Page))
        End Using
    End Sub
End Class
