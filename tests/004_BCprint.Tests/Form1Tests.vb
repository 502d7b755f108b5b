' The label form (job: print a DataMatrix label of the typed text on the default printer).
' The tests need a display (Xvfb, DISPLAY set) and the default printer "PDF" of cups-pdf, which writes each
' printed job to ~/PDF; the label is read back from that file by rendering the page and scanning it.
Imports System.Windows.Forms
Imports GdPicture14

Public Class Form1Tests

    Private Shared ReadOnly PdfDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    Private Shared Function PrintedFiles() As HashSet(Of String)
        Return If(Directory.Exists(PdfDir), New HashSet(Of String)(Directory.GetFiles(PdfDir, "*.pdf")), New HashSet(Of String))
    End Function

    ' Waits up to the given seconds for a new, complete file in ~/PDF.
    Private Shared Function WaitForNewFile(before As HashSet(Of String), seconds As Integer) As String
        Dim until = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            Dim n = PrintedFiles().Where(Function(f) Not before.Contains(f)).FirstOrDefault()
            If n IsNot Nothing Then
                Dim size = -1L
                While size <> New FileInfo(n).Length
                    size = New FileInfo(n).Length
                    Threading.Thread.Sleep(500)
                End While
                Return n
            End If
            Threading.Thread.Sleep(250)
        End While
        Return Nothing
    End Function

    Private Shared Function ReadDataMatrix(pdfPath As String) As List(Of String)
        Dim pdf As New GdPicturePDF(), img As New GdPictureImaging(), found As New List(Of String)
        Assert.Equal(GdPictureStatus.OK, pdf.LoadFromFile(pdfPath, False))
        pdf.SelectPage(1)
        Dim id = pdf.RenderPageToGdPictureImageEx(200, True, 0)
        img.BarcodeDataMatrixReaderDoScan(id, BarcodeDataMatrixReaderScanMode.BestQuality, 1)
        For i = 1 To img.BarcodeDataMatrixReaderGetBarcodeCount() : found.Add(img.BarcodeDataMatrixReaderGetBarcodeValue(i)) : Next
        img.ReleaseGdPictureImage(id)
        pdf.CloseDocument()
        Return found
    End Function

    <Fact>
    Public Sub PrintButtonPrintsALabelWithTheTextAsDataMatrix()
        Dim text = "DOSSIER-" & New Random().Next(1000, 9999).ToString()
        Using f As New BC_print.Form1()
            f.Show()
            f.DataTextBox.Text = text
            Dim before = PrintedFiles()
            f.PrintButton.PerformClick()
            Dim printed = WaitForNewFile(before, 60)
            Assert.NotNull(printed)
            Assert.Equal({text}, ReadDataMatrix(printed))
            File.Delete(printed)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyTextPrintsNothing()
        Using f As New BC_print.Form1()
            f.Show()
            f.DataTextBox.Text = ""
            Dim before = PrintedFiles()
            f.PrintButton.PerformClick()
            Assert.Null(WaitForNewFile(before, 8))
        End Using
    End Sub

End Class
