' Provides three helpers on the service: one cuts a substring using 1-based positions, and two
' rewrite a PDF in place with GdPicturePDF. Each PDF routine first checks a shared flag (AddCircle
' or PackPDF). It then saves the result to FileToProcess plus ".temp.pdf" and moves that file over
' the original, overwriting it. All three log through Logging and catch every exception, so
' callers never see a failure. SplitValue then returns its input unchanged, and a PDF routine that
' fails before its move leaves the original file where it was.
Imports System.Reflection
Imports GdPicture14

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' rangeStart is a 1-based inclusive start and rangeStop an inclusive end, where "0" means to
    ''' the end of the string. Both arrive as text and are converted with CDbl.
    ''' </summary>
    Public Function SplitValue(value As String, Optional rangeStart As String = "1", Optional rangeStop As String = "0")
        Dim newvalue As String
        Try
            Logging("Start Split of " + value, ILogLevel.LogLevelDebug, MethodBase.GetCurrentMethod.Name)

            Dim tempLength As Integer = value.Length
            newvalue = value

            ' Example: value "ABCDEF" with rangeStart "2" gives Substring(1, 6 - 2 + 1), which is
            ' Substring(1, 5) = "BCDEF".
            If CDbl(rangeStop) = 0 Then
                newvalue = value.Substring(CDbl(rangeStart) - 1, tempLength - CDbl(rangeStart) + 1)
            End If

            ' Example: "ABCDEF" with rangeStart "2" and rangeStop "4" gives Substring(1, 3) =
            ' "BCD". A negative rangeStop matches neither branch, so the whole value comes back.
            If CDbl(rangeStop) > 0 Then
                newvalue = value.Substring(CDbl(rangeStart) - 1, CDbl(rangeStop) - CDbl(rangeStart) + 1)
            End If
            Logging("Split result : " + newvalue, ILogLevel.LogLevelDebug, MethodBase.GetCurrentMethod.Name)

            Return newvalue
        Catch ex As Exception
            Logging("ERROR Splitvalue : " + ex.Message, ILogLevel.LogLevelDebug, MethodBase.GetCurrentMethod.Name)
            Return value
        End Try
    End Function

    Public Sub AddCircleSub(FileToProcess As String)
        Try
            Logging("Circle " & FileToProcess & " " & AddCircle, ILogLevel.LogLevelDefault, MethodBase.GetCurrentMethod.Name)

            If AddCircle Then

                Using myGdPicturePDF As New GdPicturePDF
                    myGdPicturePDF.LoadFromFileEx(FileToProcess, True)
                    myGdPicturePDF.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitCentimeter)
                    ' CircleLinecolor must hold at least three comma-separated parts, used in
                    ' order as the three colour arguments. Fewer parts throw and are caught below.
                    Dim colour As String() = CircleLinecolor.Split(",")
                    myGdPicturePDF.SetLineColor(colour(0), colour(1), colour(2))
                    myGdPicturePDF.DrawCircle(CircleFromLeftMM, CircleFromBottomMM, CircleRadius, CircleFill, True)
                    ' The result is written beside the loaded file. The move after the Using block
                    ' replaces the original once the document is closed and disposed.
                    myGdPicturePDF.SaveToFile(FileToProcess + ".temp.pdf", False)
                    myGdPicturePDF.CloseDocument()
                End Using
                My.Computer.FileSystem.MoveFile(FileToProcess + ".temp.pdf", FileToProcess, True)

                Logging("Circle Done " + FileToProcess, ILogLevel.LogLevelDefault, MethodBase.GetCurrentMethod.Name)

            End If

        Catch ex As Exception
            Logging("ERROR Circle: " + ex.Message, ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    Public Sub PackPDFSub(FileToProcess As String)
        Try
            Logging("Packfile start " + FileToProcess, ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
            If PackPDF Then

                Using myGdPicturePDF As New GdPicturePDF
                    ' Compression modes are set on the instance before loading. CCITT4 is set
                    ' again inside the loop whenever bitonal conversion is on.
                    myGdPicturePDF.SetCompressionForBitonalImage(PdfCompression.PdfCompressionCCITT4)
                    myGdPicturePDF.SetCompressionForColorImage(PdfCompression.PdfCompressionJpeg)
                    ' If the load fails, the method returns silently, the Using block disposes the
                    ' instance, and no temp file is written.
                    If myGdPicturePDF.LoadFromFile(FileToProcess, True) <> GdPictureStatus.OK Then
                        Return
                    End If

                    Dim pagecount = myGdPicturePDF.GetPageCount()
                    For pageno = 1 To pagecount
                        myGdPicturePDF.SelectPage(pageno)
                        Logging("Processing page " & pageno & "", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)

                        Dim imgCount = myGdPicturePDF.GetPageImageCount()
                        ' Each embedded image is extracted to its own image handle, optionally
                        ' converted, given a JPEG quality, optionally scaled and put back into the
                        ' page. The handle is then released before the next image, so handles do
                        ' not pile up across pages.
                        For imgno = 1 To imgCount
                            Dim myGdPictureImageID As Integer = myGdPicturePDF.ExtractPageImage(imgno)
                            oGdPictureImaging.ColorDetection(myGdPictureImageID, True, True, True)

                            If CONVERT_1BPP Then
                                Logging("Converting page " & pageno & " to bitonal", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
                                myGdPicturePDF.SetCompressionForBitonalImage(PdfCompression.PdfCompressionCCITT4)
                                oGdPictureImaging.ConvertTo1BppSauvola(myGdPictureImageID, 0.35)
                            End If


                            If CONVERT_8BPP Then
                                oGdPictureImaging.ConvertTo8BppGrayScale(myGdPictureImageID)
                                Logging("Converting page " & pageno & " to grayscale", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
                            End If

                            ' Bit depth is read after the optional conversions, so a grayscale
                            ' conversion sends the image to the 8-bit branch. Only images deeper
                            ' than 8 bits get JPEG_QUALITY_COLOUR; every other case uses
                            ' JPEG_QUALITY_GRAY.
                            Dim bitdepth = oGdPictureImaging.GetBitDepth(myGdPictureImageID)
                            If (bitdepth > 8) Then
                                myGdPicturePDF.SetJpegQuality(JPEG_QUALITY_COLOUR)
                                Logging("Compressing colored page " & pageno & "", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)

                            ElseIf (bitdepth = 8) Then

                                If (oGdPictureImaging.IsGrayscale(myGdPictureImageID)) Then
                                    myGdPicturePDF.SetJpegQuality(JPEG_QUALITY_GRAY)
                                    Logging("Compressing grayscale page " & pageno & "", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
                                Else
                                    myGdPicturePDF.SetJpegQuality(JPEG_QUALITY_GRAY)
                                    Logging("Compressing bitonal page " & pageno & "", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
                                End If

                            Else
                                myGdPicturePDF.SetJpegQuality(JPEG_QUALITY_GRAY)
                                Logging("Compressing page " & pageno & "", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)

                            End If

                            Dim oldImageID = myGdPicturePDF.GetPageImageResName(imgno)

                            If SCALE_FACTOR <> 1 Then
                                ' With SCALE_FACTOR 2 the value passed is 50, so a larger factor
                                ' gives smaller images. A factor of exactly 1 skips scaling.
                                oGdPictureImaging.Scale(myGdPictureImageID, 100 / SCALE_FACTOR, System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
                                Logging("Scaling image x" & SCALE_FACTOR & " on page " & pageno & "", ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)

                            End If


                            myGdPicturePDF.ReplaceImage(myGdPicturePDF.GetPageImageResName(imgno - 1), myGdPictureImageID, False)
                            oGdPictureImaging.ReleaseGdPictureImage(myGdPictureImageID)
                        Next
                    Next
                    myGdPicturePDF.SaveToFile(FileToProcess + ".temp.pdf", True)
                    myGdPicturePDF.CloseDocument()
                End Using
                ' This runs only after the Using block has closed the document, so the temp file
                ' is complete when it overwrites the original.
                My.Computer.FileSystem.MoveFile(FileToProcess + ".temp.pdf", FileToProcess, True)

                Logging("PackPDF done " + FileToProcess, ILogLevel.LogLevelAdmin, MethodBase.GetCurrentMethod.Name)
            End If

        Catch ex As Exception
            ' A failure here is logged as a warning. The original file stays in place unless the
            ' move had already finished.
            Logging("ERROR packpdf : " + ex.Message, ILogLevel.LogLevelWarning, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

End Class
