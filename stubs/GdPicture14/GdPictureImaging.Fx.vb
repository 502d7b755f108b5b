' Stand-in for the imaging SDK's GdPictureImaging filters: colour depth conversions, thresholds, morphology,
' despeckle, deskew, line removal and the blank-page check, written as plain pixel loops.
Partial Public Class GdPictureImaging

    Private Function Pix(imageId As Integer, f As Func(Of Integer(), Integer, Integer, Integer()), Optional depth As Integer = 0) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim a = Px.GetPixels(i.Bmp)
                                Px.SetPixels(i.Bmp, f(a, i.Bmp.Width, i.Bmp.Height))
                                If depth > 0 Then i.Depth = depth
                            End Sub)
    End Function

    Private Function Gray(imageId As Integer, f As Func(Of Integer(), Integer, Integer, Integer()), Optional depth As Integer = 0) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim g = Px.GrayMap(i.Bmp)
                                Px.SetGrayMap(i.Bmp, f(g, i.Bmp.Width, i.Bmp.Height))
                                If depth > 0 Then i.Depth = depth
                            End Sub)
    End Function

    Private Function Bits(imageId As Integer, f As Func(Of Boolean(), Integer, Integer, Boolean())) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim m = Px.BlackMap(i.Bmp)
                                Px.SetBlackMap(i.Bmp, f(m, i.Bmp.Width, i.Bmp.Height))
                                i.Depth = 1
                            End Sub)
    End Function

    ' ---- colour depth ----
    Public Function ConvertTo1Bpp(imageId As Integer, Optional threshold As Byte = 128) As GdPictureStatus
        Return Gray(imageId, Function(g, w, h) g.Select(Function(v) If(v < threshold, 0, 255)).ToArray(), 1)
    End Function

    ''' <summary>Adaptive threshold: a pixel is black when darker than its 31x31 neighbourhood mean minus level.</summary>
    Public Function ConvertTo1BppAT(imageId As Integer, Optional level As Integer = 10) As GdPictureStatus
        Return Gray(imageId, Function(g, w, h) Threshold(g, w, h, 15, Function(mean, sd) mean - level), 1)
    End Function

    Public Function ConvertTo1BppBradley(imageId As Integer) As GdPictureStatus
        Return Gray(imageId, Function(g, w, h) Threshold(g, w, h, Math.Max(4, w \ 16), Function(mean, sd) mean * 0.85), 1)
    End Function

    ''' <summary>Sauvola threshold T = mean * (1 + k * (sd / 128 - 1)) over a window.</summary>
    Public Function ConvertTo1BppSauvola(imageId As Integer, k As Single, Optional contrastMinDif As Integer = 0, Optional smoothKernel As Integer = 0) As GdPictureStatus
        Return Gray(imageId, Function(g, w, h)
                                 If smoothKernel > 0 Then g = BoxBlur(g, w, h, smoothKernel)
                                 Return Threshold(g, w, h, 15, Function(mean, sd) If(sd < contrastMinDif, If(mean < 128, 256, -1), mean * (1 + k * (sd / 128 - 1))))
                             End Function, 1)
    End Function

    Private Shared Function Threshold(g As Integer(), w As Integer, h As Integer, r As Integer, t As Func(Of Double, Double, Double)) As Integer()
        Dim s(w * h - 1) As Double, s2(w * h - 1) As Double
        For y = 0 To h - 1
            Dim row = 0.0, row2 = 0.0
            For x = 0 To w - 1
                Dim v = g(y * w + x)
                row += v : row2 += CDbl(v) * v
                s(y * w + x) = row + If(y > 0, s((y - 1) * w + x), 0)
                s2(y * w + x) = row2 + If(y > 0, s2((y - 1) * w + x), 0)
            Next
        Next
        Dim o(g.Length - 1) As Integer
        For y = 0 To h - 1
            For x = 0 To w - 1
                Dim x0 = Math.Max(0, x - r) - 1, y0 = Math.Max(0, y - r) - 1, x1 = Math.Min(w - 1, x + r), y1 = Math.Min(h - 1, y + r)
                Dim n = (x1 - x0) * (y1 - y0)
                Dim sum = Area(s, w, x0, y0, x1, y1), sum2 = Area(s2, w, x0, y0, x1, y1)
                Dim mean = sum / n
                Dim sd = Math.Sqrt(Math.Max(0, sum2 / n - mean * mean))
                o(y * w + x) = If(g(y * w + x) < t(mean, sd), 0, 255)
            Next
        Next
        Return o
    End Function

    Private Shared Function Area(s As Double(), w As Integer, x0 As Integer, y0 As Integer, x1 As Integer, y1 As Integer) As Double
        Dim v = s(y1 * w + x1)
        If x0 >= 0 Then v -= s(y1 * w + x0)
        If y0 >= 0 Then v -= s(y0 * w + x1)
        If x0 >= 0 AndAlso y0 >= 0 Then v += s(y0 * w + x0)
        Return v
    End Function

    Public Function ConvertTo8BppGrayScale(imageId As Integer) As GdPictureStatus
        Return Gray(imageId, Function(g, w, h) g, 8)
    End Function

    Public Function ConvertTo8BppGrayScaleAdv(imageId As Integer) As GdPictureStatus
        ' grey with the histogram stretched to the full range
        Return Gray(imageId, Function(g, w, h)
                                 Dim lo = g.Min(), hi = g.Max()
                                 If hi <= lo Then Return g
                                 Return g.Select(Function(v) (v - lo) * 255 \ (hi - lo)).ToArray()
                             End Function, 8)
    End Function

    Public Function ConvertTo4Bpp16(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) Quant(c, 2)).ToArray(), 4)
    End Function

    Public Function ConvertTo8Bpp216(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) Quant(c, 6)).ToArray(), 8)
    End Function

    Public Function ConvertTo16BppRGB555(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) Quant(c, 32)).ToArray(), 16)
    End Function

    Public Function ConvertTo24BppRGB(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) c Or &HFF000000).ToArray(), 24)
    End Function

    Public Function ConvertTo32BppRGB(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) c Or &HFF000000).ToArray(), 32)
    End Function

    Public Function ConvertTo48BppRGB(imageId As Integer) As GdPictureStatus
        ' Here the pixel values pass through unchanged and only the recorded depth becomes 48,
        ' whereas the SDK converts the image itself to a 48 bits per pixel RGB format.
        Return Pix(imageId, Function(a, w, h) a, 48)
    End Function

    Public Function ConvertTo64BppARGB(imageId As Integer) As GdPictureStatus
        ' Like the 48 bit case, only the recorded depth changes (to 64) and the pixels are left as
        ' they are, unlike the SDK, which converts the image to a 64 bits per pixel ARGB format.
        Return Pix(imageId, Function(a, w, h) a, 64)
    End Function

    ''' <summary>Each channel reduced to the given number of levels.</summary>
    Private Shared Function Quant(c As Integer, levels As Integer) As Integer
        Dim q = Function(v As Integer) CInt(Math.Round(Math.Round(v * (levels - 1) / 255.0) * 255.0 / (levels - 1)))
        Return (&HFF << 24) Or (q((c >> 16) And &HFF) << 16) Or (q((c >> 8) And &HFF) << 8) Or q(c And &HFF)
    End Function

    ''' <summary>Finds the lowest depth that holds the page without loss (1, 8 or 24 bit) and converts to it.</summary>
    Public Function ColorDetection(imageId As Integer, allowBitonal As Boolean, allowGray As Boolean, allowColor As Boolean) As GdPictureStatus
        ' Only the recorded depth is set to 1, 8 or 24 here and the bitmap's pixels are left
        ' untouched, unlike the SDK, which converts the image to the detected depth; when no
        ' allowed depth fits, the depth is not changed.
        Return Run(imageId, Sub(i)
                                Dim a = Px.GetPixels(i.Bmp)
                                If allowBitonal AndAlso Px.IsBitonalMap(a) Then
                                    i.Depth = 1
                                ElseIf allowGray AndAlso Px.IsGrayMap(a) Then
                                    i.Depth = 8
                                ElseIf allowColor Then
                                    i.Depth = 24
                                End If
                            End Sub)
    End Function

    Public Function RemoveRedComponent(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) c And &HFF00FFFF).ToArray())
    End Function

    Public Function RemoveGreenComponent(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) c And &HFFFF00FF).ToArray())
    End Function

    Public Function RemoveBlueComponent(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) a.Select(Function(c) c And &HFFFFFF00).ToArray())
    End Function

    ' ---- grey filters ----
    Private Shared Function BoxBlur(g As Integer(), w As Integer, h As Integer, r As Integer) As Integer()
        Dim o(g.Length - 1) As Integer
        For y = 0 To h - 1
            For x = 0 To w - 1
                Dim s = 0, n = 0
                For yy = Math.Max(0, y - r) To Math.Min(h - 1, y + r)
                    For xx = Math.Max(0, x - r) To Math.Min(w - 1, x + r)
                        s += g(yy * w + xx) : n += 1
                    Next
                Next
                o(y * w + x) = s \ n
            Next
        Next
        Return o
    End Function

    Private Shared Function Median(a As Integer(), w As Integer, h As Integer, r As Integer) As Integer()
        Dim o(a.Length - 1) As Integer
        Dim win As New List(Of Integer)
        For ch = 0 To 2
            Dim sh = ch * 8
            For y = 0 To h - 1
                For x = 0 To w - 1
                    win.Clear()
                    For yy = Math.Max(0, y - r) To Math.Min(h - 1, y + r)
                        For xx = Math.Max(0, x - r) To Math.Min(w - 1, x + r)
                            win.Add((a(yy * w + xx) >> sh) And &HFF)
                        Next
                    Next
                    win.Sort()
                    o(y * w + x) = o(y * w + x) Or (win(win.Count \ 2) << sh)
                Next
            Next
        Next
        For i = 0 To o.Length - 1 : o(i) = o(i) Or &HFF000000 : Next
        Return o
    End Function

    Public Function FxMedian(imageId As Integer, Optional kernelRadius As Integer = 1) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) Median(a, w, h, Math.Max(1, kernelRadius)))
    End Function

    Public Function FxDespeckle(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) Median(a, w, h, 1))
    End Function

    Public Function FxDespeckleMore(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) Median(a, w, h, 2))
    End Function

    Public Function FxSmooth(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) Convolve(a, w, h, {1, 2, 1, 2, 4, 2, 1, 2, 1}, 16))
    End Function

    Public Function FxEdgeEnhance(imageId As Integer) As GdPictureStatus
        Return Pix(imageId, Function(a, w, h) Convolve(a, w, h, {0, -1, 0, -1, 5, -1, 0, -1, 0}, 1))
    End Function

    Private Shared Function Convolve(a As Integer(), w As Integer, h As Integer, k As Integer(), div As Integer) As Integer()
        Dim o(a.Length - 1) As Integer
        For y = 0 To h - 1
            For x = 0 To w - 1
                Dim r = 0, g = 0, b = 0
                For j = -1 To 1
                    For i = -1 To 1
                        Dim c = a(Math.Min(h - 1, Math.Max(0, y + j)) * w + Math.Min(w - 1, Math.Max(0, x + i)))
                        Dim f = k((j + 1) * 3 + i + 1)
                        r += f * ((c >> 16) And &HFF) : g += f * ((c >> 8) And &HFF) : b += f * (c And &HFF)
                    Next
                Next
                Dim cl = Function(v As Integer) Math.Max(0, Math.Min(255, v \ div))
                o(y * w + x) = (&HFF << 24) Or (cl(r) << 16) Or (cl(g) << 8) Or cl(b)
            Next
        Next
        Return o
    End Function

    ' ---- bitonal morphology ----
    Private Shared Function Morph(m As Boolean(), w As Integer, h As Integer, dilate As Boolean, eight As Boolean) As Boolean()
        Dim o(m.Length - 1) As Boolean
        For y = 0 To h - 1
            For x = 0 To w - 1
                Dim v = m(y * w + x)
                For j = -1 To 1
                    For i = -1 To 1
                        If (i = 0 AndAlso j = 0) OrElse (Not eight AndAlso i <> 0 AndAlso j <> 0) Then Continue For
                        Dim xx = x + i, yy = y + j
                        If xx < 0 OrElse yy < 0 OrElse xx >= w OrElse yy >= h Then Continue For
                        If dilate Then v = v Or m(yy * w + xx) Else v = v And m(yy * w + xx)
                    Next
                Next
                o(y * w + x) = v
            Next
        Next
        Return o
    End Function

    Public Function FxBitonalDilate4(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) Morph(m, w, h, True, False))
    End Function

    Public Function FxBitonalDilate8(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) Morph(m, w, h, True, True))
    End Function

    Public Function FxBitonalErode4(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) Morph(m, w, h, False, False))
    End Function

    Public Function FxBitonalErode8(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) Morph(m, w, h, False, True))
    End Function

    ''' <summary>Removes black specks whose connected size is at most maxSize pixels.</summary>
    Private Shared Function RemoveSpecks(m As Boolean(), w As Integer, h As Integer, maxSize As Integer) As Boolean()
        Dim o = CType(m.Clone(), Boolean())
        Dim seen(m.Length - 1) As Boolean
        Dim comp As New List(Of Integer), stack As New Stack(Of Integer)
        For s = 0 To m.Length - 1
            If Not m(s) OrElse seen(s) Then Continue For
            comp.Clear() : stack.Push(s) : seen(s) = True
            Dim big = False
            While stack.Count > 0
                Dim p = stack.Pop()
                If Not big Then comp.Add(p)
                If comp.Count > maxSize Then big = True
                Dim x = p Mod w, y = p \ w
                For j = -1 To 1
                    For i = -1 To 1
                        Dim xx = x + i, yy = y + j
                        If xx < 0 OrElse yy < 0 OrElse xx >= w OrElse yy >= h Then Continue For
                        Dim q = yy * w + xx
                        If m(q) AndAlso Not seen(q) Then seen(q) = True : stack.Push(q)
                    Next
                Next
            End While
            If Not big Then
                For Each p In comp : o(p) = False : Next
            End If
        Next
        Return o
    End Function

    Public Function FxBitonalRemoveIsolatedDots4(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) RemoveSpecks(m, w, h, 1))
    End Function

    Public Function FxBitonalRemoveIsolatedDots2x2(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) RemoveSpecks(m, w, h, 4))
    End Function

    Public Function FxBitonalDespeckle(imageId As Integer, Optional keepRegions As Boolean = False) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) RemoveSpecks(m, w, h, 4))
    End Function

    Public Function FxBitonalDespeckleMore(imageId As Integer, Optional keepRegions As Boolean = False) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) RemoveSpecks(m, w, h, 12))
    End Function

    ''' <summary>Fills white gaps of up to 3 pixels between black pixels along rows (H) or columns (V).</summary>
    Private Shared Function FillGaps(m As Boolean(), w As Integer, h As Integer, horizontal As Boolean) As Boolean()
        Dim o = CType(m.Clone(), Boolean())
        Dim lines = If(horizontal, h, w), len = If(horizontal, w, h)
        For l = 0 To lines - 1
            Dim lastBlack = -100
            For p = 0 To len - 1
                Dim idx = If(horizontal, l * w + p, p * w + l)
                If m(idx) Then
                    If p - lastBlack > 1 AndAlso p - lastBlack <= 4 Then
                        For q = lastBlack + 1 To p - 1
                            o(If(horizontal, l * w + q, q * w + l)) = True
                        Next
                    End If
                    lastBlack = p
                End If
            Next
        Next
        Return o
    End Function

    Public Function FxBitonalFillHolesH(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) FillGaps(m, w, h, True))
    End Function

    Public Function FxBitonalFillHolesV(imageId As Integer) As GdPictureStatus
        Return Bits(imageId, Function(m, w, h) FillGaps(m, w, h, False))
    End Function

    ''' <summary>Whitens black runs longer than a quarter of the page width (horizontal) or height (vertical).</summary>
    Public Function RemoveLines(imageId As Integer, orientation As LineRemoveOrientation) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim b = i.Bmp, w = b.Width, h = b.Height
                                Dim m = Px.BlackMap(b)
                                Dim a = Px.GetPixels(b)
                                Dim horizontal = orientation = LineRemoveOrientation.Horizontal
                                Dim lines = If(horizontal, h, w), len = If(horizontal, w, h), minRun = Math.Max(20, len \ 4)
                                For l = 0 To lines - 1
                                    Dim start = -1
                                    For p = 0 To len
                                        Dim black = p < len AndAlso m(If(horizontal, l * w + p, p * w + l))
                                        If black AndAlso start < 0 Then start = p
                                        If Not black AndAlso start >= 0 Then
                                            If p - start >= minRun Then
                                                For q = start To p - 1
                                                    a(If(horizontal, l * w + q, q * w + l)) = Px.FromGray(255)
                                                Next
                                            End If
                                            start = -1
                                        End If
                                    Next
                                Next
                                Px.SetPixels(b, a)
                            End Sub)
    End Function

    ''' <summary>Hole-punch removal has no served implementation: reports UnsupportedFeature, image unchanged.</summary>
    Public Function RemoveHolePunch(imageId As Integer) As GdPictureStatus
        ' No holes are removed in this stub: the action only throws and the image is left as it
        ' was, unlike the SDK, which erases hole-punch marks from the page.
        Return Run(imageId, Sub(i) Throw New NotSupportedException("hole punch removal"))
    End Function

    ''' <summary>Estimates the skew (within +-10 degrees) from the row-profile variance of the dark pixels and rotates it away.</summary>
    Public Function AutoDeskew(imageId As Integer) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim angle = EstimateSkew(i.Bmp)
                                If Math.Abs(angle) >= 0.2 Then i.Bmp = RotateBitmap(i.Bmp, -angle)
                            End Sub)
    End Function

    Friend Shared Function EstimateSkew(b As Bitmap) As Double
        Dim f = Math.Min(1.0, 800.0 / Math.Max(b.Width, b.Height))
        Dim w = Math.Max(1, CInt(b.Width * f)), h = Math.Max(1, CInt(b.Height * f))
        Dim m As Boolean()
        Using s = Resize(b, w, h, Drawing2D.InterpolationMode.Bilinear)
            m = Px.BlackMap(s)
        End Using
        Dim pts As New List(Of Point)
        For y = 0 To h - 1
            For x = 0 To w - 1
                If m(y * w + x) Then pts.Add(New Point(x, y))
            Next
        Next
        If pts.Count < 20 Then Return 0
        Dim best = 0.0, bestScore = -1.0
        For a = -10.0 To 10.0 Step 0.25
            Dim t = Math.Tan(a * Math.PI / 180)
            Dim rows(h * 2 + w) As Integer
            For Each p In pts
                Dim r = CInt(p.Y - p.X * t) + w
                If r >= 0 AndAlso r < rows.Length Then rows(r) += 1
            Next
            Dim score = 0.0
            For Each c In rows : score += CDbl(c) * c : Next
            If score > bestScore Then bestScore = score : best = a
        Next
        Return best
    End Function

    ''' <summary>
    ''' Blank check: the share of near-white pixels in the region of interest (or page), in percent, goes to
    ''' confidenceOut; the page is blank when that share reaches the confidence asked for.
    ''' </summary>
    Public Function IsBlank(imageId As Integer, confidence As Single, Optional skipBorders As Boolean = False, Optional ignoreColor As Boolean = False, Optional ByRef confidenceOut As Single = 0) As Boolean
        Dim i = Img(imageId)
        If i Is Nothing Then Return False
        Dim r = RoiOf(i.Bmp)
        If skipBorders Then r.Inflate(-r.Width \ 20, -r.Height \ 20)
        If r.Width <= 0 OrElse r.Height <= 0 Then _stat = GdPictureStatus.InvalidParameter : Return False
        Dim g = Px.GrayMap(i.Bmp)
        Dim w = i.Bmp.Width, white = 0L, total = 0L
        For y = r.Top To r.Bottom - 1
            For x = r.Left To r.Right - 1
                total += 1
                If g(y * w + x) >= 160 Then white += 1
            Next
        Next
        confidenceOut = CSng(100.0 * white / total)
        _stat = GdPictureStatus.OK
        Return confidenceOut >= confidence
    End Function
End Class
