' Renders one page of a PDF to an image with GdPicture, runs OCR on that image and returns the
' recognised text inside an OperationalResult. The single shared function loads the file, selects
' and rasterises the page at the requested dpi, and hands the image to the OCR engine. It then
' sets languages, context, character set and speed or accuracy mode, and only after that runs
' recognition. Each failing stage (loading, rendering, recognition) sets HasError with a message
' naming that stage, an exception sets HasException instead, and Success is set only when
' recognition finishes with an OK status.
Imports GdPicture14
Imports pelvozo.logging

Partial Public Class OCR_routines

    ''' <summary>
    ''' Parameters are untyped, so each arrives as an Object and comparisons on it are resolved at
    ''' run time; context and ocr_quality are matched against string literals, while FileToProcess,
    ''' page, dpi, ResourceFolder and characterSet go to GdPicture unchanged.
    ''' </summary>
    Public Shared Function OCR_Zone_PicturePDF(FileToProcess, ResourceFolder, language, context, characterSet, page, dpi, ocr_quality) As OperationalResult(Of String)
        ' All flags start unset; the caller tells the paths apart by Success, HasError or
        ' HasException, and Result is filled only on the success path.
        Dim functionReturnValue As New OperationalResult(Of String)
        ' Prefixed to every message so the caller's log shows which routine produced it.
        Dim logHeader As String = "GD OCR : "
        ' Both engine objects are created before the Try so the Catch block and the cleanup after
        ' it can reach them.
        Dim ocr As GdPictureOCR = New GdPictureOCR()
        Dim pdf As GdPicturePDF = New GdPicturePDF()
        Try
            ' If loading fails, nothing else is attempted and the load status is reported below.
            If pdf.LoadFromFile(FileToProcess, False) = GdPictureStatus.OK Then
                pdf.SelectPage(page)
                ' Rendering uses whichever page SelectPage made current; for example a 612-point
                ' (8.5 inch) wide page at dpi 300 becomes 612 / 72 × 300 = 2550 pixels wide. The
                ' returned ID refers to the image held by GdPicture and is released with
                ' DisposeImage further down.
                Dim imageID As Integer = pdf.RenderPageToGdPictureImage(dpi, True)
                ' AndAlso means SetImage is only tried when rendering reported OK, so a render
                ' failure never reaches the OCR engine.
                If pdf.GetStat() = GdPictureStatus.OK AndAlso ocr.SetImage(imageID) = GdPictureStatus.OK Then
                    ' Must be set before RunOCR, which reads its language data from this folder.
                    ocr.ResourceFolder = ResourceFolder
                    ' English and German are added on every run; the Select Case below can add one
                    ' more language at most.
                    ocr.AddLanguage(OCRLanguage.English)
                    ocr.AddLanguage(OCRLanguage.German)
                    ' Will hold the result identifier that RunOCR returns, used to fetch the text
                    ' afterwards.
                    Dim ocID As String
                    Select Case True
                        ' Select Case True runs the cases in order. Each one does a late-bound
                        ' property read on language with its own argument, and the first read that
                        ' returns True adds its language and ends the block. If no read returns
                        ' True, only English and German stay set.
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63082))
                            ocr.AddLanguage(OCRLanguage.Arabic)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 59076))
                            ocr.AddLanguage(OCRLanguage.Azerbaijani)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 59044))
                            ocr.AddLanguage(OCRLanguage.Bulgarian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63655))
                            ocr.AddLanguage(OCRLanguage.Catalan)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58678))
                            ocr.AddLanguage(OCRLanguage.Czech)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62823))
                            ocr.AddLanguage(OCRLanguage.Cherokee)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 57958))
                            ocr.AddLanguage(OCRLanguage.Danish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58189))
                            ocr.AddLanguage(OCRLanguage.Greek)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 60658))
                            ocr.AddLanguage(OCRLanguage.MiddleEnglish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58758))
                            ocr.AddLanguage(OCRLanguage.Esperanto)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62085))
                            ocr.AddLanguage(OCRLanguage.Persian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 59339))
                            ocr.AddLanguage(OCRLanguage.Finnish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58350))
                            ocr.AddLanguage(OCRLanguage.MiddleFrench)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 59593))
                            ocr.AddLanguage(OCRLanguage.AncientGreek)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62398))
                            ocr.AddLanguage(OCRLanguage.Haitian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63048))
                            ocr.AddLanguage(OCRLanguage.Hebrew)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63272))
                            ocr.AddLanguage(OCRLanguage.Inuktitut)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 57826))
                            ocr.AddLanguage(OCRLanguage.Italian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63087))
                            ocr.AddLanguage(OCRLanguage.Kurdish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 59460))
                            ocr.AddLanguage(OCRLanguage.Lao)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 59979))
                            ocr.AddLanguage(OCRLanguage.Malay)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58726))
                            ocr.AddLanguage(OCRLanguage.Burmese)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58948))
                            ocr.AddLanguage(OCRLanguage.Norwegian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 57897))
                            ocr.AddLanguage(OCRLanguage.Oriya)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58112))
                            ocr.AddLanguage(OCRLanguage.Polish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62211))
                            ocr.AddLanguage(OCRLanguage.Portuguese)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63059))
                            ocr.AddLanguage(OCRLanguage.Russian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 60525))
                            ocr.AddLanguage(OCRLanguage.Sanskrit)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62194))
                            ocr.AddLanguage(OCRLanguage.Slovenian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63486))
                            ocr.AddLanguage(OCRLanguage.Sinhala)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 60226))
                            ocr.AddLanguage(OCRLanguage.Spanish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 60267))
                            ocr.AddLanguage(OCRLanguage.Serbian)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62855))
                            ocr.AddLanguage(OCRLanguage.Swahili)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 61087))
                            ocr.AddLanguage(OCRLanguage.Swedish)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 61484))
                            ocr.AddLanguage(OCRLanguage.Tamil)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 58340))
                            ocr.AddLanguage(OCRLanguage.Tagalog)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 61260))
                            ocr.AddLanguage(OCRLanguage.Tigrinya)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 60552))
                            ocr.AddLanguage(OCRLanguage.Urdu)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 62630))
                            ocr.AddLanguage(OCRLanguage.ChineseTraditional)
                        Case CallByName(language, ResourceStrings.Decrypt("", 61949), CallType.Get, ResourceStrings.Decrypt("", 63287))
                            ocr.AddLanguage(OCRLanguage.ChineseSimplified)
                    End Select
                    ' A context that matches none of these names leaves the engine's Context at
                    ' whatever value it already had.
                    Select Case context
                        ' An empty context and "Eurotherm" both choose whole-document recognition.
                        Case "", "Eurotherm"
                            ocr.Context = OCRContext.OCRContextDocument
                        Case "ClausimNGR"
                            ocr.Context = OCRContext.OCRContextSingleLine
                        Case "EvolutionNGR"
                            ocr.Context = OCRContext.OCRContextSingleWord
                        Case "ISOnet"
                            ocr.Context = OCRContext.OCRContextSingleBlockVertText
                        Case "NavigaNGR"
                            ocr.Context = OCRContext.OCRContextSingleColumn
                        Case "MTImport"
                            ocr.Context = OCRContext.OCRContextRawLine
                        Case "Engrapp"
                            ocr.Context = OCRContext.OCRContextSingleBlock
                        Case "OptimadaNGR"
                            ocr.Context = OCRContext.OCRContextSparseText
                        Case "MTImport-DIV"
                            ocr.Context = OCRContext.OCRContextSingleChar
                        Case "EvolutionConversionNGR"
                            ocr.Context = OCRContext.OCRContextSparseTextOSD
                    End Select
                    ' Passed straight to the engine; no check is made on its content here.
                    ocr.CharacterSet = characterSet
                    ' Only an exact "Rapide" selects the speed mode; any other value, including an
                    ' empty one, selects accuracy.
                    If ocr_quality = "Rapide" Then
                        ocr.OCRMode = OCRMode.FavorSpeed
                    Else
                        ocr.OCRMode = OCRMode.FavorAccuracy
                    End If
                    ' Runs recognition with all the settings above, so every setting must be made
                    ' before this call.
                    ocID = ocr.RunOCR()

                    ' The status is read right after RunOCR, so it reflects the recognition step
                    ' and not the earlier setup calls.
                    If ocr.GetStat() = GdPictureStatus.OK Then
                        functionReturnValue.Success = True
                        ' Text is fetched by the identifier RunOCR returned.
                        functionReturnValue.Result = ocr.GetOCRResultText(ocID)
                    Else
                        functionReturnValue.HasError = True
                        ' The engine status is appended so the caller can see why recognition
                        ' failed.
                        functionReturnValue.ResultMessage = logHeader & "Error while running OCR: " & ocr.GetStat.ToString
                    End If
                    'Release GdPicture image.
                    GdPictureDocumentUtilities.DisposeImage(imageID)
                Else
                    functionReturnValue.HasError = True
                    ' Both statuses are reported because either a failed render or a failed
                    ' SetImage leads here; when rendering failed, the OCR status comes from an
                    ' engine that never received the image.
                    functionReturnValue.ResultMessage = logHeader & "Error while rendering PDF: " & pdf.GetStat.ToString & " " & "OCR " & ocr.GetStat.ToString
                End If
                'Close the PDF file.
                pdf.CloseDocument()
            Else
                functionReturnValue.HasError = True
                ' Reached only when LoadFromFile did not return OK; no page was selected or
                ' rendered.
                functionReturnValue.ResultMessage = logHeader & "Error while loading the PDF file: " & pdf.GetStat.ToString
            End If
        Catch ex As Exception
            ' Any exception thrown inside the Try, from GdPicture or from a late-bound call, lands
            ' here and is reported as HasException, not HasError.
            functionReturnValue.HasException = True
            ' The message is fixed text and holds no detail taken from ex.
            functionReturnValue.ExceptionMessage = logHeader & "Exception error while performing OCR. "
            ocr.Dispose()
            pdf.Dispose()
        End Try

        ' Reached after the normal paths and after the Catch block alike, so every path releases
        ' the OCR and PDF objects before returning.
        ocr.Dispose()
        pdf.Dispose()

        ' Exactly one of Success, HasError or HasException is set when the function returns.
        Return functionReturnValue
    End Function

End Class
