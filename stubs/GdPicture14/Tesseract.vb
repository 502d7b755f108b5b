' Stand-in support for OCR: runs Debian's tesseract (tesseract-ocr, languages deu/eng installed by .ci/run)
' as a process on a temporary PNG. TESSERACT_PATH may name another executable.
Imports System.Drawing.Imaging
Imports System.Text

Friend Class OcrOutcome
    Public Text As String = ""
    Public Confidence As Single
    Public Pdf As Byte()
    Public Status As GdPictureStatus = GdPictureStatus.OK
End Class

Friend Module Tesseract
    Private _systemLangs As HashSet(Of String)

    Private ReadOnly Property Exe As String
        Get
            Dim p = Environment.GetEnvironmentVariable("TESSERACT_PATH")
            Return If(String.IsNullOrEmpty(p), "tesseract", p)
        End Get
    End Property

    ''' <summary>A tessdata folder given by the caller counts only when it holds traineddata files.</summary>
    Friend Function DataDir(resourceFolder As String) As String
        If String.IsNullOrEmpty(resourceFolder) Then Return Nothing
        Try
            Dim d = resourceFolder.Replace("\"c, Path.DirectorySeparatorChar)
            If Directory.Exists(d) AndAlso Directory.GetFiles(d, "*.traineddata").Length > 0 Then Return d
        Catch
        End Try
        Return Nothing
    End Function

    Private Function Available(dataDir As String) As HashSet(Of String)
        If dataDir IsNot Nothing Then
            Return New HashSet(Of String)(Directory.GetFiles(dataDir, "*.traineddata").Select(Function(f) Path.GetFileNameWithoutExtension(f)))
        End If
        If _systemLangs Is Nothing Then
            Dim outText = ""
            Try
                Dim r = RunProcess("--list-langs", 30000)
                outText = r.Item2
            Catch
            End Try
            _systemLangs = New HashSet(Of String)(outText.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim()).Where(Function(l) l.Length > 0 AndAlso Not l.Contains(" ")))
        End If
        Return _systemLangs
    End Function

    ''' <summary>Keeps the wanted languages that have data here; Nothing when none has.</summary>
    Friend Function Languages(wanted As IEnumerable(Of String), dataDir As String) As String
        Dim have = Available(dataDir)
        Dim l = wanted.Where(Function(x) Not String.IsNullOrEmpty(x)).SelectMany(Function(x) x.Split("+"c)).Select(Function(x) x.Trim()).Distinct().Where(Function(x) have.Contains(x)).ToList()
        Return If(l.Count = 0, Nothing, String.Join("+", l))
    End Function

    Private Function RunProcess(args As String, timeoutMs As Integer) As Tuple(Of Integer, String, String)
        Dim psi As New ProcessStartInfo(Exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        psi.EnvironmentVariables("OMP_THREAD_LIMIT") = "1"
        Using p = Process.Start(psi)
            Dim so = p.StandardOutput.ReadToEndAsync(), se = p.StandardError.ReadToEndAsync()
            If Not p.WaitForExit(If(timeoutMs > 0, timeoutMs, 600000)) Then
                Try : p.Kill() : Catch : End Try
                Throw New TimeoutException("tesseract did not finish")
            End If
            p.WaitForExit()
            Return Tuple.Create(p.ExitCode, so.Result, se.Result)
        End Using
    End Function

    ''' <summary>OCR of a bitmap: text, mean word confidence and, when asked, a text-only PDF layer for the page.</summary>
    Friend Function Recognize(b As Bitmap, langs As String, psm As Integer, whitelist As String, dataDir As String, Optional wantPdf As Boolean = False, Optional timeoutMs As Integer = 0) As OcrOutcome
        Dim res As New OcrOutcome
        If langs Is Nothing Then res.Status = GdPictureStatus.OCRFailed : Return res
        Dim tmp = Path.Combine(Path.GetTempPath(), "gdocr_" & Guid.NewGuid().ToString("N"))
        Dim png = tmp & ".png"
        Try
            b.Save(png, ImageFormat.Png)
            Dim dpi = CInt(Math.Max(70, Math.Round(b.HorizontalResolution)))
            Dim sb As New StringBuilder
            sb.AppendFormat("""{0}"" ""{1}"" -l {2} --psm {3} --dpi {4}", png, tmp, langs, psm, dpi)
            If dataDir IsNot Nothing Then sb.AppendFormat(" --tessdata-dir ""{0}""", dataDir)
            If Not String.IsNullOrEmpty(whitelist) Then sb.AppendFormat(" -c tessedit_char_whitelist=""{0}""", whitelist.Replace("""", ""))
            If wantPdf Then sb.Append(" -c textonly_pdf=1")
            sb.Append(" txt tsv")
            If wantPdf Then sb.Append(" pdf")
            Dim r = RunProcess(sb.ToString(), timeoutMs)
            If r.Item1 <> 0 OrElse Not File.Exists(tmp & ".txt") Then res.Status = GdPictureStatus.OCRFailed : Return res
            res.Text = File.ReadAllText(tmp & ".txt", Encoding.UTF8).TrimEnd(vbLf(0), vbCr(0), ChrW(12))
            If File.Exists(tmp & ".tsv") Then
                Dim confs = File.ReadAllLines(tmp & ".tsv").Skip(1).Select(Function(l) l.Split(vbTab(0))).
                    Where(Function(c) c.Length >= 12 AndAlso c(11).Trim().Length > 0).Select(Function(c) Single.Parse(c(10), Globalization.CultureInfo.InvariantCulture)).Where(Function(c) c >= 0).ToList()
                res.Confidence = If(confs.Count = 0, 0, confs.Average())
            End If
            If wantPdf Then
                If Not File.Exists(tmp & ".pdf") Then res.Status = GdPictureStatus.OCRFailed : Return res
                res.Pdf = File.ReadAllBytes(tmp & ".pdf")
            End If
        Catch ex As TimeoutException
            res.Status = GdPictureStatus.ProcessTimeout
        Catch ex As ComponentModel.Win32Exception
            res.Status = GdPictureStatus.OCRFailed
        Finally
            For Each ext In {".png", ".txt", ".tsv", ".pdf"}
                Try : File.Delete(tmp & ext) : Catch : End Try
            Next
        End Try
        Return res
    End Function

    ''' <summary>Page orientation in degrees (0, 90, 180, 270) from tesseract's orientation detection (-1: none found).</summary>
    Friend Function Orientation(b As Bitmap, dataDir As String) As Integer
        Dim png = Path.Combine(Path.GetTempPath(), "gdosd_" & Guid.NewGuid().ToString("N") & ".png")
        Try
            b.Save(png, ImageFormat.Png)
            Dim args = String.Format("""{0}"" stdout --psm 0", png) & If(dataDir IsNot Nothing, String.Format(" --tessdata-dir ""{0}""", dataDir), "")
            Dim r = RunProcess(args, 120000)
            Dim m = System.Text.RegularExpressions.Regex.Match(r.Item2, "Orientation in degrees:\s*(\d+)")
            If Not m.Success Then Return -1
            ' a weak guess (tesseract's orientation confidence below 2) counts as upright
            Dim c = System.Text.RegularExpressions.Regex.Match(r.Item2, "Orientation confidence:\s*([\d.]+)")
            If c.Success AndAlso Double.Parse(c.Groups(1).Value, Globalization.CultureInfo.InvariantCulture) < 2 Then Return 0
            Return CInt(m.Groups(1).Value)
        Finally
            Try : File.Delete(png) : Catch : End Try
        End Try
    End Function

    Friend Function PsmFor(ctx As OCRContext) As Integer
        Select Case ctx
            Case OCRContext.OCRContextSingleLine : Return 7
            Case OCRContext.OCRContextSingleWord : Return 8
            Case OCRContext.OCRContextSingleBlockVertText : Return 5
            Case OCRContext.OCRContextSingleColumn : Return 4
            Case OCRContext.OCRContextRawLine : Return 13
            Case OCRContext.OCRContextSingleBlock : Return 6
            Case OCRContext.OCRContextSparseText : Return 11
            Case OCRContext.OCRContextSingleChar : Return 10
            Case OCRContext.OCRContextSparseTextOSD : Return 12
            Case OCRContext.OCRContextSingleWordCircle : Return 9
            Case OCRContext.None, OCRContext.Date, OCRContext.Number, OCRContext.Currency, OCRContext.FreeText : Return 6
            Case Else : Return 3
        End Select
    End Function
End Module
