' Renders every page of a PDF into a single multi-page TIFF in the temporary folder, using
' GdPicture for both the PDF reading and the imaging work. Each page is rendered to a bitmap,
' rotated according to its EXIF data, then reduced to a bit depth chosen from the service's shared
' settings. The first page's image becomes the handle of the multi-page file and is written with
' the requested compression. Later pages are appended to that handle and freed at once. Once the
' loop ends, the file is closed and the first image freed, in that order.
Imports System.Reflection
Imports GdPicture14

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' 將 PDF 轉為多頁 TIFF
    ''' </summary>
    Sub ConvertBackToTiff(ByVal FileToProcess As String, Optional compression As String = "AUTO")

        ' Any exception from loading, rendering, converting or saving is logged with ex.Message
        ' and swallowed, so the caller gets no signal of failure besides the log entry.
        Try
            Logging(StringDecoder.DecodeString("", 58384) + FileToProcess, StringDecoder.DecodeString("", 63630), MethodBase.GetCurrentMethod().Name)
            Dim ggImg As GdPictureImaging = New GdPictureImaging
            Dim sourcePdf As New GdPicturePDF
            ' If the PDF cannot be opened, the method logs the path and returns before any page or
            ' TIFF handle is created.
            If sourcePdf.LoadFromFile(FileToProcess) <> GdPicture14.GdPictureStatus.OK Then
                Logging(StringDecoder.DecodeString("", 63562) + FileToProcess, StringDecoder.DecodeString("", 63630), MethodBase.GetCurrentMethod().Name)
                Exit Sub
            End If
            ' Pages are 1-based here, so the loop below runs from 1 to the page count inclusive.
            ' For a 3-page PDF it visits pages 1, 2 and 3.
            Dim pageCunt As Integer = sourcePdf.GetPageCount
            Dim pages As Integer = 1
            Dim Fimaged As Integer
            For pages = 1 To pageCunt
                sourcePdf.SelectPage(pages)
                ' The page is rendered at the resolution held in DPIConvert2TIF. The returned
                ' integer is a GdPicture image identifier, not a bitmap object, and it must later
                ' be released through ggImg.
                Dim imgid As Integer = sourcePdf.RenderPageToGdPictureImage(DPIConvert2TIF, True, 0)
                ' Rotation is applied before any bit-depth change, so the converted page keeps the
                ' orientation stored in its EXIF data.
                ggImg.ApplyExifRotation(imgid)
                ' The flags take precedence in a fixed order: CONVERT_1BPP wins over CONVERT_8BPP,
                ' and colorDepth is consulted only when both flags are off.
                If CONVERT_1BPP Then
                    ggImg.ConvertTo1Bpp(imgid)
                Else
                    If CONVERT_8BPP Then
                        ggImg.ConvertTo8BppGrayScale(imgid)
                    Else
                        ' Only the eight listed depths trigger a conversion. Any other colorDepth
                        ' value, such as 2 or 0, leaves the page at the depth the renderer
                        ' produced.
                        Select Case colorDepth
                            Case 1
                                ggImg.ConvertTo1Bpp(imgid)
                            Case 4
                                ggImg.ConvertTo4Bpp16(imgid)
                            Case 8
                                ggImg.ConvertTo8Bpp216(imgid)
                            Case 16
                                ggImg.ConvertTo16BppRGB555(imgid)
                            Case 24
                                ggImg.ConvertTo24BppRGB(imgid)
                            Case 32
                                ggImg.ConvertTo32BppRGB(imgid)
                            Case 48
                                ggImg.ConvertTo48BppRGB(imgid)
                            Case 64
                                ggImg.ConvertTo64BppARGB(imgid)
                        End Select
                    End If
                End If
                ' The first page is what starts the multi-page file. Its image id is kept in
                ' Fimaged because every later append and the final close address the file through
                ' that id.
                If pages = 1 Then
                    Fimaged = imgid
                    Logging(StringDecoder.DecodeString("", 60349) + compression + StringDecoder.DecodeString("", 58976) + FileToProcess, StringDecoder.DecodeString("", 63630), MethodBase.GetCurrentMethod().Name)
                    ' The compression argument is compared against fixed decoded names. Each
                    ' matched name chooses one TiffCompression value, and the same name-to-value
                    ' table is repeated for the appends below.
                    Select Case compression
                        Case StringDecoder.DecodeString("", 58767)
                            ' The output path is TempPath, then a decoded fragment, then the
                            ' source name without its extension, then a decoded suffix. For an
                            ' input of C:\in\scan.pdf, the variable part is scan.
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionAUTO)
                        Case StringDecoder.DecodeString("", 63173)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionCCITT3)
                        Case StringDecoder.DecodeString("", 58082)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionCCITT4)
                        Case StringDecoder.DecodeString("", 60948)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionDEFLATE)
                        Case StringDecoder.DecodeString("", 58709)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionJPEG)
                        Case StringDecoder.DecodeString("", 63707)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionLZW)
                        Case StringDecoder.DecodeString("", 59446)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionNONE)
                        Case StringDecoder.DecodeString("", 58972)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionOJPEG)
                        Case StringDecoder.DecodeString("", 62628)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionCCITTRLE)
                        Case StringDecoder.DecodeString("", 57493)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionPACKBITS)
                        Case StringDecoder.DecodeString("", 61586)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionTHUNDERSCAN)
                        Case StringDecoder.DecodeString("", 59888)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionNEXT)
                        Case StringDecoder.DecodeString("", 61381)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionADOBEDEFLATE)
                        Case StringDecoder.DecodeString("", 61293)
                            ggImg.TiffSaveAsMultiPageFile(Fimaged, TempPath + StringDecoder.DecodeString("", 62068) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), TiffCompression.TiffCompressionCCITTRLEW)
                    End Select
                Else
                    ' From page 2 on, pages are appended to the file opened on page 1. Each append
                    ' can use a different TiffCompression value, but the same compression string
                    ' selects the same value on every page.
                    Logging(StringDecoder.DecodeString("", 62178) + FileToProcess, StringDecoder.DecodeString("", 63630), MethodBase.GetCurrentMethod().Name)
                    ' This mapping must stay in step with the one used for page 1. Otherwise the
                    ' first page and later pages would be written with differently chosen
                    ' compressions.
                    Select Case compression
                        Case StringDecoder.DecodeString("", 58767)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionAUTO)
                        Case StringDecoder.DecodeString("", 63173)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionCCITT3)
                        Case StringDecoder.DecodeString("", 58082)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionCCITT4)
                        Case StringDecoder.DecodeString("", 60948)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionDEFLATE)
                        Case StringDecoder.DecodeString("", 58709)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionJPEG)
                        Case StringDecoder.DecodeString("", 63707)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionLZW)
                        Case StringDecoder.DecodeString("", 59446)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionNONE)
                        Case StringDecoder.DecodeString("", 58972)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionOJPEG)
                        Case StringDecoder.DecodeString("", 62628)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionCCITTRLE)
                        Case StringDecoder.DecodeString("", 57493)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionPACKBITS)
                        Case StringDecoder.DecodeString("", 61586)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionTHUNDERSCAN)
                        Case StringDecoder.DecodeString("", 59888)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionNEXT)
                        Case StringDecoder.DecodeString("", 61381)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionADOBEDEFLATE)
                        Case StringDecoder.DecodeString("", 61293)
                            ggImg.TiffAddToMultiPageFile(Fimaged, imgid, TiffCompression.TiffCompressionCCITTRLEW)
                    End Select
                    ' Each appended page is freed right after it is written, so at most two
                    ' rendered pages are held at once: the first page, which stays open as the
                    ' file handle, and the current one.
                    ggImg.ReleaseGdPictureImage(imgid)
                End If
            Next
            ' The multi-page file has to be closed through the first page's id before that id is
            ' released on the next line. Releasing first would discard the handle the close needs.
            ggImg.TiffCloseMultiPageFile(Fimaged)
            ggImg.ReleaseGdPictureImage(Fimaged)
            ' The source PDF is closed only after all pages have been rendered, because SelectPage
            ' and RenderPageToGdPictureImage both work on the open document.
            sourcePdf.CloseDocument()
            ' The completion message rebuilds the output name from the file's base name and the
            ' same decoded suffix used when saving, but without the TempPath prefix.
            Logging(StringDecoder.DecodeString("", 58510) + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + StringDecoder.DecodeString("", 60959), StringDecoder.DecodeString("", 63630), MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            ' A separate decoded category is passed here, different from the one used by the
            ' progress messages, so failures are logged apart from normal steps.
            Logging(StringDecoder.DecodeString("", 61841) + ex.Message, StringDecoder.DecodeString("", 59878), MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

End Class
