' Stand-in support for the PDF side: a font resolver for PDFsharp (the standard PDF fonts mapped to fonts
' found on this machine), images to PDF, and page rendering through Docnet.Core (pdfium).
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Friend Class LocalFontResolver
    Implements IFontResolver

    Private Shared ReadOnly Dirs As String() = {"/usr/share/fonts", "/usr/local/share/fonts",
        Environment.GetFolderPath(Environment.SpecialFolder.Fonts), Path.Combine(If(Environment.GetEnvironmentVariable("WINDIR"), "C:\Windows"), "Fonts")}

    ' face name -> file name candidates (first found wins)
    Private Shared ReadOnly Faces As New Dictionary(Of String, String()) From {
        {"sans", {"DejaVuSans.ttf", "LiberationSans-Regular.ttf", "arial.ttf"}},
        {"sans-b", {"DejaVuSans-Bold.ttf", "LiberationSans-Bold.ttf", "arialbd.ttf"}},
        {"sans-i", {"DejaVuSans-Oblique.ttf", "LiberationSans-Italic.ttf", "ariali.ttf"}},
        {"sans-bi", {"DejaVuSans-BoldOblique.ttf", "LiberationSans-BoldItalic.ttf", "arialbi.ttf"}},
        {"mono", {"DejaVuSansMono.ttf", "LiberationMono-Regular.ttf", "cour.ttf"}},
        {"mono-b", {"DejaVuSansMono-Bold.ttf", "LiberationMono-Bold.ttf", "courbd.ttf"}},
        {"mono-i", {"DejaVuSansMono-Oblique.ttf", "LiberationMono-Italic.ttf", "couri.ttf"}},
        {"mono-bi", {"DejaVuSansMono-BoldOblique.ttf", "LiberationMono-BoldItalic.ttf", "courbi.ttf"}},
        {"serif", {"DejaVuSerif.ttf", "LiberationSerif-Regular.ttf", "times.ttf"}},
        {"serif-b", {"DejaVuSerif-Bold.ttf", "LiberationSerif-Bold.ttf", "timesbd.ttf"}},
        {"serif-i", {"DejaVuSerif-Italic.ttf", "LiberationSerif-Italic.ttf", "timesi.ttf"}},
        {"serif-bi", {"DejaVuSerif-BoldItalic.ttf", "LiberationSerif-BoldItalic.ttf", "timesbi.ttf"}}}

    Private Shared ReadOnly Files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared _installed As Boolean

    Friend Shared Sub Install()
        SyncLock Files
            If _installed Then Return
            _installed = True
            For Each d In Dirs.Where(Function(x) Not String.IsNullOrEmpty(x) AndAlso Directory.Exists(x))
                Try
                    For Each f In Directory.EnumerateFiles(d, "*.tt?", SearchOption.AllDirectories)
                        If Not Files.ContainsKey(Path.GetFileName(f)) Then Files(Path.GetFileName(f)) = f
                    Next
                Catch
                End Try
            Next
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New LocalFontResolver()
        End SyncLock
    End Sub

    Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Dim f = familyName.ToLowerInvariant()
        Dim kind = If(f.Contains("courier") OrElse f.Contains("mono"), "mono", If(f.Contains("times") OrElse f.Contains("serif"), "serif", "sans"))
        Dim face = kind & If(bold AndAlso italic, "-bi", If(bold, "-b", If(italic, "-i", "")))
        Return New FontResolverInfo(face)
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        For Each cand In Faces(faceName)
            Dim p As String = Nothing
            If Files.TryGetValue(cand, p) Then Return File.ReadAllBytes(p)
        Next
        Throw New FileNotFoundException("no font file found for " & faceName)
    End Function
End Class

