' Splits a PDF staged under TempPath into several PDFs, starting a new part at each page after the
' first where any enabled OCR zone's text matches that zone's pattern. Pages are read from one
' GdPicture document and cloned one by one into a second document. That second document is saved
' and restarted at each split, and saved once more after the loop. For every saved part, the task
' files in TempPath's task folder are copied under the part's suffix, and the path stored in the
' .txt copy gets the same suffix. Afterwards the source may be deleted and the original task files
' are removed.
Imports System.ServiceProcess
Imports System.IO
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports GdPicture14


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Importfilename is a bare file name that is prefixed with TempPath later, so TempPath must
    ''' end with a path separator. Every failure is logged rather than thrown, so the caller gets no
    ''' signal whether the split worked.
    ''' </summary>
    Public Sub TextPageSplittingPDFSub(ByVal Importfilename As String)
        Dim TargetTextOut As String
        Try
            Logging("TextPageSplitting: " & Importfilename, conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)

            ' The extension is lowercased, so ".PDF" and ".Pdf" also take the PDF branch; any
            ' other extension is only logged.
            Select Case (Path.GetExtension(Importfilename).ToLower())


                Case ".pdf"
                    'PDF
                    If Importfilename.Contains(conSkipOdf) Then Return
                    ' From here on Importfilename is the full temp path; the task-folder names
                    ' below use only its name without extension.
                    Importfilename = TempPath & Importfilename

                    '2. Save Main FileName to String 'strMainPDFFile'
                    Dim sMainPDFFile As String = Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf


                    '5. Open File as PDF Readed
                    Dim gdImportPdfreader As New GdPicture14.GdPicturePDF
                    Dim gdPdfWriter As New GdPicture14.GdPicturePDF
                    ' The reader holds the source pages and the writer collects the pages of the
                    ' part being built. Both must succeed, otherwise the else branch disposes both
                    ' and returns without deleting anything.
                    If (gdImportPdfreader.LoadFromFile(Importfilename, False) = GdPicture14.GdPictureStatus.OK) AndAlso (gdPdfWriter.NewPDF() = GdPicture14.GdPictureStatus.OK) Then

                        Dim strMainPDFFile As String = sMainPDFFile
                        Dim strMainPDFExt As String = ".pdf"
                        Dim iPDFPageCount As Integer = gdImportPdfreader.GetPageCount()
                        Dim bPageExceeded As Boolean = False
                        ' The page count is read before this status check, so the check covers the
                        ' GetPageCount call. On a failure nothing is split, but the cleanup after
                        ' the block still runs.
                        If (gdImportPdfreader.GetStat() = GdPicture14.GdPictureStatus.OK) Then
                            'Loop PDF for Page Count
                            Dim IPDFPageNumber As Integer
                            ' A zero-page document skips the loop. The writer then stays empty, so
                            ' no part is saved, yet the source and task files are still deleted
                            ' below.
                            For IPDFPageNumber = 1 To iPDFPageCount
                                '1. Check Page Count is not equal 1


                                If (IPDFPageNumber <> 1) Then


                                    ' Page 1 is never tested, so the first part always begins with
                                    ' page 1 and no split can save an empty document. All seven
                                    ' zones are checked from 7 down to 1 with no early exit, so
                                    ' OCR runs for every enabled zone even after one has matched.
                                    If Zone7IsJobSplitter Then
                                        Dim ZE7IsJobSplitterText As String = ""
                                        ' The zone is read from the page being tested, and all
                                        ' spaces are stripped before matching. The pattern
                                        ' therefore has to match the text without spaces.
                                        ZE7IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone7left, OCRZone7top, OCRZone7width, OCRZone7height, OCRZone7Language, IPDFPageNumber, OCRZone7DeleteBlanks, OCRZone7CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE7IsJobSplitterText, ZE7IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If
                                    If Zone6IsJobSplitter Then
                                        Dim ZE6IsJobSplitterText As String = ""
                                        ZE6IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone6left, OCRZone6top, OCRZone6width, OCRZone6height, OCRZone6Language, IPDFPageNumber, OCRZone6DeleteBlanks, OCRZone6CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE6IsJobSplitterText, ZE6IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If
                                    If Zone5IsJobSplitter Then
                                        Dim ZE5IsJobSplitterText As String = ""
                                        ZE5IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone5left, OCRZone5top, OCRZone5width, OCRZone5height, OCRZone5Language, IPDFPageNumber, OCRZone5DeleteBlanks, OCRZone5CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE5IsJobSplitterText, ZE5IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If
                                    If Zone4IsJobSplitter Then
                                        Dim ZE4IsJobSplitterText As String = ""
                                        ZE4IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone4left, OCRZone4top, OCRZone4width, OCRZone4height, OCRZone4Language, IPDFPageNumber, OCRZone4DeleteBlanks, OCRZone4CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE4IsJobSplitterText, ZE4IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If
                                    If Zone3IsJobSplitter Then
                                        Dim ZE3IsJobSplitterText As String = ""
                                        ZE3IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone3left, OCRZone3top, OCRZone3width, OCRZone3height, OCRZone3Language, IPDFPageNumber, OCRZone3DeleteBlanks, OCRZone3CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE3IsJobSplitterText, ZE3IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If
                                    If Zone2IsJobSplitter Then
                                        Dim ZE2IsJobSplitterText As String = ""
                                        ZE2IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone2left, OCRZone2top, OCRZone2width, OCRZone2height, OCRZone2Language, IPDFPageNumber, OCRZone2DeleteBlanks, OCRZone2CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE2IsJobSplitterText, ZE2IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If
                                    If Zone1IsJobSplitter Then
                                        Dim ZE1IsJobSplitterText As String = ""
                                        ZE1IsJobSplitterText = GetOCRZoneText(Importfilename, OCRZone1left, OCRZone1top, OCRZone1width, OCRZone1height, OCRZone1Language, IPDFPageNumber, OCRZone1DeleteBlanks, OCRZone1CharacterReplace, "").Replace(" ", "")
                                        If RegexMatch(ZE1IsJobSplitterText, ZE1IsJobSplitterValue, True) = True Then
                                            bPageExceeded = True
                                        End If
                                    End If

                                End If


                                ' The number is the current page padded to four digits, for
                                ' example page 12 gives "0012". Numbers above 9999 simply grow
                                ' wider.
                                TargetTextOut = IPDFPageNumber.ToString.PadLeft(4, "0"c)


                                ' A split at page N saves the pages collected so far, which are
                                ' the pages before N, under N's number. Page N itself is cloned
                                ' afterwards, so it opens the next part. For example, five pages
                                ' with a match on page 3 give part 0003 with pages 1–2, and then
                                ' part 0006 with pages 3–5 after the loop.
                                If bPageExceeded = True Then 'Split Here End Existing PDF Save if filesize is not 0
                                    bPageExceeded = False

                                    ' OrElse stops at the first failing step, so GetStat in the
                                    ' log reports that step's status. On success, NewPDF leaves
                                    ' the writer empty and ready for the next part.
                                    If (gdPdfWriter.RemoveUnusedResources() <> GdPictureStatus.OK OrElse
                                    gdPdfWriter.SaveToFile(strMainPDFFile + TargetTextOut + strMainPDFExt, True) <> GdPictureStatus.OK OrElse
                                    gdPdfWriter.CloseDocument() <> GdPictureStatus.OK OrElse
                                    gdPdfWriter.NewPDF() <> GdPictureStatus.OK) Then
                                        Logging("Save Error: " + gdPdfWriter.GetStat().ToString(), conErrorsOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                        ' Leaving the loop here skips the later pages. Execution
                                        ' still reaches the dispose and delete steps below, so the
                                        ' source and task files are removed even though not every
                                        ' page was written out.
                                        Exit For
                                    Else
                                        ' The task .txt is copied under the part's suffix, with
                                        ' overwrite, so a rerun replaces earlier copies. This copy
                                        ' must exist, because it is read back a few lines below.
                                        My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt", True)
                                        Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)

                                        ' The .csv copy is optional and is made only when that
                                        ' file exists.
                                        If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename.ToLower) & ".csv") Then
                                            My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".csv", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".csv", True)
                                            Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".csv" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".csv", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                        End If

                                    End If

                                    ' The .txt copy holds a file path rather than plain text, and
                                    ' that path is rewritten here.
                                    Dim strText As String = My.Computer.FileSystem.ReadAllText(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt")
                                    ' The same conSkipOdf plus number suffix is inserted before
                                    ' the path's extension. For example, with conSkipOdf written
                                    ' as S, a stored path D:\in\scan.pdf becomes
                                    ' D:\in\scanS0003.pdf for part 0003.
                                    strText = Path.GetDirectoryName(strText) & "\" & Path.GetFileNameWithoutExtension(strText) & conSkipOdf & TargetTextOut & Path.GetExtension(strText)
                                    Logging("Write To: " & strText, conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    My.Computer.FileSystem.WriteAllText(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt", strText, False)


                                    ' The .pdf.text and .txt.text companions are copied under the
                                    ' same suffix only when they exist.
                                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text") Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".pdf.text", True)
                                        Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".pdf.text", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    End If

                                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt.text") Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt.text", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt.text", True)
                                        Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt.text", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    End If


                                End If

                                ' The page is cloned after any split check, so a matched page
                                ' starts the new part. A failed clone stops the loop, and the
                                ' pages already in the writer are still saved after the loop.
                                If Not gdPdfWriter.ClonePage(gdImportPdfreader, IPDFPageNumber) = GdPictureStatus.OK Then
                                    Logging("Clone Page Error: " + gdPdfWriter.GetStat().ToString(), conErrorsOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    Exit For
                                End If

                            Next

                            ' This saves whatever the writer holds when the loop ends: the last
                            ' part, or the only part when no zone ever matched.
                            If gdPdfWriter.GetPageCount() > 0 Then
                                ' TargetTextOut holds the last page number reached, and the "+ 1"
                                ' adds numerically because the string is converted to a number.
                                ' For example, "0005" becomes 6 and then "0006", so the final
                                ' part's number is always higher than any split number.
                                TargetTextOut = CInt(TargetTextOut + 1).ToString.PadLeft(4, "0"c)
                                ' This repeats the save chain used at a split, with the same
                                ' short-circuit order.
                                If (gdPdfWriter.RemoveUnusedResources() <> GdPictureStatus.OK OrElse
                                    gdPdfWriter.SaveToFile(strMainPDFFile + TargetTextOut + strMainPDFExt, True) <> GdPictureStatus.OK OrElse
                                    gdPdfWriter.CloseDocument() <> GdPictureStatus.OK OrElse
                                    gdPdfWriter.NewPDF() <> GdPictureStatus.OK) Then
                                    ' Unlike the in-loop save, a failure here only logs and does
                                    ' not copy task files for the final part.
                                    Logging("Save Error: " + gdPdfWriter.GetStat().ToString(), conErrorsOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)

                                Else
                                    ' The task files are copied for the final part exactly as they
                                    ' are at a split, using the final number.
                                    My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt", True)
                                    Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)

                                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename.ToLower) & ".csv") Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".csv", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".csv", True)
                                        Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".csv" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".csv", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    End If

                                    ' As at a split, the path stored in the final part's .txt copy
                                    ' is rewritten with that part's suffix.
                                    Dim strText As String = My.Computer.FileSystem.ReadAllText(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt")
                                    strText = Path.GetDirectoryName(strText) & "\" & Path.GetFileNameWithoutExtension(strText) & conSkipOdf & TargetTextOut & Path.GetExtension(strText)
                                    Logging("Write To: " & strText, conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    My.Computer.FileSystem.WriteAllText(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt", strText, False)


                                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text") Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".pdf.text", True)
                                        Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".pdf.text", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    End If

                                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt.text") Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt.text", TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt.text", True)
                                        Logging("Copy: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text" & " To: " & TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & conSkipOdf & TargetTextOut & ".txt.text", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    End If


                                End If

                            End If


                        Else
                            ' This message reports the writer's status, not the reader's.
                            Logging("gdImportPdfreader.GetStat Error: " + gdPdfWriter.GetStat().ToString(), conErrorsOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                    Else
                        ' A failed load or a failed NewPDF leaves the source and task files in
                        ' place, because this path returns before the cleanup below.
                        Logging("gdImportPdfreader.LoadFromFile Failed", conErrorsOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        gdImportPdfreader.Dispose()
                        gdPdfWriter.Dispose()
                        Return
                    End If
                    ' The two GdPicture documents are released before any file is deleted.
                    gdImportPdfreader.Dispose()
                    gdPdfWriter.Dispose()


                    ' The source PDF is removed only when DeleteSource is set. The task files
                    ' below are deleted in every case that gets this far, including after a save
                    ' or clone error.
                    If DeleteSource Then
                        If System.IO.File.Exists(Importfilename) Then System.IO.File.Delete(Importfilename)
                    End If
                    'Delete General Temp Files
                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt") Then
                        ' The original .txt can be deleted safely here, because each part already
                        ' has its own suffixed copy.
                        File.Delete(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt")
                    End If

                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text") Then
                        File.Delete(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf.text")
                    End If

                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt.text") Then
                        File.Delete(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".txt.text")
                    End If

                    If File.Exists(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".csv") Then
                        File.Delete(TempPath & "task\" & Path.GetFileNameWithoutExtension(Importfilename) & ".csv")
                    End If

                ' Non-PDF files are left untouched; only their extension is logged.
                Case Else
                    Logging("Filetype not supported: " & Path.GetExtension(Importfilename), conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Select

            ' This line is also reached after handled save, clone and status errors, so seeing it
            ' does not mean every part was written.
            Logging("Finished TextPageSplitting.", conSub, System.Reflection.MethodBase.GetCurrentMethod.Name)


        Catch ex As Exception
            ' Any exception ends the method here. Neither GdPicture document is disposed on this
            ' path, and temp files may be left behind.
            Logging("Error in TextPageSplitting: " & ex.Message, conErrorsOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub


End Class
