' Extracts text from documents in three ways, each returning an OperationalResult(Of String) whose
' Result holds the text, or whose HasError or HasException flag and message describe the failure.
' Zone_sPDF reads the text already stored in a PDF, for a rectangle of one page, for one whole
' page, or for every page joined together. OCR_Zone_PicturePDF renders one PDF page to a bitmap at
' a chosen dpi and runs GdPictureOCR on it, while OCR_Zone_Tif runs the same OCR on a page of an
' image file loaded through GdPictureImaging. The OCR methods follow one setup order: load, select
' the page, hand the image to the engine, set resource folder, languages, context, character set
' and mode, then run OCR and read the text. No state is kept between calls, and failures are
' reported through the flags rather than thrown to the caller.
Imports GdPicture14
Imports pelvozo.logging

''' <summary>
''' All members are Shared and keep no fields, so each call is independent. Parameters without an As
''' clause are Object and are bound late at run time, so a value of the wrong type only fails when
''' it is used, inside each method's Try.
''' </summary>
Public Class OCR_functions
    ''' <summary>
    ''' Reads the stored text layer, not OCR, so it returns text only for PDFs that already contain
    ''' text. The four zone values go to GetPageTextArea unchanged, with no dpi scaling, unlike the
    ''' OCR zone overloads, which multiply by a resolution.
    ''' </summary>
    Public Shared Function Zone_sPDF(FileToProcess, page, left, top, width, height) As OperationalResult(Of String)
        ' it takes a zone (rectangle) of a generic pdf file
        Dim oResult As New OperationalResult(Of String)
        ' The same prefix is shared by all three Zone_sPDF overloads, so a message alone does not
        ' tell which overload produced it.
        Dim logging_prefix = "<zone sPDF> - "
        Try
            Dim pdf As New GdPicture14.GdPicturePDF
            ' Loading returns a status instead of throwing, so a missing or unreadable file ends
            ' in the Else branch with HasError set, not in the Catch.
            Dim mystatus As GdPictureStatus = pdf.LoadFromFile(FileToProcess)
            If mystatus = GdPictureStatus.OK Then
                ' The page number is passed straight to SelectPage. The all-pages overload counts
                ' from 1 to GetPageCount, so page numbers here are read the same way.
                pdf.SelectPage(page)
                Dim ZoneOCR As String = pdf.GetPageTextArea(left, top, width, height)

                ' Result is set only on the success path. On a load failure it stays at its
                ' default, and callers must check HasError before using it.
                oResult.Result = ZoneOCR
            Else
                oResult.HasError = True
                ' The status name from the load call is appended so the log shows which GdPicture
                ' status caused the failure.
                oResult.ResultMessage = logging_prefix & String.Format("loading ghostscript pdf file ends with error {0}", mystatus.ToString)
            End If
        Catch ex As Exception
            ' HasException is kept apart from HasError, so callers can tell a thrown failure from
            ' a status failure. ex.Message is not included here, so the log shows only the fixed
            ' text.
            oResult.HasException = True
            oResult.ExceptionMessage = logging_prefix & " Error opening the input file"
        End Try
        Return oResult
    End Function

    ''' <summary>
    ''' Same flow as the zone overload, but GetPageText returns all text on the selected page, so no
    ''' coordinates are needed.
    ''' </summary>
    Public Shared Function Zone_sPDF(FileToProcess, page) As OperationalResult(Of String)
        ' legge il testo di una pagina del pdf
        Dim oResult As New OperationalResult(Of String)
        Dim logging_prefix = "<zone sPDF> - "
        Try
            Dim pdf As New GdPicture14.GdPicturePDF
            Dim mystatus As GdPictureStatus = pdf.LoadFromFile(FileToProcess)
            If mystatus = GdPictureStatus.OK Then
                ' If SelectPage fails, for example for a page number past the end, no status is
                ' checked here, and what GetPageText then returns depends on the library.
                pdf.SelectPage(page)
                Dim ZoneOCR As String = pdf.GetPageText()

                oResult.Result = ZoneOCR
            Else
                oResult.HasError = True
                oResult.ResultMessage = logging_prefix & String.Format("loading ghostscript pdf file ends with error {0}", mystatus.ToString)
            End If
        Catch ex As Exception
            oResult.HasException = True
            oResult.ExceptionMessage = logging_prefix & " Error opening the input file"
        End Try
        Return oResult
    End Function

    ''' <summary>
    ''' Returns the text of every page as one string. Result is assigned after the Try, so it
    ''' carries whatever was gathered before a failure: Nothing if loading failed, or the pages read
    ''' so far if an exception stopped the loop.
    ''' </summary>
    Public Shared Function Zone_sPDF(FileToProcess) As OperationalResult(Of String)
        ' legge il testo di tutte le pagine del pdf, alternativo al metodo dell'OCR
        Dim oResult As New OperationalResult(Of String)
        Dim logging_prefix = "<zone sPDF> - "
        ' Starts as Nothing. The VB & operator treats Nothing as an empty string, so the first
        ' page needs no special case.
        Dim oZoneOCR As String = Nothing
        Try
            Dim pdf As New GdPicture14.GdPicturePDF
            Dim mystatus As GdPictureStatus = pdf.LoadFromFile(FileToProcess)
            If mystatus = GdPictureStatus.OK Then
                ' Pages are read in order from 1 to GetPageCount. A document with zero pages skips
                ' the loop and leaves the result as Nothing.
                For i = 1 To pdf.GetPageCount
                    pdf.SelectPage(i)
                    ' Each page's text is followed by two CRLF pairs, which leaves a blank line
                    ' between pages and a trailing one at the end. For example, two pages with
                    ' text "A" and "B" give "A" CRLF CRLF "B" CRLF CRLF.
                    oZoneOCR = oZoneOCR & pdf.GetPageText() & vbCrLf & vbCrLf
                Next
            Else
                oResult.HasError = True
                oResult.ResultMessage = logging_prefix & String.Format("loading ghostscript pdf file ends with error {0}", mystatus.ToString)
            End If
        Catch ex As Exception
            oResult.HasException = True
            oResult.ExceptionMessage = logging_prefix & " Error opening the input file"
        End Try
        ' This is outside the Try on purpose, so partial text is still returned together with the
        ' HasException flag.
        oResult.Result = oZoneOCR
        Return oResult
    End Function

    ''' <summary>
    ''' Runs OCR on a rectangle of one page of an image-only PDF. The page is rendered to a bitmap
    ''' at dpi pixels per inch, and the zone values are multiplied by dpi to get pixel coordinates,
    ''' so callers give left, top, width and height in inches.
    ''' </summary>
    Public Shared Function OCR_Zone_PicturePDF(FileToProcess, ResourceFolder, language, context, characterSet, page, dpi, left, top, width, height, ocr_quality) As OperationalResult(Of String)
        ' legge una sezione del documento dato da un sottoinsieme specificate di punti
        Dim oResult As New OperationalResult(Of String)
        Dim logging_prefix = "<OCR zone pic  pdf> - "
        Try
            ' Both engine objects are created before loading. On the normal paths they are
            ' disposed at the end, whatever the load outcome.
            Dim ocr As New GdPicture14.GdPictureOCR
            Dim pdf As New GdPicture14.GdPicturePDF
            ' The load status is tested here, but the error message below reads pdf.GetStat(),
            ' which reports the status of the last PDF call.
            Dim mystatus As GdPictureStatus = pdf.LoadFromFile(FileToProcess)
            If mystatus = GdPictureStatus.OK Then
                pdf.SelectPage(page)
                ' Rendering returns an image ID held by GdPicture, not a .NET bitmap. The ID must
                ' be released with DisposeImage after OCR, which happens once OCR has run.
                Dim bmpID As Integer = pdf.RenderPageToGdPictureImage(dpi, True, 0)
                ' AndAlso makes SetImage run only when rendering succeeded, so the engine never
                ' receives an ID from a failed render. The engine must have its image before
                ' RunOCR.
                If pdf.GetStat = GdPictureStatus.OK AndAlso ocr.SetImage(bmpID) = GdPictureStatus.OK Then
                    ' The resource folder is where the engine looks for its language data. It is
                    ' set before any language is added.
                    ocr.ResourceFolder = ResourceFolder
                    ' English and Italian are always loaded, whatever the language argument says,
                    ' so text in those two languages is always recognised.
                    ocr.AddLanguage(OCRLanguage.English)
                    ocr.AddLanguage(OCRLanguage.Italian)

                    Dim cres As String
                    ' Select Case True runs only the first case whose Contains test is true, so at
                    ' most one extra language is added. For example, "fra+ger" adds only French,
                    ' because "fra" is tested before "ger". A string with none of the listed codes
                    ' adds nothing beyond English and Italian.
                    Select Case True
                        Case language.Contains("fra")
                            ocr.AddLanguage(OCRLanguage.French)
                        Case language.Contains("esp")
                            ocr.AddLanguage(OCRLanguage.Spanish)
                        Case language.Contains("ger")
                            ocr.AddLanguage(OCRLanguage.German)
                        Case language.Contains("dut")
                            ocr.AddLanguage(OCRLanguage.Dutch)
                        ' "chi_sim" and "chi_tra" are matched in full, so the plain "chi" they
                        ' share does not select either one. Simplified Chinese is tested first.
                        Case language.Contains("chi_sim")
                            ocr.AddLanguage(OCRLanguage.ChinesePRC)
                        Case language.Contains("swe")
                            ocr.AddLanguage(OCRLanguage.Swedish)
                        Case language.Contains("nor")
                            ocr.AddLanguage(OCRLanguage.Norwegian)
                        Case language.Contains("por")
                            ocr.AddLanguage(OCRLanguage.Portuguese)
                        Case language.Contains("dan")
                            ocr.AddLanguage(OCRLanguage.Danish)
                        Case language.Contains("alb")
                            ocr.AddLanguage(OCRLanguage.Albanian)
                        Case language.Contains("cro")
                            ocr.AddLanguage(OCRLanguage.Croatian)
                        Case language.Contains("fin")
                            ocr.AddLanguage(OCRLanguage.Finnish)
                        Case language.Contains("hun")
                            ocr.AddLanguage(OCRLanguage.Hungarian)
                        Case language.Contains("ind")
                            ocr.AddLanguage(OCRLanguage.Indonesian)
                        Case language.Contains("jpn")
                            ocr.AddLanguage(OCRLanguage.Japanese)
                        Case language.Contains("pol")
                            ocr.AddLanguage(OCRLanguage.Polish)
                        Case language.Contains("ron")
                            ocr.AddLanguage(OCRLanguage.Romanian)
                        Case language.Contains("rus")
                            ocr.AddLanguage(OCRLanguage.Russian)
                        Case language.Contains("tur")
                            ocr.AddLanguage(OCRLanguage.Turkish)
                        Case language.Contains("glg")
                            ocr.AddLanguage(OCRLanguage.Galician)
                        Case language.Contains("est")
                            ocr.AddLanguage(OCRLanguage.Estonian)
                        Case language.Contains("fao")
                            ocr.AddLanguage(OCRLanguage.Faroese)
                        Case language.Contains("gre")
                            ocr.AddLanguage(OCRLanguage.GreekModern)
                        Case language.Contains("gle")
                            ocr.AddLanguage(OCRLanguage.Irish)
                        ' "scc" is tested before "src". They share no three-letter substring, so
                        ' each code selects only its own Serbian script.
                        Case language.Contains("scc")
                            ocr.AddLanguage(OCRLanguage.SerbianCyrillic)
                        Case language.Contains("src")
                            ocr.AddLanguage(OCRLanguage.SerbianLatin)
                        Case language.Contains("slo")
                            ocr.AddLanguage(OCRLanguage.Slovak)
                        Case language.Contains("slv")
                            ocr.AddLanguage(OCRLanguage.Slovenian)
                        Case language.Contains("ukr")
                            ocr.AddLanguage(OCRLanguage.Ukrainian)
                        Case language.Contains("cat")
                            ocr.AddLanguage(OCRLanguage.Catalan)
                        Case language.Contains("mon")
                            ocr.AddLanguage(OCRLanguage.Mongolian)
                        Case language.Contains("ara")
                            ocr.AddLanguage(OCRLanguage.Arabic)
                        Case language.Contains("vie")
                            ocr.AddLanguage(OCRLanguage.Vietnamese)
                        Case language.Contains("chi_tra")
                            ocr.AddLanguage(OCRLanguage.Chinese)
                        Case language.Contains("kaz")
                            ocr.AddLanguage(OCRLanguage.Kazakh)
                        Case language.Contains("jav")
                            ocr.AddLanguage(OCRLanguage.Javanese)
                        Case language.Contains("ice")
                            ocr.AddLanguage(OCRLanguage.Icelandic)
                        Case language.Contains("lav")
                            ocr.AddLanguage(OCRLanguage.Latvian)
                        Case language.Contains("lit")
                            ocr.AddLanguage(OCRLanguage.Lithuanian)
                        Case language.Contains("bul")
                            ocr.AddLanguage(OCRLanguage.Bulgarian)
                    End Select

                    ' Maps the caller's context names to OCR contexts. The names are not the
                    ' library's own terms: for example "Digits" selects single-line mode and
                    ' "ItDate" selects single-word mode. Any other value, including a different
                    ' spelling or case, assigns no Context, and the engine keeps whatever value it
                    ' already had.
                    Select Case context
                        ' An empty string and "Default" both pick whole-document layout analysis,
                        ' the general case for full pages of text.
                        Case "", "Default"
                            ocr.Context = OCRContext.OCRContextDocument
                        Case "Digits"
                            ocr.Context = OCRContext.OCRContextSingleLine
                        Case "ItDate"
                            ocr.Context = OCRContext.OCRContextSingleWord
                        Case "ItTel"
                            ocr.Context = OCRContext.OCRContextSingleBlockVertical
                        Case "ItNiprel"
                            ocr.Context = OCRContext.OCRContextSingleColumn
                        Case "BBlock"
                            ocr.Context = OCRContext.OCRContextRawLine
                        Case "CB_Image"
                            ocr.Context = OCRContext.OCRContextSingleBlock
                        Case "NN"
                            ocr.Context = OCRContext.OCRContextSingleChar
                        Case "LED"
                            ocr.Context = OCRContext.OCRContextSingleWordCircle
                        Case "NoNN"
                            ocr.Context = OCRContext.OCRContextSparseText
                    End Select

                    ' The character set is passed through unchanged. What it restricts, and how an
                    ' empty value is treated, is decided by GdPictureOCR.
                    ocr.CharacterSet = characterSet
                    ' Only the exact string "Max" selects accuracy mode. Anything else, including
                    ' "max" or an empty value, falls back to speed mode.
                    If ocr_quality = "Max" Then
                        ocr.OCRMode = OCRMode.FavorAccuracy
                    Else
                        ocr.OCRMode = OCRMode.FavorSpeed
                    End If
                    ' Converts inches to pixels of the bitmap rendered at the same dpi. For
                    ' example, at dpi 300, left 1.5, top 2, width 3 and height 0.5 give an ROI at
                    ' pixel (450, 600), 900 wide and 150 high.
                    ocr.SetROI(left * dpi, top * dpi, width * dpi, height * dpi)

                    ' RunOCR returns the identifier of the stored result. That identifier is the
                    ' key GetOCRResultText needs to fetch the text.
                    cres = ocr.RunOCR
                    ' The status is read after the run, because RunOCR reports failure through
                    ' GetStat and not through its return value.
                    If ocr.GetStat = GdPictureStatus.OK Then
                        oResult.Result = ocr.GetOCRResultText(cres)
                    Else
                        oResult.HasError = True
                        oResult.ResultMessage = logging_prefix & String.Format("execution ends with error {0}", ocr.GetStat.ToString)
                    End If
                    ' The rendered bitmap is released once its text has been taken. The OCR result
                    ' text has already been copied into oResult at this point.
                    GdPicture14.GdPictureDocumentUtilities.DisposeImage(bmpID)

                Else
                    oResult.HasError = True
                    ' Both statuses go into the message because this branch covers either a failed
                    ' render or a failed SetImage, and only the two together show which one
                    ' failed.
                    oResult.ResultMessage = logging_prefix & String.Format("rendering ends with error {0}, ocr is {1}", pdf.GetStat().ToString, ocr.GetStat.ToString)
                End If
                ' The document is closed only after the loaded page has been rendered and used. A
                ' document that failed to load skips this call.
                pdf.CloseDocument()


            Else
                oResult.HasError = True
                oResult.ResultMessage = logging_prefix & String.Format("loading pdf file ends with error {0}", pdf.GetStat().ToString)
            End If
            ' Disposal follows the If, so it runs on both the success and the load-error paths. If
            ' an exception is thrown first, these lines are skipped.
            ocr.Dispose()
            pdf.Dispose()
        Catch ex As Exception
            ' Unlike OCR_Zone_Tif, the exception text is not appended, so only the fixed message
            ' reaches the caller.
            oResult.HasException = True
            oResult.ExceptionMessage = logging_prefix & "Error while run ocr on picture-pdf file"
        End Try
        Return oResult
    End Function

    ''' <summary>
    ''' Whole-page version of the zone overload: same rendering, languages, context and mode, but
    ''' SetROI is never called, so the engine reads the full rendered page. With no As clause, the
    ''' function's return type is Object. The returned value is still an OperationalResult(Of
    ''' String), so callers need a cast or late binding to read it.
    ''' </summary>
    Public Shared Function OCR_Zone_PicturePDF(FileToProcess, ResourceFolder, language, context, characterSet, page, dpi, ocr_quality)
        ' legge tutta la pagina del pdf
        Dim oResult As New OperationalResult(Of String)
        Dim logging_prefix = "<OCR zone pic  pdf> - "
        Try
            Dim ocr As New GdPicture14.GdPictureOCR
            Dim pdf As New GdPicture14.GdPicturePDF
            Dim mystatus As GdPictureStatus = pdf.LoadFromFile(FileToProcess)
            If mystatus = GdPictureStatus.OK Then
                pdf.SelectPage(page)
                ' The dpi sets the size of the bitmap the engine reads. For example, a page 8.5
                ' inches wide rendered at 200 dpi becomes 1700 pixels wide.
                Dim bmpID As Integer = pdf.RenderPageToGdPictureImage(dpi, True, 0)
                If pdf.GetStat = GdPictureStatus.OK AndAlso ocr.SetImage(bmpID) = GdPictureStatus.OK Then
                    ocr.ResourceFolder = ResourceFolder
                    ocr.AddLanguage(OCRLanguage.English)
                    ocr.AddLanguage(OCRLanguage.Italian)

                    Dim cres As String
                    ' As in the zone overload, only the first matching code adds a language, on
                    ' top of the fixed English and Italian.
                    Select Case True
                        Case language.Contains("fra")
                            ocr.AddLanguage(OCRLanguage.French)
                        Case language.Contains("esp")
                            ocr.AddLanguage(OCRLanguage.Spanish)
                        Case language.Contains("ger")
                            ocr.AddLanguage(OCRLanguage.German)
                        Case language.Contains("dut")
                            ocr.AddLanguage(OCRLanguage.Dutch)
                        Case language.Contains("chi_sim")
                            ocr.AddLanguage(OCRLanguage.ChinesePRC)
                        Case language.Contains("swe")
                            ocr.AddLanguage(OCRLanguage.Swedish)
                        Case language.Contains("nor")
                            ocr.AddLanguage(OCRLanguage.Norwegian)
                        Case language.Contains("por")
                            ocr.AddLanguage(OCRLanguage.Portuguese)
                        Case language.Contains("dan")
                            ocr.AddLanguage(OCRLanguage.Danish)
                        Case language.Contains("alb")
                            ocr.AddLanguage(OCRLanguage.Albanian)
                        Case language.Contains("cro")
                            ocr.AddLanguage(OCRLanguage.Croatian)
                        Case language.Contains("fin")
                            ocr.AddLanguage(OCRLanguage.Finnish)
                        Case language.Contains("hun")
                            ocr.AddLanguage(OCRLanguage.Hungarian)
                        Case language.Contains("ind")
                            ocr.AddLanguage(OCRLanguage.Indonesian)
                        Case language.Contains("jpn")
                            ocr.AddLanguage(OCRLanguage.Japanese)
                        Case language.Contains("pol")
                            ocr.AddLanguage(OCRLanguage.Polish)
                        Case language.Contains("ron")
                            ocr.AddLanguage(OCRLanguage.Romanian)
                        Case language.Contains("rus")
                            ocr.AddLanguage(OCRLanguage.Russian)
                        Case language.Contains("tur")
                            ocr.AddLanguage(OCRLanguage.Turkish)
                        Case language.Contains("glg")
                            ocr.AddLanguage(OCRLanguage.Galician)
                        Case language.Contains("est")
                            ocr.AddLanguage(OCRLanguage.Estonian)
                        Case language.Contains("fao")
                            ocr.AddLanguage(OCRLanguage.Faroese)
                        Case language.Contains("gre")
                            ocr.AddLanguage(OCRLanguage.GreekModern)
                        Case language.Contains("gle")
                            ocr.AddLanguage(OCRLanguage.Irish)
                        Case language.Contains("scc")
                            ocr.AddLanguage(OCRLanguage.SerbianCyrillic)
                        Case language.Contains("src")
                            ocr.AddLanguage(OCRLanguage.SerbianLatin)
                        Case language.Contains("slo")
                            ocr.AddLanguage(OCRLanguage.Slovak)
                        Case language.Contains("slv")
                            ocr.AddLanguage(OCRLanguage.Slovenian)
                        Case language.Contains("ukr")
                            ocr.AddLanguage(OCRLanguage.Ukrainian)
                        Case language.Contains("cat")
                            ocr.AddLanguage(OCRLanguage.Catalan)
                        Case language.Contains("mon")
                            ocr.AddLanguage(OCRLanguage.Mongolian)
                        Case language.Contains("ara")
                            ocr.AddLanguage(OCRLanguage.Arabic)
                        Case language.Contains("vie")
                            ocr.AddLanguage(OCRLanguage.Vietnamese)
                        Case language.Contains("chi_tra")
                            ocr.AddLanguage(OCRLanguage.Chinese)
                        Case language.Contains("kaz")
                            ocr.AddLanguage(OCRLanguage.Kazakh)
                        Case language.Contains("jav")
                            ocr.AddLanguage(OCRLanguage.Javanese)
                        Case language.Contains("ice")
                            ocr.AddLanguage(OCRLanguage.Icelandic)
                        Case language.Contains("lav")
                            ocr.AddLanguage(OCRLanguage.Latvian)
                        Case language.Contains("lit")
                            ocr.AddLanguage(OCRLanguage.Lithuanian)
                        Case language.Contains("bul")
                            ocr.AddLanguage(OCRLanguage.Bulgarian)
                    End Select

                    ' Unrecognised context names assign nothing here either, so the two PDF
                    ' overloads behave alike for the same arguments.
                    Select Case context
                        Case "", "Default"
                            ocr.Context = OCRContext.OCRContextDocument
                        Case "Digits"
                            ocr.Context = OCRContext.OCRContextSingleLine
                        Case "ItDate"
                            ocr.Context = OCRContext.OCRContextSingleWord
                        Case "ItTel"
                            ocr.Context = OCRContext.OCRContextSingleBlockVertical
                        Case "ItNiprel"
                            ocr.Context = OCRContext.OCRContextSingleColumn
                        Case "BBlock"
                            ocr.Context = OCRContext.OCRContextRawLine
                        Case "CB_Image"
                            ocr.Context = OCRContext.OCRContextSingleBlock
                        Case "NN"
                            ocr.Context = OCRContext.OCRContextSingleChar
                        Case "LED"
                            ocr.Context = OCRContext.OCRContextSingleWordCircle
                        Case "NoNN"
                            ocr.Context = OCRContext.OCRContextSparseText
                    End Select

                    ocr.CharacterSet = characterSet
                    If ocr_quality = "Max" Then
                        ocr.OCRMode = OCRMode.FavorAccuracy
                    Else
                        ocr.OCRMode = OCRMode.FavorSpeed
                    End If

                    ' With no ROI set, the result covers the whole page.
                    cres = ocr.RunOCR
                    If ocr.GetStat = GdPictureStatus.OK Then
                        oResult.Result = ocr.GetOCRResultText(cres)
                    Else
                        oResult.HasError = True
                        oResult.ResultMessage = logging_prefix & String.Format("execution ends with error {0}", ocr.GetStat.ToString)
                    End If
                    ' Releases the page bitmap created by RenderPageToGdPictureImage. This line
                    ' runs only when rendering and SetImage both succeeded.
                    GdPicture14.GdPictureDocumentUtilities.DisposeImage(bmpID)

                Else
                    oResult.HasError = True
                    oResult.ResultMessage = logging_prefix & String.Format("rendering ends with error {0}, ocr is {1}", pdf.GetStat().ToString, ocr.GetStat.ToString)
                End If
                pdf.CloseDocument()
            Else
                oResult.HasError = True
                oResult.ResultMessage = logging_prefix & String.Format("loading pdf file ends with error {0}", pdf.GetStat().ToString)
            End If
            ' Runs whether loading succeeded or not, as long as no exception was thrown earlier in
            ' the Try.
            ocr.Dispose()
            pdf.Dispose()
        Catch ex As Exception
            oResult.HasException = True
            oResult.ExceptionMessage = logging_prefix & "Error while run ocr on picture-pdf file"
        End Try
        Return oResult
    End Function

    ''' <summary>
    ''' Runs OCR on a rectangle of one page of an image file. Here the zone values are scaled by the
    ''' image's own horizontal resolution instead of a requested dpi, so they are still given in
    ''' inches of the scanned page.
    ''' </summary>
    Public Shared Function OCR_Zone_Tif(FileToProcess, ResourceFolder, language, context, characterSet, page, left, top, width, height, ocr_quality) As OperationalResult(Of String)
        ' legge una zona ocr di un documento dato
        Dim oResult As New OperationalResult(Of String)
        Dim logging_prefix = "<OCR zone tif> - "
        Try
            Dim ocr As New GdPicture14.GdPictureOCR
            Dim myImaging As New GdPicture14.GdPictureImaging
            Dim myImageID As Integer
            ' Loads the file into GdPicture's image store and returns an integer ID. The call's
            ' outcome is read from GetStat on the next line, not from the ID.
            myImageID = myImaging.CreateGdPictureImageFromFile(FileToProcess)
            ' A fixed name is used as the OCR result identifier. RunOCR stores the result under
            ' it, GetOCRResultText reads it back, and ReleaseOCRResult frees it.
            Dim res As String = "ocr_res"
            If myImaging.GetStat() = GdPictureStatus.OK Then
                ' Picks the page of a multipage image before the resolution is read and the image
                ' is handed to the engine, so both refer to the selected page.
                myImaging.TiffSelectPage(myImageID, page)
                ' The horizontal resolution in dots per inch is the only scale factor. It is
                ' applied to the vertical values too, which matches pixel positions only when both
                ' resolutions are equal.
                Dim hres As Single = myImaging.GetHorizontalResolution(myImageID)

                ' Engine setup follows the same steps as in the PDF methods, but here it comes
                ' before SetImage. The languages, context and ROI are set on the engine itself,
                ' not on the image.
                ocr.ResourceFolder = ResourceFolder
                ocr.AddLanguage(OCRLanguage.English)
                ocr.AddLanguage(OCRLanguage.Italian)

                ' Only the first code found in the language string adds a language. English and
                ' Italian are always present from the two calls above.
                Select Case True
                    Case language.Contains("fra")
                        ocr.AddLanguage(OCRLanguage.French)
                    Case language.Contains("esp")
                        ocr.AddLanguage(OCRLanguage.Spanish)
                    Case language.Contains("ger")
                        ocr.AddLanguage(OCRLanguage.German)
                    Case language.Contains("dut")
                        ocr.AddLanguage(OCRLanguage.Dutch)
                    Case language.Contains("chi_sim")
                        ocr.AddLanguage(OCRLanguage.ChinesePRC)
                    Case language.Contains("swe")
                        ocr.AddLanguage(OCRLanguage.Swedish)
                    Case language.Contains("nor")
                        ocr.AddLanguage(OCRLanguage.Norwegian)
                    Case language.Contains("por")
                        ocr.AddLanguage(OCRLanguage.Portuguese)
                    Case language.Contains("dan")
                        ocr.AddLanguage(OCRLanguage.Danish)
                    Case language.Contains("alb")
                        ocr.AddLanguage(OCRLanguage.Albanian)
                    Case language.Contains("cro")
                        ocr.AddLanguage(OCRLanguage.Croatian)
                    Case language.Contains("fin")
                        ocr.AddLanguage(OCRLanguage.Finnish)
                    Case language.Contains("hun")
                        ocr.AddLanguage(OCRLanguage.Hungarian)
                    Case language.Contains("ind")
                        ocr.AddLanguage(OCRLanguage.Indonesian)
                    Case language.Contains("jpn")
                        ocr.AddLanguage(OCRLanguage.Japanese)
                    Case language.Contains("pol")
                        ocr.AddLanguage(OCRLanguage.Polish)
                    Case language.Contains("ron")
                        ocr.AddLanguage(OCRLanguage.Romanian)
                    Case language.Contains("rus")
                        ocr.AddLanguage(OCRLanguage.Russian)
                    Case language.Contains("tur")
                        ocr.AddLanguage(OCRLanguage.Turkish)
                    Case language.Contains("glg")
                        ocr.AddLanguage(OCRLanguage.Galician)
                    Case language.Contains("est")
                        ocr.AddLanguage(OCRLanguage.Estonian)
                    Case language.Contains("fao")
                        ocr.AddLanguage(OCRLanguage.Faroese)
                    Case language.Contains("gre")
                        ocr.AddLanguage(OCRLanguage.GreekModern)
                    Case language.Contains("gle")
                        ocr.AddLanguage(OCRLanguage.Irish)
                    Case language.Contains("scc")
                        ocr.AddLanguage(OCRLanguage.SerbianCyrillic)
                    Case language.Contains("src")
                        ocr.AddLanguage(OCRLanguage.SerbianLatin)
                    Case language.Contains("slo")
                        ocr.AddLanguage(OCRLanguage.Slovak)
                    Case language.Contains("slv")
                        ocr.AddLanguage(OCRLanguage.Slovenian)
                    Case language.Contains("ukr")
                        ocr.AddLanguage(OCRLanguage.Ukrainian)
                    Case language.Contains("cat")
                        ocr.AddLanguage(OCRLanguage.Catalan)
                    Case language.Contains("mon")
                        ocr.AddLanguage(OCRLanguage.Mongolian)
                    Case language.Contains("ara")
                        ocr.AddLanguage(OCRLanguage.Arabic)
                    Case language.Contains("vie")
                        ocr.AddLanguage(OCRLanguage.Vietnamese)
                    Case language.Contains("chi_tra")
                        ocr.AddLanguage(OCRLanguage.Chinese)
                    Case language.Contains("kaz")
                        ocr.AddLanguage(OCRLanguage.Kazakh)
                    Case language.Contains("jav")
                        ocr.AddLanguage(OCRLanguage.Javanese)
                    Case language.Contains("ice")
                        ocr.AddLanguage(OCRLanguage.Icelandic)
                    Case language.Contains("lav")
                        ocr.AddLanguage(OCRLanguage.Latvian)
                    Case language.Contains("lit")
                        ocr.AddLanguage(OCRLanguage.Lithuanian)
                    Case language.Contains("bul")
                        ocr.AddLanguage(OCRLanguage.Bulgarian)
                End Select

                ' Same name-to-context mapping as in the PDF methods. An unlisted name leaves
                ' Context unassigned.
                Select Case context
                    Case "", "Default"
                        ocr.Context = OCRContext.OCRContextDocument
                    Case "Digits"
                        ocr.Context = OCRContext.OCRContextSingleLine
                    Case "ItDate"
                        ocr.Context = OCRContext.OCRContextSingleWord
                    Case "ItTel"
                        ocr.Context = OCRContext.OCRContextSingleBlockVertical
                    Case "ItNiprel"
                        ocr.Context = OCRContext.OCRContextSingleColumn
                    Case "BBlock"
                        ocr.Context = OCRContext.OCRContextRawLine
                    Case "CB_Image"
                        ocr.Context = OCRContext.OCRContextSingleBlock
                    Case "NN"
                        ocr.Context = OCRContext.OCRContextSingleChar
                    Case "LED"
                        ocr.Context = OCRContext.OCRContextSingleWordCircle
                    Case "NoNN"
                        ocr.Context = OCRContext.OCRContextSparseText
                End Select
                ' Passed through unchanged, as in the PDF methods.
                ocr.CharacterSet = characterSet
                If ocr_quality = "Max" Then
                    ocr.OCRMode = OCRMode.FavorAccuracy
                Else
                    ocr.OCRMode = OCRMode.FavorSpeed
                End If


                ' For example, a 300 dpi scan with left 1, top 2, width 4 and height 0.5 gives an
                ' ROI at (300, 600), 1200 pixels wide and 150 high.
                ocr.SetROI(left * hres, top * hres, width * hres, height * hres)

                ' SetImage is checked before RunOCR, so a rejected image gives its own error
                ' message, kept apart from OCR failures.
                If ocr.SetImage(myImageID) = GdPictureStatus.OK Then
                    ' Passing res as the identifier stores the result under "ocr_res". The
                    ' returned value is not used, because res is already known.
                    ocr.RunOCR(res)
                    If ocr.GetStat = GdPictureStatus.OK Then
                        oResult.Result = ocr.GetOCRResultText(res)
                    Else
                        oResult.HasError = True
                        oResult.ResultMessage = logging_prefix & String.Format("execute ocr ends with error {0}", ocr.GetStat.ToString)
                    End If
                Else
                    oResult.HasError = True
                    oResult.ResultMessage = logging_prefix & String.Format("setting ocr source ends with error {0}", ocr.GetStat.ToString)
                End If
            Else
                oResult.HasError = True
                ' Reached when the file could not be loaded. The OCR status is included too,
                ' though no OCR call has been made on this path yet.
                oResult.ResultMessage = logging_prefix & String.Format("error opening the input file ends with error {0}, ocr is {1}", myImaging.GetStat().ToString, ocr.GetStat.ToString)
            End If
            ' Cleanup runs on every non-exception path, including a failed load. The image, the
            ' imaging object, the named OCR result and the engine are released in that order.
            myImaging.ReleaseGdPictureImage(myImageID)
            myImaging.Dispose()
            ' Releases the result stored under "ocr_res". On paths where OCR never ran, it asks to
            ' release a result that was never created.
            ocr.ReleaseOCRResult(res)
            ocr.Dispose()
        Catch ex As Exception
            oResult.HasException = True
            ' Unlike the PDF methods, the exception's own message is appended after a
            ' "[ExceptionMessage{" marker, which gives the caller the cause. The brace opened here
            ' is not closed.
            oResult.ExceptionMessage = logging_prefix & " [ExceptionMessage{" & ex.Message
        End Try
        Return oResult
    End Function

    ''' <summary>
    ''' Whole-page OCR of one page of an image file. It repeats the zone overload's loading,
    ''' language, context, character set and mode steps, but sets no ROI, so the engine reads the
    ''' full selected page.
    ''' </summary>
    Public Shared Function OCR_Zone_Tif(FileToProcess, ResourceFolder, language, context, characterSet, page, ocr_quality) As OperationalResult(Of String)
        ' legge tutta una pagina del file
        Dim oResult As New OperationalResult(Of String)
        Dim logging_prefix = "<OCR zone tif> - "
        Try
            Dim ocr As New GdPicture14.GdPictureOCR
            Dim myImaging As New GdPicture14.GdPictureImaging
            Dim myImageID As Integer
            ' If loading fails, GetStat on the next line sends control to the error branch. The
            ' cleanup after the If still runs with whatever ID was returned.
            myImageID = myImaging.CreateGdPictureImageFromFile(FileToProcess)
            Dim res As String = "ocr_res"
            If myImaging.GetStat() = GdPictureStatus.OK Then
                ' The page must be selected before SetImage, because the engine reads whichever
                ' page is selected when it receives the image.
                myImaging.TiffSelectPage(myImageID, page)
                Dim hres As Single = myImaging.GetHorizontalResolution(myImageID)

                ocr.ResourceFolder = ResourceFolder
                ocr.AddLanguage(OCRLanguage.English)
                ocr.AddLanguage(OCRLanguage.Italian)

                ' Only one extra language is ever added, chosen by the first matching code in the
                ' order listed.
                Select Case True
                    Case language.Contains("fra")
                        ocr.AddLanguage(OCRLanguage.French)
                    Case language.Contains("esp")
                        ocr.AddLanguage(OCRLanguage.Spanish)
                    Case language.Contains("ger")
                        ocr.AddLanguage(OCRLanguage.German)
                    Case language.Contains("dut")
                        ocr.AddLanguage(OCRLanguage.Dutch)
                    Case language.Contains("chi_sim")
                        ocr.AddLanguage(OCRLanguage.ChinesePRC)
                    Case language.Contains("swe")
                        ocr.AddLanguage(OCRLanguage.Swedish)
                    Case language.Contains("nor")
                        ocr.AddLanguage(OCRLanguage.Norwegian)
                    Case language.Contains("por")
                        ocr.AddLanguage(OCRLanguage.Portuguese)
                    Case language.Contains("dan")
                        ocr.AddLanguage(OCRLanguage.Danish)
                    Case language.Contains("alb")
                        ocr.AddLanguage(OCRLanguage.Albanian)
                    Case language.Contains("cro")
                        ocr.AddLanguage(OCRLanguage.Croatian)
                    Case language.Contains("fin")
                        ocr.AddLanguage(OCRLanguage.Finnish)
                    Case language.Contains("hun")
                        ocr.AddLanguage(OCRLanguage.Hungarian)
                    Case language.Contains("ind")
                        ocr.AddLanguage(OCRLanguage.Indonesian)
                    Case language.Contains("jpn")
                        ocr.AddLanguage(OCRLanguage.Japanese)
                    Case language.Contains("pol")
                        ocr.AddLanguage(OCRLanguage.Polish)
                    Case language.Contains("ron")
                        ocr.AddLanguage(OCRLanguage.Romanian)
                    Case language.Contains("rus")
                        ocr.AddLanguage(OCRLanguage.Russian)
                    Case language.Contains("tur")
                        ocr.AddLanguage(OCRLanguage.Turkish)
                    Case language.Contains("glg")
                        ocr.AddLanguage(OCRLanguage.Galician)
                    Case language.Contains("est")
                        ocr.AddLanguage(OCRLanguage.Estonian)
                    Case language.Contains("fao")
                        ocr.AddLanguage(OCRLanguage.Faroese)
                    Case language.Contains("gre")
                        ocr.AddLanguage(OCRLanguage.GreekModern)
                    Case language.Contains("gle")
                        ocr.AddLanguage(OCRLanguage.Irish)
                    Case language.Contains("scc")
                        ocr.AddLanguage(OCRLanguage.SerbianCyrillic)
                    Case language.Contains("src")
                        ocr.AddLanguage(OCRLanguage.SerbianLatin)
                    Case language.Contains("slo")
                        ocr.AddLanguage(OCRLanguage.Slovak)
                    Case language.Contains("slv")
                        ocr.AddLanguage(OCRLanguage.Slovenian)
                    Case language.Contains("ukr")
                        ocr.AddLanguage(OCRLanguage.Ukrainian)
                    Case language.Contains("cat")
                        ocr.AddLanguage(OCRLanguage.Catalan)
                    Case language.Contains("mon")
                        ocr.AddLanguage(OCRLanguage.Mongolian)
                    Case language.Contains("ara")
                        ocr.AddLanguage(OCRLanguage.Arabic)
                    Case language.Contains("vie")
                        ocr.AddLanguage(OCRLanguage.Vietnamese)
                    Case language.Contains("chi_tra")
                        ocr.AddLanguage(OCRLanguage.Chinese)
                    Case language.Contains("kaz")
                        ocr.AddLanguage(OCRLanguage.Kazakh)
                    Case language.Contains("jav")
                        ocr.AddLanguage(OCRLanguage.Javanese)
                    Case language.Contains("ice")
                        ocr.AddLanguage(OCRLanguage.Icelandic)
                    Case language.Contains("lav")
                        ocr.AddLanguage(OCRLanguage.Latvian)
                    Case language.Contains("lit")
                        ocr.AddLanguage(OCRLanguage.Lithuanian)
                    Case language.Contains("bul")
                        ocr.AddLanguage(OCRLanguage.Bulgarian)
                End Select

                ' An unlisted context name leaves Context as it was, so whole-page reads can
                ' behave differently from a "Default" or empty context.
                Select Case context
                    Case "", "Default"
                        ocr.Context = OCRContext.OCRContextDocument
                    Case "Digits"
                        ocr.Context = OCRContext.OCRContextSingleLine
                    Case "ItDate"
                        ocr.Context = OCRContext.OCRContextSingleWord
                    Case "ItTel"
                        ocr.Context = OCRContext.OCRContextSingleBlockVertical
                    Case "ItNiprel"
                        ocr.Context = OCRContext.OCRContextSingleColumn
                    Case "BBlock"
                        ocr.Context = OCRContext.OCRContextRawLine
                    Case "CB_Image"
                        ocr.Context = OCRContext.OCRContextSingleBlock
                    Case "NN"
                        ocr.Context = OCRContext.OCRContextSingleChar
                    Case "LED"
                        ocr.Context = OCRContext.OCRContextSingleWordCircle
                    Case "NoNN"
                        ocr.Context = OCRContext.OCRContextSparseText
                End Select
                ocr.CharacterSet = characterSet
                If ocr_quality = "Max" Then
                    ocr.OCRMode = OCRMode.FavorAccuracy
                Else
                    ocr.OCRMode = OCRMode.FavorSpeed
                End If


                ' Without an ROI the engine reads the full selected page. The result is stored
                ' under res, and its text is copied into oResult.
                If ocr.SetImage(myImageID) = GdPictureStatus.OK Then
                    ocr.RunOCR(res)
                    If ocr.GetStat = GdPictureStatus.OK Then
                        oResult.Result = ocr.GetOCRResultText(res)
                    Else
                        oResult.HasError = True
                        oResult.ResultMessage = logging_prefix & String.Format("execute ocr ends with error {0}", ocr.GetStat.ToString)
                    End If
                Else
                    oResult.HasError = True
                    oResult.ResultMessage = logging_prefix & String.Format("setting ocr source ends with error {0}", ocr.GetStat.ToString)
                End If
            Else
                oResult.HasError = True
                oResult.ResultMessage = logging_prefix & String.Format("error opening the input file ends with error {0}, ocr is {1}", myImaging.GetStat().ToString, ocr.GetStat.ToString)
            End If
            ' The same cleanup order as the zone overload, so the named result "ocr_res" is
            ' released even when OCR did not run.
            myImaging.ReleaseGdPictureImage(myImageID)
            myImaging.Dispose()
            ocr.ReleaseOCRResult(res)
            ocr.Dispose()
        Catch ex As Exception
            oResult.HasException = True
            ' A space before the brace is the only difference from the zone overload's message.
            ' Callers that parse these markers must allow for both forms.
            oResult.ExceptionMessage = logging_prefix & " [ExceptionMessage {" & ex.Message
        End Try
        Return oResult
    End Function
End Class
