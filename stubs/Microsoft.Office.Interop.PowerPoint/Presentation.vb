' Stand-in for the PowerPoint host's presentation (Microsoft.Office.Interop.PowerPoint.Presentation): an open
' .pptx package held in memory. SaveAs writes it to the file asked for, ExportAsFixedFormat writes a PDF with
' one page per slide holding the slide's text.
Imports DocumentFormat.OpenXml.Packaging
Imports Microsoft.Office.Core
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports A = DocumentFormat.OpenXml.Drawing

Public Class Presentation
    Implements _Presentation

    Private ReadOnly _owner As Presentations
    Private _path As String
    Private _data As Byte()

    Friend Sub New(owner As Presentations, path As String, data As Byte())
        Using doc = PresentationDocument.Open(New MemoryStream(data, False), False)
            If doc.PresentationPart Is Nothing Then Throw New IOException(path & " is not a presentation.")
        End Using
        _owner = owner
        _path = System.IO.Path.GetFullPath(path)
        _data = data
    End Sub

    Public ReadOnly Property Name As String Implements _Presentation.Name
        Get
            Return System.IO.Path.GetFileName(_path)
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements _Presentation.FullName
        Get
            Return _path
        End Get
    End Property

    ''' <summary>Writes the presentation to FileName (.pptx); from then on the presentation stands under that name.</summary>
    Public Sub SaveAs(FileName As String) Implements _Presentation.SaveAs
        If _data Is Nothing Then Throw New InvalidOperationException("The presentation is closed.")
        ' Any name not ending in .pptx is refused in this stub, unlike PowerPoint, whose SaveAs
        ' also writes other presentation formats.
        If Not FileName.EndsWith(".pptx", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Only .pptx is written.")
        File.WriteAllBytes(FileName, _data)
        _path = System.IO.Path.GetFullPath(FileName)
    End Sub

    Public Sub Close() Implements _Presentation.Close
        _data = Nothing
        _owner.Items.Remove(Me)
    End Sub

    ''' <summary>Writes a PDF to Path: one page per slide (in the slide size), the text of its shapes a paragraph a line.
    ''' Hidden slides are left out unless PrintHiddenSlides is msoTrue.</summary>
    Public Sub ExportAsFixedFormat(Path As String, FixedFormatType As PpFixedFormatType, Optional Intent As PpFixedFormatIntent = PpFixedFormatIntent.ppFixedFormatIntentScreen,
                                   Optional FrameSlides As MsoTriState = MsoTriState.msoFalse, Optional HandoutOrder As PpPrintHandoutOrder = PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
                                   Optional OutputType As PpPrintOutputType = PpPrintOutputType.ppPrintOutputSlides, Optional PrintHiddenSlides As MsoTriState = MsoTriState.msoFalse)
        If _data Is Nothing Then Throw New InvalidOperationException("The presentation is closed.")
        ' XPS is refused here, though PowerPoint's ExportAsFixedFormat writes XPS as well as PDF;
        ' Intent, HandoutOrder and OutputType are accepted but never read.
        If FixedFormatType <> PpFixedFormatType.ppFixedFormatTypePDF Then Throw New NotSupportedException("Only PDF is written.")
        PdfFonts.Install()
        Using doc = PresentationDocument.Open(New MemoryStream(_data, False), False), pdf As New PdfDocument
            Dim part = doc.PresentationPart
            Dim size = part.Presentation.SlideSize
            Dim w = If(size Is Nothing, 720.0, size.Cx.Value / 12700.0), h = If(size Is Nothing, 540.0, size.Cy.Value / 12700.0)
            pdf.Info.Title = Name
            Dim font As New XFont("Arial", 18)
            For Each id In part.Presentation.SlideIdList.Elements(Of DocumentFormat.OpenXml.Presentation.SlideId)()
                Dim slide = CType(part.GetPartById(id.RelationshipId.Value), SlidePart).Slide
                If slide.Show IsNot Nothing AndAlso Not slide.Show.Value AndAlso PrintHiddenSlides <> MsoTriState.msoTrue Then Continue For
                Dim page = pdf.AddPage()
                page.Width = XUnit.FromPoint(w) : page.Height = XUnit.FromPoint(h)
                Using g = XGraphics.FromPdfPage(page)
                    If FrameSlides = MsoTriState.msoTrue Then g.DrawRectangle(XPens.Black, 1, 1, w - 2, h - 2)
                    Dim y = 48.0
                    ' Only each paragraph's text is drawn, one line each from the top in a single
                    ' font, where PowerPoint renders the slide as it looks.
                    For Each para In slide.Descendants(Of A.Paragraph)()
                        Dim line = String.Concat(para.Descendants(Of A.Text)().Select(Function(t) t.Text))
                        If line = "" Then Continue For
                        g.DrawString(line, font, XBrushes.Black, 36, y, XStringFormats.BaseLineLeft)
                        y += 26
                    Next
                End Using
            Next
            If pdf.PageCount = 0 Then pdf.AddPage()
            pdf.Save(Path)
        End Using
    End Sub
End Class
