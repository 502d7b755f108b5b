' Stand-in for the imaging SDK's core: licence manager (registers nothing), image handle store and
' pixel helpers on System.Drawing. Images live in memory as 32-bit ARGB bitmaps, one per page.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class LicenseManager
    ''' <summary>The stand-in has no licence of its own: it checks nothing and unlocks nothing.</summary>
    Public Function RegisterKEY(key As String) As Boolean
        ' Returns False for every key, so callers cannot tell an accepted key from a rejected one
        ' here. The SDK's own licence manager returns True when it accepts the key.
        Return False
    End Function
End Class

Public NotInheritable Class GdPictureDocumentUtilities
    Private Sub New()
    End Sub

    Public Shared Function DisposeImage(imageId As Integer) As GdPictureStatus
        Return If(ImageStore.Remove(imageId), GdPictureStatus.OK, GdPictureStatus.InvalidParameter)
    End Function
End Class

''' <summary>One image handle: its pages, the selected page and what was read from the file.</summary>
Friend Class GdImage
    Public ReadOnly Pages As New List(Of Bitmap)
    Public ReadOnly Depths As New List(Of Integer)
    Public Current As Integer
    Public SourcePath As String
    Public TiffCompressionRead As TiffCompression = TiffCompression.TiffCompressionNONE
    Public ExifOrientation As Integer = 1
    Public IsTiff As Boolean
    ' pages collected by TiffSaveAsMultiPageFile / TiffAddToMultiPageFile until TiffCloseMultiPageFile
    Public PendingPath As String
    Public PendingCompression As TiffCompression
    Public ReadOnly PendingPages As New List(Of Bitmap)
    Public ReadOnly PendingDepths As New List(Of Integer)

    Public Property Bmp As Bitmap
        Get
            Return Pages(Current)
        End Get
        Set(value As Bitmap)
            Dim old = Pages(Current)
            Pages(Current) = value
            If old IsNot value Then old.Dispose()
        End Set
    End Property

    Public Property Depth As Integer
        Get
            Return Depths(Current)
        End Get
        Set(value As Integer)
            Depths(Current) = value
        End Set
    End Property

    Public Sub Add(b As Bitmap, depth As Integer)
        Pages.Add(b)
        Depths.Add(depth)
    End Sub

    Public Sub DisposeAll()
        For Each b In Pages : b.Dispose() : Next
        For Each b In PendingPages : b.Dispose() : Next
        Pages.Clear() : PendingPages.Clear()
    End Sub
End Class

Friend Module ImageStore
    Private ReadOnly _images As New Dictionary(Of Integer, GdImage)
    Private _next As Integer = 0

    Public Function Add(img As GdImage) As Integer
        SyncLock _images
            _next += 1
            _images(_next) = img
            Return _next
        End SyncLock
    End Function

    Public Function [Get](id As Integer) As GdImage
        SyncLock _images
            Dim img As GdImage = Nothing
            If _images.TryGetValue(id, img) Then Return img
            Return Nothing
        End SyncLock
    End Function

    Public Function Remove(id As Integer) As Boolean
        Dim img As GdImage = Nothing
        SyncLock _images
            If Not _images.TryGetValue(id, img) Then Return False
            _images.Remove(id)
        End SyncLock
        img.DisposeAll()
        Return True
    End Function

    ''' <summary>Registers a single bitmap (taken over, converted to 32-bit ARGB) as a new image.</summary>
    Public Function AddBitmap(b As Bitmap, depth As Integer) As Integer
        Dim img As New GdImage
        img.Add(Px.To32(b), depth)
        Return Add(img)
    End Function

    ''' <summary>Reads an image file or stream (all frames of a TIFF/GIF) into a new image.</summary>
    Public Function LoadImage(data As Byte(), path As String) As GdImage
        Dim img As New GdImage With {.SourcePath = path}
        Using ms As New MemoryStream(data)
            Using src = Image.FromStream(ms)
                img.IsTiff = src.RawFormat.Guid = ImageFormat.Tiff.Guid
                Dim dim1 As FrameDimension = Nothing
                Dim frames As Integer = 1
                Try
                    dim1 = New FrameDimension(src.FrameDimensionsList(0))
                    frames = src.GetFrameCount(dim1)
                Catch
                    frames = 1
                End Try
                If src.PropertyIdList.Contains(&H112) Then
                    Dim p = src.GetPropertyItem(&H112)
                    If p.Value IsNot Nothing AndAlso p.Value.Length >= 2 Then img.ExifOrientation = BitConverter.ToUInt16(p.Value, 0)
                End If
                If img.IsTiff AndAlso src.PropertyIdList.Contains(&H103) Then
                    Dim p = src.GetPropertyItem(&H103)
                    img.TiffCompressionRead = Px.TiffCompressionFromTag(BitConverter.ToUInt16(p.Value, 0))
                End If
                For i = 0 To frames - 1
                    If frames > 1 Then src.SelectActiveFrame(dim1, i)
                    Dim depth = Image.GetPixelFormatSize(src.PixelFormat)
                    Dim b As New Bitmap(src.Width, src.Height, PixelFormat.Format32bppArgb)
                    b.SetResolution(If(src.HorizontalResolution > 1, src.HorizontalResolution, 96), If(src.VerticalResolution > 1, src.VerticalResolution, 96))
                    Using g = Graphics.FromImage(b)
                        g.Clear(Color.White)
                        g.DrawImage(src, 0, 0, src.Width, src.Height)
                    End Using
                    img.Add(b, depth)
                Next
            End Using
        End Using
        Return img
    End Function
