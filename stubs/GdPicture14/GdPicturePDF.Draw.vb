' Stand-in for the imaging SDK's GdPicturePDF drawing side: fonts, text, shapes, images, barcodes (ZXing),
' document information, XMP metadata, page private tags, embedded files and page images, on PDFsharp/PdfPig.
Imports System.Drawing.Imaging
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Advanced
Imports ZXing

Partial Public Class GdPicturePDF
    Private ReadOnly _fonts As New Dictionary(Of String, Tuple(Of String, XFontStyleEx))
    Private ReadOnly _images As New Dictionary(Of String, Bitmap)
    Private _textSize As Double = 12
    Private _lineColor As XColor = XColors.Black
    Private _fillColor As XColor = XColors.Black
    Private _lineWidth As Double = 1
    Private _jpegQuality As Integer = 75
    Private _bitonalCompression As PdfCompression = PdfCompression.PdfCompressionFlate
    Private _colorCompression As PdfCompression = PdfCompression.PdfCompressionJpeg

    Private Sub Draw(act As Action(Of XGraphics))
        LocalFontResolver.Install()
        If _page < 1 Then Throw New InvalidOperationException("no page selected")
        Using g = XGraphics.FromPdfPage(Page, XGraphicsPdfPageOptions.Append)
            act(g)
        End Using
        Changed()
    End Sub

    ' ---- fonts and colours ----
    Public Function AddStandardFont(font As PdfStandardFont) As String
        Dim family As String, style As XFontStyleEx
        Select Case font
            Case PdfStandardFont.PdfStandardFontCourier : family = "Courier" : style = XFontStyleEx.Regular
            Case PdfStandardFont.PdfStandardFontHelveticaBold : family = "Helvetica" : style = XFontStyleEx.Bold
            Case PdfStandardFont.PdfStandardFontHelveticaOblique : family = "Helvetica" : style = XFontStyleEx.Italic
            Case PdfStandardFont.PdfStandardFontHelveticaBoldOblique : family = "Helvetica" : style = XFontStyleEx.BoldItalic
            Case PdfStandardFont.PdfStandardFontTimesBold : family = "Times" : style = XFontStyleEx.Bold
            Case PdfStandardFont.PdfStandardFontTimesRoman : family = "Times" : style = XFontStyleEx.Regular
            ' Any other standard font (Courier bold or oblique, Times italic or bold italic,
            ' Symbol, ZapfDingbats) becomes plain Helvetica in this stub, unlike GdPicture, which
            ' uses the standard font it is asked for.
            Case Else : family = "Helvetica" : style = XFontStyleEx.Regular
        End Select
        Dim name = "F" & (_fonts.Count + 1).ToString()
        _fonts(name) = Tuple.Create(family, style)
        _stat = GdPictureStatus.OK
        Return name
    End Function

    ''' <summary>A font resource made by AddStandardFont, or a family name ("Arial") used as it is.</summary>
    Private Function FontOf(resName As String) As XFont
        Dim f As Tuple(Of String, XFontStyleEx) = Nothing
        If resName Is Nothing OrElse Not _fonts.TryGetValue(resName, f) Then f = Tuple.Create(If(String.IsNullOrEmpty(resName), "Helvetica", resName), XFontStyleEx.Regular)
        Return New XFont(f.Item1, Math.Max(0.5, _textSize), f.Item2)
    End Function

    Public Sub SetTextSize(size As Single)
        _textSize = size
    End Sub

    Public Sub SetLineWidth(width As Single)
        _lineWidth = width * U
    End Sub

    Public Sub SetLineColor(color As Color)
        _lineColor = XColor.FromArgb(color.A, color.R, color.G, color.B)
    End Sub

    Public Sub SetLineColor(red As Byte, green As Byte, blue As Byte)
        _lineColor = XColor.FromArgb(red, green, blue)
    End Sub

    Public Sub SetFillColor(color As Color)
        _fillColor = XColor.FromArgb(color.A, color.R, color.G, color.B)
    End Sub

    Public Sub SetFillColor(red As Byte, green As Byte, blue As Byte)
        _fillColor = XColor.FromArgb(red, green, blue)
    End Sub

    ' ---- text and shapes ----
    ''' <summary>Text with its baseline starting at (x, y).</summary>
    Public Function DrawText(fontResName As String, x As Single, y As Single, text As String) As GdPictureStatus
        ' an empty text adds no content stream (an empty one is written as a broken flate stream)
        If String.IsNullOrEmpty(text) Then _stat = GdPictureStatus.OK : Return _stat
        Return Run(Sub() Draw(Sub(g)
                                  Dim p = ToTopLeftPoint(x, y)
                                  g.DrawString(If(text, ""), FontOf(fontResName), New XSolidBrush(_fillColor), p.X, p.Y, XStringFormats.BaseLineLeft)
                              End Sub))
    End Function

    ''' <summary>Text turned counter-clockwise by angle degrees around its start (x, y).</summary>
    Public Function DrawRotatedText(fontResName As String, x As Single, y As Single, text As String, angle As Single) As GdPictureStatus
        Return Run(Sub() Draw(Sub(g)
                                  Dim p = ToTopLeftPoint(x, y)
                                  g.RotateAtTransform(-angle, p)
                                  g.DrawString(If(text, ""), FontOf(fontResName), New XSolidBrush(_fillColor), p.X, p.Y, XStringFormats.BaseLineLeft)
                              End Sub))
    End Function

    ''' <summary>Text aligned inside the box from (left, top) to (right, bottom).</summary>
    Public Function DrawTextBox(fontResName As String, left As Single, top As Single, right As Single, bottom As Single,
                                hAlign As TextAlignment, vAlign As TextAlignment, text As String) As GdPictureStatus
        Return Run(Sub() Draw(Sub(g)
                                  Dim a = ToTopLeftPoint(left, top), b = ToTopLeftPoint(right, bottom)
                                  Dim r As New XRect(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Abs(b.X - a.X), Math.Abs(b.Y - a.Y))
                                  Dim fmt As New XStringFormat With {
                                      .Alignment = If(hAlign = TextAlignment.TextAlignmentCenter, XStringAlignment.Center, If(hAlign = TextAlignment.TextAlignmentFar, XStringAlignment.Far, XStringAlignment.Near)),
                                      .LineAlignment = If(vAlign = TextAlignment.TextAlignmentCenter, XLineAlignment.Center, If(vAlign = TextAlignment.TextAlignmentFar, XLineAlignment.Far, XLineAlignment.Near))}
                                  g.DrawString(If(text, ""), FontOf(fontResName), New XSolidBrush(_fillColor), r, fmt)
                              End Sub))
    End Function

    Public Function DrawRectangle(left As Single, top As Single, width As Single, height As Single, fill As Boolean, stroke As Boolean) As GdPictureStatus
        Return Run(Sub() Draw(Sub(g)
                                  Dim r = ToTopLeftRect(left, top, width, height)
                                  g.DrawRectangle(If(stroke, New XPen(_lineColor, _lineWidth), Nothing), If(fill, New XSolidBrush(_fillColor), Nothing), r)
                              End Sub))
    End Function

    Public Function DrawRoundedRectangle(left As Single, top As Single, width As Single, height As Single, radius As Single, fill As Boolean, stroke As Boolean) As GdPictureStatus
        Return Run(Sub() Draw(Sub(g)
                                  Dim r = ToTopLeftRect(left, top, width, height)
                                  g.DrawRoundedRectangle(If(stroke, New XPen(_lineColor, _lineWidth), Nothing), If(fill, New XSolidBrush(_fillColor), Nothing), r, New XSize(2 * radius * U, 2 * radius * U))
                              End Sub))
    End Function

    Public Function DrawCircle(centerX As Single, centerY As Single, radius As Single, fill As Boolean, stroke As Boolean) As GdPictureStatus
        Return Run(Sub() Draw(Sub(g)
                                  Dim c = ToTopLeftPoint(centerX, centerY), r = radius * U
                                  g.DrawEllipse(If(stroke, New XPen(_lineColor, _lineWidth), Nothing), If(fill, New XSolidBrush(_fillColor), Nothing), c.X - r, c.Y - r, 2 * r, 2 * r)
                              End Sub))
    End Function

    ' ---- images ----
    Private Function AddImageResource(b As Bitmap) As String
        Dim name = "Im" & (_images.Count + 1).ToString()
        _images(name) = b
        Return name
    End Function

    Public Function AddJpegImageFromFile(filePath As String) As String
        Try
            Using src = Image.FromFile(filePath)
                _stat = GdPictureStatus.OK
                Return AddImageResource(New Bitmap(src))
            End Using
        Catch ex As FileNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As Exception
            _stat = GdPictureStatus.UnknownImageFormat
        End Try
        Return ""
    End Function

    ''' <summary>Makes the image a resource (name returned); with drawImage it also fills the current page.</summary>
    Public Function AddImageFromGdPictureImage(imageId As Integer, imageMask As Boolean, drawImage As Boolean) As String
        Dim i = ImageStore.Get(imageId)
        If i Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return ""
        Dim name = AddImageResource(Px.Clone32(i.Bmp))
        If drawImage Then
            If Run(Sub() Draw(Sub(g)
                                  Using xi = PdfWriterHelp.ToXImage(_images(name))
                                      g.DrawImage(xi, 0, 0, Page.Width.Point, Page.Height.Point)
                                  End Using
                              End Sub)) <> GdPictureStatus.OK Then Return ""
        End If
        _stat = GdPictureStatus.OK
        Return name
    End Function

    ''' <summary>Adds a new page holding the image's current page (sized from its resolution).</summary>
    Public Function AddImageFromGdPictureImage(imageId As Integer, compression As PdfAdvancedImageCompression) As GdPictureStatus
        Dim i = ImageStore.Get(imageId)
        If i Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        ' The compression argument is ignored in this stub, which leaves the image encoding to
        ' PdfWriterHelp.AddImagePage. GdPicture instead compresses the new page image with the
        ' scheme it is given.
        Return Run(Sub()
                       PdfWriterHelp.AddImagePage(_doc, i.Bmp)
                       Changed()
                       _page = _doc.PageCount
                   End Sub)
    End Function

    Public Function DrawImage(imageResName As String, left As Single, top As Single, width As Single, height As Single) As GdPictureStatus
        Return Run(Sub()
                       If imageResName Is Nothing OrElse Not _images.ContainsKey(imageResName) Then Throw New ArgumentException("image")
                       Draw(Sub(g)
                                Using xi = PdfWriterHelp.ToXImage(_images(imageResName))
                                    g.DrawImage(xi, ToTopLeftRect(left, top, width, height))
                                End Using
                            End Sub)
                   End Sub)
    End Function

    Public Sub SetCompressionForBitonalImage(compression As PdfCompression)
        _bitonalCompression = compression
    End Sub

    Public Sub SetCompressionForColorImage(compression As PdfCompression)
        _colorCompression = compression
    End Sub

    Public Sub SetJpegQuality(quality As Integer)
        _jpegQuality = Math.Max(1, Math.Min(100, quality))
    End Sub

    ' ---- barcodes ----
    ' moduleInPoints: the module size is in points (1/72 inch) whatever the measurement unit (026 places its
    ' DataMatrix/QR codes of module size 5 70 mm apart, 004 its DataMatrix of module size 8 on a label).
    Private Sub DrawMatrix(m As Common.BitMatrix, x As Single, y As Single, moduleSize As Double, fore As Color, back As Color?, Optional moduleInPoints As Boolean = False)
        Draw(Sub(g)
                 Dim origin = ToTopLeftPoint(x, y)
                 Dim ms = If(moduleInPoints, moduleSize, moduleSize * U)
                 Dim top = If(_origin = PdfOrigin.PdfOriginTopLeft, origin.Y, origin.Y - m.Height * ms)
                 If back.HasValue Then g.DrawRectangle(New XSolidBrush(XColor.FromArgb(back.Value.A, back.Value.R, back.Value.G, back.Value.B)), origin.X, top, m.Width * ms, m.Height * ms)
                 Dim br As New XSolidBrush(XColor.FromArgb(fore.A, fore.R, fore.G, fore.B))
                 For r = 0 To m.Height - 1
                     For c = 0 To m.Width - 1
                         If m(c, r) Then g.DrawRectangle(br, origin.X + c * ms, top + r * ms, ms, ms)
                     Next
                 Next
             End Sub)
    End Sub

    Private Shared Function QrMatrix(data As String, level As BarcodeQRErrorCorrectionLevel, quietZone As Integer) As Common.BitMatrix
        Dim hints As New Dictionary(Of EncodeHintType, Object)
        hints(EncodeHintType.MARGIN) = quietZone
        hints(EncodeHintType.ERROR_CORRECTION) = {QrCode.Internal.ErrorCorrectionLevel.L, QrCode.Internal.ErrorCorrectionLevel.M, QrCode.Internal.ErrorCorrectionLevel.Q, QrCode.Internal.ErrorCorrectionLevel.H}(CInt(level))
        Return New QrCode.QRCodeWriter().encode(data, BarcodeFormat.QR_CODE, 0, 0, hints)
    End Function

    Public Function DrawBarcodeQrCode(data As String, encodingMode As BarcodeQREncodingMode, level As BarcodeQRErrorCorrectionLevel, version As Integer,
                                      moduleSize As Single, left As Single, top As Single, color As Color) As GdPictureStatus
        ' encodingMode and version are ignored in this stub: ZXing chooses the mode and the
        ' smallest version that holds the data. GdPicture instead applies the requested encoding
        ' mode and symbol version.
        Return Run(Sub() DrawMatrix(QrMatrix(data, level, 4), left, top, moduleSize, color, Nothing))
    End Function

    Public Function DrawBarcodeQrCode(data As String, encodingMode As BarcodeQREncodingMode, level As BarcodeQRErrorCorrectionLevel, version As Integer, quietZone As Integer,
                                      moduleSize As Single, left As Single, top As Single, foreColor As Color, backColor As Color) As GdPictureStatus
        Return Run(Sub() DrawMatrix(QrMatrix(data, level, quietZone), left, top, moduleSize, foreColor, backColor, True))
    End Function

    Public Function DrawBarcodeDataMatrix(data As String, encodingMode As BarcodeDataMatrixEncodingMode, version As BarcodeDataMatrixVersion, moduleSize As Integer,
                                          left As Single, top As Single, color As Color) As GdPictureStatus
        Return Run(Sub()
                       ' the automatic version takes the smallest square symbol (rectangular ones read badly)
                       Dim hints As New Dictionary(Of EncodeHintType, Object) From {{EncodeHintType.DATA_MATRIX_SHAPE, Datamatrix.Encoder.SymbolShapeHint.FORCE_SQUARE}}
                       ' The version argument is ignored in this stub, which always forces a
                       ' square symbol of ZXing's own size choice. GdPicture instead honours the
                       ' requested DataMatrix version, including rectangular sizes.
                       Dim m = New Datamatrix.DataMatrixWriter().encode(data, BarcodeFormat.DATA_MATRIX, 0, 0, hints)
                       DrawMatrix(m, left, top, moduleSize, color, Nothing, True)
                   End Sub)
    End Function

    ''' <summary>A 1D code stretched over width x height (caller's units) at (left, top), in the colour red, green, blue, alpha.</summary>
    Public Function DrawBarcode1D(barcodeType As Barcode1DWriterType, data As String, left As Single, top As Single, width As Single, height As Single,
                                  red As Byte, green As Byte, blue As Byte, alpha As Byte) As GdPictureStatus
        Return Run(Sub()
                       Dim m = New MultiFormatWriter().encode(data, GdPictureImaging.WriterFormat(barcodeType), 0, 0)
                       Draw(Sub(g)
                                Dim r = ToTopLeftRect(left, top, width, height)
                                Dim br As New XSolidBrush(XColor.FromArgb(alpha, red, green, blue))
                                Dim mw = r.Width / m.Width
                                For c = 0 To m.Width - 1
                                    If m(c, 0) Then g.DrawRectangle(br, r.X + c * mw, r.Y, mw, r.Height)
                                Next
                            End Sub)
                   End Sub)
    End Function

    ' ---- document information and metadata ----
    Public Function SetTitle(v As String) As GdPictureStatus
        Return Run(Sub() SetInfo(Sub() _doc.Info.Title = v))
    End Function
    Public Function SetAuthor(v As String) As GdPictureStatus
        Return Run(Sub() SetInfo(Sub() _doc.Info.Author = v))
    End Function
    Public Function SetSubject(v As String) As GdPictureStatus
        Return Run(Sub() SetInfo(Sub() _doc.Info.Subject = v))
    End Function
    Public Function SetKeywords(v As String) As GdPictureStatus
        Return Run(Sub() SetInfo(Sub() _doc.Info.Keywords = v))
    End Function
    Public Function SetCreator(v As String) As GdPictureStatus
        Return Run(Sub() SetInfo(Sub() _doc.Info.Creator = v))
    End Function

    Private Sub SetInfo(act As Action)
        act()
        Changed()
    End Sub

    Public Function GetCreator() As String
        Try
            _stat = GdPictureStatus.OK
            If _doc IsNot Nothing Then Return _doc.Info.Creator
            Return If(PigDoc().Information.Creator, "")
        Catch ex As Exception
            _stat = GdPictureStatus.WrongState
            Return ""
        End Try
    End Function

    Private Shared Function Deref(item As PdfItem) As PdfItem
        Dim r = TryCast(item, PdfReference)
        Return If(r Is Nothing, item, r.Value)
    End Function

    ''' <summary>The XMP metadata packet of the document ("" when it has none).</summary>
    Public Function GetMetadata() As String
        Dim s = ""
        Run(Sub()
                Dim m = TryCast(Deref(_doc.Internals.Catalog.Elements("/Metadata")), PdfDictionary)
                If m IsNot Nothing AndAlso m.Stream IsNot Nothing Then
                    Dim raw = If(m.Stream.TryUncompress(), m.Stream.Value, m.Stream.Value)
                    s = Text.Encoding.UTF8.GetString(raw)
                End If
            End Sub)
        Return s
    End Function

    Public Function SetMetadata(xmp As String) As GdPictureStatus
        Return Run(Sub()
                       Dim m As New PdfDictionary(_doc)
                       m.Elements.SetName("/Type", "/Metadata")
                       m.Elements.SetName("/Subtype", "/XML")
                       m.CreateStream(Text.Encoding.UTF8.GetBytes(If(xmp, "")))
                       _doc.Internals.AddObject(m)
                       _doc.Internals.Catalog.Elements.SetReference("/Metadata", m)
                       Changed()
                   End Sub)
    End Function

    ' ---- page private tags (kept in a dictionary of the page) ----
    Private Const TagKey As String = "/GdPrivateTags"

    Private Function Tags(create As Boolean) As PdfDictionary
        Dim d = TryCast(Deref(Page.Elements(TagKey)), PdfDictionary)
        If d Is Nothing AndAlso create Then
            d = New PdfDictionary(_doc)
            Page.Elements(TagKey) = d
        End If
        Return d
    End Function

    Private Shared Function TagName(key As String) As String
        Return "/" & Text.RegularExpressions.Regex.Replace(If(key, ""), "[^A-Za-z0-9_.-]", "_")
    End Function

    Public Function GetPagePrivateTag(key As String) As String
        Dim v = ""
        Run(Sub()
                Dim d = Tags(False)
                If d IsNot Nothing AndAlso d.Elements.ContainsKey(TagName(key)) Then v = d.Elements.GetString(TagName(key))
            End Sub)
        Return v
    End Function

    Public Function SetPagePrivateTag(key As String, value As String) As GdPictureStatus
        Return Run(Sub()
                       Tags(True).Elements.SetString(TagName(key), If(value, ""))
                       Changed()
                   End Sub)
    End Function

    Public Function DeletePagePrivateTag(key As String) As GdPictureStatus
        Return Run(Sub()
                       ' a tag the page does not hold is already gone: nothing to do
                       Dim d = Tags(False)
                       If d IsNot Nothing AndAlso d.Elements.ContainsKey(TagName(key)) Then
                           d.Elements.Remove(TagName(key))
                           Changed()
                       End If
                   End Sub)
    End Function

    ' ---- embedded files ----
    Public Function EmbedFile(filePath As String, title As String) As GdPictureStatus
        Return Run(Sub()
                       Dim data = File.ReadAllBytes(filePath)
                       _doc.AddEmbeddedFile(If(String.IsNullOrEmpty(title), Path.GetFileName(filePath), title), New MemoryStream(data))
                       Changed()
                   End Sub)
    End Function

    ''' <summary>Embedded files (name, contents) from the catalog's /Names /EmbeddedFiles tree.</summary>
    Private Function Embedded() As List(Of KeyValuePair(Of String, Byte()))
        Dim l As New List(Of KeyValuePair(Of String, Byte()))
        If _doc Is Nothing Then Throw New InvalidOperationException("no document")
        Dim names = TryCast(Deref(_doc.Internals.Catalog.Elements("/Names")), PdfDictionary)
        Dim tree = If(names Is Nothing, Nothing, TryCast(Deref(names.Elements("/EmbeddedFiles")), PdfDictionary))
        If tree IsNot Nothing Then CollectFiles(tree, l)
        Return l
    End Function

    Private Shared Sub CollectFiles(node As PdfDictionary, l As List(Of KeyValuePair(Of String, Byte())))
        Dim kids = TryCast(Deref(node.Elements("/Kids")), PdfArray)
        If kids IsNot Nothing Then
            For Each k In kids.Elements
                Dim d = TryCast(Deref(k), PdfDictionary)
                If d IsNot Nothing Then CollectFiles(d, l)
            Next
        End If
        Dim arr = TryCast(Deref(node.Elements("/Names")), PdfArray)
        If arr Is Nothing Then Return
        For i = 0 To arr.Elements.Count - 2 Step 2
            Dim spec = TryCast(Deref(arr.Elements(i + 1)), PdfDictionary)
            Dim ef = If(spec Is Nothing, Nothing, TryCast(Deref(spec.Elements("/EF")), PdfDictionary))
            Dim f = If(ef Is Nothing, Nothing, TryCast(Deref(ef.Elements("/F")), PdfDictionary))
            If f Is Nothing OrElse f.Stream Is Nothing Then Continue For
            f.Stream.TryUncompress()
            Dim nameItem = Deref(arr.Elements(i))
            Dim name = If(TypeOf nameItem Is PdfString, CType(nameItem, PdfString).Value, nameItem.ToString())
            If spec.Elements.ContainsKey("/UF") Then name = spec.Elements.GetString("/UF") Else If spec.Elements.ContainsKey("/F") Then name = spec.Elements.GetString("/F")
            l.Add(New KeyValuePair(Of String, Byte())(name, f.Stream.Value))
        Next
    End Sub

    Public Function GetEmbeddedFileCount() As Integer
        Dim n = 0
        Run(Sub() n = Embedded().Count)
        Return n
    End Function

    Public Function GetEmbeddedFileName(index As Integer) As String
        Dim s = ""
        Run(Sub() s = Embedded()(index).Key)
        Return s
    End Function

    Public Function GetEmbeddedFileSize(index As Integer) As Integer
        Dim n = 0
        Run(Sub() n = Embedded()(index).Value.Length)
        Return n
    End Function

    Public Function ExtractEmbeddedFile(index As Integer, ByRef data As Byte()) As GdPictureStatus
        Dim d As Byte() = Nothing
        Run(Sub() d = Embedded()(index).Value)
        If _stat = GdPictureStatus.OK Then data = d
        Return _stat
    End Function

    ''' <summary>A portfolio is a document whose catalog holds a /Collection; count = embedded files.</summary>
    Public Function IsPortFolio(ByRef hasPortfolio As Boolean, ByRef entryCount As Integer, ByRef portfolioType As PdfPortFolioType) As GdPictureStatus
        Dim has = False, n = 0
        Dim s = Run(Sub()
                        has = _doc.Internals.Catalog.Elements.ContainsKey("/Collection")
                        n = Embedded().Count
                    End Sub)
        hasPortfolio = has : entryCount = n
        ' Any catalog holding /Collection is reported here as a details portfolio, without reading
        ' the collection's view entry. GdPicture instead reports the portfolio type the document
        ' declares.
        portfolioType = If(has, PdfPortFolioType.PdfPortFolioTypeDetails, PdfPortFolioType.PdfPortFolioTypeNone)
        Return s
    End Function

    ' ---- images placed on the page ----
    Private Function PageImages() As List(Of KeyValuePair(Of String, PdfDictionary))
        Dim l As New List(Of KeyValuePair(Of String, PdfDictionary))
        Dim res = TryCast(Deref(Page.Elements("/Resources")), PdfDictionary)
        Dim xo = If(res Is Nothing, Nothing, TryCast(Deref(res.Elements("/XObject")), PdfDictionary))
        If xo Is Nothing Then Return l
        For Each k In xo.Elements.Keys
            Dim d = TryCast(Deref(xo.Elements(k)), PdfDictionary)
            If d IsNot Nothing AndAlso d.Elements.GetName("/Subtype") = "/Image" Then l.Add(New KeyValuePair(Of String, PdfDictionary)(k, d))
        Next
        Return l
    End Function

    Public Function GetPageImageCount() As Integer
        Dim n = 0
        Run(Sub() n = PageImages().Count)
        Return n
    End Function

    ''' <summary>Resource name of the image at the 0-based index on the current page.</summary>
    Public Function GetPageImageResName(index As Integer) As String
        Dim s = ""
        Run(Sub() s = PageImages()(index).Key)
        Return s
    End Function

    ''' <summary>The 1-based image of the current page as a new image (JPEG, or 8-bit grey/RGB and 1-bit samples).</summary>
    Public Function ExtractPageImage(imageNo As Integer) As Integer
        Dim id = 0
        Run(Sub()
                Dim d = PageImages()(imageNo - 1).Value
                Dim filter = d.Elements.GetName("/Filter")
                If filter = "/DCTDecode" Then
                    Using ms As New MemoryStream(d.Stream.Value), src = Image.FromStream(ms)
                        id = ImageStore.AddBitmap(New Bitmap(src), 24)
                    End Using
                    Return
                End If
                ' Only JPEG, and Flate or unfiltered 8-bit grey, 8-bit RGB or 1-bit grey samples
                ' are decoded in this stub. Any other filter or sample layout makes Run fail and
                ' the method return 0, where GdPicture decodes further image formats.
                If Not d.Stream.TryUncompress() Then Throw New NotSupportedException("image filter " & filter)
                Dim raw = d.Stream.Value
                Dim w = d.Elements.GetInteger("/Width"), h = d.Elements.GetInteger("/Height"), bpc = d.Elements.GetInteger("/BitsPerComponent")
                Dim cs = d.Elements.GetName("/ColorSpace")
                Dim comps = If(cs = "/DeviceRGB", 3, 1)
                If Not (bpc = 8 OrElse (bpc = 1 AndAlso comps = 1)) Then Throw New NotSupportedException("image samples")
                Dim b As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                Dim pix(w * h - 1) As Integer
                Dim stride = (w * comps * bpc + 7) \ 8
                For y = 0 To h - 1
                    For x = 0 To w - 1
                        If bpc = 1 Then
                            Dim bit = (raw(y * stride + (x >> 3)) >> (7 - (x And 7))) And 1
                            pix(y * w + x) = Px.FromGray(If(bit = 1, 255, 0))
                        ElseIf comps = 3 Then
                            Dim o = y * stride + x * 3
                            pix(y * w + x) = (&HFF << 24) Or (CInt(raw(o)) << 16) Or (CInt(raw(o + 1)) << 8) Or raw(o + 2)
                        Else
                            pix(y * w + x) = Px.FromGray(raw(y * stride + x))
                        End If
                    Next
                Next
                Px.SetPixels(b, pix)
                id = ImageStore.AddBitmap(b, If(bpc = 1, 1, comps * 8))
            End Sub)
        Return id
    End Function

    ''' <summary>Puts the image's current page in place of the page image named (JPEG, or 1-bit Flate for bitonal images).</summary>
    Public Function ReplaceImage(imageResName As String, imageId As Integer, keepSize As Boolean) As GdPictureStatus
        Dim i = ImageStore.Get(imageId)
        If i Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        Return Run(Sub()
                       Dim d = PageImages().First(Function(kv) kv.Key = imageResName).Value
                       Dim b = i.Bmp
                       For Each k In {"/DecodeParms", "/SMask", "/Mask", "/Decode", "/ImageMask"}
                           d.Elements.Remove(k)
                       Next
                       d.Elements.SetInteger("/Width", b.Width)
                       d.Elements.SetInteger("/Height", b.Height)
                       If i.Depth = 1 Then
                           Dim stride = (b.Width + 7) \ 8
                           Dim raw(stride * b.Height - 1) As Byte
                           Dim m = Px.BlackMap(b)
                           For y = 0 To b.Height - 1
                               For x = 0 To b.Width - 1
                                   If Not m(y * b.Width + x) Then raw(y * stride + (x >> 3)) = raw(y * stride + (x >> 3)) Or CByte(&H80 >> (x And 7))
                               Next
                           Next
                           d.Elements.SetName("/ColorSpace", "/DeviceGray")
                           d.Elements.SetInteger("/BitsPerComponent", 1)
                           d.Elements.SetName("/Filter", "/FlateDecode")
                           d.Stream.Value = Zlib(raw)
                       Else
                           Dim p As New EncoderParameters(1)
                           p.Param(0) = New EncoderParameter(Encoder.Quality, CLng(_jpegQuality))
                           Using flat As New Bitmap(b.Width, b.Height, PixelFormat.Format24bppRgb), ms As New MemoryStream
                               Using g = Graphics.FromImage(flat) : g.Clear(Color.White) : g.DrawImage(b, 0, 0, b.Width, b.Height) : End Using
                               flat.Save(ms, ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid), p)
                               d.Elements.SetName("/ColorSpace", "/DeviceRGB")
                               d.Elements.SetInteger("/BitsPerComponent", 8)
                               d.Elements.SetName("/Filter", "/DCTDecode")
                               d.Stream.Value = ms.ToArray()
                           End Using
                       End If
                       d.Elements.SetInteger("/Length", d.Stream.Value.Length)
                       Changed()
                   End Sub)
    End Function

    Private Shared Function Zlib(data As Byte()) As Byte()
        Using ms As New MemoryStream
            ms.WriteByte(&H78) : ms.WriteByte(&H9C)
            Using z As New Compression.DeflateStream(ms, Compression.CompressionLevel.Optimal, True)
                z.Write(data, 0, data.Length)
            End Using
            Dim a = 1UI, b = 0UI
            For Each x In data
                a = (a + x) Mod 65521UI : b = (b + a) Mod 65521UI
            Next
            Dim adler = (b << 16) Or a
            ms.WriteByte(CByte(adler >> 24)) : ms.WriteByte(CByte((adler >> 16) And &HFF)) : ms.WriteByte(CByte((adler >> 8) And &HFF)) : ms.WriteByte(CByte(adler And &HFF))
            Return ms.ToArray()
        End Using
    End Function
End Class
