' Stand-in for the imaging SDK's mark reading (OMR), anchor search and document-fingerprint (ADR) members of
' GdPictureImaging, written as plain grey-level comparisons on System.Drawing bitmaps.
Imports System.Runtime.InteropServices

''' <summary>One OMR answer: the share of dark pixels in the box; compares equal to "black" when marked.</summary>
Public Structure OmrMark
    Implements IConvertible

    Public ReadOnly DarkPercent As Integer
    Public ReadOnly IsBlack As Boolean

    Public Sub New(darkPercent As Integer, isBlack As Boolean)
        Me.DarkPercent = darkPercent
        Me.IsBlack = isBlack
    End Sub

    Public Overloads Overrides Function ToString() As String
        Return If(IsBlack, "black", "white")
    End Function

    Public Shared Operator =(m As OmrMark, s As String) As Boolean
        Return String.Equals(m.ToString(), s, StringComparison.OrdinalIgnoreCase)
    End Operator

    Public Shared Operator <>(m As OmrMark, s As String) As Boolean
        Return Not m = s
    End Operator

    Public Shared Widening Operator CType(m As OmrMark) As Double
        Return m.DarkPercent
    End Operator

    Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
        Return TypeCode.Int32
    End Function
    Public Function ToBoolean(p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
        Return IsBlack
    End Function
    Public Function ToChar(p As IFormatProvider) As Char Implements IConvertible.ToChar
        Throw New InvalidCastException()
    End Function
    Public Function ToSByte(p As IFormatProvider) As SByte Implements IConvertible.ToSByte
        Return CSByte(DarkPercent)
    End Function
    Public Function ToByte(p As IFormatProvider) As Byte Implements IConvertible.ToByte
        Return CByte(DarkPercent)
    End Function
    Public Function ToInt16(p As IFormatProvider) As Short Implements IConvertible.ToInt16
        Return CShort(DarkPercent)
    End Function
    Public Function ToUInt16(p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
        Return CUShort(DarkPercent)
    End Function
    Public Function ToInt32(p As IFormatProvider) As Integer Implements IConvertible.ToInt32
        Return DarkPercent
    End Function
    Public Function ToUInt32(p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
        Return CUInt(DarkPercent)
    End Function
    Public Function ToInt64(p As IFormatProvider) As Long Implements IConvertible.ToInt64
        Return DarkPercent
    End Function
    Public Function ToUInt64(p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
        Return CULng(DarkPercent)
    End Function
    Public Function ToSingle(p As IFormatProvider) As Single Implements IConvertible.ToSingle
        Return DarkPercent
    End Function
    Public Function ToDouble(p As IFormatProvider) As Double Implements IConvertible.ToDouble
        Return DarkPercent
    End Function
    Public Function ToDecimal(p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
        Return DarkPercent
    End Function
    Public Function ToDateTime(p As IFormatProvider) As Date Implements IConvertible.ToDateTime
        Throw New InvalidCastException()
    End Function
    Public Overloads Function ToString(p As IFormatProvider) As String Implements IConvertible.ToString
        Return ToString()
    End Function
    Public Function ToType(t As Type, p As IFormatProvider) As Object Implements IConvertible.ToType
        Return Convert.ChangeType(DarkPercent, t, p)
    End Function
End Structure

Partial Public Class GdPictureImaging
    Private Shared ReadOnly Anchors As New Dictionary(Of IntPtr, Tuple(Of Integer, Integer, Integer()))
    Private Shared _nextAnchor As Integer

    Private Function DarkShare(i As GdImage, r As Rectangle, oval As Boolean) As Integer
        r.Intersect(New Rectangle(0, 0, i.Bmp.Width, i.Bmp.Height))
        If r.Width <= 0 OrElse r.Height <= 0 Then Return 0
        Dim g = Px.GrayMap(i.Bmp)
        Dim dark = 0, total = 0
        Dim cx = r.Left + r.Width / 2.0, cy = r.Top + r.Height / 2.0
        For y = r.Top To r.Bottom - 1
            For x = r.Left To r.Right - 1
                If oval Then
                    Dim dx = (x + 0.5 - cx) / (r.Width / 2.0), dy = (y + 0.5 - cy) / (r.Height / 2.0)
                    If dx * dx + dy * dy > 1 Then Continue For
                End If
                total += 1
                If g(y * i.Bmp.Width + x) < 128 Then dark += 1
            Next
        Next
        Return If(total = 0, 0, dark * 100 \ total)
    End Function

    ''' <summary>One answer per box: marked when at least (10 x sensitivity)% of the box is dark (sensitivity 1..9, default 3).</summary>
    Private Function DetectMarks(imageId As Integer, boxes As Rectangle(), sensitivity As Integer, oval As Boolean) As OmrMark()
        Dim i = Img(imageId)
        If i Is Nothing OrElse boxes Is Nothing Then Return Nothing
        Dim limit = 10 * If(sensitivity >= 1 AndAlso sensitivity <= 9, sensitivity, 3)
        Return boxes.Select(Function(b)
                                Dim d = DarkShare(i, b, oval)
                                Return New OmrMark(d, d >= limit)
                            End Function).ToArray()
    End Function

    Public Function OMRDetectMarks(imageId As Integer, boxes As Rectangle(), sensitivity As Integer) As OmrMark()
        Return DetectMarks(imageId, boxes, sensitivity, False)
    End Function

    Public Function OMRDetectOvalMarks(imageId As Integer, boxes As Rectangle(), sensitivity As Integer) As OmrMark()
        Return DetectMarks(imageId, boxes, sensitivity, True)
    End Function

    ''' <summary>Keeps the grey pixels of the area as an anchor template; the handle is for FindAnchor.</summary>
    Public Function CreateAnchorTemplate(imageId As Integer, left As Integer, top As Integer, width As Integer, height As Integer) As IntPtr
        Dim i = Img(imageId)
        If i Is Nothing Then Return IntPtr.Zero
        Using c = Px.Crop(i.Bmp, New Rectangle(left, top, width, height))
            If c Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return IntPtr.Zero
            SyncLock Anchors
                _nextAnchor += 1
                Dim h = New IntPtr(_nextAnchor)
                Anchors(h) = Tuple.Create(c.Width, c.Height, Px.GrayMap(c))
                Return h
            End SyncLock
        End Using
    End Function


    ''' <summary>Searches the area for the place where the template differs least; confidence = 100 - mean difference in %.</summary>
    Public Function FindAnchor(imageId As Integer, anchor As IntPtr, mode As OMRMode, left As Integer, top As Integer, width As Integer, height As Integer,
                               ByRef foundLeft As Integer, ByRef foundTop As Integer, ByRef foundWidth As Integer, ByRef foundHeight As Integer, ByRef confidence As Double) As GdPictureStatus
        Dim i = Img(imageId)
        If i Is Nothing Then Return _stat
        Dim t As Tuple(Of Integer, Integer, Integer()) = Nothing
        SyncLock Anchors
            If Not Anchors.TryGetValue(anchor, t) Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        End SyncLock
        Dim area As New Rectangle(left, top, width, height)
        area.Intersect(New Rectangle(0, 0, i.Bmp.Width, i.Bmp.Height))
        Dim tw = t.Item1, th = t.Item2, tg = t.Item3
        If area.Width < tw OrElse area.Height < th Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        Dim g = Px.GrayMap(i.Bmp), w = i.Bmp.Width
        ' mode is never read in this stub, so every OMRMode runs the same sampled grey-difference
        ' search. The library takes the mode into account when searching for the anchor.
        Dim stepT = Math.Max(1, Math.Min(tw, th) \ 16)
        Dim best = Double.MaxValue, bx = 0, by = 0
        For y = area.Top To area.Bottom - th
            For x = area.Left To area.Right - tw
                Dim sum = 0.0, n = 0
                For ty = 0 To th - 1 Step stepT
                    For tx = 0 To tw - 1 Step stepT
                        sum += Math.Abs(g((y + ty) * w + x + tx) - tg(ty * tw + tx)) : n += 1
                    Next
                Next
                Dim d = sum / n
                If d < best Then best = d : bx = x : by = y
            Next
        Next
        foundLeft = bx : foundTop = by : foundWidth = tw : foundHeight = th
        confidence = 100.0 * (1 - best / 255.0)
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    ' ---- ADR: templates of page fingerprints (32 x 32 grey thumbnails) kept in a text file ----
    Private Class AdrTemplate
        Public Id As Integer
        Public Tag As String = ""
        Public ReadOnly Prints As New List(Of Byte())
    End Class

    Private ReadOnly _adr As New List(Of AdrTemplate)
    Private _adrConfidence As Double

    Private Shared Function Fingerprint(b As Bitmap) As Byte()
        Using t As New Bitmap(32, 32)
            Using gr = Graphics.FromImage(t)
                gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
                gr.DrawImage(b, 0, 0, 32, 32)
            End Using
            Return Px.GrayMap(t).Select(Function(v) CByte(v)).ToArray()
        End Using
    End Function

    Private Function Adr(templateId As Integer) As AdrTemplate
        Dim t = _adr.FirstOrDefault(Function(x) x.Id = templateId)
        _stat = If(t Is Nothing, GdPictureStatus.InvalidParameter, GdPictureStatus.OK)
        Return t
    End Function

    Public Function ADRStartNewTemplateConfig() As Boolean
        _adr.Clear()
        _stat = GdPictureStatus.OK
        Return True
    End Function

    Public Function ADRCreateTemplateEmpty() As Integer
        ' template ids start far above image ids, so a template id handed to ReleaseGdPictureImage meets no image
        Dim id = If(_adr.Count = 0, 1000001, _adr.Max(Function(t) t.Id) + 1)
        _adr.Add(New AdrTemplate With {.Id = id})
        _stat = GdPictureStatus.OK
        Return id
    End Function

    Public Function ADRSetTemplateTag(templateId As Integer, tag As String) As Boolean
        Dim t = Adr(templateId)
        If t IsNot Nothing Then t.Tag = If(tag, "")
        Return t IsNot Nothing
    End Function

    Public Function ADRGetTemplateTag(templateId As Integer) As String
        Dim t = Adr(templateId)
        Return If(t Is Nothing, "", t.Tag)
    End Function

    Public Function ADRGetTemplateCount() As Integer
        Return _adr.Count
    End Function

    Public Function ADRGetTemplateImageCount(templateId As Integer) As Integer
        Dim t = Adr(templateId)
        Return If(t Is Nothing, 0, t.Prints.Count)
    End Function

    Public Function ADRAddGdPictureImageToTemplate(templateId As Integer, imageId As Integer) As Boolean
        Dim t = Adr(templateId)
        Dim i = ImageStore.Get(imageId)
        If t Is Nothing OrElse i Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return False
        t.Prints.Add(Fingerprint(i.Bmp))
        Return True
    End Function

    Public Function ADRDeleteTemplate(templateId As Integer) As Boolean
        Dim t = Adr(templateId)
        If t IsNot Nothing Then _adr.Remove(t)
        Return t IsNot Nothing
    End Function

    ''' <summary>The template whose fingerprints are closest to the image (0 when there is none); confidence in ADRGetLastConfidence.</summary>
    Public Function ADRGetCloserTemplateForGdPictureImage(imageId As Integer) As Integer
        Dim i = Img(imageId)
        _adrConfidence = 0
        If i Is Nothing Then Return 0
        Dim fp = Fingerprint(i.Bmp)
        Dim bestId = 0, best = Double.MaxValue
        For Each t In _adr
            For Each p In t.Prints
                Dim d = 0.0
                For k = 0 To fp.Length - 1 : d += Math.Abs(CInt(fp(k)) - p(k)) : Next
                d /= fp.Length
                If d < best Then best = d : bestId = t.Id
            Next
        Next
        If bestId <> 0 Then _adrConfidence = 100.0 * (1 - best / 255.0)
        Return bestId
    End Function

    Public Function ADRGetLastConfidence() As Double
        Return _adrConfidence
    End Function

    Public Function ADRSaveTemplateConfig(filePath As String) As Boolean
        Try
            Dim lines = _adr.Select(Function(t) t.Id & vbTab & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(t.Tag)) & vbTab & String.Join(",", t.Prints.Select(Function(p) Convert.ToBase64String(p))))
            File.WriteAllLines(filePath, lines)
            _stat = GdPictureStatus.OK
            Return True
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
            Return False
        End Try
    End Function

    Public Function ADRLoadTemplateConfig(filePath As String) As Boolean
        Try
            Dim loaded As New List(Of AdrTemplate)
            For Each l In File.ReadAllLines(filePath).Where(Function(x) x.Trim() <> "")
                Dim f = l.Split(vbTab(0))
                Dim t As New AdrTemplate With {.Id = CInt(f(0)), .Tag = Text.Encoding.UTF8.GetString(Convert.FromBase64String(f(1)))}
                If f.Length > 2 AndAlso f(2) <> "" Then t.Prints.AddRange(f(2).Split(","c).Select(Function(p) Convert.FromBase64String(p)))
                loaded.Add(t)
            Next
            _adr.Clear() : _adr.AddRange(loaded)
            _stat = GdPictureStatus.OK
            Return True
        Catch ex As FileNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return False
    End Function
End Class