End Module

''' <summary>Pixel helpers on 32-bit ARGB bitmaps.</summary>
Friend Module Px
    Public Function To32(b As Bitmap) As Bitmap
        If b.PixelFormat = PixelFormat.Format32bppArgb Then Return b
        Dim n As New Bitmap(b.Width, b.Height, PixelFormat.Format32bppArgb)
        n.SetResolution(b.HorizontalResolution, b.VerticalResolution)
        Using g = Graphics.FromImage(n)
            g.Clear(Color.White)
            g.DrawImage(b, 0, 0, b.Width, b.Height)
        End Using
        b.Dispose()
        Return n
    End Function

    Public Function Clone32(b As Bitmap) As Bitmap
        Dim n As New Bitmap(b.Width, b.Height, PixelFormat.Format32bppArgb)
        n.SetResolution(b.HorizontalResolution, b.VerticalResolution)
        SetPixels(n, GetPixels(b))
        Return n
    End Function

    Public Function GetPixels(b As Bitmap) As Integer()
        Dim r As New Rectangle(0, 0, b.Width, b.Height)
        Dim d = b.LockBits(r, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim a(b.Width * b.Height - 1) As Integer
        For y = 0 To b.Height - 1
            Marshal.Copy(IntPtr.Add(d.Scan0, y * d.Stride), a, y * b.Width, b.Width)
        Next
        b.UnlockBits(d)
        Return a
    End Function

    Public Sub SetPixels(b As Bitmap, a As Integer())
        Dim r As New Rectangle(0, 0, b.Width, b.Height)
        Dim d = b.LockBits(r, ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        For y = 0 To b.Height - 1
            Marshal.Copy(a, y * b.Width, IntPtr.Add(d.Scan0, y * d.Stride), b.Width)
        Next
        b.UnlockBits(d)
    End Sub

    Public Function Gray(argb As Integer) As Integer
        Dim r = (argb >> 16) And &HFF, g = (argb >> 8) And &HFF, bl = argb And &HFF
        Return (r * 299 + g * 587 + bl * 114) \ 1000
    End Function

    Public Function FromGray(v As Integer) As Integer
        v = Math.Max(0, Math.Min(255, v))
        Return (&HFF << 24) Or (v << 16) Or (v << 8) Or v
    End Function

    Public Function GrayMap(b As Bitmap) As Integer()
        Dim a = GetPixels(b)
        For i = 0 To a.Length - 1 : a(i) = Gray(a(i)) : Next
        Return a
    End Function

    Public Sub SetGrayMap(b As Bitmap, g As Integer())
        Dim a(g.Length - 1) As Integer
        For i = 0 To g.Length - 1 : a(i) = FromGray(g(i)) : Next
        SetPixels(b, a)
    End Sub

    ''' <summary>Black (True) / white map of a bitmap at threshold 128.</summary>
    Public Function BlackMap(b As Bitmap) As Boolean()
        Dim g = GrayMap(b)
        Dim m(g.Length - 1) As Boolean
        For i = 0 To g.Length - 1 : m(i) = g(i) < 128 : Next
        Return m
    End Function

    Public Sub SetBlackMap(b As Bitmap, m As Boolean())
        Dim a(m.Length - 1) As Integer
        For i = 0 To m.Length - 1 : a(i) = If(m(i), FromGray(0), FromGray(255)) : Next
        SetPixels(b, a)
    End Sub

    Public Function Crop(b As Bitmap, r As Rectangle) As Bitmap
        r.Intersect(New Rectangle(0, 0, b.Width, b.Height))
        If r.Width <= 0 OrElse r.Height <= 0 Then Return Nothing
        Dim n As New Bitmap(r.Width, r.Height, PixelFormat.Format32bppArgb)
        n.SetResolution(b.HorizontalResolution, b.VerticalResolution)
        Using g = Graphics.FromImage(n)
            g.DrawImage(b, New Rectangle(0, 0, r.Width, r.Height), r, GraphicsUnit.Pixel)
        End Using
        Return n
    End Function

    Public Function TiffCompressionFromTag(v As Integer) As TiffCompression
        Select Case v
            Case 1 : Return TiffCompression.TiffCompressionNONE
            Case 2 : Return TiffCompression.TiffCompressionCCITTRLE
            Case 3 : Return TiffCompression.TiffCompressionCCITT3
            Case 4 : Return TiffCompression.TiffCompressionCCITT4
            Case 5 : Return TiffCompression.TiffCompressionLZW
            Case 6 : Return TiffCompression.TiffCompressionOJPEG
            Case 7 : Return TiffCompression.TiffCompressionJPEG
            Case 8 : Return TiffCompression.TiffCompressionADOBEDEFLATE
            Case 32773 : Return TiffCompression.TiffCompressionPACKBITS
            Case 32946 : Return TiffCompression.TiffCompressionDEFLATE
            Case Else : Return TiffCompression.TiffCompressionAUTO
        End Select
    End Function

    ''' <summary>Is the pixel map only black and white / only grey?</summary>
    Public Function IsBitonalMap(a As Integer()) As Boolean
        For Each p In a
            Dim v = p And &HFFFFFF
            If v <> 0 AndAlso v <> &HFFFFFF Then Return False
        Next
        Return True
    End Function

    Public Function IsGrayMap(a As Integer()) As Boolean
        For Each p In a
            Dim r = (p >> 16) And &HFF, g = (p >> 8) And &HFF, bl = p And &HFF
            If r <> g OrElse g <> bl Then Return False
        Next
        Return True
    End Function
End Module
