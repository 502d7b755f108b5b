Imports pelvozo.logging
Imports GdPicture14

Partial Public Class OCR_routines

    ''' <summary>
    ''' Specify a point and a rectangle size to OCR and get back the text from that area on one page of a PDF.
    ''' All measurements are in inches using the supplied DPI for conversion.
    ''' </summary>
    ''' <param name="FileToProcess">Fully qualified path and name to PDF file to process</param>
    ''' <param name="ResourceFolder">Location of the OCR resource folder</param>
    ''' <param name="language">Language selection used to add an extra OCR language</param>
    ''' <param name="context">Name of the OCR context to use.</param>
    ''' <param name="characterSet">Optional filter list of characters to look for.</param>
    ''' <param name="page">Page number to OCR.</param>
    ''' <param name="dpi">DPI setting which will be used to translate the inch-based measurements into image pixels for the OCR process.</param>
    ''' <param name="left">Left edge measured in inches from the left side of the page.</param>
    ''' <param name="top">Top edge measured in inches from the top of the page.</param>
    ''' <param name="width">Width of the rectangle to look for in inches.</param>
    ''' <param name="height">Height of the rectangle to look for in inches.</param>
    ''' <param name="ocr_quality">OCR quality setting, e.g. "optimum".</param>
    ''' <returns>The OCR'ed text of the area, or the error information.</returns>
    Public Shared Function OCR_Zone_PicturePDF(FileToProcess, ResourceFolder, language, context, characterSet, page, dpi, left, top, width, height, ocr_quality) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim FEP As String = ResourceStrings.Decrypt("", 61031)
        Dim ocr As New GdPicture14.GdPictureOCR
        Dim Pdfile As New GdPicture14.GdPicturePDF
        Try
            ' load the PDF document
            If Pdfile.LoadFromFile(CStr(FileToProcess), False) = GdPicture14.GdPictureStatus.OK Then
                ' select the page to OCR
                Pdfile.SelectPage(CInt(page))
                ' we get the image ID from the current PDF Page using an image conversion with the specified DPI resolution
                Dim imgId As Integer = Pdfile.RenderPageToGdPictureImage(CSng(dpi), True, 0)
                ' the Render function could fail, so we check the PDF instance status and the image
                If Pdfile.GetStat() = GdPicture14.GdPictureStatus.OK AndAlso ocr.SetImage(imgId) = GdPicture14.GdPictureStatus.OK Then
                    ocr.ResourceFolder = ResourceFolder

                    ' add english language
                    ocr.AddLanguage(CType(22, GdPicture14.OCRLanguage))

                    ' add german language
                    ocr.AddLanguage(CType(19, GdPicture14.OCRLanguage))

                    Select Case True
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60762))
                            ocr.AddLanguage(CType(2, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 58666))
                            ocr.AddLanguage(CType(4, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 57613))
                            ocr.AddLanguage(CType(10, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 62131))
                            ocr.AddLanguage(CType(11, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59479))
                            ocr.AddLanguage(CType(13, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60844))
                            ocr.AddLanguage(CType(16, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 58835))
                            ocr.AddLanguage(CType(18, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59835))
                            ocr.AddLanguage(CType(21, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 58103))
                            ocr.AddLanguage(CType(23, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60902))
                            ocr.AddLanguage(CType(24, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59507))
                            ocr.AddLanguage(CType(27, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 58229))
                            ocr.AddLanguage(CType(28, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 61893))
                            ocr.AddLanguage(CType(31, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60676))
                            ocr.AddLanguage(CType(34, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 58974))
                            ocr.AddLanguage(CType(36, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 63290))
                            ocr.AddLanguage(CType(37, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59274))
                            ocr.AddLanguage(CType(41, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59941))
                            ocr.AddLanguage(CType(44, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 57839))
                            ocr.AddLanguage(CType(55, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59710))
                            ocr.AddLanguage(CType(56, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59533))
                            ocr.AddLanguage(CType(64, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59750))
                            ocr.AddLanguage(CType(65, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 63639))
                            ocr.AddLanguage(CType(68, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 58805))
                            ocr.AddLanguage(CType(69, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59370))
                            ocr.AddLanguage(CType(71, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 61650))
                            ocr.AddLanguage(CType(72, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 61022))
                            ocr.AddLanguage(CType(75, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 63532))
                            ocr.AddLanguage(CType(76, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 62595))
                            ocr.AddLanguage(CType(79, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 63306))
                            ocr.AddLanguage(CType(77, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 63462))
                            ocr.AddLanguage(CType(80, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59572))
                            ocr.AddLanguage(CType(83, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60926))
                            ocr.AddLanguage(CType(85, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59032))
                            ocr.AddLanguage(CType(86, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60606))
                            ocr.AddLanguage(CType(88, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 60277))
                            ocr.AddLanguage(CType(91, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59056))
                            ocr.AddLanguage(CType(93, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 61803))
                            ocr.AddLanguage(CType(97, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 63074))
                            ocr.AddLanguage(CType(15, GdPicture14.OCRLanguage))
                        Case CallByName(language, ResourceStrings.Decrypt("", 58590), CallType.Get, ResourceStrings.Decrypt("", 59800))
                            ocr.AddLanguage(CType(14, GdPicture14.OCRLanguage))
                    End Select

                    ' define the OCR context
                    Select Case context
                        Case "", "none"
                            ocr.Context = CType(0, GdPicture14.OCRContext)
                        Case "amount"
                            ocr.Context = CType(4, GdPicture14.OCRContext)
                        Case "date"
                            ocr.Context = CType(5, GdPicture14.OCRContext)
                        Case "text"
                            ocr.Context = CType(2, GdPicture14.OCRContext)
                        Case "number"
                            ocr.Context = CType(1, GdPicture14.OCRContext)
                        Case "alpha"
                            ocr.Context = CType(9, GdPicture14.OCRContext)
                        Case "calculations"
                            ocr.Context = CType(3, GdPicture14.OCRContext)
                        Case "alphanumeric"
                            ocr.Context = CType(7, GdPicture14.OCRContext)
                        Case "id"
                            ocr.Context = CType(6, GdPicture14.OCRContext)
                        Case ResourceStrings.Decrypt("", 62041)
                            ocr.Context = CType(8, GdPicture14.OCRContext)
                    End Select
                    ' we can specify a whitelist of characters to recognise
                    ocr.CharacterSet = characterSet

                    If ocr_quality = "optimum" Then
                        ocr.OCRMode = CType(0, GdPicture14.OCRMode)
                    Else
                        ocr.OCRMode = CType(1, GdPicture14.OCRMode)
                    End If

                    ' define the rectangle area of the page to OCR, converted from inches to pixels
                    ocr.SetROI(CInt(left * dpi), CInt(top * dpi), CInt(width * dpi), CInt(height * dpi))
                    Dim ROIText = ocr.RunOCR()

                    ' check the status and send back the final text
                    If ocr.GetStat() = GdPicture14.GdPictureStatus.OK Then
                        result.Success = True
                        result.Result = ocr.GetOCRResultText(ROIText)
                    Else
                        result.HasError = True
                        result.ResultMessage = FEP & "OCR function failed: " & ocr.GetStat.ToString
                    End If

                    ' to avoid memory leak, when using GdPictureImage you have to release every instance after the use of it.
                    GdPicture14.GdPictureDocumentUtilities.DisposeImage(imgId)
                Else
                    ' the render function failed or the image is invalid
                    result.HasError = True
                    result.ResultMessage = FEP & " failed to render to GDPI: " & Pdfile.GetStat.ToString & ", Reason: " & ocr.GetStat.ToString
                End If
                Pdfile.CloseDocument()
            Else
                ' a problem occurs during file loading
                result.HasError = True
                result.ResultMessage = FEP & "PDF file could not be loaded: " & Pdfile.GetStat.ToString
            End If
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = FEP & "Critical failure with OCR process "
            ocr.Dispose()
            Pdfile.Dispose()
        End Try
        ocr.Dispose()
        Pdfile.Dispose()
        Return result
    End Function
End Class
