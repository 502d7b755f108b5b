' Extracts text from a rectangular zone on one page of a TIFF or PDF document. It also rewrites
' multipage TIFFs with one image enhancement applied to every page. GetOCRZoneText routes each
' call to one source: an ocrlanguage containing "mrz" goes to MRZ reading, TIFF files go to zone
' OCR, and PDFs first go to a text-layer test that picks between embedded-text extraction and OCR
' of the rendered page. Apart from the MRZ path, each successful text path applies the same
' optional character-pair replacements and character deletion. PictureEnhancementSUB works through
' a GdPictureImaging instance, writes a temporary _e.tif in an enhancements subfolder beside the
' source, then renames it to the source's base name. Both methods log progress and catch
' exceptions, logging the message instead of rethrowing.
Imports zalratec.OCR_routines
Imports pelvozo.logging
Imports System.IO
Imports zalratec
Imports System.Drawing
Imports System.Drawing.Imaging
Imports GdPicture14
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Public Function GetOCRZoneText(FileToProcess As String, OCRZoneleft As Single, OCRZonetop As Single, OCRZonewidth As Single, OCRZoneheight As Single,
                                      ocrlanguage As String, PageNumber As Single, OCRZoneDeleteBlanks As Boolean,
                                      Optional OCRZoneCharacterReplace As String = "", Optional _CharWhitelist As String = "")

        Dim ZoneString As String = ""
        Dim SingleCharcterReplaceValues As String()
        Dim SingleCharacterReplace As String()
        Try


            Logging("Grabbing file: " & FileToProcess, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Runs at most once; the loop only serves as a block that Exit Do, Exit Try and Return
            ' leave. Exit Do still reaches the result log after the loop, while Exit Try skips it.
            Do Until 0 = 1
                Logging("OCRZoneleft: " & OCRZoneleft & "  OCRZonetop: " & OCRZonetop & "   OCRZonewidth: " & OCRZonewidth & "   OCRZoneheight: " & OCRZoneheight, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Logging("OCR language: " & ocrlanguage, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Logging("Delete blanks after OCR: " & OCRZoneDeleteBlanks, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Logging("Single character replace for zone: " & OCRZoneCharacterReplace, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                Dim zones As Rectangle()


                ' The MRZ check comes before any extension check, so it applies to every file
                ' type. It returns directly, bypassing character replacement, blank deletion and
                ' the whitelist.
                If ocrlanguage.Contains("mrz") Then
                    ' ReDim zones(1) gives two elements and only the first is filled. The Single
                    ' coordinates are narrowed to Integer on assignment, e.g. 10.6 becomes 11.
                    ReDim zones(1)
                    zones(0).X = OCRZoneleft
                    zones(0).Y = OCRZonetop
                    zones(0).Width = OCRZonewidth
                    zones(0).Height = OCRZoneheight
                    ' Rectangle.ToString yields text such as {X=11,Y=20,Width=300,Height=40}, and
                    ' this is the form in which Get_MRZ receives the zone.
                    Dim zonestring2 = zones(0).ToString()

                    Dim MRZResult As OperationalResult(Of String) = zalratec.MRZ.Get_MRZ(FileToProcess, PageNumber, zonestring2, 200, AppPath & "\original\")
                    ' A failed MRZ read returns a fixed message rather than an empty string, so
                    ' callers receive non-empty text either way.
                    If MRZResult.Success Then
                        ZoneString = MRZResult.Result
                    Else
                        ZoneString = "No ocr text in zone set"
                    End If

                    Return ZoneString
                End If

                ' The extension comparison is case-insensitive through ToLower, so .TIF and .Tiff
                ' also match.
                If Path.GetExtension(FileToProcess).ToLower = ".tif" Or Path.GetExtension(FileToProcess).ToLower = ".tiff" Then

                    Logging("For tif files, calling imageproperties", Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)


                    Dim TiffOCRResult = OCR_Zone_Tif(FileToProcess, AppPath & "\metadata\", ocrlanguage, "", _CharWhitelist, PageNumber, OCRZoneleft, OCRZonetop, OCRZonewidth, OCRZoneheight, "")

                    ' Only a result with neither an exception nor an error flag is used; otherwise
                    ' ZoneString stays empty and is what the method returns.
                    If TiffOCRResult.HasException = False And TiffOCRResult.HasError = False Then

                        ZoneString = TiffOCRResult.Result

                        If OCRZoneCharacterReplace <> "" Then
                            ' Pairs are applied left to right, each to the output of the previous
                            ' one, e.g. "O<0~l<1" turns "l0O" into "l00" and then "100". An entry
                            ' without "<" has no index 1, so the resulting exception reaches the
                            ' Catch and the method returns the text as replaced so far.
                            SingleCharcterReplaceValues = OCRZoneCharacterReplace.Split("~")

                            For SubIndex As Integer = 0 To SingleCharcterReplaceValues.Length - 1
                                SingleCharacterReplace = SingleCharcterReplaceValues(SubIndex).Split("<")

                                ZoneString = ZoneString.Replace(SingleCharacterReplace(0), SingleCharacterReplace(1))
                                Logging("Replaced: " & SingleCharacterReplace(0) & " with: " & SingleCharacterReplace(1), Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                            Next
                        End If

                        If OCRZoneDeleteBlanks = True Then
                            ' Deletes every occurrence of this literal character; spaces and other
                            ' whitespace are left as they are.
                            ZoneString = ZoneString.Replace("ピ", "")
                            Logging("removed leading spaces", Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If

                        Logging("Zone OCR result: " & ZoneString, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    End If

                    Logging("Zone OCR result: " & ZoneString, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)


                    ' Leaves the Try directly, so the Return after End Try sends back the TIFF
                    ' result.
                    Exit Try
                End If

                If Path.GetExtension(FileToProcess).ToLower = ".pdf" Then

                    ' PDFhasText decides the branch. A true result sends the page to Zone_sPDF,
                    ' which receives neither language nor whitelist; false sends it to rendering
                    ' and OCR.
                    Dim TiffOCRResult = PDFhasText(FileToProcess)

                    If TiffOCRResult.HasException = False And TiffOCRResult.HasError = False Then

                        ' CBool converts Result, so it must be convertible to Boolean, such as
                        ' True or "False"; any other value throws into the Catch.
                        If CBool(TiffOCRResult.Result) Then

                            'gets called if there is text
                            Logging("PdfhasText has text, calling Zone_sPDF", Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                            Dim PdfOCRResult = Zone_sPDF(FileToProcess, PageNumber, OCRZoneleft, OCRZonetop, OCRZonewidth, OCRZoneheight)

                            If PdfOCRResult.HasException = False And PdfOCRResult.HasError = False Then

                                ZoneString = PdfOCRResult.Result

                                If OCRZoneCharacterReplace <> "" Then
                                    SingleCharcterReplaceValues = OCRZoneCharacterReplace.Split("~")

                                    For SubIndex As Integer = 0 To SingleCharcterReplaceValues.Length - 1
                                        SingleCharacterReplace = SingleCharcterReplaceValues(SubIndex).Split("<")

                                        ZoneString = ZoneString.Replace(SingleCharacterReplace(0), SingleCharacterReplace(1))
                                        Logging("Replaced: " & SingleCharacterReplace(0) & " with: " & SingleCharacterReplace(1), Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    Next
                                End If

                                If OCRZoneDeleteBlanks = True Then
                                    ZoneString = ZoneString.Replace("ピ", "")
                                    Logging("removed leading spaces", Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                End If
                                Logging("Zone OCR result: " & ZoneString, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                            Else
                                'we encountered an error with pdf none ocr'ed
                            End If
                        Else
                            'no text from pdf so we now do the bitmap image from pdf

                            Logging("no text from pdf so text extraction/ocr from picturePDF", Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                            ' Uses the same zone, language and whitelist as the TIFF path, plus
                            ' the fixed 200 that Get_MRZ also receives.
                            Dim PictureOCRResult = OCR_Zone_PicturePDF(FileToProcess, _
                                                                       AppPath & "\metadata\", ocrlanguage, "", _CharWhitelist, PageNumber, 200, _
                                                                        OCRZoneleft, OCRZonetop, OCRZonewidth, OCRZoneheight, "")

                            If PictureOCRResult.HasException = False And PictureOCRResult.HasError = False Then
                                ZoneString = PictureOCRResult.Result

                                If OCRZoneCharacterReplace <> "" Then
                                    SingleCharcterReplaceValues = OCRZoneCharacterReplace.Split("~")

                                    For SubIndex As Integer = 0 To SingleCharcterReplaceValues.Length - 1
                                        SingleCharacterReplace = SingleCharcterReplaceValues(SubIndex).Split("<")

                                        ZoneString = ZoneString.Replace(SingleCharacterReplace(0), SingleCharacterReplace(1))
                                        Logging("Replaced: " & SingleCharacterReplace(0) & " with: " & SingleCharacterReplace(1), Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    Next
                                End If

                                If OCRZoneDeleteBlanks = True Then
                                    ZoneString = ZoneString.Replace("ピ", "")
                                    Logging("removed leading spaces", Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                End If

                                ' Only this PDF outcome leaves through Exit Do, so only it reaches
                                ' the result log after the loop.
                                Exit Do
                            Else
                                'we had an error with pictureHOCR


                            End If
                        End If
                    Else
                        'we had an error with PdfhasText


                    End If


                End If

                ' Reached by unsupported extensions, the text-layer PDF path and every failed PDF
                ' step; ZoneString then holds the extracted text or is empty.
                Exit Try

            Loop

            Logging("Zone OCR result: " & ZoneString, Nothing, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception

            Logging("GetOCRZoneText experienced an error: " & ex.Message, "GetOCRZoneText", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try
        Return ZoneString

    End Function

    ''' <summary>
    ''' Applies one named enhancement to every page of a multipage TIFF and writes the result as
    ''' &lt;dir&gt;\enhancements\&lt;name&gt;.tif. EnhancementType must match a Case label as
    ''' written. An unmatched value leaves the pages unchanged, but the file is still saved again
    ''' with CCITT4 compression.
    ''' </summary>
    Sub PictureEnhancementSUB(FileToProcess As String, EnhancementType As String)

        Try

            Logging("Enter processing: " & FileToProcess, "EnhancePicture", System.Reflection.MethodBase.GetCurrentMethod().Name)

            Do Until 0 = 1
                Logging("Do task: " & EnhancementType, "EnhancePicture", System.Reflection.MethodBase.GetCurrentMethod().Name)


                Dim gdpicture_pic_enhancement As GdPicture14.GdPictureImaging = New GdPicture14.GdPictureImaging
                ' TiffCreateMultiPageFromFile loads all pages under one image ID, which every
                ' later call uses until it is released.
                Dim imageID As Integer = gdpicture_pic_enhancement.TiffCreateMultiPageFromFile(FileToProcess)
                gdpicture_pic_enhancement.TiffOpenMultiPageForWrite(True)
                Dim PageCount_pic_enhancement As Integer = gdpicture_pic_enhancement.GetPageCount(imageID)
                ' A load failure ends the Sub before anything is written and before the completion
                ' log.
                If gdpicture_pic_enhancement.GetStat() <> GdPictureStatus.OK Then
                    Exit Sub
                End If
                ' Pages are numbered from 1; SelectPage makes page i the target of the following
                ' enhancement call on imageID.
                For i As Integer = 1 To PageCount_pic_enhancement
                    gdpicture_pic_enhancement.SelectPage(imageID, i)
                    Select Case EnhancementType

                        Case "grayscale"
                            gdpicture_pic_enhancement.ConvertTo8BppGrayScaleAdv(imageID)
                        Case "removeredcomponent"
                            gdpicture_pic_enhancement.RemoveRedComponent(imageID)
                        Case "removegreencomponent"
                            gdpicture_pic_enhancement.RemoveGreenComponent(imageID)
                        Case "removebluecomponent"
                            gdpicture_pic_enhancement.RemoveBlueComponent(imageID)
                        Case "fxbitonaldilate4"
                            gdpicture_pic_enhancement.FxBitonalDilate4(imageID)
                        Case "fxbitonaldilate8"
                            gdpicture_pic_enhancement.FxBitonalDilate8(imageID)
                        Case "fxbitonalerode8"
                            gdpicture_pic_enhancement.FxBitonalErode8(imageID)
                        Case "denoise"
                            gdpicture_pic_enhancement.FxDespeckle(imageID)
                        Case "enhanceit"
                            gdpicture_pic_enhancement.FxDespeckleMore(imageID)
                        Case "removeditsbitonal"
                            gdpicture_pic_enhancement.FxBitonalRemoveIsolatedDots2x2(imageID)
                        Case "deskew"
                            gdpicture_pic_enhancement.AutoDeskew(imageID)
                        Case "ajhickifications"
                            gdpicture_pic_enhancement.RemoveHolePunch(imageID)
                        Case "removehorizontallines"
                            gdpicture_pic_enhancement.RemoveLines(imageID, LineRemoveOrientation.Horizontal)
                        Case "removeverticallines"
                            gdpicture_pic_enhancement.RemoveLines(imageID, LineRemoveOrientation.Vertical)
                        Case "sharpen"
                            gdpicture_pic_enhancement.FxEdgeEnhance(imageID)


                    End Select
                Next
                ' Saving under an _e suffix first keeps the output separate from any existing
                ' <name>.tif. MoveFile then replaces that file because its overwrite flag is True.
                gdpicture_pic_enhancement.TiffSaveMultiPageToFile(imageID, Path.GetDirectoryName(FileToProcess) & "\enhancements\" & Path.GetFileNameWithoutExtension(FileToProcess) & "_e.tif", TiffCompression.TiffCompressionCCITT4, 100)

                ' The file is closed and the image released only after the save, because the save
                ' still needs the image ID.
                gdpicture_pic_enhancement.TiffCloseMultiPageFile(imageID)
                gdpicture_pic_enhancement.ReleaseGdPictureImage(imageID)

                My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(FileToProcess) & "\enhancements\" & Path.GetFileNameWithoutExtension(FileToProcess) & "_e.tif", Path.GetDirectoryName(FileToProcess) & "\enhancements\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tif", True)
                Logging("Output File: " & Path.GetDirectoryName(FileToProcess) & "\enhancements\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tif", "EnhancePicture", System.Reflection.MethodBase.GetCurrentMethod().Name)
                Exit Do
            Loop
            Logging("Completed processing file: " & FileToProcess, "EnhancePicture", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            ' Any failure in loading, enhancing, saving or moving ends here, so the caller gets no
            ' signal beyond this log entry.
            Logging("PictureEnhancementSUB encountered an exception: " & ex.Message, "EnhancePicture", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
