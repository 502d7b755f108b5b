' Turns a scanned document into a multipage TIFF and then puts that TIFF in place of the document
' in its own folder. Both routines first write the TIFF to TempPath under the document's base
' name. If that TIFF exists, they clear the temp working files and move the sidecar _enc, _double
' and _empty .info files next to SourceFileWhenProcessStarts. They then delete the document and
' move the TIFF into its folder. For example, C:\scan\a.pdf becomes TempPath\a.tif and then
' C:\scan\a.tif. TempPath, SourceFileWhenProcessStarts, DPIConvert2TIF and the Logging helpers are
' shared members of the partial Service1 class.
Imports GdPicture14
Imports System.Threading.Thread

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Renders each page as a PDF through GdPicturePDF and builds the TIFF page by page. Each
    ''' cleanup step has its own Try, so a failed delete or copy is logged and the later steps still
    ''' run.
    ''' </summary>
    Sub ConvertUPFRONTToTiff_v8(ByVal orgdocname As String, ByVal FileToProcess As String)
        Try
            Logging("Starting to convert file to tiff using GDpicture function with new TIFF lib: " & orgdocname, normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' The loop body runs once: it waits two seconds and exits before any work on the
            ' document starts.
            While True
                System.Threading.Thread.Sleep(2000)
                Exit While
            End While

            Dim GdPictureImaging1 As GdPictureImaging = New GdPicture14.GdPictureImaging
            Dim GdPicturePDF As GdPicturePDF = New GdPicture14.GdPicturePDF
            ' Despite its name, this holds the image ID of the rendered first page, which also
            ' serves as the handle of the open multipage TIFF until it is closed below.
            Dim multiPageTiffFilename As Integer


            Using (GdPicturePDF)
                Try
                    Dim status As GdPictureStatus
                    status = GdPicturePDF.LoadFromFile(orgdocname, False)

                    ' A status of zero continues. Any other load status is logged as the document
                    ' having left the scan folder; no TIFF is written, so the cleanup block below
                    ' is skipped.
                    If status = 0 Then
                        Logging("Step 1. Document successfully opened: " & status, normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

                        Dim pdfPageCount As Integer = GdPicturePDF.GetPageCount()

                        Logging("Step 2. Pages in PDF: " & pdfPageCount, normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

                        Dim imageID As Integer

                        ' Pages are numbered from 1, so a zero page count renders nothing and
                        ' leaves the handle at its default of zero.
                        For pageNumber As Integer = 1 To pdfPageCount
                            GdPicturePDF.SelectPage(pageNumber)

                            ' Each call returns a new image ID for the selected page, which the
                            ' caller must release.
                            imageID = GdPicturePDF.RenderPageToGdPictureImage(DPIConvert2TIF, True, 0)

                            status = GdPictureImaging1.ApplyExifRotation(imageID)

                            ' The first page creates the file and its image stays alive as the
                            ' handle. Later pages are appended and released at once. With three
                            ' pages, page 1's ID is kept, while pages 2 and 3 are added and freed
                            ' in turn.
                            If pageNumber = 1 Then

                                multiPageTiffFilename = imageID
                                status = GdPictureImaging1.ApplyExifRotation(multiPageTiffFilename)
                                status = GdPictureImaging1.TiffSaveAsMultiPageFile(multiPageTiffFilename, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", GdPicture14.TiffCompression.TiffCompressionAUTO)

                            Else

                                status = GdPictureImaging1.TiffAddToMultiPageFile(multiPageTiffFilename, imageID)
                                GdPictureImaging1.ReleaseGdPictureImage(imageID)

                            End If

                        Next

                        Logging("converting file to tiff completed.", normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        ' The file must be closed before the handle image is released and before
                        ' the move below, since the TIFF is written through that handle until
                        ' then.
                        GdPictureImaging1.TiffCloseMultiPageFile(multiPageTiffFilename)
                        GdPictureImaging1.ReleaseGdPictureImage(multiPageTiffFilename)
                        GdPicturePDF.CloseDocument()

                    Else
                        Logging("Step 2. Document not anymore in the scan folder: " & orgdocname, normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    End If

                Catch ex As Exception

                    ' A failure at any page is logged here and execution goes on to the existence
                    ' check below. A TIFF already saved from page 1 therefore still triggers the
                    ' cleanup and move.
                    Logging("ConvertUPFRONTToTiff_v8 - Step ? - Last event try catch: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)

                End Try

            End Using


            Try
                ' Everything that deletes or moves files depends on the temp TIFF being present,
                ' so the source files are kept when conversion produced nothing.
                If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif") Then

                    Try
                        ' Removes the working copy that FileToProcess names inside TempPath.
                        System.IO.File.Delete(TempPath & FileToProcess)
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Critical error deleting orginal file: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    Try
                        ' Removes the text file that shares FileToProcess's base name in TempPath.
                        System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".txt")
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Critical error deleting TXT file: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    Try
                        ' Sidecars are looked up by FileToProcess's base name but copied under
                        ' SourceFileWhenProcessStarts's base name, overwriting any file already
                        ' there. For example, with FileToProcess job1.pdf and
                        ' SourceFileWhenProcessStarts D:\in\scan7.pdf, TempPath\job1_enc.info
                        ' becomes D:\in\scan7_enc.info.
                        If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_enc.info") Then
                            System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_enc.info", System.IO.Path.GetDirectoryName(SourceFileWhenProcessStarts) & "\" & System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts) & "_enc.info", True)
                            ' The temp copy is deleted only after the copy succeeds; a copy
                            ' failure leaves it in TempPath.
                            System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_enc.info")
                        End If
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Critical error deleting encrypt file: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    Try
                        ' Same copy-then-delete handling as the _enc sidecar, for the _double.info
                        ' file.
                        If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_double.info") Then
                            System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_double.info", System.IO.Path.GetDirectoryName(SourceFileWhenProcessStarts) & "\" & System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts) & "_double.info", True)
                            System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_double.info")
                        End If
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Critical error deleting double file: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    Try
                        ' Same copy-then-delete handling, for the _empty.info file.
                        If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_empty.info") Then
                            System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_empty.info", System.IO.Path.GetDirectoryName(SourceFileWhenProcessStarts) & "\" & System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts) & "_empty.info", True)
                            System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_empty.info")
                        End If
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Do we have a empty page information file? - If yes, create a new file for the tiff? Critical error deleting empty info file: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    Try
                        ' The original document is removed before the TIFF arrives, so its folder
                        ' ends with only the TIFF under that base name.
                        System.IO.File.Delete(orgdocname)
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Critical error deleting original argd file: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    'Double check that the name is not available in the destination path
                    Try
                        ' File.Move fails when the target exists, so any earlier TIFF with the
                        ' same name is removed first.
                        If System.IO.File.Exists(System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif") Then
                            System.IO.File.Delete(System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")
                        End If
                    Catch ex As Exception
                        Logging("ConvertUPFRONTToTiff_v8 - Move the new argd to the right location - Critical error deleting argd file in the destination folder: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    'Move the new tif to the right location
                    Try

                        ' The move is tried up to three times. The second move runs after a
                        ' one-second wait. The last attempt waits again, then copies with
                        ' overwrite and deletes the temp file. A log entry is written only if all
                        ' three fail.
                        System.IO.File.Move(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")

                    Catch ex As Exception

                        Sleep(1000)

                        Try
                            System.IO.File.Move(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")
                        Catch ex2 As Exception

                            Sleep(1000)

                            Try
                                System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", True)

                                System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")
                            Catch ex3 As Exception
                                Logging("ConvertUPFRONTToTiff_vn - Critical error moving file second time (move, copy and delete): " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End Try

                        End Try

                    End Try

                End If

                ' This is logged whenever the block finishes without throwing, including when no
                ' temp TIFF existed.
                Logging("converting file to tiff successfully done", normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Catch ex As Exception
                ' Only exceptions outside the inner handlers reach this point, such as a failure
                ' building a path.
                Logging("ConvertUPFRONTToTiff_v8 - Step 2. We should now have file with extension argd" & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try

        Catch ex As Exception

            Logging("ConvertUPFRONTToTiff_v8 - Last event try catch: " & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub
    ''' <summary>
    ''' Converts the document in one call with GdPictureDocumentConverter, with no page loop. All
    ''' cleanup is in a single Try, so the first failing file operation logs an error and skips
    ''' every later step, including the move.
    ''' </summary>
    Sub ConvertUPFRONTToTiff_v6(ByVal orgdocname As String, ByVal FileToProcess As String)

        Try

            Logging("Starting to convert file to tiff using GDpicture function with new TIFF lib: " & orgdocname, normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' As in the other routine, this waits two seconds once before loading.
            While True
                System.Threading.Thread.Sleep(2000)
                Exit While
            End While

            Using oDocumentConverter As GdPicture14.GdPictureDocumentConverter = New GdPicture14.GdPictureDocumentConverter
                ' The input format is passed as an integer cast to DocumentFormat. If loading
                ' fails, a log entry is written and no TIFF is produced, so the block below is
                ' skipped.
                If (oDocumentConverter.LoadFromFile(orgdocname, CType(1000, GdPicture14.DocumentFormat)) = GdPicture14.GdPictureStatus.OK) Then
                    ' SaveAsTIFF writes all pages to the temp TIFF in one call; its status is only
                    ' logged and does not stop the existence check that follows.
                    If (oDocumentConverter.SaveAsTIFF(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", GdPicture14.TiffCompression.TiffCompressionAUTO) = GdPicture14.GdPictureStatus.OK) Then
                        Logging("converting file to tiff completed.", normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Else
                        Logging("converting file to tiff not completed - this will show errors.", normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                Else
                    Logging("Error loading the document - Changed to file archived already.", normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            End Using


            If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif") Then

                ' From here on, any exception, such as a missing or locked file, jumps straight to
                ' the outer Catch.
                System.IO.File.Delete(TempPath & FileToProcess)

                ' This routine also removes a .jpg working file with FileToProcess's base name.
                System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".jpg")

                'Do we have a encrypt file (must be named the same as the destination filename before conversion)
                If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_enc.info") Then
                    ' Sidecars are renamed to SourceFileWhenProcessStarts's base name beside it,
                    ' overwriting, and then deleted from TempPath.
                    System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_enc.info", System.IO.Path.GetDirectoryName(SourceFileWhenProcessStarts) & "\" & System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts) & "_enc.info", True)
                    System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_enc.info")
                End If

                'Do we have a double file (must be named the same as the destination filename before conversion)
                If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_double.info") Then
                    System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_double.info", System.IO.Path.GetDirectoryName(SourceFileWhenProcessStarts) & "\" & System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts) & "_double.info", True)
                    System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_double.info")
                End If

                'Do we have a empty page information file (must be named the same as the destination filename before conversion)
                If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_empty.info") Then
                    System.IO.File.Copy(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_empty.info", System.IO.Path.GetDirectoryName(SourceFileWhenProcessStarts) & "\" & System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts) & "_empty.info", True)
                    System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & "_empty.info")
                End If

                ' Deleting the original before the move means a failed move leaves the TIFF only
                ' in TempPath.
                System.IO.File.Delete(orgdocname)

                'Move the new tif to the right location
                If System.IO.File.Exists(System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif") Then
                    System.IO.File.Delete(System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")
                End If

                ' There is a single move attempt, with no retry.
                System.IO.File.Move(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", System.IO.Path.GetDirectoryName(orgdocname) & "\" & System.IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")

            End If

            ' This is logged whether or not the TIFF existed, as long as nothing above threw.
            Logging("converting file to tiff completed.", normaldebuglog, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception

            Logging("error" & ex.Message, normalerrorlog, System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

End Class
