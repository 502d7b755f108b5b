' Stand-in for the imaging SDK's GdPictureImaging class: image handles, pages, TIFF, saving and drawing
' on System.Drawing (libgdiplus under Mono), multipage TIFF through LibTiff.NET, PDF output through PDFsharp.
' Filters, barcodes and OMR/ADR are in the GdPictureImaging.*.vb files beside this one.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class GdPictureImaging
    Implements IDisposable

    Private _stat As GdPictureStatus = GdPictureStatus.OK
    Private _roi As Rectangle = Rectangle.Empty
    Private _multiPageForWrite As Boolean

    Public Function GetStat() As GdPictureStatus
        Return _stat
    End Function

    ''' <summary>Runs an action on an image and sets the status from what happened.</summary>
    Private Function Run(id As Integer, act As Action(Of GdImage)) As GdPictureStatus
        Dim img = ImageStore.Get(id)
        If img Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        Try
            act(img)
            _stat = GdPictureStatus.OK
        Catch ex As FileNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As DirectoryNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As NotSupportedException
            _stat = GdPictureStatus.UnsupportedFeature
        Catch ex As ArgumentException
            _stat = GdPictureStatus.InvalidParameter
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return _stat
    End Function

    Private Function Img(id As Integer) As GdImage
        Dim i = ImageStore.Get(id)
        _stat = If(i Is Nothing, GdPictureStatus.InvalidParameter, GdPictureStatus.OK)
        Return i
    End Function

    Private Function Load(data As Func(Of Byte()), path As String) As Integer
        Try
            Dim i = ImageStore.LoadImage(data(), path)
            _stat = GdPictureStatus.OK
            Return ImageStore.Add(i)
        Catch ex As FileNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As DirectoryNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As ArgumentException
            _stat = GdPictureStatus.UnknownImageFormat
        Catch ex As OutOfMemoryException
            _stat = GdPictureStatus.UnknownImageFormat
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return 0
    End Function

    ' ---- creating and releasing images ----
    Public Function CreateGdPictureImageFromFile(filePath As String, Optional loadInMemory As Boolean = False) As Integer
        ' The loadInMemory argument is ignored, and the whole file is always read into a byte
        ' array before decoding. The library uses this flag to decide whether the image is loaded
        ' into memory.
        Return Load(Function() File.ReadAllBytes(filePath), filePath)
    End Function

    Public Function TiffCreateMultiPageFromFile(filePath As String, Optional loadInMemory As Boolean = False) As Integer
        ' As in CreateGdPictureImageFromFile, loadInMemory is ignored here, unlike in the library.
        Return CreateGdPictureImageFromFile(filePath)
    End Function

    Public Function CreateGdPictureImageFromStream(stream As Stream) As Integer
        Return Load(Function()
                        Using ms As New MemoryStream
                            stream.CopyTo(ms)
                            Return ms.ToArray()
                        End Using
                    End Function, Nothing)
    End Function

    Public Function CreateGdPictureImageFromByteArray(data As Byte()) As Integer
        Return Load(Function() data, Nothing)
    End Function


    Public Function CreateClonedGdPictureImage(imageId As Integer) As Integer
        Dim i = Img(imageId)
        If i Is Nothing Then Return 0
        Dim n As New GdImage With {.SourcePath = i.SourcePath, .IsTiff = i.IsTiff, .TiffCompressionRead = i.TiffCompressionRead, .ExifOrientation = i.ExifOrientation, .Current = i.Current}
        For p = 0 To i.Pages.Count - 1
            n.Add(Px.Clone32(i.Pages(p)), i.Depths(p))
        Next
        Return ImageStore.Add(n)
    End Function

    Public Function CreateClonedGdPictureImageArea(imageId As Integer, left As Integer, top As Integer, width As Integer, height As Integer) As Integer
        Dim i = Img(imageId)
        If i Is Nothing Then Return 0
        Dim c = Px.Crop(i.Bmp, New Rectangle(left, top, width, height))
        If c Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return 0
        Return ImageStore.AddBitmap(c, i.Depth)
    End Function


    Public Function ReleaseGdPictureImage(imageId As Integer) As GdPictureStatus
        _stat = If(ImageStore.Remove(imageId), GdPictureStatus.OK, GdPictureStatus.InvalidParameter)
        Return _stat
    End Function


    ' ---- pages and information ----
    Public Function GetPageCount(imageId As Integer) As Integer
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.Pages.Count)
    End Function

    Public Function SelectPage(imageId As Integer, page As Integer) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                If page < 1 OrElse page > i.Pages.Count Then Throw New ArgumentException("page")
                                i.Current = page - 1
                            End Sub)
    End Function

    Public Function TiffSelectPage(imageId As Integer, page As Integer) As GdPictureStatus
        Return SelectPage(imageId, page)
    End Function

    Public Function TiffIsMultiPage(imageId As Integer) As Boolean
        Dim i = Img(imageId)
        Return i IsNot Nothing AndAlso i.Pages.Count > 1
    End Function

    Public Function TiffIsEditableMultiPage(imageId As Integer) As Boolean
        Return TiffIsMultiPage(imageId)
    End Function

    Public Function GetWidth(imageId As Integer) As Integer
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.Bmp.Width)
    End Function

    Public Function GetHeight(imageId As Integer) As Integer
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.Bmp.Height)
    End Function

    Public Function GetHorizontalResolution(imageId As Integer) As Single
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.Bmp.HorizontalResolution)
    End Function

    Public Function GetVerticalResolution(imageId As Integer) As Single
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.Bmp.VerticalResolution)
    End Function

    Public Function SetHorizontalResolution(imageId As Integer, dpi As Single) As GdPictureStatus
        Return Run(imageId, Sub(i) i.Bmp.SetResolution(dpi, i.Bmp.VerticalResolution))
    End Function

    Public Function SetVerticalResolution(imageId As Integer, dpi As Single) As GdPictureStatus
        Return Run(imageId, Sub(i) i.Bmp.SetResolution(i.Bmp.HorizontalResolution, dpi))
    End Function

    Public Function GetBitDepth(imageId As Integer) As Integer
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.Depth)
    End Function

    Public Function IsBitonal(imageId As Integer) As Boolean
        Dim i = Img(imageId)
        Return i IsNot Nothing AndAlso (i.Depth = 1 OrElse Px.IsBitonalMap(Px.GetPixels(i.Bmp)))
    End Function

    Public Function IsGrayscale(imageId As Integer) As Boolean
        Dim i = Img(imageId)
        Return i IsNot Nothing AndAlso Px.IsGrayMap(Px.GetPixels(i.Bmp))
    End Function

    Public Function GetTiffCompression(imageId As Integer) As TiffCompression
        Dim i = Img(imageId)
        Return If(i Is Nothing, TiffCompression.TiffCompressionAUTO, i.TiffCompressionRead)
    End Function

    ''' <summary>The EXIF orientation tag (1 = upright, 3/6/8 = rotated, 0 when the image has none).</summary>
    Public Function TagGetExifRotation(imageId As Integer) As Integer
        Dim i = Img(imageId)
        Return If(i Is Nothing, 0, i.ExifOrientation)
    End Function

    Public Function ApplyExifRotation(imageId As Integer) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Select Case i.ExifOrientation
                                    Case 2 : i.Bmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
                                    Case 3 : i.Bmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
                                    Case 4 : i.Bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                                    Case 5 : i.Bmp.RotateFlip(RotateFlipType.Rotate90FlipX)
                                    Case 6 : i.Bmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
                                    Case 7 : i.Bmp.RotateFlip(RotateFlipType.Rotate270FlipX)
                                    Case 8 : i.Bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
                                End Select
                                i.ExifOrientation = 1
                            End Sub)
    End Function

    ' ---- region of interest (barcode reading, blank check) ----
    Public Sub SetROI(left As Integer, top As Integer, width As Integer, height As Integer)
        _roi = New Rectangle(left, top, width, height)
    End Sub

    Public Sub ResetROI()
        _roi = Rectangle.Empty
    End Sub

    ''' <summary>The region of interest on this bitmap (the whole page when none is set).</summary>
    Private Function RoiOf(b As Bitmap) As Rectangle
        Dim full As New Rectangle(0, 0, b.Width, b.Height)
        If _roi.IsEmpty Then Return full
        Dim r = _roi
        r.Intersect(full)
        Return r
    End Function

    ' ---- geometry ----
    Public Function Rotate(imageId As Integer, rotation As RotateFlipType) As GdPictureStatus
        Return Run(imageId, Sub(i) i.Bmp.RotateFlip(rotation))
    End Function

    Public Function RotateAngle(imageId As Integer, angle As Single) As GdPictureStatus
        Return Run(imageId, Sub(i) i.Bmp = RotateBitmap(i.Bmp, angle))
    End Function

    Friend Shared Function RotateBitmap(b As Bitmap, angle As Double) As Bitmap
        Dim a = ((angle Mod 360) + 360) Mod 360
        If a = 0 Then Return Px.Clone32(b)
        Dim rad = a * Math.PI / 180
        Dim c = Math.Abs(Math.Cos(rad)), s = Math.Abs(Math.Sin(rad))
        Dim w = CInt(Math.Ceiling(b.Width * c + b.Height * s)), h = CInt(Math.Ceiling(b.Width * s + b.Height * c))
        Dim n As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        n.SetResolution(b.HorizontalResolution, b.VerticalResolution)
        Using g = Graphics.FromImage(n)
            g.Clear(Color.White)
            g.InterpolationMode = InterpolationMode.Bilinear
            g.TranslateTransform(w / 2.0F, h / 2.0F)
            g.RotateTransform(CSng(a))
            g.DrawImage(b, -b.Width / 2.0F, -b.Height / 2.0F, b.Width, b.Height)
        End Using
        Return n
    End Function

    Private Shared Function Resize(b As Bitmap, w As Integer, h As Integer, mode As InterpolationMode) As Bitmap
        If w < 1 OrElse h < 1 Then Throw New ArgumentException("size")
        Dim n As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        n.SetResolution(b.HorizontalResolution, b.VerticalResolution)
        Using g = Graphics.FromImage(n)
            g.InterpolationMode = mode
            g.PixelOffsetMode = PixelOffsetMode.HighQuality
            g.DrawImage(b, 0, 0, w, h)
        End Using
        Return n
    End Function

    Public Function Scale(imageId As Integer, percent As Single, mode As InterpolationMode) As GdPictureStatus
        Return Run(imageId, Sub(i) i.Bmp = Resize(i.Bmp, CInt(i.Bmp.Width * percent / 100), CInt(i.Bmp.Height * percent / 100), mode))
    End Function


    Public Function ResizeWidthRatio(imageId As Integer, width As Integer, mode As InterpolationMode) As GdPictureStatus
        Return Run(imageId, Sub(i) i.Bmp = Resize(i.Bmp, width, CInt(i.Bmp.Height * CDbl(width) / i.Bmp.Width), mode))
    End Function


    ' ---- drawing ----
    Public Function DrawLine(imageId As Integer, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, penWidth As Integer, color As Color, antiAlias As Boolean) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Using g = Graphics.FromImage(i.Bmp), p As New Pen(color, penWidth)
                                    g.SmoothingMode = If(antiAlias, SmoothingMode.AntiAlias, SmoothingMode.None)
                                    g.DrawLine(p, x1, y1, x2, y2)
                                End Using
                            End Sub)
    End Function

    Public Function DrawGdPictureImage(srcImageId As Integer, dstImageId As Integer, dstLeft As Integer, dstTop As Integer, dstWidth As Integer, dstHeight As Integer, mode As InterpolationMode) As GdPictureStatus
        Dim src = ImageStore.Get(srcImageId)
        If src Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        Return Run(dstImageId, Sub(i)
                                   Using g = Graphics.FromImage(i.Bmp)
                                       g.InterpolationMode = mode
                                       g.DrawImage(src.Bmp, dstLeft, dstTop, dstWidth, dstHeight)
                                   End Using
                               End Sub)
    End Function

    ' ---- saving ----
    Private Function SaveWith(imageId As Integer, path As String, fmt As ImageFormat, Optional params As EncoderParameters = Nothing) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim codec = ImageCodecInfo.GetImageEncoders().FirstOrDefault(Function(c) c.FormatID = fmt.Guid)
                                If codec Is Nothing Then Throw New NotSupportedException(fmt.ToString())
                                If fmt.Guid = ImageFormat.Jpeg.Guid OrElse fmt.Guid = ImageFormat.Bmp.Guid Then
                                    Using flat As New Bitmap(i.Bmp.Width, i.Bmp.Height, PixelFormat.Format24bppRgb)
                                        flat.SetResolution(i.Bmp.HorizontalResolution, i.Bmp.VerticalResolution)
                                        Using g = Graphics.FromImage(flat) : g.Clear(Color.White) : g.DrawImage(i.Bmp, 0, 0, i.Bmp.Width, i.Bmp.Height) : End Using
                                        flat.Save(path, codec, params)
                                    End Using
                                Else
                                    i.Bmp.Save(path, codec, params)
                                End If
                            End Sub)
    End Function

    Public Function SaveAsJPEG(imageId As Integer, filePath As String, Optional quality As Integer = 75) As GdPictureStatus
        Dim p As New EncoderParameters(1)
        p.Param(0) = New EncoderParameter(Encoder.Quality, CLng(Math.Max(1, Math.Min(100, quality))))
        Return SaveWith(imageId, filePath, ImageFormat.Jpeg, p)
    End Function

    Public Function SaveAsPNG(imageId As Integer, filePath As String, Optional compressionLevel As Integer = 6, Optional interlaced As Boolean = False) As GdPictureStatus
        ' compressionLevel and interlaced are ignored, so the PNG is written with the
        ' System.Drawing encoder's defaults. The library applies both settings to the file it
        ' writes.
        Return SaveWith(imageId, filePath, ImageFormat.Png)
    End Function

    Public Function SaveAsBMP(imageId As Integer, filePath As String) As GdPictureStatus
        Return SaveWith(imageId, filePath, ImageFormat.Bmp)
    End Function

    Public Function SaveAsGIF(imageId As Integer, filePath As String) As GdPictureStatus
        Return SaveWith(imageId, filePath, ImageFormat.Gif)
    End Function

    ''' <summary>No served encoder writes WMF: the call reports UnsupportedFeature and writes nothing.</summary>
    Public Function SaveAsWMF(imageId As Integer, filePath As String) As GdPictureStatus
        Return Run(imageId, Sub(i) Throw New NotSupportedException("WMF"))
    End Function

    ''' <summary>No served encoder writes OpenEXR: the call reports UnsupportedFeature and writes nothing.</summary>
    Public Function SaveAsEXR(imageId As Integer, filePath As String, compression As ExrCompression) As GdPictureStatus
        Return Run(imageId, Sub(i) Throw New NotSupportedException("EXR"))
    End Function

    ''' <summary>Writes an ICO file holding the page as one PNG entry (at most 256 x 256, scaled down to fit).</summary>
    Public Function SaveAsICO(imageId As Integer, filePath As String, transparentColor As Color) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                Dim f = Math.Min(1.0, 256.0 / Math.Max(i.Bmp.Width, i.Bmp.Height))
                                Using small = Resize(i.Bmp, Math.Max(1, CInt(i.Bmp.Width * f)), Math.Max(1, CInt(i.Bmp.Height * f)), InterpolationMode.HighQualityBicubic)
                                    small.MakeTransparent(transparentColor)
                                    Dim png As Byte()
                                    Using ms As New MemoryStream
                                        small.Save(ms, ImageFormat.Png)
                                        png = ms.ToArray()
                                    End Using
                                    Using fs = File.Create(filePath), w As New BinaryWriter(fs)
                                        w.Write(CUShort(0)) : w.Write(CUShort(1)) : w.Write(CUShort(1))
                                        w.Write(CByte(If(small.Width >= 256, 0, small.Width))) : w.Write(CByte(If(small.Height >= 256, 0, small.Height)))
                                        w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(CUShort(1)) : w.Write(CUShort(32))
                                        w.Write(png.Length) : w.Write(22) : w.Write(png)
                                    End Using
                                End Using
                            End Sub)
    End Function

    Public Function SaveAsTIFF(imageId As Integer, filePath As String, compression As TiffCompression) As GdPictureStatus
        Return Run(imageId, Sub(i) TiffIO.Write(filePath, {i.Bmp}, {i.Depth}, compression))
    End Function

    ''' <summary>Writes the current page as a one-page PDF (page size from the image size and resolution).</summary>
    Public Function SaveAsPDF(imageId As Integer, filePath As String, pdfA As Boolean, title As String, author As String, subject As String, keywords As String, creator As String) As GdPictureStatus
        ' pdfA is ignored, so this stub never produces a PDF/A file. The library writes a
        ' PDF/A-conformant document when pdfA is True.
        Return Run(imageId, Sub(i) PdfWriterHelp.ImagesToPdf(filePath, {i.Bmp}, title, author, subject, keywords, creator))
    End Function

    Public Function PdfCreateFromMultipageTIFF(imageId As Integer, filePath As String, pdfA As Boolean, title As String, author As String, subject As String, keywords As String, creator As String) As GdPictureStatus
        ' pdfA is ignored here as well, unlike in the library.
        Return Run(imageId, Sub(i) PdfWriterHelp.ImagesToPdf(filePath, i.Pages, title, author, subject, keywords, creator))
    End Function

    ' ---- multipage TIFF ----
    Public Sub TiffOpenMultiPageForWrite(openForWrite As Boolean)
        _multiPageForWrite = openForWrite
    End Sub

    Public Function TiffSaveMultiPageToFile(imageId As Integer, filePath As String, compression As TiffCompression, Optional jpegQuality As Integer = 75) As GdPictureStatus
        Return Run(imageId, Sub(i) TiffIO.Write(filePath, i.Pages, i.Depths, compression, jpegQuality))
    End Function

    ''' <summary>Starts a multipage TIFF file with the pages of the image; TiffAddToMultiPageFile appends, TiffCloseMultiPageFile ends.</summary>
    Public Function TiffSaveAsMultiPageFile(imageId As Integer, filePath As String, compression As TiffCompression) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                For Each b In i.PendingPages : b.Dispose() : Next
                                i.PendingPages.Clear() : i.PendingDepths.Clear()
                                For p = 0 To i.Pages.Count - 1
                                    i.PendingPages.Add(Px.Clone32(i.Pages(p))) : i.PendingDepths.Add(i.Depths(p))
                                Next
                                i.PendingPath = filePath
                                i.PendingCompression = compression
                                TiffIO.Write(filePath, i.PendingPages, i.PendingDepths, compression)
                            End Sub)
    End Function

    Public Function TiffAddToMultiPageFile(imageId As Integer, addImageId As Integer, Optional compression As TiffCompression = TiffCompression.TiffCompressionAUTO) As GdPictureStatus
        Dim add = ImageStore.Get(addImageId)
        If add Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        ' The compression argument is ignored. Appended pages use the compression given to
        ' TiffSaveAsMultiPageFile, and the whole pending file is written again on each call. The
        ' library applies the argument to the added page.
        Return Run(imageId, Sub(i)
                                If i.PendingPath Is Nothing Then
                                    i.Add(Px.Clone32(add.Bmp), add.Depth)
                                Else
                                    i.PendingPages.Add(Px.Clone32(add.Bmp)) : i.PendingDepths.Add(add.Depth)
                                    TiffIO.Write(i.PendingPath, i.PendingPages, i.PendingDepths, i.PendingCompression)
                                End If
                            End Sub)
    End Function

    Public Function TiffCloseMultiPageFile(imageId As Integer) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                If i.PendingPath IsNot Nothing Then TiffIO.Write(i.PendingPath, i.PendingPages, i.PendingDepths, i.PendingCompression)
                                For Each b In i.PendingPages : b.Dispose() : Next
                                i.PendingPages.Clear() : i.PendingDepths.Clear()
                                i.PendingPath = Nothing
                            End Sub)
    End Function

    Public Function TiffDeletePage(imageId As Integer, page As Integer) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                If page < 1 OrElse page > i.Pages.Count OrElse i.Pages.Count = 1 Then Throw New ArgumentException("page")
                                i.Pages(page - 1).Dispose()
                                i.Pages.RemoveAt(page - 1) : i.Depths.RemoveAt(page - 1)
                                If i.Current >= i.Pages.Count Then i.Current = i.Pages.Count - 1
                            End Sub)
    End Function

    Public Function TiffExtractPage(imageId As Integer, page As Integer, target As Stream, compression As TiffCompression) As GdPictureStatus
        Return Run(imageId, Sub(i)
                                If page < 1 OrElse page > i.Pages.Count Then Throw New ArgumentException("page")
                                TiffIO.Write(target, {i.Pages(page - 1)}, {i.Depths(page - 1)}, compression)
                            End Sub)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ClearBarcodeResults()
    End Sub
End Class
