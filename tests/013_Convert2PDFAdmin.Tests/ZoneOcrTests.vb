' Zone OCR of the zone selector (ZoneOCRSelector's test button → OCR_functions.OCR_Zone_PicturePDF):
' the text inside a rectangle (inches) on page 1 of a PDF. The PDF is made here; OCR runs on tesseract.
Imports Convert2PDF_Admin
Imports GdPicture14

Public Class ZoneOcrTests

    Private Shared Function MadePdf() As String
        Dim file = Path.Combine(Path.GetTempPath(), "c2pdf013_" & Guid.NewGuid().ToString("N") & ".pdf")
        Using pdf As New GdPicturePDF()
            pdf.NewPDF()
            pdf.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitInch)
            pdf.NewPage(8.5F, 11.0F)
            Dim font = pdf.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaBold)
            pdf.SetTextSize(36)
            pdf.DrawText(font, 1.0F, 1.5F, "INVOICE 4711")
            pdf.DrawText(font, 1.0F, 5.0F, "ELSEWHERE 9999")
            pdf.SaveToFile(file)
            pdf.CloseDocument()
        End Using
        Return file
    End Function

    <Fact>
    Public Sub TheZoneGivesOnlyTheTextInsideIt()
        Dim file = MadePdf()
        Dim r = OCR_functions.OCR_Zone_PicturePDF(file, Path.GetTempPath(), "eng", "Zone", "", 1, 200, 0.8, 0.8, 6.0, 1.2, "")
        IO.File.Delete(file)
        Assert.False(r.HasError OrElse r.HasException, r.ResultMessage & r.ExceptionMessage)
        Assert.Contains("4711", r.Result)
        Assert.DoesNotContain("9999", r.Result)
    End Sub

    <Fact>
    Public Sub AMissingFileIsReportedAsAnError()
        Dim r = OCR_functions.OCR_Zone_PicturePDF(Path.Combine(Path.GetTempPath(), "c2pdf013_missing.pdf"), Path.GetTempPath(), "eng", "Zone", "", 1, 200, 0.8, 0.8, 6.0, 1.2, "")
        Assert.True(r.HasError)
        Assert.Null(r.Result)
    End Sub

End Class
