' Turns a scanned image file into a searchable PDF using the GdPicture imaging and PDF objects.
' Each of the two routines first hands the file path to the blank-page and rotation helpers and
' loads the file into the shared imaging object. It then binarizes pages, creates a PDF whose
' conformance level is chosen from a string, adds one image per page, runs OCR over the page range
' and saves to the target path. Both rely on class-wide state: the imaging object, the compression
' flags, the OCR language, whitelist, thread limit, edition flag and application path. Results and
' errors go through Logging with the method's own name, and exceptions are caught and logged
' rather than passed to the caller.
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
#Disable Warning IDE1006 ' Naming Styles

#Enable Warning IDE1006 ' Naming Styles

#Disable Warning IDE1006 ' Naming Styles

#Enable Warning IDE1006 ' Naming Styles


    ''' <summary>
    ''' Binarization is opt-in here, and the algorithm comes from Convert1BppTyp; PDFConform picks
    ''' the conformance level. Nothing is returned, so callers learn the outcome only from the log
    ''' and from whether ThePathToStore was written.
    ''' </summary>
    Public Sub OCRMakeSPDF_New(FileToProcess As String, ThePathToStore As String, PDFConform As String, Optional Convert1Bpp As Boolean = False, Optional Convert1BppTyp As String = "sauvola")

        Try
            ' The two helpers get the path before it is loaded, so whatever they change in the
            ' file is in place before the image is read.
            DeleteBlankPagesSub(FileToProcess)
            AutoRotateSub(FileToProcess)
            ' The returned integer is the image handle used by every later imaging call and
            ' released at the end.
            Dim LoadImage As Integer = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)
            Dim PvResult As GdPicture14.GdPictureStatus

            If Convert1Bpp = True Then
                Dim PageCount As Integer = oGdPictureImaging.GetPageCount(LoadImage)
                ' Pages are numbered from 1; with zero pages the loop does not run.
                For MyPage = 1 To PageCount
                    ' Conversion acts on the selected page, so the page must be selected before
                    ' each call.
                    oGdPictureImaging.SelectPage(LoadImage, MyPage)
                    ' A type string that matches neither case leaves the page unchanged.
                    Select Case Convert1BppTyp
                        Case StringDecoder.DecodeString("", 62886)
                            ' 0.35 is the Sauvola parameter passed for every page.
                            PvResult = oGdPictureImaging.ConvertTo1BppSauvola(LoadImage, 0.35F)
                        Case StringDecoder.DecodeString("", 59847)
                            PvResult = oGdPictureImaging.ConvertTo1BppBradley(LoadImage)
                    End Select
                Next

            End If

            Using oGdPicturePDF As New GdPicture14.GdPicturePDF
                ' GetStat reports the last imaging call: the load when binarization is off, or the
                ' last page's conversion when it is on. If it is not OK no PDF is built, yet
                ' CloseDocument and the image release below still run.
                If oGdPictureImaging.GetStat() = GdPicture14.GdPictureStatus.OK Then
                    oGdPicturePDF.AddStandardFont(CType(5, GdPicture14.PdfStandardFont))
                    Dim pageCount = oGdPictureImaging.GetPageCount(LoadImage)
                    If oGdPictureImaging.GetStat() = GdPicture14.GdPictureStatus.OK Then

                        ' Each recognized string maps to a fixed PdfConformance value; any other
                        ' string falls through to value 0.
                        Select Case PDFConform
                            Case StringDecoder.DecodeString("", 59782)
                                PvResult = oGdPicturePDF.NewPDF(CType(1, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 63224)
                                PvResult = oGdPicturePDF.NewPDF(CType(2, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 60614)
                                PvResult = oGdPicturePDF.NewPDF(CType(3, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 58545)
                                PvResult = oGdPicturePDF.NewPDF(CType(5, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 58745)
                                PvResult = oGdPicturePDF.NewPDF(CType(4, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 60016)
                                PvResult = oGdPicturePDF.NewPDF(CType(6, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 61671)
                                PvResult = oGdPicturePDF.NewPDF(CType(8, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 58429)
                                PvResult = oGdPicturePDF.NewPDF(CType(7, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 59030)
                                PvResult = oGdPicturePDF.NewPDF(CType(21, GdPicture14.PdfConformance))
                            Case Else
                                PvResult = oGdPicturePDF.NewPDF(CType(0, GdPicture14.PdfConformance))
                        End Select


                        ' Everything after this depends on NewPDF succeeding; on failure nothing
                        ' is saved and control goes straight to CloseDocument.
                        If PvResult = GdPicture14.GdPictureStatus.OK Then
                            ' Set before any page is added, so it applies to every bitonal page
                            ' the loop writes.
                            oGdPicturePDF.SetCompressionForBitonalImage(CType(2, GdPicture14.PdfCompression))
                            Dim blabla As String = ""
                            For i = 1 To pageCount
                                blabla = blabla & StringDecoder.DecodeString("", 58688) & i.ToString
                                ' A page whose selection fails is skipped and not added to the
                                ' PDF.
                                If oGdPictureImaging.SelectPage(LoadImage, i) = GdPicture14.GdPictureStatus.OK Then
                                    'add a page
                                    If mrcCompression = True Then
                                        If oGdPicturePDF.AddImageFromGdPictureImage(LoadImage, CType(2, GdPicture14.PdfAdvancedImageCompression)) <> GdPicture14.GdPictureStatus.OK Then
                                        End If
                                    ElseIf PdfAdvancedImageCompressionColorDetection = True Then
                                        If oGdPicturePDF.AddImageFromGdPictureImage(LoadImage, CType(1, GdPicture14.PdfAdvancedImageCompression)) <> GdPicture14.GdPictureStatus.OK Then
                                        End If
                                    Else
                                        oGdPicturePDF.AddImageFromGdPictureImage(LoadImage, CType(0, GdPicture14.PdfAdvancedImageCompression))
                                    End If

                                End If
                            Next
                            ' This rewrites the shared ocrlanguage field, so the substituted value
                            ' stays in effect for later calls in the class, including the other
                            ' routine here.
                            If ocrlanguage = StringDecoder.DecodeString("", 60047) Then
                                ocrlanguage = StringDecoder.DecodeString("", 57372)
                            End If
                            ' A non-empty whitelist is passed as the allowed character set,
                            ' otherwise an empty string is passed; the two branches differ only in
                            ' that argument.
                            If Not MainOCRWithWhitelist = "" Then
                                If IsEnterprise = True Then
                                    ' The page range string is a decoded prefix followed by the
                                    ' page count, so for 4 pages "4" is appended. Enterprise mode
                                    ' allows MaxThreadsToUse threads, otherwise exactly one is
                                    ' used. OCR runs at 300 dpi with mode value 1, using resources
                                    ' under AppPath.
                                    oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 63174) & pageCount, MaxThreadsToUse, ocrlanguage, AppPath & StringDecoder.DecodeString("", 60193), MainOCRWithWhitelist, 300, CType(1, GdPicture14.OCRMode))
                                Else
                                    oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 63174) & pageCount, 1, ocrlanguage, AppPath & StringDecoder.DecodeString("", 60193), MainOCRWithWhitelist, 300, CType(1, GdPicture14.OCRMode))

                                End If
                            Else
                                If IsEnterprise = True Then
                                    PvResult = oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 63174) & pageCount, MaxThreadsToUse, ocrlanguage, AppPath & StringDecoder.DecodeString("", 60193), "", 300, CType(1, GdPicture14.OCRMode))
                                Else
                                    PvResult = oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 63174) & pageCount, 1, ocrlanguage, AppPath & StringDecoder.DecodeString("", 60193), "", 300, CType(1, GdPicture14.OCRMode))
                                End If

                            End If
                            ' Saving happens only on this path, after the pages and the OCR text
                            ' are in place.
                            oGdPicturePDF.SaveToFile(ThePathToStore, True)
                        End If
                    End If

                End If
                ' Called whether or not a PDF was built, before Using disposes the object.
                oGdPicturePDF.CloseDocument()
            End Using
            ' The image handle is released once all PDF work that reads its pages has finished.
            oGdPictureImaging.ReleaseGdPictureImage(LoadImage)
            ' Logged whenever no exception occurred; it does not mean a PDF was saved, since the
            ' status checks above can skip saving without throwing.
            Logging(StringDecoder.DecodeString("", 62269) & ThePathToStore, StringDecoder.DecodeString("", 57726), System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception

            ' Any exception from the helpers, loading, PDF or OCR calls ends here and is logged
            ' with its message; the method then returns normally.
            Logging(StringDecoder.DecodeString("", 59120) & ex.Message, StringDecoder.DecodeString("", 60406), System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

    ''' <summary>
    ''' Same pipeline as OCRMakeSPDF_New but without binarization options: every page is converted
    ''' with Sauvola at 0.35, and the OCR language is used as it stands, without substitution.
    ''' </summary>
    Public Sub OCRMakeSPDF_New_Personalausweis(FileToProcess As String, ThePathToStore As String, PDFConform As String)

        Try
            DeleteBlankPagesSub(FileToProcess)
            AutoRotateSub(FileToProcess)
            Dim LoadImage As Integer = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)
            Dim PvResult As GdPicture14.GdPictureStatus


            Dim PageCount As Integer = oGdPictureImaging.GetPageCount(LoadImage)
            ' Unlike the other routine, this conversion is unconditional, so converted pages reach
            ' the PDF as 1 bpp images, which the bitonal compression setting below then covers.
            For MyPage = 1 To PageCount
                oGdPictureImaging.SelectPage(LoadImage, MyPage)
                PvResult = oGdPictureImaging.ConvertTo1BppSauvola(LoadImage, 0.35F)
            Next

            Using oGdPicturePDF As New GdPicture14.GdPicturePDF
                ' Here GetStat reflects the conversion of the last page, so a failure on that page
                ' alone stops the PDF from being built.
                If oGdPictureImaging.GetStat() = GdPicture14.GdPictureStatus.OK Then
                    oGdPicturePDF.AddStandardFont(CType(5, GdPicture14.PdfStandardFont))
                    ' The page count is read after the conversion loop; GetStat on the next line
                    ' checks this count call.
                    Dim ImagePageCount = oGdPictureImaging.GetPageCount(LoadImage)
                    If oGdPictureImaging.GetStat() = GdPicture14.GdPictureStatus.OK Then

                        ' Same string-to-conformance mapping as the other routine, with unmatched
                        ' strings falling to value 0; keep both tables in step when a level is
                        ' added.
                        Select Case PDFConform
                            Case StringDecoder.DecodeString("", 62866)
                                PvResult = oGdPicturePDF.NewPDF(CType(1, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 58972)
                                PvResult = oGdPicturePDF.NewPDF(CType(2, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 58712)
                                PvResult = oGdPicturePDF.NewPDF(CType(3, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 61074)
                                PvResult = oGdPicturePDF.NewPDF(CType(5, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 59418)
                                PvResult = oGdPicturePDF.NewPDF(CType(4, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 63027)
                                PvResult = oGdPicturePDF.NewPDF(CType(6, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 57724)
                                PvResult = oGdPicturePDF.NewPDF(CType(8, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 58077)
                                PvResult = oGdPicturePDF.NewPDF(CType(7, GdPicture14.PdfConformance))
                            Case StringDecoder.DecodeString("", 61107)
                                PvResult = oGdPicturePDF.NewPDF(CType(21, GdPicture14.PdfConformance))
                            Case Else
                                PvResult = oGdPicturePDF.NewPDF(CType(0, GdPicture14.PdfConformance))
                        End Select


                        If PvResult = GdPicture14.GdPictureStatus.OK Then
                            oGdPicturePDF.SetCompressionForBitonalImage(CType(2, GdPicture14.PdfCompression))
                            Dim blabla As String = ""
                            ' As above, a failed page selection skips that page, and the shared
                            ' flags mrcCompression and PdfAdvancedImageCompressionColorDetection
                            ' are checked in the same priority order.
                            For i = 1 To ImagePageCount
                                blabla = blabla & StringDecoder.DecodeString("", 61330) & i.ToString
                                If oGdPictureImaging.SelectPage(LoadImage, i) = GdPicture14.GdPictureStatus.OK Then
                                    'add a page
                                    If mrcCompression = True Then
                                        If oGdPicturePDF.AddImageFromGdPictureImage(LoadImage, CType(2, GdPicture14.PdfAdvancedImageCompression)) <> GdPicture14.GdPictureStatus.OK Then
                                        End If
                                    ElseIf PdfAdvancedImageCompressionColorDetection = True Then
                                        If oGdPicturePDF.AddImageFromGdPictureImage(LoadImage, CType(1, GdPicture14.PdfAdvancedImageCompression)) <> GdPicture14.GdPictureStatus.OK Then
                                        End If
                                    Else
                                        oGdPicturePDF.AddImageFromGdPictureImage(LoadImage, CType(0, GdPicture14.PdfAdvancedImageCompression))
                                    End If

                                End If
                            Next
                            ' ocrlanguage is passed unchanged; the page range is again a decoded
                            ' prefix plus ImagePageCount.
                            If Not MainOCRWithWhitelist = "" Then
                                If IsEnterprise = True Then
                                    oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 59458) & ImagePageCount, MaxThreadsToUse, ocrlanguage, AppPath & StringDecoder.DecodeString("", 61233), MainOCRWithWhitelist, 300, CType(1, GdPicture14.OCRMode))
                                Else
                                    oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 59458) & ImagePageCount, 1, ocrlanguage, AppPath & StringDecoder.DecodeString("", 61233), MainOCRWithWhitelist, 300, CType(1, GdPicture14.OCRMode))

                                End If
                            Else
                                If IsEnterprise = True Then
                                    oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 59458) & ImagePageCount, MaxThreadsToUse, ocrlanguage, AppPath & StringDecoder.DecodeString("", 61233), "", 300, CType(1, GdPicture14.OCRMode))
                                Else
                                    oGdPicturePDF.OcrPages(StringDecoder.DecodeString("", 59458) & ImagePageCount, 1, ocrlanguage, AppPath & StringDecoder.DecodeString("", 61233), "", 300, CType(1, GdPicture14.OCRMode))
                                End If

                            End If
                            ' Written only when NewPDF succeeded.
                            oGdPicturePDF.SaveToFile(ThePathToStore, True)
                        End If
                    End If

                End If
                oGdPicturePDF.CloseDocument()
            End Using
            ' Released after the PDF object is closed and disposed.
            oGdPictureImaging.ReleaseGdPictureImage(LoadImage)
            Logging(StringDecoder.DecodeString("", 60580) & ThePathToStore, StringDecoder.DecodeString("", 60591), System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception

            ' Errors are logged and swallowed, as in the other routine.
            Logging(StringDecoder.DecodeString("", 63734) & ex.Message, StringDecoder.DecodeString("", 60829), System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub


End Class
