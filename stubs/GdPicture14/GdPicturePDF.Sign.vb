' Stand-in for the imaging SDK's GdPicturePDF signing, form fields and printing: signatures through
' PDFsharp's DigitalSignatureHandler with a PKCS#12/PFX certificate (PKCS#7 detached), reading signature
' fields from the AcroForm, printing through System.Drawing.Printing on pages rendered by pdfium.
Imports System.Drawing.Printing
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Signatures

Partial Public Class GdPicturePDF
    Private _cert As X509Certificate2
    Private _sigSigner As String = "", _sigReason As String = "", _sigLocation As String = "", _sigContact As String = ""
    Private _sigRect As XRect = XRect.Empty
    Private _sigPage As Integer
    Private _sigHash As PdfSignatureHash = PdfSignatureHash.PdfSignatureSha256
    Private _sigLevel As PdfSignatureCertificationLevel = PdfSignatureCertificationLevel.PdfSignatureNoCertification
    Private _sigTsa As Uri
    Private _sigText As String = ""
    Private _sigStamp As String
    Private _sigValidationMark As Boolean

    ''' <summary>Loads the signing certificate with its private key (a PKCS#12/PFX file and its password).</summary>
    Public Function SetSignatureCertificatePEM(certificatePath As String, password As String) As GdPictureStatus
        Return Run(Sub()
                       Dim c As New X509Certificate2(File.ReadAllBytes(certificatePath), password, X509KeyStorageFlags.Exportable)
                       If Not c.HasPrivateKey Then Throw New ArgumentException("certificate without private key")
                       _cert = c
                   End Sub, False)
    End Function

    Public Function SetSignatureInfo(signerName As String, reason As String, location As String, contactInfo As String) As GdPictureStatus
        _sigSigner = If(signerName, "") : _sigReason = If(reason, "") : _sigLocation = If(location, "") : _sigContact = If(contactInfo, "")
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    ''' <summary>Visible signature box on the current page (caller's units and origin).</summary>
    Public Function SetSignaturePos(left As Single, top As Single, width As Single, height As Single) As GdPictureStatus
        Return Run(Sub()
                       If width <= 0 OrElse height <= 0 Then Throw New ArgumentException("size")
                       _sigRect = ToTopLeftRect(left, top, width, height)
                       _sigPage = _page
                   End Sub)
    End Function

    ''' <summary>
    ''' This stub ignores the font, size, colour, alignment and right-to-left arguments and draws no
    ''' text, whereas GdPicture draws this text inside the visible signature box; here the text only
    ''' replaces the reason written into the signature when signing.
    ''' </summary>
    Public Function SetSignatureText(text As String, fontName As String, fontSize As Single, color As Color, hAlign As TextAlignment, vAlign As TextAlignment, rightToLeft As Boolean) As GdPictureStatus
        _sigText = If(text, "")
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    ''' <summary>
    ''' The name is only checked and stored; signing never reads it in this stub, so no stamp image
    ''' appears, unlike GdPicture, which draws the image in the signature box.
    ''' </summary>
    Public Function SetSignatureStampImage(imageResName As String) As GdPictureStatus
        _stat = If(imageResName IsNot Nothing AndAlso _images.ContainsKey(imageResName), GdPictureStatus.OK, GdPictureStatus.InvalidParameter)
        If _stat = GdPictureStatus.OK Then _sigStamp = imageResName
        Return _stat
    End Function

    ''' <summary>
    ''' The flag is stored but never read in this stub, so no validation mark is drawn, unlike
    ''' GdPicture, which adds one to the visible signature when it is set.
    ''' </summary>
    Public Function SetSignatureValidationMark(show As Boolean) As GdPictureStatus
        _sigValidationMark = show
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    ''' <summary>
    ''' The level is stored but signing never passes it on in this stub, so every signature it
    ''' writes is uncertified, unlike GdPicture, which certifies the document at the chosen level.
    ''' </summary>
    Public Function SetSignatureCertificationLevel(level As PdfSignatureCertificationLevel) As GdPictureStatus
        _sigLevel = level
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Public Function SetSignatureHash(hash As PdfSignatureHash) As GdPictureStatus
        _sigHash = hash
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    ''' <summary>
    ''' The user name and password are ignored in this stub, so the timestamp server is called
    ''' without credentials, whereas GdPicture uses them to authenticate to it.
    ''' </summary>
    Public Function SetSignatureTimestampInfo(url As String, userName As String, password As String) As GdPictureStatus
        Try
            _sigTsa = If(String.IsNullOrEmpty(url), Nothing, New Uri(url))
            _stat = GdPictureStatus.OK
        Catch ex As UriFormatException
            _stat = GdPictureStatus.InvalidParameter
        End Try
        Return _stat
    End Function

    ''' <summary>Signs (when a certificate was set) and saves the document.</summary>
    Public Function SaveToFile(filePath As String, mode As PdfSignatureMode, Optional packDocument As Boolean = False) As GdPictureStatus
        If _cert Is Nothing Then _stat = GdPictureStatus.WrongState : Return _stat
        Return Run(Sub()
                       LocalFontResolver.Install()
                       Bytes()
                       Dim digest = If(_sigHash = PdfSignatureHash.SHA384, PdfMessageDigestType.SHA384, If(_sigHash = PdfSignatureHash.SHA512, PdfMessageDigestType.SHA512, PdfMessageDigestType.SHA256))
                       Dim signer As New PdfSharpDefaultSigner(_cert, digest, _sigTsa)
                       Dim opts As New DigitalSignatureOptions With {
                           .ContactInfo = _sigContact, .Location = _sigLocation, .Reason = If(_sigText <> "", _sigText, _sigReason),
                           .AppName = _sigSigner, .PageIndex = Math.Max(0, If(_sigPage > 0, _sigPage, _page) - 1), .Rectangle = _sigRect}
                       DigitalSignatureHandler.ForDocument(_doc, signer, opts)
                       _doc.Save(filePath)
                       _doc = PdfSharp.Pdf.IO.PdfReader.Open(New MemoryStream(File.ReadAllBytes(filePath)), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
                       Changed()
                   End Sub)
    End Function

    ' ---- AcroForm fields ----
    Private Function AcroForm(create As Boolean) As PdfDictionary
        Dim cat = _doc.Internals.Catalog
        Dim af = TryCast(Deref(cat.Elements("/AcroForm")), PdfDictionary)
        If af Is Nothing AndAlso create Then
            af = New PdfDictionary(_doc)
            af.Elements("/Fields") = New PdfArray(_doc)
            _doc.Internals.AddObject(af)
            cat.Elements.SetReference("/AcroForm", af)
        End If
        Return af
    End Function

    Private Function AllFields() As List(Of PdfDictionary)
        Dim l As New List(Of PdfDictionary)
        Dim af = AcroForm(False)
        Dim arr = If(af Is Nothing, Nothing, TryCast(Deref(af.Elements("/Fields")), PdfArray))
        If arr IsNot Nothing Then CollectFields(arr, l)
        Return l
    End Function

    Private Shared Sub CollectFields(arr As PdfArray, l As List(Of PdfDictionary))
        For Each it In arr.Elements
            Dim d = TryCast(Deref(it), PdfDictionary)
            If d Is Nothing Then Continue For
            l.Add(d)
            Dim kids = TryCast(Deref(d.Elements("/Kids")), PdfArray)
            If kids IsNot Nothing Then CollectFields(kids, l)
        Next
    End Sub

    Private Function SignedFields() As List(Of PdfDictionary)
        Return AllFields().Where(Function(f) f.Elements.GetName("/FT") = "/Sig" AndAlso TypeOf Deref(f.Elements("/V")) Is PdfDictionary).ToList()
    End Function

    ''' <summary>Adds a widget field (the given type and entries) to the current page and the AcroForm.</summary>
    Private Function AddField(fieldType As String, name As String, left As Single, top As Single, width As Single, height As Single) As PdfDictionary
        Dim r = ToTopLeftRect(left, top, width, height)
        Dim ph = Page.Height.Point
        Dim f As New PdfDictionary(_doc)
        f.Elements.SetName("/Type", "/Annot")
        f.Elements.SetName("/Subtype", "/Widget")
        f.Elements.SetName("/FT", fieldType)
        f.Elements.SetString("/T", If(name, ""))
        f.Elements.SetInteger("/F", 4)
        Dim rect As New PdfArray(_doc)
        For Each v In {r.Left, ph - r.Bottom, r.Right, ph - r.Top}
            rect.Elements.Add(New PdfReal(v))
        Next
        f.Elements("/Rect") = rect
        f.Elements.SetReference("/P", Page)
        _doc.Internals.AddObject(f)
        Dim annots = TryCast(Deref(Page.Elements("/Annots")), PdfArray)
        If annots Is Nothing Then annots = New PdfArray(_doc) : Page.Elements("/Annots") = annots
        annots.Elements.Add(f.Reference)
        CType(Deref(AcroForm(True).Elements("/Fields")), PdfArray).Elements.Add(f.Reference)
        Return f
    End Function

    Public Function AddSignatureFormField(left As Single, top As Single, width As Single, height As Single, fieldName As String) As GdPictureStatus
        Return Run(Sub()
                       AddField("/Sig", fieldName, left, top, width, height)
                       AcroForm(True).Elements.SetInteger("/SigFlags", 1)
                       Changed()
                   End Sub)
    End Function

    ''' <summary>A text field showing text in the font size and colour given (the viewer draws it: NeedAppearances).</summary>
    Public Function AddTextFormField(left As Single, top As Single, width As Single, height As Single, fieldName As String, text As String, multiLine As Boolean,
                                     fontResName As String, fontSize As Single, red As Byte, green As Byte, blue As Byte) As GdPictureStatus
        Return Run(Sub()
                       Dim f = AddField("/Tx", fieldName, left, top, width, height)
                       f.Elements.SetString("/V", If(text, ""))
                       If multiLine Then f.Elements.SetInteger("/Ff", 4096)
                       f.Elements.SetString("/DA", String.Format(Globalization.CultureInfo.InvariantCulture, "/Helv {0} Tf {1:0.###} {2:0.###} {3:0.###} rg", fontSize, red / 255.0, green / 255.0, blue / 255.0))
                       Dim af = AcroForm(True)
                       af.Elements("/NeedAppearances") = New PdfBoolean(True)
                       If Not af.Elements.ContainsKey("/DR") Then
                           Dim helv As New PdfDictionary(_doc)
                           helv.Elements.SetName("/Type", "/Font") : helv.Elements.SetName("/Subtype", "/Type1") : helv.Elements.SetName("/BaseFont", "/Helvetica")
                           Dim fonts As New PdfDictionary(_doc) : fonts.Elements("/Helv") = helv
                           Dim dr As New PdfDictionary(_doc) : dr.Elements("/Font") = fonts
                           af.Elements("/DR") = dr
                       End If
                       Changed()
                   End Sub)
    End Function

    Public Function GetSignatureCount() As Integer
        Dim n = 0
        Run(Sub() n = SignedFields().Count)
        Return n
    End Function

    ''' <summary>Properties of the 0-based signature: field, signer data, box, page, certification, modification since signing, and what its CMS holds.</summary>
    Public Function GetSignatureProperties(index As Integer, ByRef fieldName As String, ByRef signerName As String, ByRef reason As String, ByRef location As String, ByRef contactInfo As String,
                                           ByRef left As Single, ByRef top As Single, ByRef width As Single, ByRef height As Single, ByRef pageNo As Integer,
                                           ByRef isCertified As Boolean, ByRef modifiedSinceSigning As Boolean, ByRef fieldValue As String, ByRef hashAlgorithm As String,
                                           ByRef certValidTo As DateTime, ByRef signingTime As DateTime, ByRef subFilter As String, ByRef encoding As Integer,
                                           ByRef certValidFrom As DateTime, ByRef level As PdfSignatureCertificationLevel) As GdPictureStatus
        Dim f As PdfDictionary = Nothing, v As PdfDictionary = Nothing
        Dim found = Run(Sub()
                            f = SignedFields()(index)
                            v = CType(Deref(f.Elements("/V")), PdfDictionary)
                        End Sub)
        If found <> GdPictureStatus.OK Then Return found
        fieldName = f.Elements.GetString("/T")
        signerName = v.Elements.GetString("/Name") : reason = v.Elements.GetString("/Reason")
        location = v.Elements.GetString("/Location") : contactInfo = v.Elements.GetString("/ContactInfo")
        subFilter = v.Elements.GetName("/SubFilter") : fieldValue = subFilter : encoding = 0
        signingTime = ParsePdfDate(v.Elements.GetString("/M"))
        Dim rect = TryCast(Deref(f.Elements("/Rect")), PdfArray)
        pageNo = 0
        For p = 0 To _doc.PageCount - 1
            Dim annots = TryCast(Deref(_doc.Pages(p).Elements("/Annots")), PdfArray)
            If annots IsNot Nothing AndAlso annots.Elements.Any(Function(a) Deref(a) Is f) Then pageNo = p + 1 : Exit For
        Next
        If rect IsNot Nothing AndAlso rect.Elements.Count = 4 Then
            Dim nums = rect.Elements.Select(Function(e) Double.Parse(Deref(e).ToString().Replace(",", "."), Globalization.CultureInfo.InvariantCulture)).ToArray()
            Dim ph = If(pageNo > 0, _doc.Pages(pageNo - 1).Height.Point, 0)
            left = CSng(nums(0) / U) : width = CSng((nums(2) - nums(0)) / U) : height = CSng((nums(3) - nums(1)) / U)
            top = CSng(If(_origin = PdfOrigin.PdfOriginTopLeft, (ph - nums(3)) / U, nums(3) / U))
        End If
        Dim perms = TryCast(Deref(_doc.Internals.Catalog.Elements("/Perms")), PdfDictionary)
        isCertified = perms IsNot Nothing AndAlso perms.Elements.ContainsKey("/DocMDP")
        level = If(isCertified, PdfSignatureCertificationLevel.PdfSignatureCertifiedNoChangesAllowed, PdfSignatureCertificationLevel.PdfSignatureNoCertification)
        Dim br = TryCast(Deref(v.Elements("/ByteRange")), PdfArray)
        If br IsNot Nothing AndAlso br.Elements.Count = 4 AndAlso _bytes IsNot Nothing Then
            Dim c = CLng(Deref(br.Elements(2)).ToString()), d = CLng(Deref(br.Elements(3)).ToString())
            modifiedSinceSigning = c + d < _bytes.Length
        End If
        hashAlgorithm = "" : certValidFrom = Nothing : certValidTo = Nothing
        Try
            Dim contents = TryCast(Deref(v.Elements("/Contents")), PdfString)
            If contents IsNot Nothing Then
                Dim cms As New SignedCms()
                cms.Decode(Text.Encoding.GetEncoding(28591).GetBytes(contents.Value).Reverse().SkipWhile(Function(b) b = 0).Reverse().ToArray())
                Dim si = cms.SignerInfos(0)
                hashAlgorithm = If(si.DigestAlgorithm.FriendlyName, si.DigestAlgorithm.Value)
                If si.Certificate IsNot Nothing Then
                    certValidFrom = si.Certificate.NotBefore : certValidTo = si.Certificate.NotAfter
                    If signerName = "" Then signerName = si.Certificate.GetNameInfo(X509NameType.SimpleName, False)
                End If
            End If
        Catch ex As Exception
            ' the CMS could not be read: its fields stay empty
        End Try
        _stat = GdPictureStatus.OK
        Return _stat
    End Function

    Private Shared Function ParsePdfDate(s As String) As DateTime
        Dim m = Text.RegularExpressions.Regex.Match(If(s, ""), "D?:?(\d{4})(\d{2})?(\d{2})?(\d{2})?(\d{2})?(\d{2})?")
        If Not m.Success Then Return Nothing
        Dim g = Function(i As Integer, def As Integer) If(m.Groups(i).Success, CInt(m.Groups(i).Value), def)
        Return New DateTime(g(1, 1), g(2, 1), g(3, 1), g(4, 0), g(5, 0), g(6, 0))
    End Function

    ' ---- printing ----
    Private _printCopies As Short = 1
    Private _printFrom As Integer, _printTo As Integer
    Private _printColor As PrinterColorMode = PrinterColorMode.PrinterColorModeColor
    Private _printDuplex As Duplex = Duplex.Default
    Private _printer As String
    Private _printAutoRotate As Boolean = True

    ''' <summary>
    ''' The setting is stored but PrintFit never reads it in this stub, so pages are never turned to
    ''' match the paper, unlike GdPicture's automatic rotation when it is on.
    ''' </summary>
    Public Sub PrintSetAutoRotation(autoRotate As Boolean)
        _printAutoRotate = autoRotate
    End Sub
    Public Sub PrintSetCopies(copies As Short)
        _printCopies = copies
    End Sub
    Public Sub PrintSetFromToPage(fromPage As Integer, toPage As Integer)
        _printFrom = fromPage : _printTo = toPage
    End Sub
    Public Sub PrintSetColorMode(mode As PrinterColorMode)
        _printColor = mode
    End Sub
    Public Sub PrintSetDuplexMode(mode As Duplex)
        _printDuplex = mode
    End Sub
    Public Sub PrintSetActivePrinter(printerName As String)
        _printer = printerName
    End Sub

    ''' <summary>"Landscape" when the current page is wider than high, else "Portrait".</summary>
    Public Function PrintGetOrientation() As String
        Try
            Return If(PageWidthPt() > PageHeightPt(), "Landscape", "Portrait")
        Catch ex As Exception
            Return "Portrait"
        End Try
    End Function

    Public Function Print() As GdPictureStatus
        Return PrintFit()
    End Function

    ''' <summary>Prints the pages (rendered at 200 dpi) fitted to the paper; without a printer the status is PrintingError.</summary>
    Public Function PrintFit() As GdPictureStatus
        Dim pdf As Byte()
        Dim n = GetPageCount()
        If _stat <> GdPictureStatus.OK Then Return _stat
        Try
            pdf = Bytes()
            Dim first = If(_printFrom > 0, _printFrom, 1), last = If(_printTo > 0, Math.Min(_printTo, n), n)
            Dim current = first
            Using pd As New PrintDocument
                If Not String.IsNullOrEmpty(_printer) Then pd.PrinterSettings.PrinterName = _printer
                If Not pd.PrinterSettings.IsValid Then _stat = GdPictureStatus.PrintingError : Return _stat
                pd.PrinterSettings.Copies = _printCopies
                pd.PrinterSettings.Duplex = _printDuplex
                pd.DefaultPageSettings.Color = _printColor = PrinterColorMode.PrinterColorModeColor
                AddHandler pd.PrintPage, Sub(s, e)
                                             Using b = PdfWriterHelp.RenderPage(pdf, current - 1, 200)
                                                 Dim area = e.MarginBounds
                                                 Dim f = Math.Min(area.Width / CDbl(b.Width), area.Height / CDbl(b.Height))
                                                 e.Graphics.DrawImage(b, area.Left, area.Top, CInt(b.Width * f), CInt(b.Height * f))
                                             End Using
                                             current += 1
                                             e.HasMorePages = current <= last
                                         End Sub
                pd.Print()
            End Using
            _stat = GdPictureStatus.OK
        Catch ex As Exception
            _stat = GdPictureStatus.PrintingError
        End Try
        Return _stat
    End Function
End Class
