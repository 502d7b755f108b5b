' Reads text from fixed rectangular zones or whole pages of documents through the GdPicture
' library and returns it wrapped in OperationalResult(Of String) objects. PDFs are read from their
' embedded text layer, while other files are loaded as images and each zone is passed to
' OCR_Zone_Tif. ReadZone is the central routine: it splits a "~"-separated zone string, picks one
' page, the last page or all pages through sentinel page numbers, then cleans line breaks and
' optionally narrows the text with TextExtraction. Nothing is shared between calls except the
' library registration that LicenseGD performs.
Imports System.IO
Imports System.Security.Permissions
Imports GdPicture14
Imports GdPicture14.CultureHelper
Imports System.Text.RegularExpressions
Imports NativeSDK

Imports pelvozo
Imports pelvozo.logging


Partial Public Class OCR_routines

    ''' <summary>
    ''' Registers a key with the GdPicture LicenseManager. Failures are reported through
    ''' HasException and ExceptionMessage rather than thrown, so callers must check the result
    ''' before using other routines here.
    ''' </summary>
    Public Shared Function LicenseGD() As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)

        Try
            Dim licMng As New LicenseManager()
            licMng.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")

            ' Success is set only when RegisterKEY returns without throwing.
            result.Success = True
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' FileToProcess is untyped, so it is passed late-bound to LoadFromFile. The document is
    ''' disposed by the Using block on every path, including exceptions.
    ''' </summary>
    Public Shared Function PDFhasText(ByVal FileToProcess) As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        Dim MyRoutine As String = "OCR_routines.PDFhasText"
        Try
            Using PdfPress As New GdPicturePDF
                Dim status As GdPictureStatus = PdfPress.LoadFromFile(FileToProcess)

                ' Status 0 is GdPictureStatus.OK. Any other status is reported as an error, with
                ' the status name after a tab.
                If status = 0 Then
                    result.Success = True
                    ' PageHasText reports on the current page only, not on the whole document.
                    result.Result = PdfPress.PageHasText
                Else
                    result.HasError = True
                    result.ResultMessage = MyRoutine & " / ReasonCode=" & vbTab & status.ToString
                End If

            End Using

        Catch ex As Exception
            result.HasException = True
            ' The message carries only the routine name; the caught exception is kept in
            ' result.Exception for details.
            result.ExceptionMessage = MyRoutine & " / Exception"
            result.Exception = ex
        End Try

        Return result

    End Function


    ''' <summary>
    ''' Zones is "left~top~width~height". ActualPage is a 1-based page number, or 999999 for all
    ''' pages, or 999998 for the last page. DeleteCR, DeleteBlanks and RegExPattern post-process the
    ''' text in that order. CharWhiteList, OcrContext, OCRZoneLanguage and PathToOcrDictionarys are
    ''' used only for non-PDF files, where they are forwarded to OCR_Zone_Tif.
    ''' </summary>
    Public Shared Function ReadZone( _
        ByVal MyFile As String, _
        ByVal Zones As String, _
        ByVal ActualPage As Integer, _
        ByVal OCRZoneLanguage As String, _
        ByVal DeleteBlanks As Boolean, _
        ByVal DeleteCR As Boolean, _
        Optional ByVal CharWhiteList As String = "", _
        Optional ByVal RegExPattern As String = "", _
        Optional ByVal RegExGroup As String = "", _
        Optional ByVal OcrContext As String = "Document", _
        Optional ByVal PathToOcrDictionarys As String = "C:\it-scom\ipa-suite\dict\" _
                         ) As OperationalResult(Of String)

        Dim result As New OperationalResult(Of String)

        Dim pc As Integer = 1

        Dim p_Zona0 As String()
        ' Example: "10~20~100~30" gives left 10, top 20, width 100, height 30, converted
        ' implicitly from strings to Single. This parsing runs before the Try block, so a zone
        ' string with fewer than four parts or non-numeric parts throws to the caller.
        p_Zona0 = Zones.Split("~")
        Dim p_Zona_left As Single
        Dim p_Zona_top As Single
        Dim p_Zona_width As Single
        Dim p_Zona_height As Single
        If Zones <> "" Then
            p_Zona_left = p_Zona0(0)
            p_Zona_top = p_Zona0(1)
            p_Zona_width = p_Zona0(2)
            p_Zona_height = p_Zona0(3)
        End If


        Try
            ' Files with a ".pdf" or ".tmp" extension, compared after lower-casing, take the PDF
            ' text-layer path; every other extension is treated as an image for OCR.
            If System.IO.Path.GetExtension(MyFile).ToLower = ".PDF" _
            Or System.IO.Path.GetExtension(MyFile).ToLower = ".pdf" _
            Or System.IO.Path.GetExtension(MyFile).ToLower = ".tmp" Then

                '--------LOADING PDF
                Dim pdfPress21 As New GdPicture14.GdPicturePDF
                ' The second argument asks GdPicture to load the whole file into memory.
                Dim errs = pdfPress21.LoadFromFile(MyFile, True)

                ' On a load failure the routine returns at once, carrying the status name in
                ' ResultMessage.
                If errs <> GdPictureStatus.OK Then
                    result.HasError = True
                    result.ResultMessage = "OCR_routines.ReadZone PDF (LoadFromFile) error: " & errs.ToString
                    Return result
                End If

                If Zones <> "" Then
                    If ActualPage = 999999 Then
                        ' OCR ALL PAGES
                        Dim p21_res As String = ""

                        Dim PdfPCount As Integer = pdfPress21.GetPageCount

                        ' Pages are visited in order, but once a page yields non-empty text, later
                        ' pages are skipped by the check below. The result is therefore the text
                        ' of the first page whose zone is not empty, after cleaning and regex.
                        For PageIteration = 1 To PdfPCount

                            If p21_res = "" Then
                                pdfPress21.SelectPage(PageIteration)
                                p21_res = pdfPress21.GetPageTextArea(p_Zona_left, p_Zona_top, p_Zona_width, p_Zona_height)

                                ' DeleteCR turns each CR into CR+LF, so a lone CR becomes a pair
                                ' that DeleteBlanks can then strip. Example: "A" CR "B" becomes
                                ' "A" CR LF "B", and with DeleteBlanks also set, "AB".
                                If DeleteCR = True Then
                                    p21_res = p21_res.Replace(vbCr, vbCrLf)
                                End If
                                If DeleteBlanks = True Then
                                    p21_res = p21_res.Replace(vbCrLf, "")
                                End If

                                ' When the pattern does not match, TextExtraction returns "". On
                                ' the all-pages path that empty value lets the loop try the next
                                ' page.
                                If RegExPattern <> "" Then
                                    p21_res = TextExtraction(p21_res, RegExPattern, RegExGroup)
                                End If

                            End If

                        Next

                        'we return only the first page OCR-ed results

                        result.Success = True
                        result.Result = p21_res

                    ElseIf ActualPage = 999998 Then

                        ' OCR LAST PAGES
                        Dim p21_res As String = ""

                        ' GetPageCount gives the 1-based index of the last page.
                        pdfPress21.SelectPage(pdfPress21.GetPageCount)
                        p21_res = pdfPress21.GetPageTextArea(p_Zona_left, p_Zona_top, p_Zona_width, p_Zona_height)


                        If DeleteCR = True Then
                            p21_res = p21_res.Replace(vbCr, vbCrLf)
                        End If
                        If DeleteBlanks = True Then
                            p21_res = p21_res.Replace(vbCrLf, "")
                        End If

                        If RegExPattern <> "" Then
                            p21_res = TextExtraction(p21_res, RegExPattern, RegExGroup)
                        End If

                        result.Success = True
                        result.Result = p21_res

                    Else
                        'SINGLE PAGE SELECTION

                        pdfPress21.SelectPage(ActualPage)
                        ' Only the single-page path asks the library to detect text rotation
                        ' before the zone is read.
                        pdfPress21.GuessPageTextRotation()
                        Dim p21_res As String = ""

                        p21_res = pdfPress21.GetPageTextArea(p_Zona_left, p_Zona_top, p_Zona_width, p_Zona_height)

                        If DeleteCR = True Then
                            p21_res = p21_res.Replace(vbCr, vbCrLf)
                        End If
                        If DeleteBlanks = True Then
                            p21_res = p21_res.Replace(vbCrLf, "")
                        End If

                        If RegExPattern <> "" Then
                            p21_res = TextExtraction(p21_res, RegExPattern, RegExGroup)
                        End If

                        result.Success = True
                        result.Result = p21_res
                    End If
                Else
                    ' Without a zone, the PDF paths never read text; whole-page reading is done by
                    ' the Zone_sPDF overloads instead.
                    result.HasError = True
                    result.ResultMessage = "OCR_routines.ReadZone PDF: No Zones specified"

                End If

                pdfPress21.CloseDocument()

                'File is NOT PDF.
            Else

                ' For images, GdPictureImaging is used only for page count, page selection and
                ' status checks. The OCR itself is done by OCR_Zone_Tif, which reopens MyFile
                ' using the page number and zone coordinates.
                Dim pdfPress21 As New GdPicture14.GdPictureImaging

                If Zones <> "" Then

                    ' The returned integer is an image handle; it is freed with
                    ' ReleaseGdPictureImage after all page branches finish.
                    Dim img As Integer = pdfPress21.CreateGdPictureImageFromFile(MyFile)

                    If ActualPage = 999999 Then
                        'OCR ALL PAGES
                        Dim p21_res As String = ""

                        ' For multipage images such as TIFF this counts the frames, which are used
                        ' as 1-based pages below.
                        Dim PCount As Integer = pdfPress21.GetPageCount(img)

                        For PageIteration = 1 To PCount

                            pdfPress21.SelectPage(img, PageIteration)

                            Dim res As Integer = CInt(pdfPress21.GetHorizontalResolution(img))

                            ' The last argument names the calling routine for OCR_Zone_Tif's own
                            ' messages.
                            Dim myOCRresult = OCR_routines.OCR_Zone_Tif(MyFile, PathToOcrDictionarys, _
                                                                        OCRZoneLanguage, OcrContext, _
                                                                        CharWhiteList, PageIteration, _
                                                                        p_Zona_left, p_Zona_top, p_Zona_width, p_Zona_height, _
                                                                        "OCR_routines.ReadZone")


                            ' A page whose OCR reports an error or exception adds nothing, and the
                            ' remaining pages are still processed. Unlike the PDF path, text from
                            ' all pages is concatenated.
                            If Not myOCRresult.HasError And Not myOCRresult.HasException Then
                                p21_res = p21_res & myOCRresult.Result
                            End If

                        Next

                        ' Success needs both a clean imaging status and at least some text.
                        ' Otherwise the status name is put in Result, not ResultMessage, with
                        ' HasError set.
                        If pdfPress21.GetStat = 0 And p21_res <> "" Then

                            If DeleteCR = True Then
                                p21_res = p21_res.Replace(vbCr, vbCrLf)
                            End If
                            If DeleteBlanks = True Then
                                p21_res = p21_res.Replace(vbCrLf, "")
                            End If

                            If RegExPattern <> "" Then
                                p21_res = TextExtraction(p21_res, RegExPattern, RegExGroup)
                            End If

                            'store the result
                            result.Success = True
                            result.Result = p21_res

                            pc = pc + 1

                        Else
                            result.HasError = True
                            result.Result = pdfPress21.GetStat.ToString
                        End If
                    ElseIf ActualPage = 999998 Then
                        'OCR LAST PAGE ONLY
                        Dim p21_res As String = ""
                        Dim PCount As Integer = pdfPress21.GetPageCount(img)
                        pdfPress21.SelectPage(img, PCount)
                        Dim res As Integer = CInt(pdfPress21.GetHorizontalResolution(img))

                        Dim myOCRresult = OCR_routines.OCR_Zone_Tif(MyFile, PathToOcrDictionarys, _
                                                                    OCRZoneLanguage, OcrContext, _
                                                                    CharWhiteList, PCount, _
                                                                    p_Zona_left, p_Zona_top, p_Zona_width, p_Zona_height, _
                                                                    "OCR_routines.ReadZone")


                        ' A failed OCR leaves p21_res empty, yet this path still reports Success
                        ' when the imaging status is 0. Callers may therefore get Success with
                        ' empty text.
                        If Not myOCRresult.HasError And Not myOCRresult.HasException Then
                            p21_res = myOCRresult.Result
                        End If

                        If pdfPress21.GetStat = 0 Then
                            If DeleteCR = True Then
                                p21_res = p21_res.Replace(vbCr, vbCrLf)
                            End If
                            If DeleteBlanks = True Then
                                p21_res = p21_res.Replace(vbCrLf, "")
                            End If

                            If RegExPattern <> "" Then
                                p21_res = TextExtraction(p21_res, RegExPattern, RegExGroup)
                            End If

                            'store the result
                            result.Success = True
                            result.Result = p21_res
                            pc = pc + 1

                        Else
                            result.HasError = True
                            result.Result = pdfPress21.GetStat.ToString
                        End If
                    Else
                        'OCR ONLY A PAGE SPECIFIED
                        pdfPress21.SelectPage(img, ActualPage)
                        Dim res As Integer = CInt(pdfPress21.GetHorizontalResolution(img))
                        Dim p21_res As String = ""

                        ' ActualPage is passed through unchanged, so OCR_Zone_Tif reads the same
                        ' 1-based page that was selected here.
                        Dim myOCRresult = OCR_routines.OCR_Zone_Tif(MyFile, PathToOcrDictionarys, _
                                                                    OCRZoneLanguage, OcrContext, _
                                                                    CharWhiteList, ActualPage, _
                                                                    p_Zona_left, p_Zona_top, p_Zona_width, p_Zona_height, _
                                                                    "OCR_routines.ReadZone")


                        If Not myOCRresult.HasError And Not myOCRresult.HasException Then
                            p21_res = myOCRresult.Result
                        End If

                        If pdfPress21.GetStat = 0 Then

                            If DeleteCR = True Then
                                p21_res = p21_res.Replace(vbCr, vbCrLf)
                            End If

                            If DeleteBlanks = True Then
                                p21_res = p21_res.Replace(vbCrLf, "")
                            End If

                            If RegExPattern <> "" Then
                                p21_res = TextExtraction(p21_res, RegExPattern, RegExGroup)
                            End If

                            'store the result
                            result.Success = True
                            result.Result = p21_res
                            pc = pc + 1

                        Else
                            result.HasError = True
                            result.Result = pdfPress21.GetStat.ToString
                        End If
                    End If

                    pdfPress21.ReleaseGdPictureImage(img)
                Else
                    result.HasError = True
                    result.ResultMessage = "OCR_routines.ReadZone PDF: No Zones specified"
                End If

            End If

        Catch ex As Exception

        End Try

        Return result

    End Function


    ''' <summary>
    ''' Returns the whole first match of pattern in str, or, when groups is given, that group's
    ''' value looked up by name; a numeric string such as "1" selects the numbered group. Example:
    ''' "Invoice 1234" with pattern "Invoice (\d+)" gives "Invoice 1234" without a group and "1234"
    ''' with "1". No match, or a group that did not take part, gives "".
    ''' </summary>
    Public Shared Function TextExtraction(ByVal str As String, ByVal pattern As String, Optional ByVal groups As String = "") As String

        Dim rslt As String = ""
        Try
            Dim m As Match = Regex.Match(str, pattern)
            If groups = "" Then
                If m.Success Then
                    rslt = m.Value
                End If
            Else
                If m.Success Then
                    rslt = m.Groups(groups).Value
                End If
            End If
        Catch ex As Exception
            ' An invalid pattern or other failure shows a message box and falls through to return
            ' "", so this can block a non-interactive caller.
            MsgBox(ex.Message)
        End Try
        Return rslt
    End Function


    ''' <summary>
    ''' Returns the text inside one rectangle of a given PDF page. All parameters are untyped, so
    ''' page and the coordinates are converted late-bound when passed to GdPicture.
    ''' </summary>
    Public Shared Function Zone_sPDF(ByVal FileToProcess, ByVal page, ByVal left, ByVal top, ByVal width, ByVal height) As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        Dim MyRoutine As String = "OCR_routines.Zone_sPDF"

        Dim PdfPress As New GdPicturePDF

        Try
            Dim status As GdPictureStatus = PdfPress.LoadFromFile(FileToProcess)

            If status = 0 Then
                ' The page must be selected before GetPageTextArea, which always reads from the
                ' current page.
                PdfPress.SelectPage(page)

                result.Success = True
                result.Result = PdfPress.GetPageTextArea(left, top, width, height)
            Else
                result.HasError = True
                result.ResultMessage = MyRoutine & " / ReasonCode=" & vbTab & status.ToString
            End If


        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = MyRoutine & " / Exception"

            PdfPress.Dispose()
        End Try

        PdfPress.Dispose()

        Return result

    End Function

    ''' <summary>
    ''' Same load-and-select steps as the zone overload, but returns the complete text of the chosen
    ''' page.
    ''' </summary>
    Public Shared Function Zone_sPDF(ByVal FileToProcess, ByVal page) As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        Dim MyRoutine As String = "OCR_routines.Zone_sPDF"

        Dim PdfPress As New GdPicturePDF

        Try
            Dim status As GdPictureStatus = PdfPress.LoadFromFile(FileToProcess)

            If status = 0 Then
                PdfPress.SelectPage(page)

                result.Success = True
                result.Result = PdfPress.GetPageText()

            Else
                result.HasError = True
                result.ResultMessage = MyRoutine & " / ReasonCode=" & vbTab & status.ToString
            End If

        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = MyRoutine & " / Exception"

            PdfPress.Dispose()
        End Try

        PdfPress.Dispose()

        Return result

    End Function

    ''' <summary>
    ''' Returns the text of every page in order, each followed by a form feed. Example: pages "A"
    ''' and "B" give "A" FF "B" FF, so splitting on form feeds yields one empty trailing item.
    ''' </summary>
    Public Shared Function Zone_sPDF(ByVal FileToProcess) As OperationalResult(Of String)
        Dim result = New OperationalResult(Of String)
        Dim MyRoutine As String = "OCR_routines.Zone_sPDF"

        Dim myResult As String = Nothing
        Dim PdfPress As New GdPicturePDF

        Try
            Dim status As GdPictureStatus = PdfPress.LoadFromFile(FileToProcess)

            If status = 0 Then

                ' myResult starts as Nothing, and concatenating with Nothing acts as "", so the
                ' first page needs no special case.
                Dim PDFPCount As Integer = PdfPress.GetPageCount

                For PageIteration = 1 To PDFPCount
                    PdfPress.SelectPage(PageIteration)
                    myResult = myResult & PdfPress.GetPageText() & vbFormFeed
                Next


            Else
                result.HasError = True
                result.ResultMessage = MyRoutine & " / ReasonCode=" & vbTab & status.ToString
            End If

        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = MyRoutine & " / Exception"

            PdfPress.Dispose()
        End Try

        ' Success and Result are set after the Try block, even when the load failed or an
        ' exception was caught; in those cases Result is Nothing. Callers must check HasError and
        ' HasException as well as Success.
        result.Success = True
        result.Result = myResult

        PdfPress.Dispose()

        Return result

    End Function

End Class
