Imports System.IO
Imports System.Text.RegularExpressions
Imports pelvozo.logging
Imports zalratec

''' <summary>
''' Groups shared routines around GdPicture14 objects and keeps no fields or shared state, so every
''' call opens its own PDF, imaging or OCR object from a file path and releases it before returning.
''' Results travel in OperationalResult(Of String): Success with Result for usable text, HasError
''' with ResultMessage for a handled failure, and HasException with ExceptionMessage when a Catch
''' ran. The higher routines are built by chaining the lower ones: they copy or convert to a
''' temporary PDF, add a text layer by OCR where needed, then read text from that layer.
''' </summary>
Public Class OCR_routines
    ''' <summary>
    ''' Registers the key through LicenseManager.RegisterKEY. Only an exception counts as failure
    ''' here: it becomes HasException plus the exception's message, and Success stays unset. On a
    ''' normal return Success is True and Result is left empty.
    ''' </summary>
    Public Shared Function LicenseGD() As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim apiKey As String = "YOUR-GDPICTURE-LICENSE-KEY"
        Try
            Dim lic As New GdPicture14.LicenseManager
            lic.RegisterKEY(apiKey)
            result1.Success = True
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = ex.Message
        End Try
        Return result1
    End Function
    ''' <summary>
    ''' Loads the PDF and reports through Result whether the page that is current after loading
    ''' already carries a text layer. When loading fails, Result is never set and HasError carries
    ''' the status name; an exception only sets HasException with a fixed message.
    ''' </summary>
    Public Shared Function PDFhasText(FileToProcess) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "PDFhasText"
        Dim gdFile As New GdPicture14.GdPicturePDF
        Try
            Dim stat As GdPicture14.GdPictureStatus = GdPicture14.GdPictureStatus.OK
            stat = gdFile.LoadFromFile(FileToProcess, False)
            If stat = GdPicture14.GdPictureStatus.OK Then
                result1.Success = True
                ' PageHasText is a Boolean stored into a String field, so callers receive the text
                ' "True" or "False". The GetFileText routines test exactly that text: the first
                ' overload converts it back with CBool, and the others compare it with "True".
                result1.Result = gdFile.PageHasText
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": The file can't be loaded. Error: " + stat.ToString
            End If
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: Routine PDFhasText has an exception."
            gdFile.Dispose()
        End Try
        gdFile.Dispose()
        Return result1
    End Function
    ''' <summary>
    ''' Reads the text inside one rectangular zone. PDF and .tmp files are read from their existing
    ''' text layer without OCR. Any other file is treated as an image and passed page by page to
    ''' OCR_Zone_Tif, the only place where the language, whitelist, context and dictionary-folder
    ''' parameters are used. ActualPage is either a page number or one of the sentinels 999999 and
    ''' 999998, each with its own branch. Text from every branch goes through the same chain in the
    ''' same order: CR+LF replacement, blank removal, then optional regex extraction through
    ''' TextExtraction.
    ''' </summary>
    Public Shared Function ReadZone(ByVal MyFile As String, ByVal Zones As String, ByVal ActualPage As Integer, ByVal OCRZoneLanguage As String,
                                    ByVal DeleteBlanks As Boolean, ByVal DeleteCR As Boolean, Optional ByVal CharWhiteList As String = "", Optional ByVal RegExPattern As String = "", Optional ByVal RegExGroup As String = "", Optional ByVal OcrContext As String = "Document", Optional ByVal PathToOcrDictionarys As String = "C:\it-scom\ipa-suite\dict\") As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim count_Success As Integer
        count_Success = 1
        ''Zones in xmin, ymin, xmax und ymax tuereilen
        Dim qxmin As Single
        Dim qymin As Single
        Dim qxmax As Single
        Dim qymax As Single
        ' Zones must have the form "xmin~ymin~xmax~ymax" split on the tilde. For example,
        ' "1.5~0.5~4~1" gives qxmin 1.5, qymin 0.5, qxmax 4 and qymax 1. The parts are converted
        ' to Single implicitly, so the decimal separator follows the current culture. These lines
        ' run before the Try, so a zone with fewer than four parts, or a part that is not a
        ' number, throws straight to the caller instead of being reported in result1.
        Dim tempzone() As String = Zones.Split("~"c)
        qxmin = tempzone(0)
        qymin = tempzone(1)
        qxmax = tempzone(2)
        qymax = tempzone(3)
        Try
            ' The extension test ignores case and treats ".tmp" like ".pdf". The GetFileText
            ' routines rely on this: they pass a Path.GetTempFileName path, which ends in .tmp,
            ' and that path must still reach the PDF text-layer branch.
            If Path.GetExtension(MyFile).ToLower = ".pdf" Or Path.GetExtension(MyFile).ToLower = ".tmp" Then
                Dim gdFile As New GdPicture14.GdPicturePDF
                Dim stat As GdPicture14.GdPictureStatus = GdPicture14.GdPictureStatus.OK
                stat = gdFile.LoadFromFile(MyFile, True)
                If stat = GdPicture14.GdPictureStatus.OK Then
                    Dim pdfText As String
                    If Zones <> "" Then
                        ' With 999999 the loop visits every page, but reads a page only while
                        ' pdfText is still empty. The result is therefore the first page whose
                        ' zone text is non-empty after cleanup and regex extraction. For example,
                        ' if page 1 yields "" and page 2 yields "INV 42", DeleteBlanks gives
                        ' "INV42" and pages 3 onward are not read. If no page produces text, or
                        ' the regex never matches, the result is "" and Success is still True.
                        If ActualPage = 999999 Then ''Aufgefächerte PDF's
                            pdfText = ""
                            For hs = 1 To gdFile.GetPageCount
                                If pdfText = "" Then
                                    gdFile.SelectPage(hs)
                                    pdfText = gdFile.GetPageTextArea(qxmin, qymin, qxmax, qymax)
                                    ' DeleteCR replaces only the CR+LF pair with a space, so a
                                    ' lone LF or CR stays. Blank removal runs afterwards, so with
                                    ' both on, line breaks vanish entirely: "AB 12\r\nCD" becomes
                                    ' "AB 12 CD" and then "AB12CD". The regex sees this cleaned
                                    ' text, so patterns must be written for it.
                                    If DeleteCR = True Then
                                        pdfText = pdfText.Replace(vbCrLf, " ")
                                    End If
                                    If DeleteBlanks = True Then
                                        pdfText = pdfText.Replace(" ", "")
                                    End If
                                    If RegExPattern <> "" Then
                                        pdfText = TextExtraction(pdfText, RegExPattern, RegExGroup)
                                    End If
                                End If
                            Next
                            result1.Success = True
                            result1.Result = pdfText
                        ElseIf ActualPage = 999998 Then ''Bei PDF's immer vom letzen Blatt auslesen
                            pdfText = gdFile.GetPageTextArea(qxmin, qymin, qxmax, qymax)
                            If DeleteCR = True Then
                                pdfText = pdfText.Replace(vbCrLf, " ")
                            End If
                            If DeleteBlanks = True Then
                                pdfText = pdfText.Replace(" ", "")
                            End If
                            If RegExPattern <> "" Then
                                pdfText = TextExtraction(pdfText, RegExPattern, RegExGroup)
                            End If
                            result1.Success = True
                            result1.Result = pdfText
                        Else
                            ' An explicit page number selects that page and lets GdPicture guess
                            ' the text rotation before the zone is read. This is the only PDF
                            ' branch that calls GuessPageTextRotation. Pages are numbered from 1,
                            ' as in the loop above.
                            gdFile.SelectPage(ActualPage)
                            gdFile.GuessPageTextRotation()
                            pdfText = gdFile.GetPageTextArea(qxmin, qymin, qxmax, qymax)
                            If DeleteCR = True Then
                                pdfText = pdfText.Replace(vbCrLf, " ")
                            End If
                            If DeleteBlanks = True Then
                                pdfText = pdfText.Replace(" ", "")
                            End If
                            If RegExPattern <> "" Then
                                pdfText = TextExtraction(pdfText, RegExPattern, RegExGroup)
                            End If
                            result1.Success = True
                            result1.Result = pdfText
                        End If
                    Else
                        result1.HasError = True
                        result1.ResultMessage = "Es wurde keine Zone markiert."
                    End If
                    gdFile.CloseDocument()
                Else
                    result1.HasError = True
                    result1.ResultMessage = "Loading temporary file status: " & stat.ToString
                    Return result1
                End If
            Else

                ' The GdPictureImaging object opened here supplies only the page count and the
                ' status check. The OCR itself is done by OCR_Zone_Tif, which reopens the file by
                ' path on every call and always runs in "quality" mode. OCR_Zone_Tif multiplies
                ' the zone values by the page's horizontal resolution, so they act as inches at
                ' that resolution. The third and fourth zone values fill the width and height
                ' slots of its SetROI call.
                Dim imaging As New GdPicture14.GdPictureImaging()
                If Zones <> "" Then
                    Dim imageID As Integer = imaging.CreateGdPictureImageFromFile(MyFile)
                    ' For 999999 the OCR text of every page is appended with no separator, and
                    ' pages whose OCR reports an error or exception are skipped without a message.
                    ' Cleanup and regex run once on the joined text, so a pattern can match across
                    ' page boundaries. Success needs both a passing imaging status and some
                    ' collected text. Otherwise HasError is set and the status name goes into
                    ' Result, not ResultMessage.
                    If ActualPage = 999999 Then
                        Dim alltexts As String = ""
                        For hs = 1 To imaging.GetPageCount(imageID)
                            imaging.SelectPage(imageID, hs)
                            Dim horiz As Int32 = CInt(imaging.GetHorizontalResolution(imageID))
                            Dim ergebnis As OperationalResult(Of String)
                            ' Each page result already has its final CR+LF trimmed by
                            ' OCR_Zone_Tif. Pages that read "ABC" and "DEF" therefore join to
                            ' "ABCDEF".
                            ergebnis = OCR_Zone_Tif(MyFile, PathToOcrDictionarys, OCRZoneLanguage, OcrContext, CharWhiteList, hs, qxmin, qymin, qxmax, qymax, "quality")
                            If Not ergebnis.HasError And Not ergebnis.HasException Then
                                alltexts &= ergebnis.Result
                            End If
                        Next
                        If imaging.GetStat = 0 And alltexts <> "" Then
                            If DeleteCR = True Then
                                alltexts = alltexts.Replace(vbCrLf, " ")
                            End If
                            If DeleteBlanks = True Then
                                alltexts = alltexts.Replace(" ", "")
                            End If
                            If RegExPattern <> "" Then
                                alltexts = TextExtraction(alltexts, RegExPattern, RegExGroup)
                            End If
                            result1.Success = True
                            result1.Result = alltexts
                            count_Success = count_Success + 1
                        Else
                            result1.HasError = True
                            result1.Result = imaging.GetStat.ToString
                        End If
                    ElseIf ActualPage = 999998 Then ''Bei PDF's immer vom letzen Blatt auslesen
                        ' For 999998 the last image page, numbered by GetPageCount, is recognized.
                        ' Unlike the all-pages branch, an empty OCR result still counts as success
                        ' here: only the imaging status decides between Success and HasError.
                        Dim pages As Integer = imaging.GetPageCount(imageID)
                        imaging.SelectPage(imageID, pages)
                        Dim horiz As Int32 = CInt(imaging.GetHorizontalResolution(imageID))
                        Dim alltexts As String = ""
                        Dim ergebnis As OperationalResult(Of String)
                        ergebnis = OCR_Zone_Tif(MyFile, PathToOcrDictionarys, OCRZoneLanguage, OcrContext, CharWhiteList, pages, qxmin, qymin, qxmax, qymax, "quality")
                        If Not ergebnis.HasError And Not ergebnis.HasException Then
                            alltexts = ergebnis.Result
                        End If
                        If imaging.GetStat = 0 Then
                            If DeleteCR = True Then
                                alltexts = alltexts.Replace(vbCrLf, " ")
                            End If
                            If DeleteBlanks = True Then
                                alltexts = alltexts.Replace(" ", "")
                            End If
                            If RegExPattern <> "" Then
                                alltexts = TextExtraction(alltexts, RegExPattern, RegExGroup)
                            End If
                            result1.Success = True
                            result1.Result = alltexts
                            count_Success = count_Success + 1
                        Else
                            result1.HasError = True
                            result1.Result = imaging.GetStat.ToString
                        End If
                    Else
                        ' The explicit page number is passed unchanged to OCR_Zone_Tif, which
                        ' selects it with TiffSelectPage. The success rules are the same as in the
                        ' 999998 branch.
                        imaging.SelectPage(imageID, ActualPage)
                        Dim horiz As Int32 = CInt(imaging.GetHorizontalResolution(imageID))
                        Dim alltexts As String = ""
                        Dim ergebnis As OperationalResult(Of String)
                        ergebnis = OCR_Zone_Tif(MyFile, PathToOcrDictionarys, OCRZoneLanguage, OcrContext, CharWhiteList, ActualPage, qxmin, qymin, qxmax, qymax, "quality")
                        If Not ergebnis.HasError And Not ergebnis.HasException Then
                            alltexts = ergebnis.Result
                        End If
                        If imaging.GetStat = 0 Then
                            If DeleteCR = True Then
                                alltexts = alltexts.Replace(vbCrLf, " ")
                            End If
                            If DeleteBlanks = True Then
                                alltexts = alltexts.Replace(" ", "")
                            End If
                            If RegExPattern <> "" Then
                                alltexts = TextExtraction(alltexts, RegExPattern, RegExGroup)
                            End If
                            result1.Success = True
                            result1.Result = alltexts
                            count_Success = count_Success + 1
                        Else
                            result1.HasError = True
                            result1.Result = imaging.GetStat.ToString
                        End If
                    End If
                    ' Releases the image handle created at the start of every zone branch. The
                    ' no-zone branch below never creates one.
                    imaging.ReleaseGdPictureImage(imageID)
                Else
                    result1.HasError = True
                    result1.ResultMessage = "Es wurde keine Zone markiert."
                End If
            End If

        Catch ex As Exception
        End Try
        ' The Catch above is empty, so after an exception the method still returns here. result1
        ' then carries only the flags that were set before the throw.
        Return result1
    End Function
    ''' <summary>
    ''' Applies a regex and returns either the whole first match or one group of it. groups goes to
    ''' Groups(String), which accepts a group name or a number written as text. For "Invoice No
    ''' 12345" with pattern "No (\d+)", groups "" gives "No 12345" and groups "1" gives "12345". No
    ''' match, or a group that doesn't exist, gives "". An invalid pattern throws inside
    ''' Regex.Match; the Catch then shows the message in a MsgBox, which waits for a user, and
    ''' returns "".
    ''' </summary>
    Public Shared Function TextExtraction(ByVal str As String, ByVal pattern As String, Optional ByVal groups As String = "") As String
        Dim result As String = ""
        Try
            Dim match2 As Match = Regex.Match(str, pattern)
            If groups = "" Then
                If match2.Success Then
                    result = match2.Value
                End If
            Else
                If match2.Success Then
                    result = match2.Groups(groups).Value
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Reads the existing text layer of one page inside a rectangle, with no OCR, so a scanned page
    ''' without text returns "" with Success True. The four numbers go unchanged to GetPageTextArea
    ''' in the document's current measurement unit, because this routine sets none. The parameters
    ''' are untyped, so they arrive as Object and are converted late-bound on the GdPicture calls.
    ''' </summary>
    Public Shared Function Zone_sPDF(FileToProcess, page, left, top, width, height) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "Zone_sPDF"
        Dim gdFile As New GdPicture14.GdPicturePDF
        Try
            Dim stat As GdPicture14.GdPictureStatus = GdPicture14.GdPictureStatus.OK
            stat = gdFile.LoadFromFile(FileToProcess, False)
            If stat = GdPicture14.GdPictureStatus.OK Then
                gdFile.SelectPage(page)
                result1.Success = True
                result1.Result = gdFile.GetPageTextArea(left, top, width, height)
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": The file can't be loaded. Error: " + stat.ToString
            End If
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: Routine Zone_sPDF has an exception."
            gdFile.Dispose()
        End Try
        gdFile.Dispose()
        Return result1
    End Function
    ''' <summary>
    ''' Loads the file and selects the page like the rectangle overload, but returns the whole text
    ''' layer of that page through GetPageText.
    ''' </summary>
    Public Shared Function Zone_sPDF(FileToProcess, page) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "Zone_sPDF"
        Dim gdFile As New GdPicture14.GdPicturePDF
        Try
            Dim stat As GdPicture14.GdPictureStatus = GdPicture14.GdPictureStatus.OK
            stat = gdFile.LoadFromFile(FileToProcess, False)
            If stat = GdPicture14.GdPictureStatus.OK Then
                gdFile.SelectPage(page)
                result1.Success = True
                result1.Result = gdFile.GetPageText
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": The file can't be loaded. Error: " + stat.ToString
            End If
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: Routine Zone_sPDF has an exception."
            gdFile.Dispose()
        End Try
        gdFile.Dispose()
        Return result1
    End Function
    ''' <summary>
    ''' Concatenates the text layer of every page and adds CR+LF after each, so pages "A" and "B"
    ''' give "A\r\nB\r\n". result starts as Nothing, which the &amp; operator treats as an empty
    ''' string. Success and Result are assigned after the Try, so these two lines also run on the
    ''' load-failure and exception paths.
    ''' </summary>
    Public Shared Function Zone_sPDF(FileToProcess) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "Zone_sPDF"
        Dim result As String = Nothing
        Dim gdFile As New GdPicture14.GdPicturePDF
        Try
            Dim stat As GdPicture14.GdPictureStatus = GdPicture14.GdPictureStatus.OK
            stat = gdFile.LoadFromFile(FileToProcess, False)
            If stat = GdPicture14.GdPictureStatus.OK Then
                For hs = 1 To gdFile.GetPageCount
                    gdFile.SelectPage(hs)
                    result = result & gdFile.GetPageText & vbCrLf
                Next
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": The file can't be loaded. Error: " + stat.ToString
            End If
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": Error: Routine Zone_sPDF has an exception."
            gdFile.Dispose()
        End Try
        result1.Success = True
        result1.Result = result
        gdFile.Dispose()
        Return result1
    End Function
    ''' <summary>
    ''' Renders one PDF page to an image at dpi and recognizes a rectangle of it. English and German
    ''' are always loaded, and language may add one more. context chooses the layout mode and
    ''' characterSet becomes the OCR CharacterSet. ocr_quality "speed" selects Speed mode, and any
    ''' other value selects Quality. The rendered image is disposed after the OCR attempt, and the
    ''' PDF is closed before both objects are disposed.
    ''' </summary>
    Public Shared Function OCR_Zone_PicturePDF(FileToProcess, ResourceFolder, language, context, characterSet, page, dpi, left, top, width, height, ocr_quality) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "OCR_Zone_PicturePDF"
        Dim ocr_id As String
        Dim ocr1 As New GdPicture14.GdPictureOCR
        Dim gdFile As New GdPicture14.GdPicturePDF
        Try
            If gdFile.LoadFromFile(FileToProcess, False) = GdPicture14.GdPictureStatus.OK Then
                gdFile.SelectPage(page)
                Dim imageID As Integer = gdFile.RenderPageToGdPictureImage(dpi, True)
                ' Because of AndAlso, SetImage is attempted only when rendering succeeded. The
                ' error message shows both statuses because either step may be the one that
                ' failed.
                If gdFile.GetStat = GdPicture14.GdPictureStatus.OK AndAlso ocr1.SetImage(imageID) = GdPicture14.GdPictureStatus.OK Then
                    ocr1.ResourceFolder = ResourceFolder
                    ocr1.AddLanguage(GdPicture14.OCRLanguage.English)
                    ocr1.AddLanguage(GdPicture14.OCRLanguage.German)
                    ' Select Case True runs only the first Case whose substring test holds, so at
                    ' most one extra language joins English and German. "fra+ita" adds French
                    ' only, and an empty or unrecognized value leaves just English and German. The
                    ' tests are Contains checks, so a code matches anywhere in the string. Check
                    ' the order before adding a code that contains, or is contained in, an
                    ' existing one.
                    Select Case True
                        Case language.Contains("ara")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                        Case language.Contains("aze")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Azerbaijani)
                        Case language.Contains("bul")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Bulgarian)
                        Case language.Contains("cat")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Catalan)
                        Case language.Contains("ces")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Czech)
                        Case language.Contains("chr")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Cherokee)
                        Case language.Contains("dan")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Danish)
                        Case language.Contains("ell")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Greek)
                        Case language.Contains("epo")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Esperanto)
                        Case language.Contains("est")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Estonian)
                        Case language.Contains("fin")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Finnish)
                        Case language.Contains("fra")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.French)
                        Case language.Contains("glg")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Galician)
                        Case language.Contains("heb")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Hebrew)
                        Case language.Contains("hrv")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                        Case language.Contains("hun")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Hungarian)
                        Case language.Contains("ita")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Italian)
                        Case language.Contains("jpn")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                        Case language.Contains("lav")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Latvian)
                        Case language.Contains("lit")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                        Case language.Contains("nld")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                        Case language.Contains("nor")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                        Case language.Contains("pol")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Polish)
                        Case language.Contains("por")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Portuguese)
                        Case language.Contains("ron")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                        Case language.Contains("rus")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Russian)
                        Case language.Contains("slk")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                        Case language.Contains("slv")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovenian)
                        Case language.Contains("sqi")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Albanian)
                        Case language.Contains("spa")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Spanish)
                        Case language.Contains("srp")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.SerbianCyrilic)
                        Case language.Contains("swe")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                        Case language.Contains("tam")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Tamil)
                        Case language.Contains("tel")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Telugu)
                        Case language.Contains("tgl")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Tagalog)
                        Case language.Contains("tur")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                        Case language.Contains("ukr")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                        Case language.Contains("vie")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                        Case language.Contains("chi-tra")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                        Case language.Contains("chi-sim")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseSimplified)
                    End Select
                    ' "" and "Document" both map to Document. A value not listed here matches no
                    ' Case and sets no Context, so the OCR object keeps its own default.
                    Select Case context
                        Case "", "Document"
                            ocr1.Context = GdPicture14.OCRContext.Document
                        Case "SingleLine"
                            ocr1.Context = GdPicture14.OCRContext.SingleLine
                        Case "SingleWord"
                            ocr1.Context = GdPicture14.OCRContext.SingleWord
                        Case "SingleBlock"
                            ocr1.Context = GdPicture14.OCRContext.SingleBlock
                        Case "SingleColumn"
                            ocr1.Context = GdPicture14.OCRContext.SingleColumn
                        Case "RawLine"
                            ocr1.Context = GdPicture14.OCRContext.RawLine
                        Case "SingleBlockVertical"
                            ocr1.Context = GdPicture14.OCRContext.SingleBlockVertical
                        Case "SingleChar"
                            ocr1.Context = GdPicture14.OCRContext.SingleChar
                        Case "SingleWordCircle"
                            ocr1.Context = GdPicture14.OCRContext.SingleWordCircle
                        Case "SparseText"
                            ocr1.Context = GdPicture14.OCRContext.SparseText
                    End Select
                    ocr1.CharacterSet = characterSet
                    If ocr_quality = "speed" Then ocr1.OCRMode = GdPicture14.OCRMode.Speed Else ocr1.OCRMode = GdPicture14.OCRMode.Quality
                    ' The zone values are multiplied by the render dpi, so they are given in
                    ' inches. At dpi 200, left 1, top 0.5, width 3 and height 1 become the pixel
                    ' rectangle (200, 100, 600, 200).
                    ocr1.SetROI(left * dpi, top * dpi, width * dpi, height * dpi)
                    ' RunOCR without an argument returns the id of the new result, and
                    ' GetOCRResultText needs that id to fetch the text.
                    ocr_id = ocr1.RunOCR
                    If ocr1.GetStat = GdPicture14.GdPictureStatus.OK Then
                        result1.Success = True
                        result1.Result = ocr1.GetOCRResultText(ocr_id)
                    Else
                        result1.HasError = True
                        result1.ResultMessage = func + ": Error occurred when performing the first OCR. Status: " + ocr1.GetStat.ToString
                    End If
                    GdPicture14.GdPictureDocumentUtilities.DisposeImage(imageID)
                Else
                    result1.HasError = True
                    result1.ResultMessage = func + ": Error occurred when setting up the page/image. Status: " + gdFile.GetStat().ToString + " or " + ocr1.GetStat.ToString
                End If
                gdFile.CloseDocument()
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": The file can't be loaded. Status: " + gdFile.GetStat().ToString
            End If

        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: OCR has an exception."
            ocr1.Dispose()
            gdFile.Dispose()
        End Try
        ocr1.Dispose()
        gdFile.Dispose()
        Return result1
    End Function
    ''' <summary>
    ''' Whole-page variant with the same setup but no SetROI call. The full rendered page is
    ''' recognized, and dpi only sets the render resolution.
    ''' </summary>
    Public Shared Function OCR_Zone_PicturePDF(FileToProcess, ResourceFolder, language, context, characterSet, page, dpi, ocr_quality) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "OCR_Zone_PicturePDF"
        Dim ocr_id As String
        Dim ocr1 As New GdPicture14.GdPictureOCR
        Dim gdFile As New GdPicture14.GdPicturePDF
        Try
            If gdFile.LoadFromFile(FileToProcess, False) = GdPicture14.GdPictureStatus.OK Then
                gdFile.SelectPage(page)
                Dim imageID As Integer = gdFile.RenderPageToGdPictureImage(dpi, True)
                If gdFile.GetStat = GdPicture14.GdPictureStatus.OK AndAlso ocr1.SetImage(imageID) = GdPicture14.GdPictureStatus.OK Then
                    ocr1.ResourceFolder = ResourceFolder
                    ocr1.AddLanguage(GdPicture14.OCRLanguage.English)
                    ocr1.AddLanguage(GdPicture14.OCRLanguage.German)
                    Select Case True
                        Case language.Contains("ara")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                        Case language.Contains("aze")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Azerbaijani)
                        Case language.Contains("bul")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Bulgarian)
                        Case language.Contains("cat")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Catalan)
                        Case language.Contains("ces")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Czech)
                        Case language.Contains("chr")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Cherokee)
                        Case language.Contains("dan")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Danish)
                        Case language.Contains("ell")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Greek)
                        Case language.Contains("epo")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Esperanto)
                        Case language.Contains("est")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Estonian)
                        Case language.Contains("fin")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Finnish)
                        Case language.Contains("fra")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.French)
                        Case language.Contains("glg")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Galician)
                        Case language.Contains("heb")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Hebrew)
                        Case language.Contains("hrv")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                        Case language.Contains("hun")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Hungarian)
                        Case language.Contains("ita")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Italian)
                        Case language.Contains("jpn")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                        Case language.Contains("lav")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Latvian)
                        Case language.Contains("lit")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                        Case language.Contains("nld")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                        Case language.Contains("nor")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                        Case language.Contains("pol")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Polish)
                        Case language.Contains("por")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Portuguese)
                        Case language.Contains("ron")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                        Case language.Contains("rus")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Russian)
                        Case language.Contains("slk")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                        Case language.Contains("slv")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovenian)
                        Case language.Contains("sqi")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Albanian)
                        Case language.Contains("spa")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Spanish)
                        Case language.Contains("srp")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.SerbianCyrilic)
                        Case language.Contains("swe")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                        Case language.Contains("tam")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Tamil)
                        Case language.Contains("tel")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Telugu)
                        Case language.Contains("tgl")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Tagalog)
                        Case language.Contains("tur")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                        Case language.Contains("ukr")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                        Case language.Contains("vie")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                        Case language.Contains("chi-tra")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                        Case language.Contains("chi-sim")
                            ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseSimplified)
                    End Select
                    Select Case context
                        Case "", "Document"
                            ocr1.Context = GdPicture14.OCRContext.Document
                        Case "SingleLine"
                            ocr1.Context = GdPicture14.OCRContext.SingleLine
                        Case "SingleWord"
                            ocr1.Context = GdPicture14.OCRContext.SingleWord
                        Case "SingleBlock"
                            ocr1.Context = GdPicture14.OCRContext.SingleBlock
                        Case "SingleColumn"
                            ocr1.Context = GdPicture14.OCRContext.SingleColumn
                        Case "RawLine"
                            ocr1.Context = GdPicture14.OCRContext.RawLine
                        Case "SingleBlockVertical"
                            ocr1.Context = GdPicture14.OCRContext.SingleBlockVertical
                        Case "SingleChar"
                            ocr1.Context = GdPicture14.OCRContext.SingleChar
                        Case "SingleWordCircle"
                            ocr1.Context = GdPicture14.OCRContext.SingleWordCircle
                        Case "SparseText"
                            ocr1.Context = GdPicture14.OCRContext.SparseText
                    End Select
                    ocr1.CharacterSet = characterSet
                    If ocr_quality = "speed" Then ocr1.OCRMode = GdPicture14.OCRMode.Speed Else ocr1.OCRMode = GdPicture14.OCRMode.Quality
                    ' Without a region set, recognition covers the whole rendered page. The rest
                    ' of the result handling matches the zone overload.
                    ocr_id = ocr1.RunOCR
                    If ocr1.GetStat = GdPicture14.GdPictureStatus.OK Then
                        result1.Success = True
                        result1.Result = ocr1.GetOCRResultText(ocr_id)
                    Else
                        result1.HasError = True
                        result1.ResultMessage = func + ": Error occurred when performing the first OCR. Status: " + ocr1.GetStat.ToString
                    End If
                    GdPicture14.GdPictureDocumentUtilities.DisposeImage(imageID)
                Else
                    result1.HasError = True
                    result1.ResultMessage = func + ": Error occurred when setting up the page/image. Status: " + gdFile.GetStat().ToString + " or " + ocr1.GetStat.ToString
                End If
                gdFile.CloseDocument()
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": The file can't be loaded. Status: " + gdFile.GetStat().ToString
            End If

        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: OCR has an exception."
            ocr1.Dispose()
            gdFile.Dispose()
        End Try
        ocr1.Dispose()
        gdFile.Dispose()
        Return result1
    End Function
    ''' <summary>
    ''' Recognizes a rectangle of one page of an image file, choosing the page with TiffSelectPage.
    ''' The horizontal resolution is read after the page is selected, so each page uses its own
    ''' value. The result is stored under the fixed id "page", read back with that id, and released
    ''' with it before the OCR object is disposed. Exceptions are reported with their message
    ''' appended, unlike the PDF routines.
    ''' </summary>
    Public Shared Function OCR_Zone_Tif(FileToProcess, ResourceFolder, language, context, characterSet, page, left, top, width, height, ocr_quality) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "OCR_Zone_Tif"
        Try
            Dim ocr1 As New GdPicture14.GdPictureOCR
            Dim Image_Renderer1 As New GdPicture14.GdPictureImaging
            Dim imageid As Integer = Image_Renderer1.CreateGdPictureImageFromFile(FileToProcess, False)
            Dim type As String = "page"
            If Image_Renderer1.GetStat = GdPicture14.GdPictureStatus.OK Then
                Image_Renderer1.TiffSelectPage(imageid, page)
                Dim horiz As Single = Image_Renderer1.GetHorizontalResolution(imageid)
                ocr1.ResourceFolder = ResourceFolder
                ocr1.AddLanguage(GdPicture14.OCRLanguage.English)
                ocr1.AddLanguage(GdPicture14.OCRLanguage.German)
                Select Case True
                    Case language.Contains("ara")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                    Case language.Contains("aze")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Azerbaijani)
                    Case language.Contains("bul")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Bulgarian)
                    Case language.Contains("cat")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Catalan)
                    Case language.Contains("ces")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Czech)
                    Case language.Contains("chr")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Cherokee)
                    Case language.Contains("dan")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Danish)
                    Case language.Contains("ell")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Greek)
                    Case language.Contains("epo")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Esperanto)
                    Case language.Contains("est")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Estonian)
                    Case language.Contains("fin")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Finnish)
                    Case language.Contains("fra")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.French)
                    Case language.Contains("glg")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Galician)
                    Case language.Contains("heb")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Hebrew)
                    Case language.Contains("hrv")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                    Case language.Contains("hun")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Hungarian)
                    Case language.Contains("ita")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Italian)
                    Case language.Contains("jpn")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                    Case language.Contains("lav")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Latvian)
                    Case language.Contains("lit")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                    Case language.Contains("nld")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                    Case language.Contains("nor")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                    Case language.Contains("pol")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Polish)
                    Case language.Contains("por")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Portuguese)
                    Case language.Contains("ron")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                    Case language.Contains("rus")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Russian)
                    Case language.Contains("slk")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                    Case language.Contains("slv")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovenian)
                    Case language.Contains("sqi")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Albanian)
                    Case language.Contains("spa")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Spanish)
                    Case language.Contains("srp")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.SerbianCyrilic)
                    Case language.Contains("swe")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                    Case language.Contains("tam")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Tamil)
                    Case language.Contains("tel")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Telugu)
                    Case language.Contains("tgl")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Tagalog)
                    Case language.Contains("tur")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                    Case language.Contains("ukr")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                    Case language.Contains("vie")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                    Case language.Contains("chi-tra")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                    Case language.Contains("chi-sim")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseSimplified)
                End Select
                Select Case context
                    Case "", "Document"
                        ocr1.Context = GdPicture14.OCRContext.Document
                    Case "SingleLine"
                        ocr1.Context = GdPicture14.OCRContext.SingleLine
                    Case "SingleWord"
                        ocr1.Context = GdPicture14.OCRContext.SingleWord
                    Case "SingleBlock"
                        ocr1.Context = GdPicture14.OCRContext.SingleBlock
                    Case "SingleColumn"
                        ocr1.Context = GdPicture14.OCRContext.SingleColumn
                    Case "RawLine"
                        ocr1.Context = GdPicture14.OCRContext.RawLine
                    Case "SingleBlockVertical"
                        ocr1.Context = GdPicture14.OCRContext.SingleBlockVertical
                    Case "SingleChar"
                        ocr1.Context = GdPicture14.OCRContext.SingleChar
                    Case "SingleWordCircle"
                        ocr1.Context = GdPicture14.OCRContext.SingleWordCircle
                    Case "SparseText"
                        ocr1.Context = GdPicture14.OCRContext.SparseText
                End Select
                ocr1.CharacterSet = characterSet
                If ocr_quality = "speed" Then ocr1.OCRMode = GdPicture14.OCRMode.Speed Else ocr1.OCRMode = GdPicture14.OCRMode.Quality
                ' The horizontal resolution scales all four values, including the vertical ones,
                ' and CInt rounds each product. At 300 dpi, left 1, top 2, width 3 and height 0.5
                ' give the ROI (300, 600, 900, 150).
                ocr1.SetROI(CInt(left * horiz), CInt(top * horiz), CInt(width * horiz), CInt(height * horiz))
                If ocr1.SetImage(imageid) = GdPicture14.GdPictureStatus.OK Then
                    ' Passing "page" makes that string the result's id. GetOCRResultText and
                    ' ReleaseOCRResult below use the same id.
                    ocr1.RunOCR(type)
                    If ocr1.GetStat = GdPicture14.GdPictureStatus.OK Then
                        result1.Success = True
                        result1.Result = ocr1.GetOCRResultText(type)
                    Else
                        result1.HasError = True
                        result1.ResultMessage = func + ": ERROR occurred when performing the first OCR. Status: " + ocr1.GetStat.ToString
                    End If
                Else
                    result1.HasError = True
                    result1.ResultMessage = func + ": ERROR occurred setting image for OCR. Status: " + ocr1.GetStat.ToString
                End If
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": ERROR occurred when setting up the page/image. Status: " + Image_Renderer1.GetStat.ToString + " or " + ocr1.GetStat.ToString
            End If
            Image_Renderer1.ReleaseGdPictureImage(imageid)
            Image_Renderer1.Dispose()
            ocr1.ReleaseOCRResult(type)
            ocr1.Dispose()
            ' Removes everything from the last CR+LF to the end. EndsWith has already shown the
            ' text ends with that pair, so exactly one pair goes: "ABC\r\n" becomes "ABC", and
            ' "ABC\r\n\r\n" becomes "ABC\r\n".
            If result1.Result.EndsWith(vbCrLf) Then
                result1.Result = result1.Result.Remove(result1.Result.LastIndexOf(vbCrLf))
            End If
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: OCR has an exception: " & ex.Message
        End Try
        Return result1
    End Function
    ''' <summary>
    ''' Whole-page variant with the same image loading, languages, context and mode. There is no
    ''' SetROI call, so the full selected page is recognized, and the trailing CR+LF is trimmed the
    ''' same way.
    ''' </summary>
    Public Shared Function OCR_Zone_Tif(FileToProcess, ResourceFolder, language, context, characterSet, page, ocr_quality) As OperationalResult(Of String)
        Dim result1 As New OperationalResult(Of String)
        Dim func As String = "OCR_Zone_Tif"
        Try
            Dim ocr1 As New GdPicture14.GdPictureOCR
            Dim Image_Renderer1 As New GdPicture14.GdPictureImaging
            Dim imageid As Integer = Image_Renderer1.CreateGdPictureImageFromFile(FileToProcess, False)
            Dim type As String = "page"
            If Image_Renderer1.GetStat = GdPicture14.GdPictureStatus.OK Then
                Image_Renderer1.TiffSelectPage(imageid, page)
                Dim horiz As Single = Image_Renderer1.GetHorizontalResolution(imageid)
                ocr1.ResourceFolder = ResourceFolder
                ocr1.AddLanguage(GdPicture14.OCRLanguage.English)
                ocr1.AddLanguage(GdPicture14.OCRLanguage.German)
                Select Case True
                    Case language.Contains("ara")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                    Case language.Contains("aze")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Azerbaijani)
                    Case language.Contains("bul")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Bulgarian)
                    Case language.Contains("cat")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Catalan)
                    Case language.Contains("ces")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Czech)
                    Case language.Contains("chr")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Cherokee)
                    Case language.Contains("dan")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Danish)
                    Case language.Contains("ell")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Greek)
                    Case language.Contains("epo")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Esperanto)
                    Case language.Contains("est")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Estonian)
                    Case language.Contains("fin")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Finnish)
                    Case language.Contains("fra")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.French)
                    Case language.Contains("glg")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Galician)
                    Case language.Contains("heb")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Hebrew)
                    Case language.Contains("hrv")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                    Case language.Contains("hun")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Hungarian)
                    Case language.Contains("ita")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Italian)
                    Case language.Contains("jpn")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                    Case language.Contains("lav")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Latvian)
                    Case language.Contains("lit")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                    Case language.Contains("nld")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                    Case language.Contains("nor")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                    Case language.Contains("pol")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Polish)
                    Case language.Contains("por")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Portuguese)
                    Case language.Contains("ron")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                    Case language.Contains("rus")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Russian)
                    Case language.Contains("slk")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                    Case language.Contains("slv")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovenian)
                    Case language.Contains("sqi")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Albanian)
                    Case language.Contains("spa")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Spanish)
                    Case language.Contains("srp")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.SerbianCyrilic)
                    Case language.Contains("swe")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                    Case language.Contains("tam")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Tamil)
                    Case language.Contains("tel")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Telugu)
                    Case language.Contains("tgl")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Tagalog)
                    Case language.Contains("tur")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                    Case language.Contains("ukr")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                    Case language.Contains("vie")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                    Case language.Contains("chi-tra")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                    Case language.Contains("chi-sim")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseSimplified)
                End Select
                Select Case context
                    Case "", "Document"
                        ocr1.Context = GdPicture14.OCRContext.Document
                    Case "SingleLine"
                        ocr1.Context = GdPicture14.OCRContext.SingleLine
                    Case "SingleWord"
                        ocr1.Context = GdPicture14.OCRContext.SingleWord
                    Case "SingleBlock"
                        ocr1.Context = GdPicture14.OCRContext.SingleBlock
                    Case "SingleColumn"
                        ocr1.Context = GdPicture14.OCRContext.SingleColumn
                    Case "RawLine"
                        ocr1.Context = GdPicture14.OCRContext.RawLine
                    Case "SingleBlockVertical"
                        ocr1.Context = GdPicture14.OCRContext.SingleBlockVertical
                    Case "SingleChar"
                        ocr1.Context = GdPicture14.OCRContext.SingleChar
                    Case "SingleWordCircle"
                        ocr1.Context = GdPicture14.OCRContext.SingleWordCircle
                    Case "SparseText"
                        ocr1.Context = GdPicture14.OCRContext.SparseText
                End Select
                ocr1.CharacterSet = characterSet
                If ocr_quality = "speed" Then ocr1.OCRMode = GdPicture14.OCRMode.Speed Else ocr1.OCRMode = GdPicture14.OCRMode.Quality
                If ocr1.SetImage(imageid) = GdPicture14.GdPictureStatus.OK Then
                    ocr1.RunOCR(type)
                    If ocr1.GetStat = GdPicture14.GdPictureStatus.OK Then
                        result1.Success = True
                        result1.Result = ocr1.GetOCRResultText(type)
                    Else
                        result1.HasError = True
                        result1.ResultMessage = func + ": ERROR occurred when performing the first OCR. Status: " + ocr1.GetStat.ToString
                    End If
                Else
                    result1.HasError = True
                    result1.ResultMessage = func + ": ERROR occurred setting image for OCR. Status: " + ocr1.GetStat.ToString
                End If
            Else
                result1.HasError = True
                result1.ResultMessage = func + ": ERROR occurred when setting up the page/image. Status: " + Image_Renderer1.GetStat.ToString + " or " + ocr1.GetStat.ToString
            End If
            Image_Renderer1.ReleaseGdPictureImage(imageid)
            Image_Renderer1.Dispose()
            ocr1.ReleaseOCRResult(type)
            ocr1.Dispose()
            If result1.Result.EndsWith(vbCrLf) Then
                result1.Result = result1.Result.Remove(result1.Result.LastIndexOf(vbCrLf))
            End If
        Catch ex As Exception
            result1.HasException = True
            result1.ExceptionMessage = func + ": ERROR: OCR has an exception:" + ex.Message
        End Try
        Return result1
    End Function
    ''' <summary>
    ''' Makes a scanned PDF searchable page by page. Every page whose existing text is empty is
    ''' recognized by GdPicturePDF.OcrPage with the given language code, dictionary folder,
    ''' whitelist and dpi. Each recognized page adds "Page n ok" or an error line to ResultMessages.
    ''' One failed page sets HasError, so Success stays False even though the other pages were
    ''' processed and saved. The document is first saved under a working name and then moved or
    ''' copied to its final place.
    ''' </summary>
    Public Shared Function OcrImagePDF(ByVal FileToProcess As String, ByVal OcrDictFolder As String, Optional ByVal OcrLanguage As String = "eng", Optional ByVal OcrWhitelist As String = "", Optional ByVal OcrDpi As Single = 300, Optional ByVal DeleteOrgFile As Boolean = True, Optional ByVal OutputFilename As String = "") As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Dim func As String = "OCR image PDF"
        Try
            If Not File.Exists(FileToProcess) Then
                erg.HasError = True
                erg.ResultMessage = "Angegebene Datei zum Konvertieren NICHT gefunden."
            End If
            Dim gdFile As New GdPicture14.GdPicturePDF
            Dim stat As GdPicture14.GdPictureStatus = gdFile.LoadFromFile(FileToProcess, False)
            If stat = GdPicture14.GdPictureStatus.OK Then
                For hs = 1 To gdFile.GetPageCount
                    gdFile.SelectPage(hs)
                    ' Only an exactly empty page text triggers OCR. A page whose text layer holds
                    ' even a single space counts as having text, is skipped, and gets no message.
                    If gdFile.GetPageText = "" Then
                        If gdFile.OcrPage(OcrLanguage, OcrDictFolder, OcrWhitelist, OcrDpi) = GdPicture14.GdPictureStatus.OK Then
                            erg.ResultMessages.Add("Page " + hs.ToString + " ok")
                        Else
                            erg.ResultMessages.Add("Error occurred on the page " + hs.ToString + ". Error: " + gdFile.GetStat.ToString)
                            erg.HasError = True
                        End If
                    End If
                Next
                ' The working name is FileToProcess with "x" appended, so "scan.pdf" becomes
                ' "scan.pdfx". A save failure is recorded only as a line in ResultMessages, not as
                ' HasError.
                stat = gdFile.SaveToFile(FileToProcess & "x", True)
                If stat = GdPicture14.GdPictureStatus.OK Then
                    erg.ResultMessages.Add("Temporary saved under " & FileToProcess & "x")
                Else
                    erg.ResultMessages.Add("The document can't be saved under " & FileToProcess & "x: " & stat.ToString)
                End If
                gdFile.CloseDocument()
                ' With DeleteOrgFile, the original is deleted, the "x" copy is copied back under
                ' the original name, and the copy is removed, so the caller's path ends up holding
                ' the processed document. Otherwise the original stays. The copy goes to
                ' OutputFilename, or, when that is empty, to the same folder with "_ocr" before
                ' the extension: "C:\in\scan.pdf" gives "C:\in\scan_ocr.pdf".
                If DeleteOrgFile Then
                    File.Delete(FileToProcess)
                    File.Copy(FileToProcess & "x", FileToProcess)
                    File.Delete(FileToProcess & "x")
                Else
                    If OutputFilename = "" Then
                        ' File.Copy is called here without the overwrite flag. An existing target
                        ' file throws into the Catch, which sets HasException and deletes the "x"
                        ' file.
                        File.Copy(FileToProcess & "x", Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & "_ocr" & Path.GetExtension(FileToProcess))
                    Else
                        File.Copy(FileToProcess & "x", OutputFilename)
                    End If
                End If
                If Not erg.HasError Then erg.Success = True
            Else
                erg.HasError = True
                erg.ResultMessage = "Angegebene Datei zum Konvertieren konnte NICHT geladen werden."
            End If
            gdFile.Dispose()
        Catch ex As Exception
            erg.HasException = True
            erg.ExceptionMessage = func & ": ERROR: OCR has an exception:" & ex.Message
            If File.Exists(FileToProcess & "x") Then File.Delete(FileToProcess & "x")
        End Try
        Return erg
    End Function
    ''' <summary>
    ''' Runs GdPicture's multi-threaded OcrPages over a page range, "*" by default, and saves the
    ''' result to a temp file. The source is touched only after both OCR and saving succeeded. On
    ''' success the temp file is copied over OutputFilename when one is given, and the source is
    ''' deleted if DeleteOrgFile is set. Without OutputFilename, the temp file is copied over
    ''' FileToProcess itself, so DeleteOrgFile matters only when OutputFilename is set.
    ''' </summary>
    Public Shared Function OcrImagePDF_Multithread(ByVal FileToProcess As String, ByVal ThreadsToUse As Integer, ByVal OcrDictFolder As String, Optional ByVal OcrLanguage As String = "eng", Optional ByVal OcrWhitelist As String = "", Optional ByVal OcrDpi As Single = 300, Optional ByVal DeleteOrgFile As Boolean = True, Optional ByVal OutputFilename As String = "", Optional ByVal PageRange As String = "*") As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Dim func As String = "OCR image PDF Multithread: "
        Dim gdFile As New GdPicture14.GdPicturePDF
        ' Path.GetTempFileName creates an empty file at once. That is why the end of the method
        ' deletes it even when nothing was saved into it.
        Dim TempOutputFilename As String = Path.GetTempFileName
        Try
            Dim stat As GdPicture14.GdPictureStatus = gdFile.LoadFromFile(FileToProcess, False)
            If stat = GdPicture14.GdPictureStatus.OK Then
                ' PageRange and ThreadsToUse go straight to OcrPages. GetFileText passes 0
                ' threads, and GetFileTextBackground1Thread passes a count based on the processor
                ' count. The OCR mode is fixed to Quality here, whatever the zone routines use.
                stat = gdFile.OcrPages(PageRange, ThreadsToUse, OcrLanguage, OcrDictFolder, OcrWhitelist, OcrDpi, GdPicture14.OCRMode.Quality, 600000, True)
                If stat = GdPicture14.GdPictureStatus.OK Then
                    If gdFile.SaveToFile(TempOutputFilename) = GdPicture14.GdPictureStatus.OK Then
                        erg.Success = True
                        erg.ResultMessage = func & "The OCR process finished successfuly."
                    Else
                        erg.HasError = True
                        erg.ResultMessage = func & "The OCR-ed file has failed to save. Status: " & stat.ToString
                    End If
                Else
                    erg.HasError = True
                    erg.ResultMessage = func & "The OCR process has failed. Status: " & stat.ToString
                End If
            Else
                erg.HasError = True
                erg.ResultMessage = func & "The OCR process has failed. Status: " & stat.ToString
            End If
        Catch ex As Exception
            erg.HasException = True
            erg.ExceptionMessage = func & ": ERROR: OCR has an exception:" & ex.Message
            If File.Exists(FileToProcess & "x") Then File.Delete(FileToProcess & "x")
        End Try
        ' Dispose runs first, releasing the loaded source before the copies below may overwrite or
        ' delete that same file. These copy and delete calls are outside the Try, so an IO error
        ' here reaches the caller directly.
        gdFile.Dispose()
        If erg.Success Then
            If Not String.IsNullOrEmpty(OutputFilename) Then
                File.Copy(TempOutputFilename, OutputFilename, True)
                If DeleteOrgFile Then File.Delete(FileToProcess)
            Else
                File.Copy(TempOutputFilename, FileToProcess, True)
            End If
        End If
        File.Delete(TempOutputFilename)
        Return erg
    End Function
    ''' <summary>
    ''' Returns the full text of a PDF, or of any file gd_routines.ConvertFileToPDF_v2 can convert.
    ''' Non-PDF input is converted into a temp PDF, and a PDF is copied there, so the original file
    ''' is never modified. If PDFhasText reports no text, the temp copy is recognized in place by
    ''' OcrImagePDF_Multithread: no OutputFilename is given, so the result overwrites the temp file.
    ''' </summary>
    Public Shared Function GetFileText(ByVal FileToProcess As String, ByVal OcrDictFolder As String, Optional ByVal OcrLanguage As String = "eng", Optional ByVal OcrWhitelist As String = "", Optional ByVal OcrDpi As Single = 300) As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Dim func As String = "OCR image PDF"
        Dim TempFileName As String = Path.GetTempFileName
        Try
            If Path.GetExtension(FileToProcess).ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "PDF", outfilename:=TempFileName)
            Else
                System.IO.File.Copy(FileToProcess, TempFileName, True)
            End If
            Dim res1 As OperationalResult(Of String) = PDFhasText(TempFileName)
            ' CBool turns the "True"/"False" text back into a Boolean. OCR runs only for a PDF
            ' without a text layer, and an OCR success alone is enough to set res1.Success.
            If Not CBool(res1.Result) Then
                If OcrImagePDF_Multithread(TempFileName, 0, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, True).Success Then res1.Success = True
            End If
            If res1.Success Then
                Dim res2 As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(TempFileName)
                If res2.Success Then
                    ' gd_routines.GetAllTextinPdfFile returns the text in ResultMessage, not
                    ' Result, and it is moved into erg.Result here. If it fails, only HasError is
                    ' set, with no message.
                    erg.Result = res2.ResultMessage
                    erg.Success = True
                Else
                    erg.HasError = True
                End If
            End If
            File.Delete(TempFileName)
        Catch ex As Exception
            erg.HasException = True
            erg.ExceptionMessage = func & ": ERROR: OCR has an exception:" & ex.Message
        End Try
        Return erg
    End Function
    ''' <summary>
    ''' Returns up to two strings in ResultMessages instead of Result. The first is the document
    ''' text. The second, when GetHeaderText is set, is the text of one cell of page Seite. The page
    ''' is cut into Hoehenabschnitte equal bands from top to bottom and Breitenabschnitte equal
    ''' strips from left to right. GefragterHoehenAbschnitt and GefragterBreitenAbschnitt, counted
    ''' from 1, pick the cell. If the text read fails, no text entry is added, so the cell text
    ''' moves to the first position.
    ''' </summary>
    Public Shared Function GetFileText(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal OcrLanguage As String, ByVal OcrWhitelist As String, ByVal OcrDpi As Single, ByVal GetHeaderText As Boolean, Optional ByVal Seite As Integer = 1, Optional ByVal Hoehenabschnitte As Single = 3, Optional ByVal GefragterHoehenAbschnitt As Single = 1, Optional ByVal Breitenabschnitte As Single = 1, Optional ByVal GefragterBreitenAbschnitt As Single = 1) As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Dim func As String = "OCR image PDF Überladung 1"
        Dim TempFileName As String = System.IO.Path.GetTempFileName
        Try
            If System.IO.Path.GetExtension(FileToProcess).ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "PDF", outfilename:=TempFileName)
            Else
                System.IO.File.Copy(FileToProcess, TempFileName, True)
            End If
            Dim res1 As OperationalResult(Of String) = PDFhasText(TempFileName)
            ' This overload compares with "True" instead of using CBool. A Result left as Nothing
            ' by a failed load compares unequal, so OCR is attempted in that case too.
            If res1.Result <> "True" Then
                ' Seite arrives as an Integer and fills the String PageRange parameter, so page 2
                ' becomes the range "2". Only that page is recognized, and the other pages keep
                ' whatever text they already had.
                If OcrImagePDF_Multithread(TempFileName, 0, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, True, , Seite).Success Then res1.Success = True
            End If
            If res1.Success Then
                Dim res2 As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(TempFileName)
                If res2.Success Then
                    erg.ResultMessages.Add(res2.ResultMessage)
                Else
                    erg.HasError = True
                End If
            End If
            If GetHeaderText Then
                Dim gdFile As New GdPicture14.GdPicturePDF()
                Dim pdfWidth As Single
                Dim pdfHeight As Single
                Dim vert, horz As Single
                gdFile.LoadFromFile(TempFileName, False)
                gdFile.SetMeasurementUnit(GdPicture14.PdfMeasurementUnit.Inch)
                Dim strart, ende As Single
                Dim pages As Integer
                pages = gdFile.GetPageCount
                ' A Seite above the page count is clamped to the last page. Values below 1 are not
                ' adjusted.
                If Seite > pages Then Seite = pages
                gdFile.SelectPage(Seite)
                pdfWidth = gdFile.GetPageWidth()
                pdfHeight = gdFile.GetPageHeight()
                ' For an 8.5 by 11 inch page with the defaults 3/1/1/1: vert = 11/3 ≈ 3.667 and
                ' strart = 3.667*1 - 3.667 = 0, while horz = 8.5 and ende = 0. The zone becomes
                ' "0~0~8.5~3.666667", which is left 0 and top 0 followed by the cell's width and
                ' height, not its right and bottom edges. With GefragterHoehenAbschnitt 2, strart
                ' becomes 3.667 and the second band is read.
                vert = pdfHeight / Hoehenabschnitte
                strart = (pdfHeight / Hoehenabschnitte) * GefragterHoehenAbschnitt - (pdfHeight / Hoehenabschnitte)
                horz = pdfWidth / Breitenabschnitte
                ende = (pdfWidth / Breitenabschnitte) * GefragterBreitenAbschnitt - (pdfWidth / Breitenabschnitte)
                Dim Zone_qxmin As Single = ende
                Dim Zone_qymin As Single = strart
                Dim Zone_qxmax As Single = horz
                Dim Zone_qymax As Single = vert
                Dim Zone As String
                ' The Single values are turned into text with the current culture, and ReadZone
                ' converts them back the same way, so the round trip holds on the same machine.
                Zone = Zone_qxmin & "~" & Zone_qymin & "~" & Zone_qxmax & "~" & Zone_qymax
                ' ReadZone receives the temp file, whose .tmp extension routes it to the PDF
                ' text-layer branch, together with an explicit page. The OCR-related arguments are
                ' therefore not used on this path.
                Dim res3 As OperationalResult(Of String) = OCR_routines.ReadZone(TempFileName, Zone, Seite, "", False, False, "", "", "", "Document", "C:\it-scom\ipa-suite\dict\")
                erg.ResultMessages.Add(res3.Result)
                gdFile.CloseDocument()
            End If
            File.Delete(TempFileName)
            erg.Success = True
        Catch ex As Exception
            erg.HasException = True
            erg.ExceptionMessage = func & ": ERROR: OCR has an exception:" & ex.Message
        End Try
        Return erg
    End Function
    ''' <summary>
    ''' Full-text variant without cell handling. BehandleWiePDF forces the copy path, so a PDF under
    ''' another extension is not sent through the converter. No page range is passed, so OCR covers
    ''' the default range. With DeleteTempfile False, the temp PDF, now carrying any OCR text layer,
    ''' is kept and its path is appended to ResultMessages after the text, leaving deletion to the
    ''' caller.
    ''' </summary>
    Public Shared Function GetFileText(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal OcrLanguage As String, ByVal OcrWhitelist As String, ByVal OcrDpi As Single, ByVal GetHeaderText As Boolean, ByVal DeleteTempfile As Boolean, Optional ByVal BehandleWiePDF As Boolean = False) As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Dim func As String = "OCR image PDF Überladung 2"
        Dim TempFileName As String = System.IO.Path.GetTempFileName
        Try
            Dim sPath As String = System.IO.Path.GetExtension(FileToProcess)
            If BehandleWiePDF Then sPath = ".pdf"
            If sPath.ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "PDF", outfilename:=TempFileName)
            Else
                System.IO.File.Copy(FileToProcess, TempFileName, True)
            End If
            Dim res1 As OperationalResult(Of String) = PDFhasText(TempFileName)
            If res1.Result <> "True" Then
                If OcrImagePDF_Multithread(TempFileName, 0, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, True).Success Then res1.Success = True
            End If
            If res1.Success Then
                Dim res2 As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(TempFileName)
                If res2.Success Then
                    erg.ResultMessages.Add(res2.ResultMessage)
                Else
                    erg.HasError = True
                End If
            End If
            ' When the temp file is kept, the caller finds its path as the last entry of
            ' ResultMessages.
            If DeleteTempfile Then
                File.Delete(TempFileName)
            Else
                erg.ResultMessages.Add(TempFileName)
            End If
            erg.Success = True
        Catch ex As Exception
            erg.HasException = True
            erg.ExceptionMessage = func & ": ERROR: OCR has an exception:" & ex.Message
        End Try
        Return erg
    End Function
    ''' <summary>
    ''' Always runs OCR, without asking PDFhasText first. Seite is a page-range string, "*" by
    ''' default, that goes to OcrPages and is converted to a single page number for the cell read.
    ''' Like the header overload of GetFileText, it returns the text and then the optional cell text
    ''' in ResultMessages.
    ''' </summary>
    Public Shared Function GetFileTextBackground1Thread(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal OcrLanguage As String, ByVal OcrWhitelist As String, ByVal OcrDpi As Single, ByVal GetHeaderText As Boolean, Optional ByVal Seite As String = "*", Optional ByVal Hoehenabschnitte As Single = 3, Optional ByVal GefragterHoehenAbschnitt As Single = 1, Optional ByVal Breitenabschnitte As Single = 1, Optional ByVal GefragterBreitenAbschnitt As Single = 1) As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Dim func As String = "GetFileTextBackground1Thread"
        Dim TempFileName As String = System.IO.Path.GetTempFileName
        Try
            If Path.GetExtension(FileToProcess).ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "PDF", outfilename:=TempFileName)
            Else
                System.IO.File.Copy(FileToProcess, TempFileName, True)
            End If
            Dim ocrSuccess As Boolean = False
            Dim threads As Integer = 1
            Dim maxt As Integer = Environment.ProcessorCount
            ' Uses about half the processor cores. A count of 3 or fewer gives 1 thread, 8 gives
            ' 4, and 6 gives 3. Math.Round rounds halves to the even number, so 5 cores give 2
            ' threads (2.5) and 7 give 4 (3.5).
            If maxt > 3 Then threads = CInt(Math.Round((maxt / 2), 0))

            ' DeleteOrgFile is False and no OutputFilename is given, so OcrImagePDF_Multithread
            ' still copies its output over TempFileName, and the text read below sees the
            ' recognized layer.
            Dim res2 As OperationalResult(Of String) = OcrImagePDF_Multithread(TempFileName, threads, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, False, , Seite)
            If res2.Success Then ocrSuccess = True


            ' When OCR fails, no text is read at all, and the cell step below still runs on the
            ' unchanged temp copy.
            If ocrSuccess Then
                Dim res4 As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(TempFileName)
                If res4.Success Then
                    erg.ResultMessages.Add(res4.ResultMessage)
                Else
                    erg.HasError = True
                End If
            End If
            If GetHeaderText Then
                Dim gdFile As New GdPicture14.GdPicturePDF()
                Dim pdfWidth As Single
                Dim pdfHeight As Single
                Dim vert, horz As Single
                gdFile.LoadFromFile(TempFileName, False)
                gdFile.SetMeasurementUnit(GdPicture14.PdfMeasurementUnit.Inch)
                Dim strart, ende As Single
                Dim pages As Integer
                pages = gdFile.GetPageCount
                ' "*" becomes page 1 for the cell read. CDbl makes the comparison with the page
                ' count numeric. A range such as "2-4" cannot be converted, so it throws into the
                ' Catch, which sets HasException.
                If Seite = "*" Then Seite = 1
                If CDbl(Seite) > pages Then Seite = pages
                gdFile.SelectPage(CInt(Seite))
                pdfWidth = gdFile.GetPageWidth()
                pdfHeight = gdFile.GetPageHeight()
                ' Uses the same cell arithmetic as the header overload of GetFileText. With
                ' Breitenabschnitte 2 and GefragterBreitenAbschnitt 2 on a page 8.5 inches wide,
                ' ende = 4.25*2 - 4.25 = 4.25 and horz = 4.25, so the right half of the chosen
                ' band is read.
                vert = pdfHeight / Hoehenabschnitte
                strart = (pdfHeight / Hoehenabschnitte) * GefragterHoehenAbschnitt - (pdfHeight / Hoehenabschnitte)
                horz = pdfWidth / Breitenabschnitte
                ende = (pdfWidth / Breitenabschnitte) * GefragterBreitenAbschnitt - (pdfWidth / Breitenabschnitte)
                Dim Zone_qxmin As Single = ende
                Dim Zone_qymin As Single = strart
                Dim Zone_qxmax As Single = horz
                Dim Zone_qymax As Single = vert
                Dim Zone As String
                Zone = Zone_qxmin & "~" & Zone_qymin & "~" & Zone_qxmax & "~" & Zone_qymax
                Dim res1 As OperationalResult(Of String) = OCR_routines.ReadZone(TempFileName, Zone, CInt(Seite), "", False, False, "", "", "", "Document", "C:\it-scom\ipa-suite\dict\")
                erg.ResultMessages.Add(res1.Result)
                gdFile.CloseDocument()
            End If
            File.Delete(TempFileName)
            erg.Success = True
        Catch ex As Exception
            erg.HasException = True
            erg.ExceptionMessage = func & ": ERROR: OCR has an exception:" & ex.Message
        End Try
        Return erg
    End Function

    ''' <summary>
    ''' Runs full-page OCR on an image file, with skew detection, orientation detection and
    ''' preprocessing enabled, and lists the key-value pairs the OCR engine detects. Unlike the zone
    ''' routines, at most one language is loaded and no English or German is added by default.
    ''' Failures write their message into Result rather than ResultMessage, and the Using block
    ''' disposes the OCR object on every path.
    ''' </summary>
    Public Shared Function GetKeyValuePairs(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal language As String) As OperationalResult(Of String)
        Dim erg As New OperationalResult(Of String)
        Using ocr1 As New GdPicture14.GdPictureOCR
            Try
                ocr1.ResourceFolder = OcrDictFolder
                ocr1.EnableSkewDetection = True
                ocr1.EnableOrientationDetection = True
                ocr1.EnablePreprocessing = True
                ' "deu" is tested first and "eng" second, so "deu+eng" loads German only, and only
                ' the first matching code in the list counts. An unrecognized code loads no
                ' language at all.
                Select Case True
                    Case language.Contains("deu")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.German)
                    Case language.Contains("eng")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.English)
                    Case language.Contains("ara")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                    Case language.Contains("aze")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Azerbaijani)
                    Case language.Contains("bul")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Bulgarian)
                    Case language.Contains("cat")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Catalan)
                    Case language.Contains("ces")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Czech)
                    Case language.Contains("chr")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Cherokee)
                    Case language.Contains("dan")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Danish)
                    Case language.Contains("ell")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Greek)
                    Case language.Contains("epo")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Esperanto)
                    Case language.Contains("est")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Estonian)
                    Case language.Contains("fin")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Finnish)
                    Case language.Contains("fra")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.French)
                    Case language.Contains("glg")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Galician)
                    Case language.Contains("heb")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Hebrew)
                    Case language.Contains("hrv")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                    Case language.Contains("hun")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Hungarian)
                    Case language.Contains("ita")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Italian)
                    Case language.Contains("jpn")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                    Case language.Contains("lav")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Latvian)
                    Case language.Contains("lit")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                    Case language.Contains("nld")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                    Case language.Contains("nor")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                    Case language.Contains("pol")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Polish)
                    Case language.Contains("por")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Portuguese)
                    Case language.Contains("ron")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                    Case language.Contains("rus")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Russian)
                    Case language.Contains("slk")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                    Case language.Contains("slv")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Slovenian)
                    Case language.Contains("sqi")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Albanian)
                    Case language.Contains("spa")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Spanish)
                    Case language.Contains("srp")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.SerbianCyrilic)
                    Case language.Contains("swe")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                    Case language.Contains("tam")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Tamil)
                    Case language.Contains("tel")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Telugu)
                    Case language.Contains("tgl")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Tagalog)
                    Case language.Contains("tur")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                    Case language.Contains("ukr")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                    Case language.Contains("vie")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                    Case language.Contains("chi-tra")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                    Case language.Contains("chi-sim")
                        ocr1.AddLanguage(GdPicture14.OCRLanguage.ChineseSimplified)
                End Select
                If ocr1.GetStat = GdPicture14.GdPictureStatus.OK Then
                    Dim Image_Renderer1 As New GdPicture14.GdPictureImaging
                    Dim imageid As Integer = Image_Renderer1.CreateGdPictureImageFromFile(FileToProcess)
                    ocr1.SetImage(imageid)
                    ' RunOCR returns the id of the new result. It is kept in type and used for
                    ' every pair lookup below.
                    Dim type As String = ocr1.RunOCR()
                    If ocr1.GetStat = GdPicture14.GdPictureStatus.OK Then
                        Dim deststring As String = ""
                        ' Each pair becomes one line of the form "Name: … | Value: … | Type: … |
                        ' Accuracy: 87.5 %", with the confidence rounded to one decimal, so 87.46
                        ' shows as 87.5. Lines are joined by CR+LF with none trailing. A page with
                        ' no pairs yields "" with Success True.
                        For i As Integer = 0 To ocr1.GetKeyValuePairCount(type) - 1
                            If i <> 0 Then deststring &= vbCrLf
                            deststring &= "Name: " & ocr1.GetKeyValuePairKeyString(type, i) &
                        " | Value: " & ocr1.GetKeyValuePairValueString(type, i) &
                        " | Type: " & ocr1.GetKeyValuePairDataType(type, i).ToString &
                        " | Accuracy: " & Math.Round(ocr1.GetKeyValuePairConfidence(type, i), 1).ToString & " %"
                        Next
                        erg.Result = deststring
                        erg.Success = True
                    Else
                        erg.HasError = True
                        erg.Result = "The OCR process has failed with the status: " + ocr1.GetStat.ToString
                    End If
                Else
                    erg.HasError = True
                    erg.Result = "The AddLanguage() method has failed with the status: " + ocr1.GetStat.ToString
                End If
            Catch ex As Exception
                erg.HasException = True
                erg.ExceptionMessage = ex.Message
            End Try
            ' Frees every stored OCR result before the Using block disposes the OCR object. It
            ' sits after the Try, so it also runs after a caught exception.
            ocr1.ReleaseOCRResults()
        End Using
        Return erg
    End Function
End Class
