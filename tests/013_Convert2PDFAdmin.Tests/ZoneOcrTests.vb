' Zone OCR of the zone selector (ZoneOCRSelector's test button → OCR_functions.OCR_Zone_PicturePDF):
' the text inside a rectangle (inches) on page 1 of a PDF. The PDF is made here; OCR runs on tesseract.
' Form1's "OCR zone n" button opens the selector on the zone's settings; its Save Zone writes them back.
' The zone tester pages through a PDF one rendered page at a time.
Imports System.Reflection
Imports System.Windows.Forms
Imports Convert2PDF_Admin
Imports GdPicture14

Public Class ZoneOcrTests

    ''' <summary>
    ''' Makes one US Letter page measured in inches, with "INVOICE 4711" at 1.5 inches down and
    ''' "ELSEWHERE 9999" at 5 inches down.
    ''' </summary>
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
        ' The zone starts at 0.8 inches across and down, is 6.0 wide and 1.2 high, and so covers
        ' only the first line of text.
        Dim r = OCR_functions.OCR_Zone_PicturePDF(file, Path.GetTempPath(), "eng", "Zone", "", 1, 200, 0.8, 0.8, 6.0, 1.2, "")
        IO.File.Delete(file)
        ' If the call fails, the assertion message shows the result and exception texts.
        Assert.False(r.HasError OrElse r.HasException, r.ResultMessage & r.ExceptionMessage)
        Assert.Contains("4711", r.Result)
        Assert.DoesNotContain("9999", r.Result)
    End Sub

    <Fact>
    Public Sub AZoneDrawnInTheSelectorIsTestedAndSavedIntoItsZone()
        Dim file = MadePdf()
        Dim main = DefaultForm1()
        main.OCRZoneChosenFile = file
        main.ddlOCRZone1Language.Items.Add("eng") ' the language lists are empty in this build
        main.ddlOCRZone1Language.SelectedIndex = 0
        main.txbOCRZone1RegEx.Text = "\d+"
        ' Raises the button's Click directly, without the checks PerformClick makes on whether the
        ' button can be selected.
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main.btnOCRZone1, {EventArgs.Empty})
        ' The button opened the default ZoneOCRSelector instance from My.Forms, which is not
        ' public, so it is reached by reflection.
        Dim forms = GetType(Form1).Assembly.GetType("Convert2PDF_Admin.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim sel = CType(forms.GetType().GetProperty("ZoneOCRSelector").GetValue(forms), ZoneOCRSelector)
        ' The selector opens with the zone's own pattern from Form1.
        Assert.Equal("\d+", sel.txbPattern.Text)
        sel.txbPattern.Text = "INVOICE (\d+)"
        sel.txbGroup.Text = "1"

        ' drag over 0.8 to 6.8 inches across and 0.8 to 2.0 down on the shown page
        Dim v = sel.GdViewer1, dpi = v.HorizontalResolution, z = v.Zoom
        ' ox and oy centre the page in the viewer. A screen point is the offset plus inches × dpi
        ' × zoom; for example, at 96 dpi and zoom 1, 0.8 inches becomes ox+77.
        Dim ox = Math.Max(0, (v.ClientSize.Width - 8.5 * dpi * z) / 2), oy = Math.Max(0, (v.ClientSize.Height - 11 * dpi * z) / 2)
        Dim at = Function(x As Double, y As Double) New MouseEventArgs(MouseButtons.Left, 1, CInt(ox + x * dpi * z), CInt(oy + y * dpi * z), 0)
        For Each s In {Tuple.Create("OnMouseDown", at(0.8, 0.8)), Tuple.Create("OnMouseMove", at(6.8, 2.0)), Tuple.Create("OnMouseUp", at(6.8, 2.0))}
            v.GetType().GetMethod(s.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {s.Item2})
        Next
        Using answers As New DialogAnswers()
            sel.btnTestResult.PerformClick()
            ' Shown holds the texts of the message boxes; only the value of group 1, "4711",
            ' appears.
            Assert.Equal({"4711"}, answers.Shown)
        End Using
        sel.btnSaveZone.PerformClick()
        IO.File.Delete(file)
        Assert.Equal("INVOICE (\d+)", main.txbOCRZone1RegEx.Text)
        Assert.Equal("1", main.txbOCRZone1RegExGroup.Text)
        ' The saved coordinates are separated by "|". The first field is close to the 0.8 inch
        ' start, the third close to the 6.0 inch width (6.8 − 0.8), and the last two are "1" and
        ' "0".
        Dim c = main.txbOCRZone1Coordinates.Text.Split("|"c)
        Assert.Equal({"1", "0"}, c.Skip(4))
        Assert.InRange(CDbl(c(0)), 0.75, 0.85)
        Assert.InRange(CDbl(c(2)), 5.9, 6.1)
    End Sub

    <Fact>
    Public Sub AMissingFileIsReportedAsAnError()
        Dim r = OCR_functions.OCR_Zone_PicturePDF(Path.Combine(Path.GetTempPath(), "c2pdf013_missing.pdf"), Path.GetTempPath(), "eng", "Zone", "", 1, 200, 0.8, 0.8, 6.0, 1.2, "")
        Assert.True(r.HasError)
        ' A missing file gives an error flag and a null Result, not an exception.
        Assert.Null(r.Result)
    End Sub

    <Fact>
    Public Sub TheZoneTesterPagesThroughAPdfAndShowsEachPagesZones()
        Dim file = Path.Combine(Path.GetTempPath(), "c2pdf013_" & Guid.NewGuid().ToString("N") & ".pdf")
        Using pdf As New GdPicturePDF()
            pdf.NewPDF()
            ' Two blank pages with sizes in points, so the tester has a page to step to.
            pdf.NewPage(612.0F, 792.0F)
            pdf.NewPage(612.0F, 792.0F)
            pdf.SaveToFile(file)
            pdf.CloseDocument()
        End Using
        Dim main = DefaultForm1()
        main.OCRZoneChosenFile = file
        ' The two zones differ in their second and fifth fields. Page 1 shows exactly one region.
        main.txbOCRZone1Coordinates.Text = "1|1|2|1|1|0"
        main.txbOCRZone2Coordinates.Text = "1|3|2|1|2|0"
        Try
            Using t As New ZoneOCRTester()
                t.Show()
                Assert.Equal(1, t.GdViewer1.RegionCount)
                t.btnForward.PerformClick()
                Assert.Equal(2, CInt(t.ActualPage))
                Assert.Equal("2", t.lblPageNumber.Text)
                ' Forward on the last page stays at page 2, and Back returns to page 1.
                t.btnForward.PerformClick()
                Assert.Equal(2, CInt(t.ActualPage))
                t.btnBack.PerformClick()
                Assert.Equal(1, CInt(t.ActualPage))
            End Using
        Finally
            ' Form1's shared default instance is reset so other tests start clean.
            main.OCRZoneChosenFile = ""
            main.txbOCRZone1Coordinates.Text = ""
            main.txbOCRZone2Coordinates.Text = ""
            IO.File.Delete(file)
        End Try
    End Sub

End Class
