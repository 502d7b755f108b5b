' Splits multipage scanned images into separate documents at blank pages and removes a leading
' barcode control page, keeping the sidecar files in the Attributes folder under TempPath in step
' with each image produced. The splitter loads a file from TempPath and starts a new TIFF at the
' first page and after every blank page. It appends all other pages to the open TIFF and gives
' each new TIFF its own copies of the source's .config, .tiffvw, .rgtxt and .tglyph files,
' rewriting the path stored in the .config copy. The barcode routine drops page 1 through the
' class-level imaging object, writing the rest to a "_Remove.tif" file or, when page 1 was the
' only page, deleting the file and its .config entries. Both routines wrap their work in a Do
' block that runs once, so that Exit Do can jump to the end, and log exceptions instead of
' rethrowing them.
Imports System.IO
Imports System.ServiceProcess
Imports GdPicture14

Partial Public Class Service1
    Inherits ServiceBase

#Region "Private Variables"

#End Region

#Region "Configuration Parameters"

    'Basic Parameters

#End Region

#Region "Sub Routines"

    ''' <summary>
    ''' Importfilename is a name relative to TempPath, and TempPath is prefixed further down. The
    ''' extension and "_blankpage.tif" checks run on the unprefixed value.
    ''' </summary>
    Sub BlankPageSplittingSub(ByVal Importfilename As String)
        Try
            Logging("Start to detect blank page in one source file: " & Importfilename, ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ' The Do block runs exactly once. Exit Do skips straight to the completion log, while
            ' Exit Sub leaves without writing that log.
            Do
                ' The extension is lowercased, so ".TIF" and ".Pdf" pass too. Any other extension
                ' is logged and skipped.
                If Path.GetExtension(Importfilename).ToLower = ".tif" Or Path.GetExtension(Importfilename).ToLower = ".pdf" Then
                Else
                    Logging("The file is not in PDF or TIFF format, extension is: " & Path.GetExtension(Importfilename), ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Exit Do
                End If
                ' This test is case sensitive, unlike the extension test above.
                If Importfilename.Contains("_blankpage.tif") Then
                    Exit Sub
                End If
                Dim oGdPictureImaging1 As New GdPicture14.GdPictureImaging
                ' All later paths (page files, attribute files, source deletion) are derived from
                ' this TempPath-prefixed value.
                Importfilename = TempPath & Importfilename
                ' A local imaging instance is used here, so this routine does not share image
                ' state with the class-level oGdPictureImaging used by DeleteBarcodePageSub.
                oGdPictureImaging1.TiffOpenMultiPageForWrite(False)
                Dim ImageId As Integer
                ImageId = oGdPictureImaging1.CreateGdPictureImageFromFile(Importfilename)
                ' An ID of 0 means the load failed. In that case nothing is split, released or
                ' logged beyond the completion message.
                If ImageId <> 0 Then
                    If oGdPictureImaging1.TiffIsMultiPage(ImageId) Then
                        Dim Compression As TiffCompression
                        Compression = oGdPictureImaging1.GetTiffCompression(ImageId)
                        Dim Pagecounts As Integer
                        Pagecounts = oGdPictureImaging1.GetPageCount(ImageId)
                        Dim OutputImage As Integer = 0
                        Dim PageFileName As String
                        Dim Pagecounter As Integer
                        Dim oldPagecounter As Integer = 0
                        ' TempPagecounter = 1 means no output file is open and the next non-blank
                        ' page starts one. Any other value means pages are being appended to
                        ' OutputImage.
                        Dim TempPagecounter As Integer = 1
                        Logging("Total Page counts in MultiPage Image " & Importfilename & " is " & Pagecounts, ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        ' Pagecounter rises in step with page, so it always selects the same
                        ' 1-based page that Formatpage names.
                        For page As Integer = 1 To Pagecounts
                            Pagecounter += 1
                            oGdPictureImaging1.TiffSelectPage(ImageId, Pagecounter)
                            oGdPictureImaging1.ApplyExifRotation(ImageId)
                            Dim Formatpage As String
                            ' Example: page 7 becomes "0007", so a segment starting there is saved
                            ' as scan_0007.tif beside scan.tif.
                            Formatpage = page.ToString.PadLeft(4, "0")
                            PageFileName = System.IO.Path.GetDirectoryName(Importfilename) & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".tif"
                            ' The first page of a segment is cloned without any blank test. A
                            ' blank page that directly follows a closed segment therefore opens a
                            ' new file of its own.
                            If TempPagecounter = 1 Then
                                OutputImage = oGdPictureImaging1.CreateClonedGdPictureImage(ImageId)
                                oGdPictureImaging1.TiffSaveAsMultiPageFile(OutputImage, PageFileName, Compression)
                                Logging("Create and save page " & System.IO.Path.GetDirectoryName(Importfilename) & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".tif", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                ' Each segment needs its own .config next to its image. The copy
                                ' overwrites any stale file of the same name.
                                My.Computer.FileSystem.CopyFile(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".config", TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".config", True)
                                Logging("Copy " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".config" & " to " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".config", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename.ToLower) & ".tiffvw") Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tiffvw", TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".tiffvw", True)
                                    Logging("Copy " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tiffvw" & " to " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".tiffvw", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                End If
                                Dim ConfigurationText As String
                                ConfigurationText = My.Computer.FileSystem.ReadAllText(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".config")
                                ' The .config holds a file path, and the page suffix is inserted
                                ' before its extension. For example, "C:\in\scan.tif" becomes
                                ' "C:\in\scan_0007.tif".
                                ConfigurationText = System.IO.Path.GetDirectoryName(ConfigurationText) & "\" & System.IO.Path.GetFileNameWithoutExtension(ConfigurationText) & "_" & Formatpage & System.IO.Path.GetExtension(ConfigurationText)
                                Logging("Record it in Configuration text file: " & ConfigurationText, ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                My.Computer.FileSystem.WriteAllText(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".config", ConfigurationText, False)
                                If IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rgtxt") Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rgtxt", TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".rgtxt", True)
                                    Logging("Copy " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rgtxt" & " to " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".rgtxt", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                End If
                                If IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tglyph") Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tglyph", TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".tglyph", True)
                                    Logging("Copy " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tglyph" & " to " & TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & "_" & Formatpage & ".tglyph", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                End If
                                ' Moving off 1 sends the following pages to the blank test and
                                ' append branch.
                                TempPagecounter += 1
                            Else
                                ' A blank page is never written out. It only closes the current
                                ' file and resets the counter so the next page opens a new
                                ' segment. Example: with pages 1-5 and page 3 blank, the result is
                                ' _0001 (pages 1-2) and _0004 (pages 4-5).
                                If oGdPictureImaging1.IsBlank(ImageId, BlankPageConfidence, False, False, oldPagecounter) Then
                                    oGdPictureImaging1.TiffCloseMultiPageFile(OutputImage)
                                    oGdPictureImaging1.ReleaseGdPictureImage(OutputImage)
                                    TempPagecounter = 1
                                Else
                                    oGdPictureImaging1.TiffAddToMultiPageFile(OutputImage, ImageId)
                                End If
                            End If
                        Next
                        ' This closes whichever segment is still open after the last page, then
                        ' releases the source image.
                        oGdPictureImaging1.TiffCloseMultiPageFile(OutputImage)
                        oGdPictureImaging1.ReleaseGdPictureImage(OutputImage)
                        oGdPictureImaging1.ReleaseGdPictureImage(ImageId)
                        If DeleteSource Then If System.IO.File.Exists(Importfilename) Then System.IO.File.Delete(Importfilename)
                        ' The source's attribute files are removed only after every segment has
                        ' received its own copies. The source image itself is deleted only when
                        ' DeleteSource is set.
                        If System.IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".config") Then System.IO.File.Delete(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".config")
                        If System.IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rgtxt") Then System.IO.File.Delete(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rgtxt")
                        If System.IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tglyph") Then System.IO.File.Delete(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tglyph")
                        If System.IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tiffvw") Then System.IO.File.Delete(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".tiffvw")
                    Else
                        ' A single-page image is released unchanged, and its attribute files are
                        ' left in place.
                        oGdPictureImaging1.ReleaseGdPictureImage(ImageId)
                        Logging("Get blank image", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    End If
                End If
            Loop While 0 = 1
            Logging("Process to blank page detecting and spliting is completed", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            ' Any exception, including a failed copy or a missing .config, ends processing of this
            ' file at that point and is logged as ProcessError.
            Logging("One Error orrcued: " & ex.Message, ProcessError, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' FileToProcess is used as given, with no TempPath prefix. Its attribute file is looked up by
    ''' its name without extension.
    ''' </summary>
    Public Sub DeleteBarcodePageSub(ByVal FileToProcess As String) 'Add For Barcode split process
        Try
            Do
                ' Both flags must be set. Otherwise the routine returns without touching the file.
                If DeleteBarcodePage And BarcodeSplitting Then
                Else
                    Exit Do 'Exit this function
                End If
                Logging("The barcode control page should be reomved from the form: " & FileToProcess, ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)

                Dim TempImageId As Integer
                ' This works on the shared class-level imaging object, so it must not overlap with
                ' other use of that object.
                oGdPictureImaging.TiffOpenMultiPageForWrite(True)
                TempImageId = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)
                Dim Pagecounts As Integer
                Pagecounts = oGdPictureImaging.GetPageCount(TempImageId)
                Logging("The Tiff Multipage pagecounts is:" & Pagecounts & ".", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ' Page 1 is taken to be the barcode control page and is removed from the in-memory
                ' image before anything is saved.
                oGdPictureImaging.TiffDeletePage(TempImageId, 1)
                ' Pagecounts still holds the count before the deletion. More than 2 leaves a
                ' multipage image, exactly 2 leaves one page, and 1 leaves nothing to save.
                ' Example: "a.tif" with 3 pages yields "a.tif_Remove.tif" with 2 pages,
                ' CCITT4-compressed.
                If Pagecounts > 2 Then
                    oGdPictureImaging.TiffSaveMultiPageToFile(TempImageId, FileToProcess & "_Remove.tif", TiffCompression.TiffCompressionCCITT4)
                ElseIf Pagecounts = 2 Then
                    oGdPictureImaging.SaveAsTIFF(TempImageId, FileToProcess & "_Remove.tif", TiffCompression.TiffCompressionCCITT4)
                End If
                oGdPictureImaging.TiffCloseMultiPageFile(TempImageId)
                oGdPictureImaging.ReleaseGdPictureImage(TempImageId)

                ' When the file held only the control page, the image and its configuration
                ' entries are discarded instead.
                If Pagecounts = 1 Then
                    If System.IO.File.Exists(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".config") Then
                        System.IO.File.Delete(TempPath & "Attributes\" & System.IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".config")
                    End If

                    ' The last 13 characters of the start-of-process source name are cut off below
                    ' to get a second .config name. Example: a 20-character name keeps its first 7
                    ' characters. A name shorter than 13 characters makes Left throw, and the
                    ' Catch below logs it.
                    Dim fileLen = (System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts)).Length

                    If System.IO.File.Exists(TempPath & "Attributes\" & Left(System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts), fileLen - 13) & ".config") Then
                        System.IO.File.Delete(TempPath & "Attributes\" & Left(System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts), fileLen - 13) & ".config")
                        ' Existence is checked again after the delete so that the log records
                        ' whether the removal actually took effect.
                        If Not System.IO.File.Exists(TempPath & "Attributes\" & Left(System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts), fileLen - 13) & ".config") Then
                            Logging("Delete " & TempPath & "Attributes\" & Left(System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts), fileLen - 13) & ".config", ProcessFile, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Else
                            Logging("Failed to delete " & TempPath & "Attributes\" & Left(System.IO.Path.GetFileNameWithoutExtension(SourceFileWhenProcessStarts), fileLen - 13) & ".config", ProcessError, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                    End If

                    If System.IO.File.Exists(FileToProcess) Then
                        ' The flag is set before the delete, so it stays set even if File.Delete
                        ' throws.
                        StopProcessForThisFile = True
                        System.IO.File.Delete(FileToProcess)
                    End If
                End If
                ' This leaves the single pass. Only the Catch below can report a failure.
                Exit Do
            Loop While 0 = 1
        Catch ex As Exception
            Logging("One Error orrcued: " & ex.Message, ProcessError, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub


#End Region


End Class