Friend Module PdfWriterHelp
    Friend Function ToXImage(b As Bitmap) As XImage
        Dim ms As New MemoryStream
        b.Save(ms, ImageFormat.Png)
        ms.Position = 0
        Return XImage.FromStream(ms)
    End Function

    ''' <summary>One page per bitmap, sized from the bitmap's pixels and resolution.</summary>
    Friend Sub ImagesToPdf(filePath As String, pages As IEnumerable(Of Bitmap), title As String, author As String, subject As String, keywords As String, creator As String)
        LocalFontResolver.Install()
        Using doc As New PdfDocument
            doc.Info.Title = If(title, "") : doc.Info.Author = If(author, "") : doc.Info.Subject = If(subject, "")
            doc.Info.Keywords = If(keywords, "") : doc.Info.Creator = If(creator, "")
            For Each b In pages
                AddImagePage(doc, b)
            Next
            doc.Save(filePath)
        End Using
    End Sub

    Friend Sub AddImagePage(doc As PdfDocument, b As Bitmap)
        Dim pg = doc.AddPage()
        Dim dx = If(b.HorizontalResolution > 1, b.HorizontalResolution, 96.0F), dy = If(b.VerticalResolution > 1, b.VerticalResolution, 96.0F)
        pg.Width = XUnit.FromPoint(b.Width * 72.0 / dx)
        pg.Height = XUnit.FromPoint(b.Height * 72.0 / dy)
        Using g = XGraphics.FromPdfPage(pg), xi = ToXImage(b)
            g.DrawImage(xi, 0, 0, pg.Width.Point, pg.Height.Point)
        End Using
    End Sub

    Private _pdfiumChecked As Boolean

    ''' <summary>
    ''' On Linux, when the assemblies run from a shadow copy (test runners), Mono finds neither Docnet.Core.dll.config
    ''' nor pdfium.so there: copy the library for this processor beside the copied assembly as libpdfium.so.
    ''' </summary>
    Private Sub EnsurePdfium()
        If _pdfiumChecked Then Return
        _pdfiumChecked = True
        If Environment.OSVersion.Platform <> PlatformID.Unix Then Return
        Try
            Dim asm = GetType(Docnet.Core.DocLib).Assembly
            Dim here = Path.GetDirectoryName(asm.Location)
            Dim origin = Path.GetDirectoryName(New Uri(asm.CodeBase).LocalPath)
            If String.Equals(here, origin, StringComparison.Ordinal) Then Return
            Dim arm = RuntimeInformation.ProcessArchitecture = Architecture.Arm64
            Dim src = Path.Combine(origin, If(arm, "pdfium-arm64.so", "pdfium.so"))
            Dim dst = Path.Combine(here, "libpdfium.so")
            If File.Exists(src) AndAlso Not File.Exists(dst) Then File.Copy(src, dst)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>Renders a page (0-based) of a PDF held in memory at the resolution given, on white.</summary>
    Friend Function RenderPage(pdf As Byte(), pageIndex As Integer, dpi As Single) As Bitmap
        Dim scale = dpi / 72.0
        SyncLock GetType(PdfWriterHelp)
            EnsurePdfium()
            Using reader = Docnet.Core.DocLib.Instance.GetDocReader(pdf, New Docnet.Core.Models.PageDimensions(scale))
                Using pr = reader.GetPageReader(pageIndex)
                    Dim w = pr.GetPageWidth(), h = pr.GetPageHeight()
                    Dim raw = pr.GetImage()
                    Using argb As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                        Dim d = argb.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                        For y = 0 To h - 1
                            Marshal.Copy(raw, y * w * 4, IntPtr.Add(d.Scan0, y * d.Stride), w * 4)
                        Next
                        argb.UnlockBits(d)
                        Dim outB As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                        outB.SetResolution(dpi, dpi)
                        Using g = Graphics.FromImage(outB)
                            g.Clear(Color.White)
                            g.DrawImageUnscaled(argb, 0, 0)
                        End Using
                        Return outB
                    End Using
                End Using
            End Using
        End SyncLock
    End Function
End Module
