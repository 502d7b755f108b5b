' Stand-in for the imaging SDK's GdPicturePDF class. The document is held by PDFsharp (editing, drawing,
' saving, encryption, signing); text, words and embedded files are read with PdfPig; pages are rendered with
' Docnet.Core (pdfium); OCR goes to tesseract. Drawing, signing, forms, printing: GdPicturePDF.*.vb beside this.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports Pig = UglyToad.PdfPig

Partial Public Class GdPicturePDF
    Implements IDisposable

    Private _doc As PdfDocument            ' editable document (Nothing when only PdfPig could read it)
    Private _bytes As Byte()                ' the document as saved bytes, rebuilt after each change
    Private _pig As Pig.PdfDocument
    Private _page As Integer
    Private _stat As GdPictureStatus = GdPictureStatus.OK
    Private _path As String = ""
    Private _encryptedOnLoad As Boolean
    ' Defaults: points, as the library documents; the origin at the top-left corner.
    Private _unit As PdfMeasurementUnit = PdfMeasurementUnit.PdfMeasurementUnitPoint
    Private _origin As PdfOrigin = PdfOrigin.PdfOriginTopLeft

    Public Function GetStat() As GdPictureStatus
        Return _stat
    End Function

    ''' <summary>Runs an action and sets the status from what happened.</summary>
    Private Function Run(act As Action, Optional needDoc As Boolean = True) As GdPictureStatus
        If needDoc AndAlso _doc Is Nothing Then
            _stat = If(_bytes Is Nothing, GdPictureStatus.WrongState, GdPictureStatus.UnsupportedFeature)
            Return _stat
        End If
        Try
            act()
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

    Private Sub Changed()
        _bytes = Nothing
        If _pig IsNot Nothing Then _pig.Dispose() : _pig = Nothing
    End Sub

    ''' <summary>The current document as PDF bytes; PDFsharp's document is reopened from them so editing can go on.</summary>
    Friend Function Bytes() As Byte()
        If _bytes Is Nothing AndAlso _doc IsNot Nothing Then
            Using ms As New MemoryStream
                _doc.Save(ms, False)
                _bytes = ms.ToArray()
            End Using
            _doc.Dispose()
            _doc = PdfReader.Open(New MemoryStream(_bytes), PdfDocumentOpenMode.Modify)
        End If
        Return _bytes
    End Function

    Private Function PigDoc() As Pig.PdfDocument
        If _pig Is Nothing Then _pig = Pig.PdfDocument.Open(Bytes())
        Return _pig
    End Function

    Private Function PigPage() As Pig.Content.Page
        Return PigDoc().GetPage(_page)
    End Function

    Private ReadOnly Property Page As PdfPage
        Get
            Return _doc.Pages(_page - 1)
        End Get
    End Property

    ' ---- units and origin ----
    Private ReadOnly Property U As Double
        Get
            Select Case _unit
                Case PdfMeasurementUnit.PdfMeasurementUnitInch : Return 72.0
                Case PdfMeasurementUnit.PdfMeasurementUnitMillimeter : Return 72.0 / 25.4
                Case PdfMeasurementUnit.PdfMeasurementUnitCentimeter : Return 72.0 / 2.54
                Case Else : Return 1.0
            End Select
        End Get
    End Property

    Public Sub SetMeasurementUnit(unit As PdfMeasurementUnit)
        _unit = unit
    End Sub


    Public Sub SetOrigin(origin As PdfOrigin)
        _origin = origin
    End Sub

    Private Function PageHeightPt() As Double
        If _doc IsNot Nothing Then Return Page.Height.Point
        Return PigPage().Height
    End Function

    Private Function PageWidthPt() As Double
        If _doc IsNot Nothing Then Return Page.Width.Point
        Return PigPage().Width
    End Function

    ''' <summary>A rectangle in the caller's units and origin as a top-left based rectangle in points.</summary>
    Private Function ToTopLeftRect(left As Double, y As Double, width As Double, height As Double) As XRect
        Dim x = left * U, w = width * U, h = height * U
        If _origin = PdfOrigin.PdfOriginTopLeft Then Return New XRect(x, y * U, w, h)
        Return New XRect(x, PageHeightPt() - y * U - h, w, h)
    End Function

    ''' <summary>A point in the caller's units and origin as a top-left based point in points.</summary>
    Private Function ToTopLeftPoint(x As Double, y As Double) As XPoint
        If _origin = PdfOrigin.PdfOriginTopLeft Then Return New XPoint(x * U, y * U)
        Return New XPoint(x * U, PageHeightPt() - y * U)
    End Function

    ' ---- loading, creating, saving ----
    Public Function LoadFromFile(filePath As String, Optional loadInMemory As Boolean = False) As GdPictureStatus
        CloseDocument()
        Try
            Dim data = File.ReadAllBytes(filePath)
            Return LoadBytes(data, filePath)
        Catch ex As FileNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As DirectoryNotFoundException
            _stat = GdPictureStatus.FileNotFound
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return _stat
    End Function

    Public Function LoadFromFileEx(filePath As String, loadInMemory As Boolean) As GdPictureStatus
        Return LoadFromFile(filePath, loadInMemory)
    End Function


    Private Function LoadBytes(data As Byte(), filePath As String) As GdPictureStatus
        Dim reader As Pig.PdfDocument = Nothing
        Try
            reader = Pig.PdfDocument.Open(data)
            _encryptedOnLoad = reader.IsEncrypted
        Catch ex As Exception
            reader = Nothing
        End Try
        Try
            _doc = PdfReader.Open(New MemoryStream(data), PdfDocumentOpenMode.Modify)
        Catch ex As Exception
            _doc = Nothing
        End Try
        If _doc Is Nothing AndAlso reader Is Nothing Then _stat = GdPictureStatus.UnknownImageFormat : Return _stat
        _bytes = data
        _pig = reader
        _path = filePath
        _page = 1
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Public Function NewPDF(Optional conformance As PdfConformance = PdfConformance.PDF) As GdPictureStatus
        CloseDocument()
        LocalFontResolver.Install()
        Return Run(Sub()
                       _doc = New PdfDocument
                       _doc.Info.Creator = "GdPicture14 stand-in"
                       ' a PDF/A conformance is not produced: PDFsharp's PDF/A mode needs tagged (PDF/UA) content
                       _page = 0
                   End Sub, False)
    End Function

    Public Function NewPage(width As Single, height As Single) As GdPictureStatus
        Return Run(Sub()
                       Dim p = _doc.AddPage()
                       p.Width = XUnit.FromPoint(width * U)
                       p.Height = XUnit.FromPoint(height * U)
                       Changed()
                       _page = _doc.PageCount
                   End Sub)
    End Function

    ''' <summary>
    ''' packDocument is ignored here, unlike GdPicture, which packs the document on saving when it
    ''' is true; this stub saves the bytes as they stand.
    ''' </summary>
    Public Function SaveToFile(filePath As String, Optional packDocument As Boolean = False) As GdPictureStatus
        If _doc Is Nothing AndAlso _bytes IsNot Nothing Then Return Run(Sub() File.WriteAllBytes(filePath, _bytes), False)
        Return Run(Sub() File.WriteAllBytes(filePath, Bytes()))
    End Function


    ''' <summary>Saves with the passwords and permissions given; PdfEncryptionNone saves without any.</summary>
    Public Function SaveToFile(filePath As String, encryption As PdfEncryption, userPassword As String, ownerPassword As String,
                               canPrint As Boolean, canModify As Boolean, canCopy As Boolean, canAddNotes As Boolean,
                               canFillFields As Boolean, canCopyAccess As Boolean, canAssemble As Boolean, canPrintFull As Boolean) As GdPictureStatus
        If encryption = PdfEncryption.PdfEncryptionNone Then Return SaveToFile(filePath)
        Return Run(Sub()
                       Bytes()
                       Dim s = _doc.SecuritySettings
                       s.UserPassword = If(userPassword, "")
                       s.OwnerPassword = If(String.IsNullOrEmpty(ownerPassword), Guid.NewGuid().ToString("N"), ownerPassword)
                       s.PermitPrint = canPrint : s.PermitModifyDocument = canModify : s.PermitExtractContent = canCopy
                       s.PermitAnnotations = canAddNotes : s.PermitFormsFill = canFillFields : s.PermitAssembleDocument = canAssemble
                       s.PermitFullQualityPrint = canPrintFull
                       Select Case encryption
                           Case PdfEncryption.PdfEncryption256BitAES : _doc.SecurityHandler.SetEncryptionToV5(True)
                           Case PdfEncryption.PdfEncryption128BitAES : _doc.SecurityHandler.SetEncryptionToV4UsingAES(True)
                           Case Else : _doc.SecurityHandler.SetEncryptionToV2With128Bits()
                       End Select
                       _doc.Save(filePath)
                       ' PDFsharp cannot go on with a saved encrypted document: reopen the plain copy
                       _doc = PdfReader.Open(New MemoryStream(_bytes), PdfDocumentOpenMode.Modify)
                   End Sub)
    End Function

    Public Function CloseDocument() As GdPictureStatus
        Dim wasOpen = _doc IsNot Nothing OrElse _bytes IsNot Nothing
        If _doc IsNot Nothing Then _doc.Dispose()
        _doc = Nothing
        _bytes = Nothing
        If _pig IsNot Nothing Then _pig.Dispose()
        _pig = Nothing
        _page = 0
        _images.Clear()
        _fonts.Clear()
        _stat = If(wasOpen, GdPictureStatus.OK, GdPictureStatus.WrongState)
        Return _stat
    End Function

    Public Function GetInputFilePath() As String
        Return _path
    End Function

    Public Function IsEncrypted() As Boolean
        _stat = GdPictureStatus.OK
        Return _encryptedOnLoad
    End Function

    ' ---- pages ----
    Public Function GetPageCount() As Integer
        Try
            _stat = GdPictureStatus.OK
            If _doc IsNot Nothing Then Return _doc.PageCount
            If _bytes IsNot Nothing Then Return PigDoc().NumberOfPages
            _stat = GdPictureStatus.WrongState
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
        End Try
        Return 0
    End Function

    Public Function SelectPage(pageNo As Integer) As GdPictureStatus
        Dim n = GetPageCount()
        If _stat <> GdPictureStatus.OK Then Return _stat
        If pageNo < 1 OrElse pageNo > n Then _stat = GdPictureStatus.InvalidParameter : Return _stat
        _page = pageNo
        Return _stat
    End Function

    Public Function GetCurrentPage() As Integer
        Return _page
    End Function

    Public Function GetPageWidth() As Single
        Try
            _stat = GdPictureStatus.OK
            Return CSng(PageWidthPt() / U)
        Catch ex As Exception
            _stat = GdPictureStatus.WrongState
            Return 0
        End Try
    End Function

    Public Function GetPageHeight() As Single
        Try
            _stat = GdPictureStatus.OK
            Return CSng(PageHeightPt() / U)
        Catch ex As Exception
            _stat = GdPictureStatus.WrongState
            Return 0
        End Try
    End Function

    Public Function DeletePage(pageNo As Integer) As GdPictureStatus
        Return Run(Sub()
                       If pageNo < 1 OrElse pageNo > _doc.PageCount Then Throw New ArgumentException("page")
                       _doc.Pages.RemoveAt(pageNo - 1)
                       Changed()
                       If _page > _doc.PageCount Then _page = _doc.PageCount
                   End Sub)
    End Function

    Public Function RotatePage(angle As Integer) As GdPictureStatus
        Return Run(Sub()
                       If angle Mod 90 <> 0 Then Throw New ArgumentException("angle")
                       Page.Rotate = ((Page.Rotate + angle) Mod 360 + 360) Mod 360
                       Changed()
                   End Sub)
    End Function

    Public Function RotatePages(angle As Integer) As GdPictureStatus
        Return Run(Sub()
                       If angle Mod 90 <> 0 Then Throw New ArgumentException("angle")
                       For Each p As PdfPage In _doc.Pages
                           p.Rotate = ((p.Rotate + angle) Mod 360 + 360) Mod 360
                       Next
                       Changed()
                   End Sub)
    End Function

    ''' <summary>Appends a copy of a page of another document to this one.</summary>
    Public Function ClonePage(fromPdf As GdPicturePDF, pageNo As Integer) As GdPictureStatus
        Return Run(Sub()
                       Using src = PdfReader.Open(New MemoryStream(fromPdf.Bytes()), PdfDocumentOpenMode.Import)
                           If pageNo < 1 OrElse pageNo > src.PageCount Then Throw New ArgumentException("page")
                           _doc.AddPage(src.Pages(pageNo - 1))
                       End Using
                       Changed()
                       _page = _doc.PageCount
                   End Sub)
    End Function

    ''' <summary>PDFsharp writes only the objects the document still reaches, so unused ones go on saving.</summary>
    Public Function RemoveUnusedResources() As GdPictureStatus
        Return Run(Sub()
                       Changed()
                       Bytes()
                   End Sub)
    End Function

    Public Function MergeDocuments(files As String(), targetPath As String) As GdPictureStatus
        Return Run(Sub()
                       Using target As New PdfDocument
                           For Each f In files
                               Using src = PdfReader.Open(f, PdfDocumentOpenMode.Import)
                                   For Each p As PdfPage In src.Pages
                                       target.AddPage(p)
                                   Next
                               End Using
                           Next
                           target.Save(targetPath)
                       End Using
                   End Sub, False)
    End Function

    Public Function MergeDocuments(docs As GdPicturePDF()) As GdPicturePDF
        Dim merged As New GdPicturePDF
        If merged.NewPDF() <> GdPictureStatus.OK Then _stat = merged.GetStat() : Return Nothing
        For Each d In docs
            Dim n = d.GetPageCount()
            For p = 1 To n
                If merged.ClonePage(d, p) <> GdPictureStatus.OK Then _stat = merged.GetStat() : Return Nothing
            Next
        Next
        merged.SelectPage(1)
        _stat = GdPictureStatus.OK
        Return merged
    End Function

    ' ---- text ----
    Public Function PageHasText() As Boolean
        Try
            Dim r = PigPage().Letters.Any(Function(l) Not String.IsNullOrWhiteSpace(l.Value))
            _stat = GdPictureStatus.OK
            Return r
        Catch ex As Exception
            _stat = GdPictureStatus.WrongState
            Return False
        End Try
    End Function

    Public Function GetPageText() As String
        Return TextIn(Nothing)
    End Function

    ''' <summary>Text of the words whose centre lies in the area (caller's units and origin; top is the area's upper edge).</summary>
    Public Function GetPageTextArea(left As Single, top As Single, width As Single, height As Single) As String
        Dim x0 = left * U, x1 = (left + width) * U
        Dim y1 As Double
        Try
            y1 = If(_origin = PdfOrigin.PdfOriginTopLeft, PageHeightPt() - top * U, top * U)
        Catch ex As Exception
            _stat = GdPictureStatus.WrongState
            Return ""
        End Try
        Return TextIn(New Pig.Core.PdfRectangle(x0, y1 - height * U, x1, y1))
    End Function

    ''' <summary>Words (of the area, or all) in reading order: lines from top to bottom, words left to right.</summary>
    Private Function TextIn(area As Pig.Core.PdfRectangle?) As String
        Try
            Dim words = PigPage().GetWords().Where(Function(w) Not String.IsNullOrWhiteSpace(w.Text)).ToList()
            If area.HasValue Then
                Dim a = area.Value
                words = words.Where(Function(w)
                                        Dim cx = (w.BoundingBox.Left + w.BoundingBox.Right) / 2, cy = (w.BoundingBox.Bottom + w.BoundingBox.Top) / 2
                                        Return cx >= a.Left AndAlso cx <= a.Right AndAlso cy >= a.Bottom AndAlso cy <= a.Top
                                    End Function).ToList()
            End If
            Dim lines As New List(Of List(Of Pig.Content.Word))
            For Each w In words.OrderByDescending(Function(x) x.BoundingBox.Bottom)
                Dim h = Math.Max(1.0, w.BoundingBox.Height)
                Dim line = lines.FirstOrDefault(Function(l) Math.Abs(l(0).BoundingBox.Bottom - w.BoundingBox.Bottom) < h / 2)
                If line Is Nothing Then line = New List(Of Pig.Content.Word) : lines.Add(line)
                line.Add(w)
            Next
            _stat = GdPictureStatus.OK
            Return String.Join(vbCrLf, lines.Select(Function(l) String.Join(" ", l.OrderBy(Function(w) w.BoundingBox.Left).Select(Function(w) w.Text))))
        Catch ex As Exception
            _stat = If(_bytes Is Nothing AndAlso _doc Is Nothing, GdPictureStatus.WrongState, GdPictureStatus.GenericError)
            Return ""
        End Try
    End Function

    ''' <summary>Rotation of most of the page's letters: 0, 90, 180 or 270.</summary>
    Public Function GuessPageTextRotation() As Integer
        Try
            Dim dirs = PigPage().Letters.GroupBy(Function(l) l.TextOrientation).OrderByDescending(Function(g) g.Count()).Select(Function(g) g.Key).ToList()
            _stat = GdPictureStatus.OK
            If dirs.Count = 0 Then Return 0
            Select Case dirs(0)
                Case Pig.Content.TextOrientation.Rotate90 : Return 90
                Case Pig.Content.TextOrientation.Rotate180 : Return 180
                Case Pig.Content.TextOrientation.Rotate270 : Return 270
                Case Else : Return 0
            End Select
        Catch ex As Exception
            _stat = GdPictureStatus.WrongState
            Return 0
        End Try
    End Function

    ' ---- rendering ----
    Public Function RenderPageToGdPictureImage(dpi As Single, renderFormFields As Boolean, Optional pixelFormat As Integer = 0) As Integer
        Try
            Dim b = PdfWriterHelp.RenderPage(Bytes(), _page - 1, dpi)
            _stat = GdPictureStatus.OK
            Return ImageStore.AddBitmap(b, 24)
        Catch ex As DllNotFoundException
            _stat = GdPictureStatus.UnsupportedFeature
        Catch ex As Exception
            _stat = If(_bytes Is Nothing, GdPictureStatus.WrongState, GdPictureStatus.GenericError)
        End Try
        Return 0
    End Function

    Public Function RenderPageToGdPictureImageEx(dpi As Single, renderFormFields As Boolean, Optional pixelFormat As Integer = 0) As Integer
        Return RenderPageToGdPictureImage(dpi, renderFormFields, pixelFormat)
    End Function

    ' ---- OCR into the text layer ----
    ''' <summary>Tesseract codes for a language argument ("eng", "deu+eng" or OCRLanguage names).</summary>
    Friend Shared Function LanguageCodes(lang As String) As IEnumerable(Of String)
        Return If(lang, "eng").Split({"+"c, ","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries).Select(
            Function(x)
                Dim l As OCRLanguage
                If x.Length > 3 AndAlso [Enum].TryParse(x, True, l) Then Return OcrLanguageCodes.TesseractCode(l)
                Return x.ToLowerInvariant()
            End Function)
    End Function

    ''' <summary>Renders the current page, OCRs it and lays the recognised text invisibly over the page.</summary>
    Public Function OcrPage(language As String, resourceFolder As String, whitelist As String, dpi As Single) As GdPictureStatus
        Return OcrPageCore(language, resourceFolder, whitelist, dpi, 0)
    End Function

    Private Function OcrPageCore(language As String, resourceFolder As String, whitelist As String, dpi As Single, timeoutMs As Integer) As GdPictureStatus
        If _doc Is Nothing Then _stat = GdPictureStatus.WrongState : Return _stat
        Dim dataDir = Tesseract.DataDir(resourceFolder)
        Dim langs = Tesseract.Languages(LanguageCodes(language), dataDir)
        If langs Is Nothing Then _stat = GdPictureStatus.OCRFailed : Return _stat
        Dim outcome As OcrOutcome
        Try
            Using b = PdfWriterHelp.RenderPage(Bytes(), _page - 1, If(dpi > 0, dpi, 300))
                outcome = Tesseract.Recognize(b, langs, 3, whitelist, dataDir, True, timeoutMs)
            End Using
        Catch ex As Exception
            _stat = GdPictureStatus.GenericError
            Return _stat
        End Try
        If outcome.Status <> GdPictureStatus.OK Then _stat = outcome.Status : Return _stat
        Return Run(Sub()
                       Using form = XPdfForm.FromStream(New MemoryStream(outcome.Pdf))
                           Dim p = Page
                           Dim w = If(p.Rotate Mod 180 = 0, p.Width.Point, p.Height.Point), h = If(p.Rotate Mod 180 = 0, p.Height.Point, p.Width.Point)
                           Using g = XGraphics.FromPdfPage(p, XGraphicsPdfPageOptions.Append)
                               g.DrawImage(form, 0, 0, w, h)
                           End Using
                       End Using
                       Changed()
                   End Sub)
    End Function

    ''' <summary>OCRs the pages of the range ("*", "1-3", "2,5") that have no text yet.</summary>
    Public Function OcrPages(pageRange As String, threadCount As Integer, language As String, resourceFolder As String, whitelist As String, dpi As Single,
                             Optional mode As OCRMode = OCRMode.FavorAccuracy, Optional timeoutMs As Integer = 0, Optional skipPagesWithText As Boolean = True) As GdPictureStatus
        Dim n = GetPageCount()
        If _stat <> GdPictureStatus.OK Then Return _stat
        Dim pages As New List(Of Integer)
        Try
            For Each part In If(pageRange, "*").Split(","c)
                Dim s = part.Trim()
                If s = "*" OrElse s = "" Then
                    pages.AddRange(Enumerable.Range(1, n))
                ElseIf s.Contains("-") Then
                    Dim ab = s.Split("-"c)
                    Dim a = CInt(ab(0)), b = If(ab(1).Trim() = "" OrElse ab(1).Trim() = "*", n, CInt(ab(1)))
                    pages.AddRange(Enumerable.Range(a, Math.Max(0, b - a + 1)))
                Else
                    pages.Add(CInt(s))
                End If
            Next
        Catch ex As Exception
            _stat = GdPictureStatus.InvalidParameter
            Return _stat
        End Try
        Dim keep = _page
        For Each p In pages.Distinct().Where(Function(x) x >= 1 AndAlso x <= n)
            _page = p
            If skipPagesWithText AndAlso PageHasText() Then Continue For
            If OcrPageCore(language, resourceFolder, whitelist, dpi, timeoutMs) <> GdPictureStatus.OK Then
                Dim s = _stat
                _page = keep
                _stat = s
                Return s
            End If
        Next
        _page = If(keep < 1, 1, keep)
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDocument()
    End Sub
End Class
