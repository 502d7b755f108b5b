' Runs the GdPicture OCR engine over scanned documents for two jobs: pulling key/value pairs from
' every page, and testing whether an area of one page is blank. Both routines first turn a PDF
' into a TIFF through gd_routines.ConvertPdfToTif and remember that they did so. Once processing
' ends they delete that converted file and ignore any error from the delete. Results come back in
' an OperationalResult. The key/value routine fills ResultObjectList with kvp objects, and the
' blank check reports its outcome as one of two fixed Result strings.
Imports GdPicture14

Partial Public Class OCR_routines

    ''' <summary>
    ''' Returns Success with the pairs of all pages in ResultObjectList, unless conversion, language
    ''' setup or an exception stops it first. A null language throws inside the OCR Try and is
    ''' reported as HasException.
    ''' </summary>
    Public Shared Function GetKeyValuePairs(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal language As String) As pelvozo.logging.OperationalResult(Of String)

        Dim ops As New pelvozo.logging.OperationalResult(Of String)

        Dim gdpi As New GdPictureImaging

        Dim _procGdpi As Boolean = False

        'GET THE DOCUMENT RESOLUTION AND CONVERT IF NEEDED
        Try

            If System.IO.Path.GetExtension(FileToProcess).ToLower = ".pdf" Then

                ' The TIFF is expected beside the source file, under the same name with a .tif
                ' extension, so the path is rebuilt with ChangeExtension. _procGdpi marks that
                ' file for deletion at the end.
                If gd_routines.ConvertPdfToTif(FileToProcess, "").Success = True Then

                    FileToProcess = System.IO.Path.ChangeExtension(FileToProcess, ".tif")
                    _procGdpi = True
                Else
                    ops.ResultMessages.Add("ERROR PROCESSING FILE IN ConvertPdfToTif")
                    ops.HasError = True
                    ' A failed conversion returns at once, before any OCR engine is created.
                    Return ops
                End If

            End If
        Catch ex As Exception

            ops.HasException = True
            ops.ExceptionMessage = ex.Message
            Return ops

        End Try
        Using myOCR As New GdPictureOCR()

            Try

                myOCR.ResourceFolder = OcrDictFolder
                myOCR.EnableSkewDetection = True
                myOCR.EnableOrientationDetection = True
                myOCR.EnablePreprocessing = True

                ' Select Case True takes the first case whose Contains test passes, so at most one
                ' language is added and the order of the cases decides. For example, "ENGLISH
                ' FRENCH" adds only the ENGLISH entry. Contains is case-sensitive, so "english"
                ' matches none of the named languages.
                Select Case True
                    Case language.Contains("ENGLISH")
                        myOCR.AddLanguage(CType(19, OCRLanguage))
                    Case language.Contains("FRENCH")
                        myOCR.AddLanguage(CType(22, OCRLanguage))
                    Case language.Contains("DUTCH")
                        myOCR.AddLanguage(CType(2, OCRLanguage))
                    Case language.Contains("BULGARIAN")
                        myOCR.AddLanguage(CType(4, OCRLanguage))
                    Case language.Contains("CROATIAN")
                        myOCR.AddLanguage(CType(10, OCRLanguage))
                    Case language.Contains("CZECH")
                        myOCR.AddLanguage(CType(11, OCRLanguage))
                    Case language.Contains("DANISH")
                        myOCR.AddLanguage(CType(13, OCRLanguage))
                    Case language.Contains("ESTONIAN")
                        myOCR.AddLanguage(CType(16, OCRLanguage))
                    Case language.Contains("FINNISH")
                        myOCR.AddLanguage(CType(18, OCRLanguage))
                    Case language.Contains("GERMAN")
                        myOCR.AddLanguage(CType(21, OCRLanguage))
                    Case language.Contains("HUNGARIAN")
                        myOCR.AddLanguage(CType(23, OCRLanguage))
                    Case language.Contains("ITALIAN")
                        myOCR.AddLanguage(CType(24, OCRLanguage))
                    Case language.Contains("LATVIAN")
                        myOCR.AddLanguage(CType(27, OCRLanguage))
                    Case language.Contains("LITHUANIAN")
                        myOCR.AddLanguage(CType(28, OCRLanguage))
                    Case language.Contains("ROMANIAN")
                        myOCR.AddLanguage(CType(31, OCRLanguage))
                    Case language.Contains("SERBIAN")
                        myOCR.AddLanguage(CType(34, OCRLanguage))
                    Case language.Contains("SLOVAK")
                        myOCR.AddLanguage(CType(36, OCRLanguage))
                    Case language.Contains("SLOVENIAN")
                        myOCR.AddLanguage(CType(37, OCRLanguage))
                    Case language.Contains("SPANISH")
                        myOCR.AddLanguage(CType(41, OCRLanguage))
                    Case language.Contains("SWEDISH")
                        myOCR.AddLanguage(CType(44, OCRLanguage))
                    Case language.Contains("NORWEGIAN-BOKMAL")
                        myOCR.AddLanguage(CType(55, OCRLanguage))
                    Case language.Contains("NORWEGIAN-NYNORSK")
                        myOCR.AddLanguage(CType(56, OCRLanguage))
                    Case language.Contains("KOREAN")
                        myOCR.AddLanguage(CType(64, OCRLanguage))
                    Case language.Contains("PORTUGUESE")
                        myOCR.AddLanguage(CType(65, OCRLanguage))
                    Case language.Contains("MACEDONIAN")
                        myOCR.AddLanguage(CType(68, OCRLanguage))
                    Case language.Contains("UCHEN")
                        myOCR.AddLanguage(CType(69, OCRLanguage))
                    Case language.Contains("TURKISH")
                        myOCR.AddLanguage(CType(71, OCRLanguage))
                    Case language.Contains("ALBANIAN")
                        myOCR.AddLanguage(CType(72, OCRLanguage))
                    Case language.Contains("IRISH")
                        myOCR.AddLanguage(CType(75, OCRLanguage))
                    Case language.Contains("LUXEMBOURG")
                        myOCR.AddLanguage(CType(76, OCRLanguage))
                    Case language.Contains("GREEK")
                        myOCR.AddLanguage(CType(79, OCRLanguage))
                    Case language.Contains("POLISH")
                        myOCR.AddLanguage(CType(77, OCRLanguage))
                    Case language.Contains("VIET")
                        myOCR.AddLanguage(CType(80, OCRLanguage))
                    Case language.Contains("CHINESE_SIMPLIFIED")
                        myOCR.AddLanguage(CType(83, OCRLanguage))
                    Case language.Contains("JAPANESE")
                        myOCR.AddLanguage(CType(85, OCRLanguage))
                    Case language.Contains("RUSSIAN")
                        myOCR.AddLanguage(CType(86, OCRLanguage))
                    Case language.Contains("UKRANIAN")
                        myOCR.AddLanguage(CType(88, OCRLanguage))
                    Case language.Contains("")
                        myOCR.AddLanguage(CType(91, OCRLanguage))
                    Case language.Contains("")
                        myOCR.AddLanguage(CType(93, OCRLanguage))
                    Case language.Contains("")
                        myOCR.AddLanguage(CType(97, OCRLanguage))
                    Case language.Contains("")
                        myOCR.AddLanguage(CType(15, OCRLanguage))
                    Case language.Contains("")
                        myOCR.AddLanguage(CType(14, OCRLanguage))

                End Select


                ' GetStat reports the last OCR call, here AddLanguage, so a failed language or
                ' resource setup stops the routine before any image is loaded.
                If myOCR.GetStat = GdPictureStatus.OK Then

                    Dim _gdPicImgId = gdpi.CreateGdPictureImageFromFile(FileToProcess)
                    Dim _strOcrErrors As String = ""
                    Dim _lst As New List(Of Object)
                    ' Pages are numbered from 1. The same image id is reused, and SelectPage moves
                    ' it to each page before it goes to the OCR engine again.
                    For pageCptr = 1 To gdpi.GetPageCount(_gdPicImgId)
                        gdpi.SelectPage(_gdPicImgId, pageCptr)
                        myOCR.SetImage(_gdPicImgId)
                        Dim result As String = myOCR.RunOCR()

                        ' A failed page sets HasError and overwrites Result with that page's
                        ' status, but the loop goes on. Pairs from the other pages are still
                        ' returned and Success is still set.
                        If myOCR.GetStat = GdPictureStatus.OK Then
                            Dim strOCRResultText As String = myOCR.GetOCRResultText(result)
                            ' A page with no pairs gives a count of 0, so the loop body never
                            ' runs.
                            For cptr As Integer = 0 To myOCR.GetKeyValuePairCount(result) - 1
                                ' Each pair becomes one kvp, kept in page order. Key, value, data
                                ' type and public name are stored as strings, together with the
                                ' strong flag and the confidence.
                                Dim _kvp As New kvp
                                _kvp.name = myOCR.GetKeyValuePairKeyString(result, cptr).ToString
                                _kvp.value = myOCR.GetKeyValuePairValueString(result, cptr).ToString
                                _kvp.type = myOCR.GetKeyValuePairDataType(result, cptr).ToString
                                _kvp.publicName = myOCR.GetKeyValuePairPublicName(result, cptr).ToString
                                _kvp.isStrong = myOCR.GetKeyValuePairIsStrong(result, cptr)
                                _kvp.accuracy = myOCR.GetKeyValuePairConfidence(result, cptr)
                                _lst.Add(_kvp)

                            Next

                        Else
                            ops.HasError = True
                            ops.Result = "OCR error : " & myOCR.GetStat.ToString
                        End If


                    Next
                    ops.ResultObjectList = _lst
                    ops.ResultMessages.Add(_strOcrErrors)
                    ops.Success = True
                    ' Releases the multi-page image once every page has been read.
                    gdpi.ReleaseGdPictureImage(_gdPicImgId)

                Else
                    ops.HasError = True
                    ops.Result = "Invalid OCR License - Status : " & myOCR.GetStat.ToString
                End If


            Catch ex As Exception

                ops.HasException = True
                ops.ExceptionMessage = ex.Message

            End Try

            ' This call sits after the Try, so results from all pages are freed even when an
            ' exception was caught, before the Using disposes the engine.
            myOCR.ReleaseOCRResults()

        End Using
        Try
            ' Only a TIFF made by the conversion above is deleted, never the caller's own file,
            ' and errors from the delete are ignored.
            If _procGdpi Then
                If System.IO.File.Exists(FileToProcess) Then
                    System.IO.File.Delete(FileToProcess)
                End If

            End If

        Catch ex As Exception

        End Try

        Return ops

    End Function


    ''' <summary>
    ''' Reports whether one area of one page is blank. Left, Top, Width and Height are scaled into
    ''' pixels by the image's horizontal resolution, and Confidence goes to IsBlank. Success is set
    ''' whether or not the area is blank, so callers must read Result.
    ''' </summary>
    Public Shared Function CheckIfRoiOfImageIsBlank(ByVal FileToProcess As String, ByVal page As Integer, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single, Confidence As Single) As pelvozo.logging.OperationalResult(Of String)

        Dim ops As New pelvozo.logging.OperationalResult(Of String)

        Dim gdpi As New GdPictureImaging

        Dim _procGdpi As Boolean = False

        'GET THE DOCUMENT RESOLUTION AND CONVERT IF NEEDED
        Try

            If System.IO.Path.GetExtension(FileToProcess).ToLower = ".pdf" Then

                ' The PDF is copied to a new temp file and that copy is converted, so nothing is
                ' written beside the caller's file. After conversion the temp copy is deleted and
                ' the .tif beside it is used.
                Dim targetTiff = System.IO.Path.GetTempFileName
                System.IO.File.Copy(FileToProcess, targetTiff, True)
                If gd_routines.ConvertPdfToTif(targetTiff, "").Success = True Then
                    System.IO.File.Delete(targetTiff)
                    FileToProcess = System.IO.Path.ChangeExtension(targetTiff, ".tif")
                    _procGdpi = True
                Else
                    ops.ResultMessages.Add("ERROR PROCESSING FILE IN ConvertPdfToTif")
                    ops.HasError = True
                    Return ops
                End If

            End If
        Catch ex As Exception

            ops.HasException = True
            ops.ExceptionMessage = ex.Message
            Return ops
        End Try

        Dim myImageID As Integer

        Try
            ' The image is opened with multipage access so SelectPage can reach the requested
            ' page, numbered from 1.
            myImageID = gdpi.CreateGdPictureImageFromFile(FileToProcess, True)

            gdpi.SelectPage(myImageID, page)

            Dim _resolution = gdpi.GetHorizontalResolution(myImageID)

            ' Both axes use the horizontal resolution. At 300 dpi, Left 1.5 and Width 2 become X
            ' 450 and a width of 600 pixels, and CInt rounds any fraction to a whole pixel.
            gdpi.SetROI(CInt(Left * _resolution), CInt(Top * _resolution), CInt(Width * _resolution), CInt(Height * _resolution))

            ' IsBlank tests only the region set just above. The answer is carried in Result and
            ' ResultMessage, not in Success.
            If gdpi.IsBlank(myImageID, Confidence, True, False) = False Then
                ops.Result = "IMAGE IN TARGET AREA NOT BLANK"
                ops.ResultMessage = "Image in target area has been detected as NOT Blank"
            Else
                ops.Result = "IMAGE IN TARGET AREA BLANK"
                ops.ResultMessage = "Image in target area has been detected as Blank"
            End If

            ops.Success = True

        Catch ex As Exception
            ' An exception here sets both HasException and HasError, while the conversion step
            ' above sets only HasException.
            ops.HasException = True
            ops.ExceptionMessage = ex.Message
            ops.HasError = True

        Finally
            ' This runs on every path. If CreateGdPictureImageFromFile threw, myImageID is still 0
            ' when it is released.
            gdpi.ReleaseGdPictureImage(myImageID)
        End Try
        Try
            If _procGdpi Then
                If System.IO.File.Exists(FileToProcess) Then
                    System.IO.File.Delete(FileToProcess)
                End If

            End If

        Catch ex As Exception

        End Try
        Return ops

    End Function


End Class

''' <summary>
''' Holds one key/value pair found by OCR, filled field by field in GetKeyValuePairs.
''' </summary>
Public Class kvp

    Public Property name As String

    Public Property value As String

    ''' <summary>
    ''' The pair's data type, as text reported by the OCR engine.
    ''' </summary>
    Public Property type As String

    ''' <summary>
    ''' Set from GetKeyValuePairConfidence.
    ''' </summary>
    Public Property accuracy As Single

    Public Property isStrong As Boolean

    Public Property publicName As String

End Class
