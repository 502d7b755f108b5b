' The separator-sheet form (jobs: compose the text, choose the output, make the PDF with the chosen barcode).
' The form shows message boxes: the tests need a display (Xvfb, DISPLAY set) and close each box as it opens.
' The barcodes in the saved PDF are read back by rendering the page and scanning it.
Imports System.Windows.Forms
Imports GdPicture14

Public Class SeperatorTests

    ' Runs the action and closes every other form it opens; returns how many opened.
    Private Shared Function CountMessageBoxes(main As Form, action As Action) As Integer
        ' The Tick handler captures count. A Forms timer ticks on the UI thread only while
        ' messages are pumped, such as inside a message box's modal loop, so each box is closed
        ' from within that loop and the action can then return.
        Dim count = 0
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' ToList copies OpenForms because closing a form removes it
                                   ' from that collection during the loop. The form under test is
                                   ' excluded so it stays open. A form still open at a later tick
                                   ' would be counted again.
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot main).ToList()
                                       count += 1
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            ' The action runs synchronously. The timer is disposed right after it returns, so no
            ' tick changes count once it is read.
            action()
        End Using
        Return count
    End Function

    ' Renders page 1 of the PDF and returns the values the scanner finds for the kind.
    Private Shared Function ReadCodes(pdfPath As String, kind As String) As List(Of String)
        Dim pdf As New GdPicturePDF(), img As New GdPictureImaging(), found As New List(Of String)
        Assert.Equal(GdPictureStatus.OK, pdf.LoadFromFile(pdfPath, False))
        pdf.SelectPage(1)
        ' The returned image id has to be released after the scan, which happens below.
        Dim id = pdf.RenderPageToGdPictureImageEx(200, True, 0)
        ' Any kind other than DataMatrix and QR-Code, such as "Code 128" or "Deutsche Post", goes
        ' to the 1D reader.
        Select Case kind
            Case "DataMatrix"
                img.BarcodeDataMatrixReaderDoScan(id, BarcodeDataMatrixReaderScanMode.BestQuality, 2)
                ' Reader results are numbered from 1. With none found, the loop body never runs
                ' and the list stays empty.
                For i = 1 To img.BarcodeDataMatrixReaderGetBarcodeCount() : found.Add(img.BarcodeDataMatrixReaderGetBarcodeValue(i)) : Next
            Case "QR-Code"
                img.BarcodeQRReaderDoScan(id, BarcodeQRReaderScanMode.BestQuality, 2)
                For i = 1 To img.BarcodeQRReaderGetBarcodeCount() : found.Add(img.BarcodeQRReaderGetBarcodeValue(i)) : Next
            Case Else
                img.Barcode1DReaderDoScan(id, Barcode1DReaderScanMode.BestQuality, Barcode1DReaderType.Barcode1DReaderNone, False, 0)
                For i = 1 To img.Barcode1DReaderGetBarcodeCount() : found.Add(img.Barcode1DReaderGetBarcodeValue(i)) : Next
        End Select
        img.ReleaseGdPictureImage(id)
        pdf.CloseDocument()
        Return found
    End Function

    Private Shared Function Generate(f As Global.Seperator.Seperator, kind As String, first As String, second As String) As String
        ' A fresh folder per call keeps runs apart. It does not exist yet, so the File.Exists
        ' checks also prove that generating creates it.
        Dim dir = Path.Combine(Path.GetTempPath(), "sep026_" & Guid.NewGuid().ToString("N"))
        f.BarcodeTypeBox.SelectedItem = kind
        f.ContentBox.Text = first
        f.SecondContentBox.Text = second
        f.OutputPathBox.Text = Path.Combine(dir, "print.pdf")
        ' PerformClick does nothing on a button that cannot be selected, so the button is made
        ' visible first.
        f.GeneratePdfButton.Visible = True
        ' Exactly one message box is expected from a single generate click.
        Assert.Equal(1, CountMessageBoxes(f, Sub() f.GeneratePdfButton.PerformClick()))
        Return f.OutputPathBox.Text
    End Function

    <Theory>
    <InlineData("DataMatrix", "root", "SEP-2026-0042")>
    <InlineData("QR-Code", "root", "SEP-2026-0042")>
    <InlineData("Code 128", "root", "")>
    <InlineData("Deutsche Post", "12345678901234", "")>
    Public Sub GeneratedPdfCarriesTheTextsInTheChosenBarcode(kind As String, first As String, second As String)
        Using f As New Global.Seperator.Seperator()
            f.Show()
            Dim pdf = Generate(f, kind, first, second)
            Assert.True(File.Exists(pdf))
            ' Empty texts are dropped, and both lists are sorted so the scanner's order does not
            ' matter. For example, "root" with "" expects only "root".
            Dim expected = {first, second}.Where(Function(s) s <> "").OrderBy(Function(s) s).ToList()
            Assert.Equal(expected, ReadCodes(pdf, kind).OrderBy(Function(s) s).ToList())
            Directory.Delete(Path.GetDirectoryName(pdf), True)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyTextsGiveASheetWithoutBarcode()
        Using f As New Global.Seperator.Seperator()
            f.Show()
            Dim pdf = Generate(f, "QR-Code", "", "")
            Assert.True(File.Exists(pdf))
            Assert.Empty(ReadCodes(pdf, "QR-Code"))
            Directory.Delete(Path.GetDirectoryName(pdf), True)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsComposeTheTextFromTheFields()
        Using f As New Global.Seperator.Seperator()
            f.Show()
            Assert.Equal("QR-Code", f.BarcodeTypeBox.SelectedItem)
            f.SelectedPathBox.Text = "/scans/batch7"
            f.AddUserNameButton.PerformClick()
            f.AddComputerNameButton.PerformClick()
            f.AddDateButton.PerformClick()
            f.AddTimeButton.PerformClick()
            f.AddPathButton.PerformClick()
            ' Each button appends its value to ContentBox in click order with no separator. The
            ' date and time come from the form's own boxes.
            Assert.Equal(Environment.UserName & Environment.MachineName & f.DateBox.Text & f.TimeBox.Text & "/scans/batch7", f.ContentBox.Text)
        End Using
    End Sub

End Class
