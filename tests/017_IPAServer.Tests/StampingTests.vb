' Checks the QR stamp that Service1.ProcessPdfJob puts on a queued PDF. QueuedPdf writes a blank
' PDF with PdfSharp into a fresh temp folder and returns, through ByRef, a Service1 pointed at
' that folder with stamping on and OCR off. Each test then sets the every-page flag, runs the job,
' and reads the stamps back with QrCodesOnPages. The order matters: the flag is set after
' QueuedPdf builds the service and before ProcessPdfJob runs.
Imports PdfSharp.Pdf

' Stamping of a queued PDF in the temp-folder job (ProcessPdfJob, as StartProcess hands it a PDF):
' the configured QR stamp (AddBarcodeStampSub) on the first page or on every page.
Public Class StampingTests

    ''' <summary>
    ''' Renders each page at 150 dpi and scans it for QR codes, giving one entry per page in page
    ''' order. An entry is the first code's value, or an empty string when the page has none, so a
    ''' missing stamp shows up as "" at that page's position. The file must load, or the assertion
    ''' fails before any page is read.
    ''' </summary>
    Private Shared Function QrCodesOnPages(pdf As String) As List(Of String)
        Dim found As New List(Of String)
        Using doc As New GdPicture14.GdPicturePDF(), img As New GdPicture14.GdPictureImaging()
            Assert.Equal(GdPicture14.GdPictureStatus.OK, doc.LoadFromFile(pdf, False))
            For p = 1 To doc.GetPageCount()
                doc.SelectPage(p)
                Dim id = doc.RenderPageToGdPictureImage(150, True)
                img.BarcodeQRReaderDoScan(id)
                found.Add(If(img.BarcodeQRReaderGetBarcodeCount() > 0, img.BarcodeQRReaderGetBarcodeValue(1), ""))
                img.ReleaseGdPictureImage(id)
            Next
        End Using
        Return found
    End Function

    Private Shared Function QueuedPdf(pages As Integer, ByRef svc As Service1) As String
        ' The folder path ends in a directory separator, so temp & "doc.pdf" lands inside the
        ' folder and TempPath names the folder with its trailing separator.
        Dim temp = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(temp)
        Using doc As New PdfDocument()
            For i = 1 To pages
                doc.AddPage()
            Next
            doc.Save(temp & "doc.pdf")
        End Using
        ' Only the every-page flag is left unset here, so each test decides it on the returned
        ' service before running the job.
        svc = New Service1() With {.TempPath = temp, .SourceFileWhenProcessStarts = "/in/box/doc.pdf",
            .ocrActive = False, .AddBarcodeStamp = True, .AddBarcodeStampValue = "4711", .AddBarcodeStampDistLeft = 20, .AddBarcodeStampDistTop = 20, .AddBarcodeStampFaktor = "4"}
        Return temp & "doc.pdf"
    End Function

    <Fact>
    Public Sub The_qr_stamp_goes_on_the_first_page_only()
        Dim svc As Service1 = Nothing
        Dim pdf = QueuedPdf(2, svc)
        svc.AddBarcodeStampEveryPage = False

        ' The job gets only the bare file name, which matches the file written under the service's
        ' TempPath.
        svc.ProcessPdfJob("doc.pdf")

        ' Page 1 carries the configured value and page 2 reads as empty, the form QrCodesOnPages
        ' gives for a page without a code.
        Assert.Equal({"4711", ""}, QrCodesOnPages(pdf))
    End Sub

    <Fact>
    Public Sub The_qr_stamp_goes_on_every_page_when_configured()
        Dim svc As Service1 = Nothing
        Dim pdf = QueuedPdf(2, svc)
        svc.AddBarcodeStampEveryPage = True

        svc.ProcessPdfJob("doc.pdf")

        Assert.Equal({"4711", "4711"}, QrCodesOnPages(pdf))
    End Sub
End Class
