' Stand-in for the imaging SDK's GdPictureDocumentConverter: PDF, image and plain-text input to PDF or TIFF
' (PDF pages rendered by pdfium, images by System.Drawing, text laid out by PDFsharp). Word/RTF/WMF input is
' handed to LibreOffice ("soffice", when installed); without it those formats report UnsupportedFeature.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Public Class GdPictureDocumentConverter
    Implements IDisposable

    Private _pdf As Byte()                 ' the loaded document as PDF
    Private _images As GdImage             ' or as image pages
    Private _stat As GdPictureStatus = GdPictureStatus.OK

    Public Function GetStat() As GdPictureStatus
        Return _stat
    End Function

    Private Shared ReadOnly ImageExt As String() = {".tif", ".tiff", ".jpg", ".jpeg", ".png", ".bmp", ".gif"}
    Private Shared ReadOnly OfficeExt As String() = {".doc", ".docx", ".rtf", ".odt", ".wmf", ".emf", ".xls", ".xlsx", ".ppt", ".pptx"}

    Public Function LoadFromFile(filePath As String, format As DocumentFormat) As GdPictureStatus
        CloseDocument()
        Try
            ' Only a missing file or folder is caught here, so other read failures, such as denied
            ' access or a file held open elsewhere, leave this method as exceptions, where the
            ' SDK's LoadFromFile reports failures through the GdPictureStatus it returns.
            Return LoadData(File.ReadAllBytes(filePath), Path.GetExtension(filePath).ToLowerInvariant(), format)
        Catch ex As FileNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As DirectoryNotFoundException
            _stat = GdPictureStatus.FileNotFound
        End Try
        Return _stat
    End Function

    Private Function LoadData(data As Byte(), ext As String, format As DocumentFormat) As GdPictureStatus
        Try
            Dim isPdf = format = DocumentFormat.DocumentFormatPDF OrElse (data.Length > 4 AndAlso Text.Encoding.ASCII.GetString(data, 0, 5) = "%PDF-")
            If isPdf Then
                _pdf = data
            ElseIf format = DocumentFormat.DocumentFormatTXT OrElse ext = ".txt" Then
                _pdf = TextToPdf(Text.Encoding.UTF8.GetString(data))
            ElseIf OfficeExt.Contains(ext) OrElse (format >= DocumentFormat.DocumentFormatRTF AndAlso format <= DocumentFormat.DocumentFormatWMF) Then
                _pdf = Office(data, If(ext = "", ".docx", ext))
                If _pdf Is Nothing Then _stat = GdPictureStatus.UnsupportedFeature : Return _stat
            Else
                _images = ImageStore.LoadImage(data, Nothing)
            End If
            _stat = GdPictureStatus.OK
        Catch ex As Exception
            _stat = GdPictureStatus.UnknownImageFormat
        End Try
        Return _stat
    End Function

    Private Shared Function TextToPdf(text As String) As Byte()
        LocalFontResolver.Install()
        Using doc As New PdfDocument, ms As New MemoryStream
            Dim font As New XFont("Courier", 9)
            Dim lines = text.Replace(vbCrLf, vbLf).Split(vbLf(0))
            Dim perPage = 70
            For start = 0 To Math.Max(0, lines.Length - 1) Step perPage
                Dim p = doc.AddPage()
                Using g = XGraphics.FromPdfPage(p)
                    For k = 0 To Math.Min(perPage, lines.Length - start) - 1
                        g.DrawString(lines(start + k), font, XBrushes.Black, 40, 50 + k * 10.5, XStringFormats.BaseLineLeft)
                    Next
                End Using
            Next
            doc.Save(ms, False)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>Office formats through a LibreOffice install ("soffice" on the path); Nothing when it is not there or fails.</summary>
    Private Shared Function Office(data As Byte(), ext As String) As Byte()
        Dim dir = Path.Combine(Path.GetTempPath(), "gdconv_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim src = Path.Combine(dir, "in" & ext)
            File.WriteAllBytes(src, data)
            Dim psi As New ProcessStartInfo("soffice", String.Format("--headless --convert-to pdf --outdir ""{0}"" ""{1}""", dir, src)) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
            Using p = Process.Start(psi)
                p.StandardOutput.ReadToEnd()
                If Not p.WaitForExit(120000) Then p.Kill() : Return Nothing
            End Using
            Dim outPdf = Path.Combine(dir, "in.pdf")
            Return If(File.Exists(outPdf), File.ReadAllBytes(outPdf), Nothing)
        Catch ex As Exception
            Return Nothing
        Finally
            Try : Directory.Delete(dir, True) : Catch : End Try
        End Try
    End Function

    ''' <summary>The document as PDF (a PDF/A conformance asked for is not produced: PDFsharp's PDF/A mode needs tagged content).</summary>
    Private Function PdfBytes(conformance As PdfConformance) As Byte()
        If _pdf IsNot Nothing Then Return _pdf
        Using ms As New MemoryStream
            LocalFontResolver.Install()
            Using doc As New PdfDocument
                For Each b In _images.Pages : PdfWriterHelp.AddImagePage(doc, b) : Next
                doc.Save(ms, False)
            End Using
            Return ms.ToArray()
        End Using
    End Function

    Public Function SaveAsPDF(filePath As String, Optional conformance As PdfConformance = PdfConformance.PDF) As GdPictureStatus
        If _pdf Is Nothing AndAlso _images Is Nothing Then _stat = GdPictureStatus.WrongState : Return _stat
        Try
            File.WriteAllBytes(filePath, PdfBytes(conformance))
            _stat = GdPictureStatus.OK
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return _stat
    End Function

    ''' <summary>All pages as one TIFF (PDF pages rendered at 200 dpi).</summary>
    Public Function SaveAsTIFF(filePath As String, compression As TiffCompression) As GdPictureStatus
        If _pdf Is Nothing AndAlso _images Is Nothing Then _stat = GdPictureStatus.WrongState : Return _stat
        Try
            If _images IsNot Nothing Then
                TiffIO.Write(filePath, _images.Pages, _images.Depths, compression)
            Else
                Dim pages As New List(Of Bitmap)
                Try
                    Using reader = UglyToad.PdfPig.PdfDocument.Open(_pdf)
                        For p = 0 To reader.NumberOfPages - 1
                            pages.Add(PdfWriterHelp.RenderPage(_pdf, p, 200))
                        Next
                    End Using
                    TiffIO.Write(filePath, pages, pages.Select(Function(x) 24).ToList(), compression)
                Finally
                    For Each b In pages : b.Dispose() : Next
                End Try
            End If
            _stat = GdPictureStatus.OK
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return _stat
    End Function

    ''' <summary>Converts the document read from input and writes the PDF to output.</summary>
    Public Function ConvertToPDF(input As Stream, format As DocumentFormat, output As Stream, Optional conformance As PdfConformance = PdfConformance.PDF) As GdPictureStatus
        CloseDocument()
        Using ms As New MemoryStream
            input.CopyTo(ms)
            Dim ext = If(format = DocumentFormat.DocumentFormatDOCX, ".docx", If(format = DocumentFormat.DocumentFormatDOC OrElse format = DocumentFormat.DocumentFormatWORD, ".doc",
                      If(format = DocumentFormat.DocumentFormatRTF, ".rtf", If(format = DocumentFormat.DocumentFormatWMF, ".wmf", ""))))
            If LoadData(ms.ToArray(), ext, format) <> GdPictureStatus.OK Then Return _stat
        End Using
        Try
            Dim b = PdfBytes(conformance)
            output.Write(b, 0, b.Length)
            _stat = GdPictureStatus.OK
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return _stat
    End Function

    Public Function CloseDocument() As GdPictureStatus
        _pdf = Nothing
        If _images IsNot Nothing Then _images.DisposeAll() : _images = Nothing
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDocument()
    End Sub
End Class
