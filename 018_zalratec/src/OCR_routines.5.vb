' Runs OCR on one page of an image file with the GdPicture engine and returns the recognized text
' in an OperationalResult. The single shared function loads the file as a GdPictureImaging image
' and selects the requested TIFF page. It then configures a GdPictureOCR instance with a resource
' folder, two fixed languages plus at most one picked from the caller's language object, a
' context, a character set and a mode, and runs OCR under one result identifier. Status failures
' set HasError with a message built from a shared prefix and GdPicture status codes, and thrown
' exceptions set HasException.
Imports GdPicture14
Imports pelvozo.logging

Partial Public Class OCR_routines


    ''' <summary>
    ''' Every parameter is untyped, so each arrives as Object and is used through late binding:
    ''' language is queried with CallByName, context and ocr_quality are compared with strings, and
    ''' page is handed to TiffSelectPage unchanged.
    ''' </summary>
    Public Shared Function OCR_Zone_Tif(ByVal FileToProcess, ByVal ResourceFolder, ByVal language, ByVal context, ByVal characterSet, ByVal page, ByVal ocr_quality) As OperationalResult(Of String)
        Dim ret As New OperationalResult(Of String)
        ' This prefix starts every error and exception message built below, so all failures from
        ' this routine share one recognisable lead-in.
        Dim strPrologue As String = ResourceStrings.Decrypt("", 58880)
        Try

            ' Both engine objects are created before any status check so that the release and
            ' dispose calls after the If block run on both the success and the load-failure paths.
            Dim gdOCR As New GdPictureOCR
            Dim gdPicture As New GdPictureImaging
            Dim imageID1 As Integer

            ' The returned integer is the handle for the loaded image; the same imageID1 is used
            ' for page selection, for SetImage and for the final release.
            imageID1 = gdPicture.CreateGdPictureImageFromFile(FileToProcess, False)
            ' sRegion is the result identifier: RunOCR stores its output under it,
            ' GetOCRResultText reads it back and ReleaseOCRResult frees it, so all three calls
            ' must receive the same value.
            Dim sRegion As String = ResourceStrings.Decrypt("", 58611)

            ' GetStat reports the status of the most recent imaging call, which here is the file
            ' load.
            If gdPicture.GetStat = GdPictureStatus.OK Then

                ' The page is selected before the image is given to the OCR engine, so only that
                ' page is recognized; the status of this call is not checked.
                gdPicture.TiffSelectPage(imageID1, page)
                gdPicture.GetHorizontalResolution(imageID1)


                ' The resource folder and the two fixed languages are set on every run, before the
                ' optional third language.
                gdOCR.ResourceFolder = ResourceFolder
                gdOCR.AddLanguage(CType(22, OCRLanguage))
                gdOCR.AddLanguage(CType(19, OCRLanguage))

                ' Select Case True evaluates each Case from top to bottom and runs only the first
                ' that yields True; each Case reads a property of the language object through
                ' CallByName with one argument and converts the result to Boolean. For example, if
                ' the first test is False and the second is True, only CType(4, OCRLanguage) is
                ' added. If no test is True, OCR runs with the two fixed languages alone.
                Select Case True
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 63102))
                        gdOCR.AddLanguage(CType(2, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 63037))
                        gdOCR.AddLanguage(CType(4, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 59602))
                        gdOCR.AddLanguage(CType(10, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62497))
                        gdOCR.AddLanguage(CType(11, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 58217))
                        gdOCR.AddLanguage(CType(13, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60298))
                        gdOCR.AddLanguage(CType(16, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61722))
                        gdOCR.AddLanguage(CType(18, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61354))
                        gdOCR.AddLanguage(CType(21, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 58114))
                        gdOCR.AddLanguage(CType(23, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 63326))
                        gdOCR.AddLanguage(CType(24, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62198))
                        gdOCR.AddLanguage(CType(27, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 57950))
                        gdOCR.AddLanguage(CType(28, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60907))
                        gdOCR.AddLanguage(CType(31, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62128))
                        gdOCR.AddLanguage(CType(34, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60050))
                        gdOCR.AddLanguage(CType(36, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60881))
                        gdOCR.AddLanguage(CType(37, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62806))
                        gdOCR.AddLanguage(CType(41, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62005))
                        gdOCR.AddLanguage(CType(44, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61210))
                        gdOCR.AddLanguage(CType(55, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 63097))
                        gdOCR.AddLanguage(CType(56, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62679))
                        gdOCR.AddLanguage(CType(64, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61221))
                        gdOCR.AddLanguage(CType(65, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61022))
                        gdOCR.AddLanguage(CType(68, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60650))
                        gdOCR.AddLanguage(CType(69, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 59820))
                        gdOCR.AddLanguage(CType(71, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60492))
                        gdOCR.AddLanguage(CType(72, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 57953))
                        gdOCR.AddLanguage(CType(75, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 62842))
                        gdOCR.AddLanguage(CType(76, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61533))
                        gdOCR.AddLanguage(CType(79, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 59428))
                        gdOCR.AddLanguage(CType(77, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61994))
                        gdOCR.AddLanguage(CType(80, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 58306))
                        gdOCR.AddLanguage(CType(83, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60950))
                        gdOCR.AddLanguage(CType(85, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 63028))
                        gdOCR.AddLanguage(CType(86, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 59164))
                        gdOCR.AddLanguage(CType(88, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 63711))
                        gdOCR.AddLanguage(CType(91, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 59007))
                        gdOCR.AddLanguage(CType(93, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60820))
                        gdOCR.AddLanguage(CType(97, OCRLanguage))
                    ' Because only the first True case is taken, these last two languages are
                    ' added only when every earlier test on the language object returned False.
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 60341))
                        gdOCR.AddLanguage(CType(15, OCRLanguage))
                    Case CallByName(language, ResourceStrings.Decrypt("", 60524), CallType.Get, ResourceStrings.Decrypt("", 61652))
                        gdOCR.AddLanguage(CType(14, OCRLanguage))
                End Select


                ' The context is matched as a string; an empty string and one other value both
                ' select context 0. A value that matches no case leaves Context as the new
                ' GdPictureOCR instance already holds it.
                Select Case context
                    Case "", ResourceStrings.Decrypt("", 61523)
                        gdOCR.Context = CType(0, OCRContext)
                    Case ResourceStrings.Decrypt("", 63323)
                        gdOCR.Context = CType(4, OCRContext)
                    Case ResourceStrings.Decrypt("", 63478)
                        gdOCR.Context = CType(5, OCRContext)
                    Case ResourceStrings.Decrypt("", 59931)
                        gdOCR.Context = CType(2, OCRContext)
                    Case ResourceStrings.Decrypt("", 62161)
                        gdOCR.Context = CType(1, OCRContext)
                    Case ResourceStrings.Decrypt("", 60125)
                        gdOCR.Context = CType(9, OCRContext)
                    Case ResourceStrings.Decrypt("", 57460)
                        gdOCR.Context = CType(3, OCRContext)
                    Case ResourceStrings.Decrypt("", 62585)
                        gdOCR.Context = CType(7, OCRContext)
                    Case ResourceStrings.Decrypt("", 63650)
                        gdOCR.Context = CType(6, OCRContext)
                    Case ResourceStrings.Decrypt("", 59012)
                        gdOCR.Context = CType(8, OCRContext)
                End Select

                ' The character set is passed through as given, with no validation here.
                gdOCR.CharacterSet = characterSet

                ' Exactly one string value selects mode 0; any other value of ocr_quality,
                ' including an unexpected one, selects mode 1.
                If ocr_quality = ResourceStrings.Decrypt("", 58855) Then gdOCR.OCRMode = CType(0, OCRMode) Else gdOCR.OCRMode = CType(1, OCRMode)

                ' SetImage hands the selected page to the OCR engine; if it fails, OCR is not run
                ' and the OCR status is reported instead.
                If gdOCR.SetImage(imageID1) = GdPictureStatus.OK Then

                    ' The return value of RunOCR is ignored; success is judged only by the GetStat
                    ' check that follows.
                    gdOCR.RunOCR(sRegion)

                    If gdOCR.GetStat = GdPictureStatus.OK Then
                        ret.Success = True
                        ' The text is read back under the same identifier that RunOCR used, and
                        ' Success is set only on this path.
                        ret.Result = gdOCR.GetOCRResultText(sRegion)
                    Else
                        ret.HasError = True
                        ' The message joins the prefix, a fixed fragment and the OCR status name,
                        ' so the caller sees which engine step failed.
                        ret.ResultMessage = String.Concat(strPrologue, ResourceStrings.Decrypt("", 61329), gdOCR.GetStat.ToString)
                    End If

                Else
                    ret.HasError = True
                    ' This branch covers a failed SetImage, so the status reported is the one from
                    ' that call rather than from RunOCR.
                    ret.ResultMessage = String.Concat(strPrologue, ResourceStrings.Decrypt("", 63625), gdOCR.GetStat.ToString)
                End If


            Else
                ret.HasError = True
                ' On a failed load both status values are reported; at this point no OCR call has
                ' been made, so the OCR status comes from the freshly created instance.
                ret.ResultMessage = String.Concat(strPrologue, ResourceStrings.Decrypt("", 57369), gdPicture.GetStat().ToString, ResourceStrings.Decrypt("", 62442), gdOCR.GetStat.ToString)
            End If

            ' Cleanup runs in a fixed order: the image handle, then the imaging object, then the
            ' OCR result for sRegion, then the OCR object. ReleaseOCRResult is called even when
            ' RunOCR never ran.
            gdPicture.ReleaseGdPictureImage(imageID1)
            gdPicture.Dispose()
            gdOCR.ReleaseOCRResult(sRegion)
            gdOCR.Dispose()

            ' A single trailing occurrence of one suffix is trimmed after the engine objects are
            ' gone, working only on the plain string. Since the text ends with the suffix,
            ' LastIndexOf finds that final occurrence and Remove cuts from there. For example,
            ' with a ten-character result ending in a two-character suffix, LastIndexOf returns 8
            ' and Remove(8) keeps the first eight characters. Repeated suffixes lose only the last
            ' one.
            If ret.Result.EndsWith(ResourceStrings.Decrypt("", 57861)) Then
                ret.Result = ret.Result.Remove(ret.Result.LastIndexOf(ResourceStrings.Decrypt("", 57861)))
            End If

        Catch ex As Exception

            ' Exceptions are reported through HasException and ExceptionMessage rather than
            ' HasError, with the exception text appended to the shared prefix.
            ret.HasException = True
            ret.ExceptionMessage = String.Concat(strPrologue, ResourceStrings.Decrypt("", 62472), ex.Message)

        End Try

        ' The caller distinguishes the outcome by the Success, HasError and HasException flags on
        ' the returned object.
        Return ret
    End Function

End Class
