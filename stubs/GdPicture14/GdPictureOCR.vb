' Stand-in for the imaging SDK's GdPictureOCR class: OCR of an image (or its region) through the tesseract
' process (see Tesseract.vb). Key/value pairs are read from the recognised text: lines "key: value".
Imports System.Text.RegularExpressions

Public Class GdPictureOCR
    Implements IDisposable

    Private ReadOnly _langs As New List(Of OCRLanguage)
    Private _image As Bitmap
    Private _roi As Rectangle = Rectangle.Empty
    Private _stat As GdPictureStatus = GdPictureStatus.OK
    Private ReadOnly _results As New Dictionary(Of String, OcrOutcome)

    Public Property ResourceFolder As String = ""
    Public Property CharacterSet As String = ""
    Public Property Context As OCRContext = OCRContext.OCRContextDocument
    ''' <summary>
    ''' OCRMode, EnablePreprocessing and OrientationDetectionAccuracyLevel are stored but never read
    ''' anywhere in this class, so setting them changes nothing in this stub. In the library they
    ''' steer recognition.
    ''' </summary>
    Public Property OCRMode As OCRMode = OCRMode.FavorAccuracy
    Public Property EnablePreprocessing As Boolean
    Public Property EnableOrientationDetection As Boolean
    Public Property EnableSkewDetection As Boolean
    Public Property OrientationDetectionAccuracyLevel As Integer

    Public Function GetStat() As GdPictureStatus
        Return _stat
    End Function

    Public Function AddLanguage(language As OCRLanguage) As GdPictureStatus
        If Not _langs.Contains(language) Then _langs.Add(language)
        _stat = If(OcrLanguageCodes.TesseractCode(language) Is Nothing, GdPictureStatus.UnsupportedFeature, GdPictureStatus.OK)
        Return _stat
    End Function


    Public Function SetImage(imageId As Integer) As GdPictureStatus
        Dim i = ImageStore.Get(imageId)
        If i Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        If _image IsNot Nothing Then _image.Dispose()
        _image = Px.Clone32(i.Bmp)
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Public Function SetROI(left As Integer, top As Integer, width As Integer, height As Integer) As GdPictureStatus
        If width <= 0 OrElse height <= 0 Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        _roi = New Rectangle(left, top, width, height)
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Public Sub ResetROI()
        _roi = Rectangle.Empty
    End Sub

    Public Function RunOCR() As String
        Return Recognize(Nothing, Nothing)
    End Function

    Public Function RunOCR(resultId As String) As String
        Return Recognize(resultId, Nothing)
    End Function

    Public Function RunOCR(specialContext As OCRSpecialContext) As String
        Return Recognize(Nothing, specialContext)
    End Function

    Private Function Recognize(resultId As String, special As OCRSpecialContext?) As String
        If _image Is Nothing Then _stat = GdPictureStatus.WrongState : Return ""
        Dim dataDir = Tesseract.DataDir(ResourceFolder)
        Dim wanted = If(_langs.Count = 0, {OCRLanguage.English}.ToList(), _langs).Select(Function(l) OcrLanguageCodes.TesseractCode(l))
        Dim langs = Tesseract.Languages(wanted, dataDir)
        If langs Is Nothing Then _stat = GdPictureStatus.OCRFailed : Return ""
        Dim psm = Tesseract.PsmFor(Context)
        Dim whitelist = CharacterSet
        If special.HasValue Then
            Select Case special.Value
                Case OCRSpecialContext.OCRContextMRZ
                    psm = 6 : whitelist = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789<"
                Case OCRSpecialContext.OCRContextLine
                    psm = 7
                Case Else
                    psm = 6
            End Select
        End If
        Dim work As Bitmap = If(_roi.IsEmpty, Px.Clone32(_image), Px.Crop(_image, _roi))
        If work Is Nothing Then _stat = GdPictureStatus.InvalidParameter : Return ""
        Try
            If EnableOrientationDetection Then
                Dim o = Tesseract.Orientation(work, dataDir)
                If o > 0 Then
                    Dim r = GdPictureImaging.RotateBitmap(work, o)
                    work.Dispose() : work = r
                End If
            End If
            If EnableSkewDetection Then
                Dim a = GdPictureImaging.EstimateSkew(work)
                If Math.Abs(a) >= 0.2 Then
                    Dim r = GdPictureImaging.RotateBitmap(work, -a)
                    work.Dispose() : work = r
                End If
            End If
            Dim outcome = Tesseract.Recognize(work, langs, psm, whitelist, dataDir)
            _stat = outcome.Status
            If _stat <> GdPictureStatus.OK Then Return ""
            Dim id = If(resultId Is Nothing, Guid.NewGuid().ToString("N"), resultId)
            _results(id) = outcome
            Return id
        Finally
            work.Dispose()
        End Try
    End Function

    Private Function Result(resultId As String) As OcrOutcome
        Dim r As OcrOutcome = Nothing
        If resultId IsNot Nothing AndAlso _results.TryGetValue(resultId, r) Then _stat = GdPictureStatus.OK : Return r
        _stat = GdPictureStatus.InvalidParameter
        Return Nothing
    End Function

    Public Function GetOCRResultText(resultId As String, Optional formatted As Boolean = False) As String
        Dim r = Result(resultId)
        ' formatted is ignored, and the plain recognised text is always returned. The library
        ' returns layout-formatted text when formatted is True.
        Return If(r Is Nothing, "", r.Text)
    End Function


    ''' <summary>Page orientation in degrees found by tesseract's orientation detection (-1 when none was found).</summary>
    Public Function GetOrientation() As Integer
        If _image Is Nothing Then _stat = GdPictureStatus.WrongState : Return -1
        Try
            Dim o = Tesseract.Orientation(_image, Tesseract.DataDir(ResourceFolder))
            _stat = If(o < 0, GdPictureStatus.OCRFailed, GdPictureStatus.OK)
            Return o
        Catch ex As Exception
            _stat = GdPictureStatus.OCRFailed
            Return -1
        End Try
    End Function

    Public Function ReleaseOCRResult(resultId As String) As GdPictureStatus
        _stat = If(resultId IsNot Nothing AndAlso _results.Remove(resultId), GdPictureStatus.OK, GdPictureStatus.InvalidParameter)
        Return _stat
    End Function

    Public Sub ReleaseOCRResults()
        _results.Clear()
    End Sub

    ' ---- key/value pairs: "key: value" lines of the recognised text ----
    Private Shared ReadOnly PairLine As New Regex("^\s*([^:\r\n]{1,60}?)\s*:\s*(\S.*?)\s*$", RegexOptions.Multiline)

    Private Function Pairs(resultId As String) As List(Of Match)
        Dim r = Result(resultId)
        If r Is Nothing Then Return New List(Of Match)
        Return PairLine.Matches(r.Text).Cast(Of Match)().ToList()
    End Function

    Private Function Pair(resultId As String, index As Integer) As Match
        Dim l = Pairs(resultId)
        If index < 0 OrElse index >= l.Count Then _stat = GdPictureStatus.InvalidParameter : Return Nothing
        Return l(index)
    End Function

    Public Function GetKeyValuePairCount(resultId As String) As Integer
        Return Pairs(resultId).Count
    End Function

    Public Function GetKeyValuePairKeyString(resultId As String, index As Integer) As String
        Dim m = Pair(resultId, index)
        Return If(m Is Nothing, "", m.Groups(1).Value)
    End Function

    Public Function GetKeyValuePairValueString(resultId As String, index As Integer) As String
        Dim m = Pair(resultId, index)
        Return If(m Is Nothing, "", m.Groups(2).Value)
    End Function

    ''' <summary>The key in lower case with blanks as underscores.</summary>
    Public Function GetKeyValuePairPublicName(resultId As String, index As Integer) As String
        Dim m = Pair(resultId, index)
        Return If(m Is Nothing, "", Regex.Replace(m.Groups(1).Value.Trim().ToLowerInvariant(), "\s+", "_"))
    End Function

    Public Function GetKeyValuePairDataType(resultId As String, index As Integer) As KeyValuePairDataType
        Dim m = Pair(resultId, index)
        If m Is Nothing Then Return KeyValuePairDataType.KeyValuePairDataTypeText
        Dim v = m.Groups(2).Value
        If Regex.IsMatch(v, "^\S+@\S+\.\w+$") Then Return KeyValuePairDataType.KeyValuePairDataTypeEmail
        If Regex.IsMatch(v, "^(https?://|www\.)\S+$", RegexOptions.IgnoreCase) Then Return KeyValuePairDataType.KeyValuePairDataTypeUrl
        If Regex.IsMatch(v, "^\d{1,4}[./-]\d{1,2}[./-]\d{1,4}$") Then Return KeyValuePairDataType.KeyValuePairDataTypeDate
        If Regex.IsMatch(v, "^[-+]?[\d.,' ]*\d$") Then Return KeyValuePairDataType.KeyValuePairDataTypeNumber
        Return KeyValuePairDataType.KeyValuePairDataTypeText
    End Function

    ''' <summary>A pair written with its colon on one line counts as strong.</summary>
    Public Function GetKeyValuePairIsStrong(resultId As String, index As Integer) As Boolean
        Return Pair(resultId, index) IsNot Nothing
    End Function

    ''' <summary>The mean word confidence of the recognition the pair comes from.</summary>
    Public Function GetKeyValuePairConfidence(resultId As String, index As Integer) As Single
        If Pair(resultId, index) Is Nothing Then Return 0
        Return Result(resultId).Confidence
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _image IsNot Nothing Then _image.Dispose() : _image = Nothing
        _results.Clear()
    End Sub
End Class
