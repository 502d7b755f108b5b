' Stand-in for the imaging SDK's barcode reading and writing on GdPictureImaging, handed on to ZXing.Net.
' Kinds ZXing has no reader for (Industrial/Inverted/IATA/Matrix/DataLogic 2 of 5, BCD Matrix, Micro QR,
' patch codes) find nothing and their scan reports UnsupportedFeature.
Imports ZXing

Partial Public Class GdPictureImaging

    Friend Class BarcodeHit
        Public Value As String
        Public Kind As Barcode1DReaderType
        Public Corners As Point()
        Public Skew As Single
        Public HasChecksum As Boolean
        Public Modules As Size ' columns x rows of a Data Matrix or QR symbol (empty when not measured)
    End Class

    Private ReadOnly _hits As New Dictionary(Of String, List(Of BarcodeHit))

    Private Sub ClearBarcodeResults()
        _hits.Clear()
    End Sub

    Private Function Hits(kind As String) As List(Of BarcodeHit)
        Dim l As List(Of BarcodeHit) = Nothing
        If Not _hits.TryGetValue(kind, l) Then l = New List(Of BarcodeHit) : _hits(kind) = l
        Return l
    End Function

    Private Function Hit(kind As String, index As Integer) As BarcodeHit
        Dim l = Hits(kind)
        If index < 1 OrElse index > l.Count Then _stat = GdPictureStatus.InvalidParameter : Return New BarcodeHit With {.Value = "", .Corners = New Point(3) {}}
        _stat = GdPictureStatus.OK
        Return l(index - 1)
    End Function

    Private Shared ReadOnly OneDMap As (Barcode1DReaderType, BarcodeFormat)() = {
        (Barcode1DReaderType.Barcode1DReaderInterleaved2of5, BarcodeFormat.ITF),
        (Barcode1DReaderType.Barcode1DReaderCode39, BarcodeFormat.CODE_39),
        (Barcode1DReaderType.Barcode1DReaderCodabar, BarcodeFormat.CODABAR),
        (Barcode1DReaderType.Barcode1DReaderCode128, BarcodeFormat.CODE_128),
        (Barcode1DReaderType.Barcode1DReaderCODE93, BarcodeFormat.CODE_93),
        (Barcode1DReaderType.Barcode1DReaderEAN13, BarcodeFormat.EAN_13),
        (Barcode1DReaderType.Barcode1DReaderUPCA, BarcodeFormat.UPC_A),
        (Barcode1DReaderType.Barcode1DReaderEAN8, BarcodeFormat.EAN_8),
        (Barcode1DReaderType.Barcode1DReaderUPCE, BarcodeFormat.UPC_E),
        (Barcode1DReaderType.Barcode1DReaderADD5, BarcodeFormat.UPC_EAN_EXTENSION),
        (Barcode1DReaderType.Barcode1DReaderADD2, BarcodeFormat.UPC_EAN_EXTENSION)}

    ''' <summary>Scans the region of interest of the current page for the formats and stores the hits under kind.</summary>
    Private Function Scan(imageId As Integer, kind As String, formats As IList(Of BarcodeFormat), bestQuality As Boolean, tryInverted As Boolean, maxCount As Integer) As GdPictureStatus
        Hits(kind).Clear()
        If formats.Count = 0 Then
            _stat = If(ImageStore.Get(imageId) Is Nothing, GdPictureStatus.InvalidParameter, GdPictureStatus.UnsupportedFeature)
            Return _stat
        End If
        Return Run(imageId, Sub(i)
                                Dim r = RoiOf(i.Bmp)
                                Using part = Px.Crop(i.Bmp, r)
                                    If part Is Nothing Then Throw New ArgumentException("roi")
                                    Dim reader As New BarcodeReader With {.AutoRotate = bestQuality}
                                    reader.Options.TryInverted = tryInverted
                                    reader.Options.PossibleFormats = formats.Distinct().ToList()
                                    reader.Options.TryHarder = bestQuality
                                    reader.Options.ReturnCodabarStartEnd = True ' Codabar's check counts its start and stop
                                    Dim found = FindCodes(reader, part, maxCount)
                                    For Each res In found
                                        If maxCount > 0 AndAlso Hits(kind).Count >= maxCount Then Exit For
                                        Dim h As New BarcodeHit With {.Value = res.Text, .HasChecksum = HasCheckCharacter(res.BarcodeFormat, res.Text)}
                                        If res.BarcodeFormat = BarcodeFormat.CODABAR AndAlso h.Value.Length >= 2 Then h.Value = h.Value.Substring(1, h.Value.Length - 2)
                                        h.Kind = OneDMap.Where(Function(m) m.Item2 = res.BarcodeFormat).Select(Function(m) m.Item1).FirstOrDefault()
                                        Dim pts = If(res.ResultPoints, New ResultPoint() {}).Where(Function(p) p IsNot Nothing).ToArray()
                                        If pts.Length > 0 Then
                                            Dim off = If(res.ResultMetadata IsNot Nothing AndAlso res.ResultMetadata.ContainsKey(ResultMetadataType.OTHER), CType(res.ResultMetadata(ResultMetadataType.OTHER), Point), Point.Empty)
                                            Dim box = Bounds(pts, New Point(r.Left + off.X, r.Top + off.Y))
                                            h.Corners = {box.Location, New Point(box.Right, box.Top), New Point(box.Right, box.Bottom), New Point(box.Left, box.Bottom)}
                                            If pts.Length >= 2 Then h.Skew = CSng(Math.Atan2(pts(1).Y - pts(0).Y, pts(1).X - pts(0).X) * 180 / Math.PI)
                                            h.Modules = SymbolModules(part, res.BarcodeFormat, New Rectangle(box.Left - r.Left, box.Top - r.Top, box.Width, box.Height))
                                        Else
                                            h.Corners = New Point(3) {}
                                        End If
                                        Hits(kind).Add(h)
                                    Next
                                End Using
                            End Sub)
    End Function

    ''' <summary>
    ''' Whether the code read ends in a check character: always for the kinds whose check character is mandatory (EAN, UPC,
    ''' Code 128, Code 93); for Interleaved 2 of 5 (modulo 10, weights 3 and 1 from the right), Code 39 (modulo 43) and
    ''' Codabar (modulo 16 over all characters, start and stop included) when the last data character checks the rest.
    ''' </summary>
    Private Shared Function HasCheckCharacter(format As BarcodeFormat, text As String) As Boolean
        Select Case format
            Case BarcodeFormat.EAN_13, BarcodeFormat.EAN_8, BarcodeFormat.UPC_A, BarcodeFormat.UPC_E, BarcodeFormat.CODE_128, BarcodeFormat.CODE_93
                Return True
            Case BarcodeFormat.ITF
                If text.Length < 2 OrElse Not text.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then Return False
                Dim sum = 0
                For i = 0 To text.Length - 2
                    sum += (AscW(text(text.Length - 2 - i)) - 48) * If(i Mod 2 = 0, 3, 1)
                Next
                Return (10 - sum Mod 10) Mod 10 = AscW(text(text.Length - 1)) - 48
            Case BarcodeFormat.CODE_39
                Dim v = text.Select(Function(c) "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%".IndexOf(c)).ToList()
                Return v.Count >= 2 AndAlso Not v.Contains(-1) AndAlso v.Take(v.Count - 1).Sum() Mod 43 = v.Last()
            Case BarcodeFormat.CODABAR
                Dim v = text.Select(Function(c) "0123456789-$:/.+ABCD".IndexOf(c)).ToList()
                Return v.Count >= 4 AndAlso Not v.Contains(-1) AndAlso v.Sum() Mod 16 = 0
        End Select
        Return False
    End Function

    ''' <summary>Module columns x rows of the Data Matrix or QR symbol found in the area: ZXing's detector is run
    ''' again on the area (widened by half its size) and its sampled grid measured.</summary>
    Private Shared Function SymbolModules(b As Bitmap, format As BarcodeFormat, area As Rectangle) As Size
        If format <> BarcodeFormat.DATA_MATRIX AndAlso format <> BarcodeFormat.QR_CODE Then Return Size.Empty
        Try
            area.Inflate(Math.Max(area.Width, area.Height) \ 2 + 8, Math.Max(area.Width, area.Height) \ 2 + 8)
            area.Intersect(New Rectangle(Point.Empty, b.Size))
            Using crop = Px.Crop(b, area)
                Dim bits = New BinaryBitmap(New Common.HybridBinarizer(New BitmapLuminanceSource(crop))).BlackMatrix
                Dim grid = If(format = BarcodeFormat.DATA_MATRIX, New Datamatrix.Internal.Detector(bits).detect(), New QrCode.Internal.Detector(bits).detect())
                If grid Is Nothing Then Return Size.Empty
                Return New Size(grid.Bits.Width, grid.Bits.Height)
            End Using
        Catch ex As Exception
            Return Size.Empty
        End Try
    End Function

    ''' <summary>
    ''' All codes on the bitmap. ZXing's Data Matrix detector looks from the middle of the picture outwards, so when the
    ''' whole picture gives nothing (or fewer than wanted, when wanted > 0), overlapping tiles (2x2 up to 8x8) are read too.
    ''' A 1D code read in a tile is kept only when it reads alike with the picture around it. Each result carries its
    ''' tile offset.
    ''' </summary>
    Private Shared Function FindCodes(reader As BarcodeReader, b As Bitmap, wanted As Integer) As List(Of Result)
        Dim l As New List(Of Result)
        Dim add = Sub(found As Result(), tile As Rectangle)
                      If found Is Nothing Then Return
                      For Each res In found
                          Dim oneD = OneDMap.Any(Function(m) m.Item2 = res.BarcodeFormat)
                          If oneD Then Upright(res, tile.Width)
                          If l.Any(Function(x) x.Text = res.Text AndAlso x.BarcodeFormat = res.BarcodeFormat) Then Continue For
                          If oneD AndAlso tile.Size <> b.Size AndAlso Not ReadsAlike(reader, b, res, tile.Location) Then Continue For
                          res.putMetadata(ResultMetadataType.OTHER, tile.Location)
                          l.Add(res)
                      Next
                  End Sub
        Dim enough = Function() If(wanted > 0, l.Count >= wanted, l.Count > 0)
        add(reader.DecodeMultiple(b), New Rectangle(Point.Empty, b.Size))
        If enough() Then Return l
        For n = 2 To 8
            Dim tw = b.Width * 2 \ (n + 1), th = b.Height * 2 \ (n + 1)
            For iy = 0 To n - 1
                For ix = 0 To n - 1
                    Dim tile As New Rectangle(ix * (b.Width - tw) \ (n - 1), iy * (b.Height - th) \ (n - 1), tw, th)
                    Using part = Px.Crop(b, tile)
                        If part IsNot Nothing Then add(reader.DecodeMultiple(part), tile)
                    End Using
                Next
            Next
            If enough() Then Exit For
        Next
        Return l
    End Function

    ''' <summary>A 1D code that ZXing found only on the picture turned a quarter (orientation 90 or 270) has its points on
    ''' the turned picture: they are put back on the picture of the given width.</summary>
    Private Shared Sub Upright(res As Result, width As Integer)
        Dim o As Object = Nothing
        If res.ResultPoints Is Nothing OrElse res.ResultMetadata Is Nothing OrElse Not res.ResultMetadata.TryGetValue(ResultMetadataType.ORIENTATION, o) OrElse CInt(o) Mod 180 = 0 Then Return
        For i = 0 To res.ResultPoints.Length - 1
            Dim p = res.ResultPoints(i)
            If p IsNot Nothing Then res.ResultPoints(i) = New ResultPoint(width - 1 - p.Y, p.X)
        Next
    End Sub

    ''' <summary>The box around a code's points, moved by the given offset.</summary>
    Private Shared Function Bounds(pts As ResultPoint(), off As Point) As Rectangle
        Return Rectangle.FromLTRB(CInt(pts.Min(Function(p) p.X)) + off.X, CInt(pts.Min(Function(p) p.Y)) + off.Y, CInt(pts.Max(Function(p) p.X)) + off.X, CInt(pts.Max(Function(p) p.Y)) + off.Y)
    End Function

    ''' <summary>
    ''' Whether the picture around a 1D code read in a tile (the code's length to each side along it) reads as the same
    ''' code: where a tile edge cut across the bars, the piece reads as a shorter code that the whole does not give.
    ''' </summary>
    Private Shared Function ReadsAlike(reader As BarcodeReader, b As Bitmap, res As Result, off As Point) As Boolean
        Dim pts = If(res.ResultPoints, New ResultPoint() {}).Where(Function(p) p IsNot Nothing).ToArray()
        If pts.Length < 2 Then Return False
        Dim box = Bounds(pts, off)
        Dim span = Math.Max(box.Width, box.Height)
        Dim around = If(box.Width >= box.Height, Rectangle.FromLTRB(box.Left - span, box.Top - span \ 4, box.Right + span, box.Bottom + span \ 4), Rectangle.FromLTRB(box.Left - span \ 4, box.Top - span, box.Right + span \ 4, box.Bottom + span))
        Using part = Px.Crop(b, around)
            If part Is Nothing Then Return False
            Return If(reader.DecodeMultiple(part), New Result() {}).Any(Function(x) x.Text = res.Text AndAlso x.BarcodeFormat = res.BarcodeFormat)
        End Using
    End Function

    ' ---- 1D ----
    Public Function Barcode1DReaderDoScan(imageId As Integer, Optional scanMode As Barcode1DReaderScanMode = Barcode1DReaderScanMode.BestQuality, Optional types As Barcode1DReaderType = Barcode1DReaderType.Barcode1DReaderNone, Optional tryInverted As Boolean = False, Optional maxCount As Integer = 0) As GdPictureStatus
        Dim formats = OneDMap.Where(Function(m) types = Barcode1DReaderType.Barcode1DReaderNone OrElse (types And m.Item1) <> 0).Select(Function(m) m.Item2).ToList()
        Return Scan(imageId, "1D", formats, scanMode = Barcode1DReaderScanMode.BestQuality, tryInverted, maxCount)
    End Function
    Public Function Barcode1DReaderGetBarcodeCount() As Integer
        Return Hits("1D").Count
    End Function
    Public Function Barcode1DReaderGetBarcodeValue(index As Integer) As String
        Return Hit("1D", index).Value
    End Function
    Public Function Barcode1DReaderGetBarcodeType(index As Integer) As Barcode1DReaderType
        Return Hit("1D", index).Kind
    End Function
    Public Function Barcode1DReaderBarcodeHasChecksum(index As Integer) As Boolean
        Return Hit("1D", index).HasChecksum
    End Function
    Public Function Barcode1DReaderGetBarcodeSkewAngle(index As Integer) As Single
        Return Hit("1D", index).Skew
    End Function
    Public Function Barcode1DReaderGetBarcodeX1(i As Integer) As Integer
        Return Hit("1D", i).Corners(0).X
    End Function
    Public Function Barcode1DReaderGetBarcodeY1(i As Integer) As Integer
        Return Hit("1D", i).Corners(0).Y
    End Function
    Public Function Barcode1DReaderGetBarcodeX2(i As Integer) As Integer
        Return Hit("1D", i).Corners(1).X
    End Function
    Public Function Barcode1DReaderGetBarcodeY2(i As Integer) As Integer
        Return Hit("1D", i).Corners(1).Y
    End Function
    Public Function Barcode1DReaderGetBarcodeX3(i As Integer) As Integer
        Return Hit("1D", i).Corners(2).X
    End Function
    Public Function Barcode1DReaderGetBarcodeY3(i As Integer) As Integer
        Return Hit("1D", i).Corners(2).Y
    End Function
    Public Function Barcode1DReaderGetBarcodeX4(i As Integer) As Integer
        Return Hit("1D", i).Corners(3).X
    End Function
    Public Function Barcode1DReaderGetBarcodeY4(i As Integer) As Integer
        Return Hit("1D", i).Corners(3).Y
    End Function
    Public Sub Barcode1DReaderClear()
        Hits("1D").Clear()
    End Sub

    ' ---- DataMatrix ----
    Public Function BarcodeDataMatrixReaderDoScan(imageId As Integer, Optional scanMode As BarcodeDataMatrixReaderScanMode = BarcodeDataMatrixReaderScanMode.BestQuality, Optional maxCount As Integer = 0) As GdPictureStatus
        Return Scan(imageId, "DM", {BarcodeFormat.DATA_MATRIX}, scanMode = BarcodeDataMatrixReaderScanMode.BestQuality, False, maxCount)
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeCount() As Integer
        Return Hits("DM").Count
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeValue(index As Integer) As String
        Return Hit("DM", index).Value
    End Function
    ''' <summary>Module rows of the symbol; where the symbol could not be measured, the height of the found area in pixels.</summary>
    Public Function BarcodeDataMatrixReaderGetBarcodeRows(index As Integer) As Integer
        Dim h = Hit("DM", index) : Return If(h.Modules.Height > 0, h.Modules.Height, h.Corners(2).Y - h.Corners(0).Y)
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeColumns(index As Integer) As Integer
        Dim h = Hit("DM", index) : Return If(h.Modules.Width > 0, h.Modules.Width, h.Corners(1).X - h.Corners(0).X)
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeX1(i As Integer) As Integer
        Return Hit("DM", i).Corners(0).X
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeY1(i As Integer) As Integer
        Return Hit("DM", i).Corners(0).Y
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeX2(i As Integer) As Integer
        Return Hit("DM", i).Corners(1).X
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeY2(i As Integer) As Integer
        Return Hit("DM", i).Corners(1).Y
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeX3(i As Integer) As Integer
        Return Hit("DM", i).Corners(2).X
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeY3(i As Integer) As Integer
        Return Hit("DM", i).Corners(2).Y
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeX4(i As Integer) As Integer
        Return Hit("DM", i).Corners(3).X
    End Function
    Public Function BarcodeDataMatrixReaderGetBarcodeY4(i As Integer) As Integer
        Return Hit("DM", i).Corners(3).Y
    End Function
    Public Sub BarcodeDataMatrixReaderClear()
        Hits("DM").Clear()
    End Sub

    ' ---- QR ----
    Public Function BarcodeQRReaderDoScan(imageId As Integer, Optional scanMode As BarcodeQRReaderScanMode = BarcodeQRReaderScanMode.BestQuality, Optional maxCount As Integer = 0) As GdPictureStatus
        ' The scanMode argument is ignored and every QR scan runs in best-quality mode. In the
        ' SDK, the mode chooses between a faster scan and a more thorough one.
        Return Scan(imageId, "QR", {BarcodeFormat.QR_CODE}, True, False, maxCount)
    End Function
    Public Function BarcodeQRReaderGetBarcodeCount() As Integer
        Return Hits("QR").Count
    End Function
    Public Function BarcodeQRReaderGetBarcodeValue(index As Integer) As String
        Return Hit("QR", index).Value
    End Function
    ''' <summary>A decoded code passed its error correction: 100; an index out of range: 0.</summary>
    Public Function BarcodeQRReaderGetBarcodeConfidence(index As Integer) As Integer
        Hit("QR", index) : Return If(_stat = GdPictureStatus.OK, 100, 0)
    End Function
    ''' <summary>QR version from the measured symbol size (21 modules = 1, 4 more each version); 0 when not measured.</summary>
    Public Function BarcodeQRReaderGetVersion(index As Integer) As Integer
        Dim h = Hit("QR", index) : Return If(h.Modules.Width >= 21, (h.Modules.Width - 17) \ 4, 0)
    End Function
    Public Function BarcodeQRReaderGetBarcodeX1(i As Integer) As Integer
        Return Hit("QR", i).Corners(0).X
    End Function
    Public Function BarcodeQRReaderGetBarcodeY1(i As Integer) As Integer
        Return Hit("QR", i).Corners(0).Y
    End Function
    Public Function BarcodeQRReaderGetBarcodeX2(i As Integer) As Integer
        Return Hit("QR", i).Corners(1).X
    End Function
    Public Function BarcodeQRReaderGetBarcodeY2(i As Integer) As Integer
        Return Hit("QR", i).Corners(1).Y
    End Function
    Public Function BarcodeQRReaderGetBarcodeX3(i As Integer) As Integer
        Return Hit("QR", i).Corners(2).X
    End Function
    Public Function BarcodeQRReaderGetBarcodeY3(i As Integer) As Integer
        Return Hit("QR", i).Corners(2).Y
    End Function
    Public Function BarcodeQRReaderGetBarcodeX4(i As Integer) As Integer
        Return Hit("QR", i).Corners(3).X
    End Function
    Public Function BarcodeQRReaderGetBarcodeY4(i As Integer) As Integer
        Return Hit("QR", i).Corners(3).Y
    End Function
    Public Sub BarcodeQRReaderClear()
        Hits("QR").Clear()
    End Sub

    ' ---- Micro QR (no ZXing reader) ----
    Public Function BarcodeMicroQRReaderDoScan(imageId As Integer, Optional scanMode As BarcodeQRReaderScanMode = BarcodeQRReaderScanMode.BestQuality, Optional maxCount As Integer = 0) As GdPictureStatus
        Return Scan(imageId, "MQR", New BarcodeFormat() {}, True, False, maxCount)
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeCount() As Integer
        Return Hits("MQR").Count
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeValue(index As Integer) As String
        Return Hit("MQR", index).Value
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeConfidence(index As Integer) As Integer
        Hit("MQR", index) : Return If(_stat = GdPictureStatus.OK, 100, 0)
    End Function
    Public Function BarcodeMicroQRReaderGetVersion(index As Integer) As Integer
        Hit("MQR", index) : Return 0
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeX1(i As Integer) As Integer
        Return Hit("MQR", i).Corners(0).X
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeY1(i As Integer) As Integer
        Return Hit("MQR", i).Corners(0).Y
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeX2(i As Integer) As Integer
        Return Hit("MQR", i).Corners(1).X
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeY2(i As Integer) As Integer
        Return Hit("MQR", i).Corners(1).Y
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeX3(i As Integer) As Integer
        Return Hit("MQR", i).Corners(2).X
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeY3(i As Integer) As Integer
        Return Hit("MQR", i).Corners(2).Y
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeX4(i As Integer) As Integer
        Return Hit("MQR", i).Corners(3).X
    End Function
    Public Function BarcodeMicroQRReaderGetBarcodeY4(i As Integer) As Integer
        Return Hit("MQR", i).Corners(3).Y
    End Function
    Public Sub BarcodeMicroQRReaderClear()
        Hits("MQR").Clear()
    End Sub

    ' ---- PDF417 ----
    Public Function BarcodePDF417ReaderDoScan(imageId As Integer, Optional scanMode As BarcodePDF417ReaderScanMode = BarcodePDF417ReaderScanMode.BestQuality, Optional maxCount As Integer = 0) As GdPictureStatus
        Return Scan(imageId, "PDF417", {BarcodeFormat.PDF_417}, scanMode = BarcodePDF417ReaderScanMode.BestQuality, False, maxCount)
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeCount() As Integer
        Return Hits("PDF417").Count
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeValue(index As Integer) As String
        Return Hit("PDF417", index).Value
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeRows(index As Integer) As Integer
        ' The rows and columns here are the pixel height and width of the box around the found
        ' points, so for a 100-pixel-high symbol this returns 100. The SDK method returns the
        ' PDF417 symbol's own row and column counts instead.
        Dim h = Hit("PDF417", index) : Return h.Corners(2).Y - h.Corners(0).Y
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeColumns(index As Integer) As Integer
        Dim h = Hit("PDF417", index) : Return h.Corners(1).X - h.Corners(0).X
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeConfidence(index As Integer) As Integer
        Hit("PDF417", index) : Return If(_stat = GdPictureStatus.OK, 100, 0)
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeX1(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(0).X
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeY1(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(0).Y
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeX2(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(1).X
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeY2(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(1).Y
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeX3(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(2).X
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeY3(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(2).Y
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeX4(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(3).X
    End Function
    Public Function BarcodePDF417ReaderGetBarcodeY4(i As Integer) As Integer
        Return Hit("PDF417", i).Corners(3).Y
    End Function
    Public Sub BarcodePDF417ReaderClear()
        Hits("PDF417").Clear()
    End Sub

    ' ---- Aztec ----
    Public Function BarcodeAztecReaderDoScan(imageId As Integer, Optional scanMode As BarcodeAztecReaderScanMode = BarcodeAztecReaderScanMode.BestQuality, Optional maxCount As Integer = 0) As GdPictureStatus
        Return Scan(imageId, "AZTEC", {BarcodeFormat.AZTEC}, scanMode = BarcodeAztecReaderScanMode.BestQuality, False, maxCount)
    End Function
    Public Function BarcodeAztecReaderGetBarcodeCount() As Integer
        Return Hits("AZTEC").Count
    End Function
    Public Function BarcodeAztecReaderGetBarcodeValue(index As Integer) As String
        Return Hit("AZTEC", index).Value
    End Function
    Public Sub BarcodeAztecReaderClear()
        Hits("AZTEC").Clear()
    End Sub

    ' ---- patch codes (no served reader) ----
    Public Function PatchCodeReaderDoScan(imageId As Integer) As GdPictureStatus
        Return Scan(imageId, "PATCH", New BarcodeFormat() {}, True, False, 0)
    End Function
    Public Function PatchCodeReaderGetCodeCount() As Integer
        Return Hits("PATCH").Count
    End Function
    Public Function PatchCodeReaderGetCodeType(index As Integer) As PatchCodeType
        Hit("PATCH", index) : Return PatchCodeType.PatchCodeUnknown
    End Function
    Public Function PatchCodeReaderGetCodeX1(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(0).X
    End Function
    Public Function PatchCodeReaderGetCodeY1(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(0).Y
    End Function
    Public Function PatchCodeReaderGetCodeX2(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(1).X
    End Function
    Public Function PatchCodeReaderGetCodeY2(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(1).Y
    End Function
    Public Function PatchCodeReaderGetCodeX3(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(2).X
    End Function
    Public Function PatchCodeReaderGetCodeY3(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(2).Y
    End Function
    Public Function PatchCodeReaderGetCodeX4(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(3).X
    End Function
    Public Function PatchCodeReaderGetCodeY4(i As Integer) As Integer
        Return Hit("PATCH", i).Corners(3).Y
    End Function
    Public Sub PatchCodeReaderClear()
        Hits("PATCH").Clear()
    End Sub

    ' ---- writing 1D codes ----
    Friend Shared Function WriterFormat(t As Barcode1DWriterType) As BarcodeFormat
        Select Case t
            Case Barcode1DWriterType.Barcode1DWriterEAN13 : Return BarcodeFormat.EAN_13
            Case Barcode1DWriterType.Barcode1DWriterEAN8 : Return BarcodeFormat.EAN_8
            Case Barcode1DWriterType.Barcode1DWriterUPCA : Return BarcodeFormat.UPC_A
            Case Barcode1DWriterType.Barcode1DWriterCode39 : Return BarcodeFormat.CODE_39
            Case Barcode1DWriterType.Barcode1DWriterCode93 : Return BarcodeFormat.CODE_93
            Case Barcode1DWriterType.Barcode1DWriterCode128 : Return BarcodeFormat.CODE_128
            Case Barcode1DWriterType.Barcode1DWriterInterleaved2of5, Barcode1DWriterType.Barcode1DWriterDPLeitcode : Return BarcodeFormat.ITF
            Case Else : Throw New NotSupportedException(t.ToString())
        End Select
    End Function

    ''' <summary>Width in modules (one pixel each) of the code for the data.</summary>
    Public Function Barcode1DWriteGetMinWidth(barcodeType As Barcode1DWriterType, data As String) As Integer
        Try
            Dim m = New MultiFormatWriter().encode(data, WriterFormat(barcodeType), 0, 0)
            _stat = GdPictureStatus.OK
            Return m.Width
        Catch ex As NotSupportedException
            _stat = GdPictureStatus.UnsupportedFeature
        Catch ex As Exception
            _stat = GdPictureStatus.InvalidParameter
        End Try
        Return 0
    End Function

    Public Function Barcode1DWrite(imageId As Integer, barcodeType As Barcode1DWriterType, data As String, left As Integer, top As Integer, width As Integer, height As Integer, color As Color) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim m = New MultiFormatWriter().encode(data, WriterFormat(barcodeType), Math.Max(1, width), Math.Max(1, height))
                                Using g = Graphics.FromImage(i.Bmp), br As New SolidBrush(color)
                                    Dim sx = CDbl(width) / m.Width, sy = CDbl(height) / m.Height
                                    For y = 0 To m.Height - 1
                                        For x = 0 To m.Width - 1
                                            If m(x, y) Then g.FillRectangle(br, CSng(left + x * sx), CSng(top + y * sy), CSng(Math.Max(1, sx)), CSng(Math.Max(1, sy)))
                                        Next
                                    Next
                                End Using
                            End Sub)
    End Function
End Class
