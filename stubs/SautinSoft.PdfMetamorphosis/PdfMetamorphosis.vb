' Stand-in for SautinSoft PdfMetamorphosis (not served): the members IPA-Server calls. The text of
' an RTF, DOCX, HTML or plain-text file is written to a PDF by PDFsharp (text only, no layout).
' Returns 0 when the PDF was written, 2 when the input can't be read, 3 when the PDF can't be written.
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace SautinSoft
    Public Class PdfMetamorphosis
        ''' <summary>
        ''' Serial is not read anywhere in this stub, whereas the product uses it to register its
        ''' licence.
        ''' </summary>
        Public Property Serial As String = ""

        Public Function RtfToPdfConvertFile(source As String, target As String) As Integer
            Return Convert(source, target, AddressOf RtfText)
        End Function

        Public Function DocxToPdfConvertFile(source As String, target As String) As Integer
            Return Convert(source, target, AddressOf DocxText)
        End Function

        Public Function HtmlToPdfConvertFile(source As String, target As String) As Integer
            Return Convert(source, target, Function(p) HtmlText(File.ReadAllText(p)))
        End Function

        Public Function TextToPdfConvertFile(source As String, target As String) As Integer
            Return Convert(source, target, Function(p) File.ReadAllText(p))
        End Function

        Private Shared Function Convert(source As String, target As String, reader As Func(Of String, String)) As Integer
            Dim text As String
            Try
                text = reader(source)
            Catch ex As Exception
                Return 2
            End Try
            Try
                TextPdfWriter.Write(text, target)
            Catch ex As Exception
                Return 3
            End Try
            Return 0
        End Function

        Friend Shared Function RtfText(path As String) As String
            Dim rtf = File.ReadAllText(path)
            If Not rtf.TrimStart().StartsWith("{\rtf") Then Throw New InvalidDataException("not an RTF file")
            ' drop destinations ({\* ...}, font and colour tables), then turn \par into line breaks
            rtf = Regex.Replace(rtf, "\{\\(\*|fonttbl|colortbl|stylesheet|info)[^{}]*(\{[^{}]*\}[^{}]*)*\}", "")
            rtf = Regex.Replace(rtf, "\\par[d]?\b ?", vbLf)
            rtf = Regex.Replace(rtf, "\\'([0-9a-fA-F]{2})", Function(m) ChrW(System.Convert.ToInt32(m.Groups(1).Value, 16)).ToString())
            rtf = Regex.Replace(rtf, "\\[a-zA-Z]+-?\d* ?", "")
            rtf = rtf.Replace("\{", ChrW(1)).Replace("\}", ChrW(2)).Replace("{", "").Replace("}", "")
            Return rtf.Replace(ChrW(1), "{").Replace(ChrW(2), "}").Replace("\\", "\").Trim()
        End Function

        Friend Shared Function DocxText(path As String) As String
            Using zip = ZipFile.OpenRead(path)
                Dim entry = zip.GetEntry("word/document.xml")
                If entry Is Nothing Then Throw New InvalidDataException("not a DOCX file")
                Using s = entry.Open()
                    Dim doc = XDocument.Load(s)
                    Dim w As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
                    Return String.Join(vbLf, doc.Descendants(w + "p").Select(Function(p) String.Concat(p.Descendants(w + "t").Select(Function(t) t.Value))))
                End Using
            End Using
        End Function

        Friend Shared Function HtmlText(html As String) As String
            html = Regex.Replace(html, "<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "<(br|/p|/div|/tr|/h[1-6]|/li)[^>]*>", vbLf, RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "<[^>]+>", "")
            Return System.Net.WebUtility.HtmlDecode(html).Trim()
        End Function
    End Class

    ''' <summary>Writes plain text to A4 pages with a TrueType font of this machine.</summary>
    Friend NotInheritable Class TextPdfWriter
        Private Sub New()
        End Sub

        Public Shared Sub Write(text As String, target As String)
            FileFont.Register()
            Using pdf As New PdfDocument()
                Dim font As New XFont(FileFont.Family, 10)
                Dim page As PdfPage = Nothing
                Dim gfx As XGraphics = Nothing
                Dim y As Double = 0
                For Each line In text.Replace(vbCr, "").Split(ChrW(10))
                    For Each part In Wrap(line, 95)
                        If page Is Nothing OrElse y > page.Height.Point - 50 Then
                            If gfx IsNot Nothing Then gfx.Dispose()
                            page = pdf.AddPage()
                            gfx = XGraphics.FromPdfPage(page)
                            y = 50
                        End If
                        gfx.DrawString(part, font, XBrushes.Black, 50, y)
                        y += 13
                    Next
                Next
                If page Is Nothing Then pdf.AddPage()
                If gfx IsNot Nothing Then gfx.Dispose()
                pdf.Save(target)
            End Using
        End Sub

        Private Shared Iterator Function Wrap(line As String, width As Integer) As IEnumerable(Of String)
            Do
                If line.Length <= width Then
                    Yield line
                    Return
                End If
                Yield line.Substring(0, width)
                line = line.Substring(width)
            Loop
        End Function
    End Class

    ''' <summary>Font resolver that hands PDFsharp one TrueType file of this machine (DejaVu Sans or Arial).</summary>
    Friend NotInheritable Class FileFont
        Implements IFontResolver
        Public Const Family As String = "TextFont"
        Private Shared ReadOnly Candidates As String() = {
            "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf",
            "/usr/share/fonts/truetype/liberation/LiberationSans-Regular.ttf",
            Environment.ExpandEnvironmentVariables("%WINDIR%\Fonts\arial.ttf")}

        Public Shared Sub Register()
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New FileFont()
        End Sub

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(Family)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            For Each f In Candidates
                If File.Exists(f) Then Return File.ReadAllBytes(f)
            Next
            Throw New FileNotFoundException("no TrueType font found for the PDF text")
        End Function
    End Class
End Namespace
