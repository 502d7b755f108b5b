' Stand-in for HiQPdf's HTML-to-PDF converter (not served): the members IPA-Server calls. The page
' (a local file or an http URL) is loaded, its text is taken from the markup and written to A4 pages
' by PDFsharp with the margins set (text only, no layout, no scripts run).
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace HiQPdf
    Public Enum PdfStandard
        Pdf
        PdfA
    End Enum

    Public Enum ConversionTriggerMode
        Auto
        WaitTime
        Manual
    End Enum

    Public Class PdfMargins
        Public Property Left As Single
        Public Property Top As Single
        Public Property Right As Single
        Public Property Bottom As Single
        Public Sub New(all As Single)
            Left = all : Top = all : Right = all : Bottom = all
        End Sub
    End Class

    Public Class PdfDocumentControl
        Public Property PdfStandard As PdfStandard = PdfStandard.Pdf
        Public Property FitPageWidth As Boolean = True
        Public Property FitPageHeight As Boolean = False
        Public Property Margins As New PdfMargins(0)
    End Class

    ''' <summary>
    ''' SerialNumber, TriggerMode, PdfStandard, FitPageWidth and FitPageHeight are stored but never
    ''' read in this stub, so the output is always a plain PDF of text. HiQPdf applies these
    ''' settings, for instance writing PDF/A when PdfStandard is PdfA.
    ''' </summary>
    Public Class HtmlToPdf
        Public Property SerialNumber As String = ""
        Public ReadOnly Property Document As New PdfDocumentControl()
        Public Property TriggerMode As ConversionTriggerMode = ConversionTriggerMode.Auto
        ''' <summary>Seconds to wait before converting (WaitTime mode); nothing runs in the page here.</summary>
        Public Property WaitBeforeConvert As Integer

        Public Sub ConvertUrlToFile(url As String, pdfFile As String)
            Dim html As String
            Using client As New System.Net.WebClient()
                client.Encoding = System.Text.Encoding.UTF8
                html = client.DownloadString(New Uri(url, UriKind.Absolute))
            End Using
            WriteText(HtmlText(html), pdfFile)
        End Sub

        Private Shared Function HtmlText(html As String) As String
            html = Regex.Replace(html, "<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "<(br|/p|/div|/tr|/h[1-6]|/li)[^>]*>", vbLf, RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "<[^>]+>", "")
            Return System.Net.WebUtility.HtmlDecode(html).Trim()
        End Function

        Private Sub WriteText(text As String, target As String)
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New FileFont()
            Dim m = Document.Margins
            Using pdf As New PdfDocument()
                Dim font As New XFont(FileFont.Family, 10)
                Dim page As PdfPage = Nothing
                Dim gfx As XGraphics = Nothing
                Dim y As Double = 0
                For Each line In text.Replace(vbCr, "").Split(ChrW(10))
                    If page Is Nothing OrElse y > page.Height.Point - m.Bottom - 13 Then
                        If gfx IsNot Nothing Then gfx.Dispose()
                        page = pdf.AddPage()
                        gfx = XGraphics.FromPdfPage(page)
                        y = m.Top + 13
                    End If
                    ' Each line is drawn as one string at the left margin, without wrapping, and
                    ' Margins.Right is never used, so a long line runs past the page edge; HiQPdf
                    ' lays the content out within the margins.
                    gfx.DrawString(line, font, XBrushes.Black, m.Left, y)
                    y += 13
                Next
                If page Is Nothing Then pdf.AddPage()
                If gfx IsNot Nothing Then gfx.Dispose()
                pdf.Save(target)
            End Using
        End Sub
    End Class

    ''' <summary>Font resolver that hands PDFsharp one TrueType file of this machine (DejaVu Sans or Arial).</summary>
    Friend NotInheritable Class FileFont
        Implements IFontResolver
        Public Const Family As String = "TextFont"
        Private Shared ReadOnly Candidates As String() = {
            "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf",
            "/usr/share/fonts/truetype/liberation/LiberationSans-Regular.ttf",
            Environment.ExpandEnvironmentVariables("%WINDIR%\Fonts\arial.ttf")}

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(Family)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            For Each f In Candidates
                If System.IO.File.Exists(f) Then Return System.IO.File.ReadAllBytes(f)
            Next
            Throw New System.IO.FileNotFoundException("no TrueType font found for the PDF text")
        End Function
    End Class
End Namespace
