Imports System.IO
Imports System.Threading
Imports System.ServiceProcess
Imports System.Reflection
Imports IPA_Server.PDF
Imports System.Text.RegularExpressions

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private Sub CleanTempFiles()

        Logging("Read Tiffparts", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Try

            Dim mydirectory As String = TempPath & "tiffparts\"

            Dim folderInfo As New DirectoryInfo(mydirectory)
            Dim fileInfos() As System.IO.FileInfo
            fileInfos = folderInfo.GetFiles

            Logging("Number of Files:" & folderInfo.GetFiles().Count & " in " & TempPath & "", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

            For Each foundFile As System.IO.FileInfo In fileInfos

                If System.IO.File.Exists(TempPath & System.IO.Path.GetFileNameWithoutExtension(foundFile.Name) & ".pdf") = False Then

                    If System.IO.Path.GetExtension(foundFile.Name).ToLower = ".pdf" Then
                        Try
                            Dim sTestFileName As String = System.IO.Path.GetFileName(foundFile.Name)
                            ' For names containing ".pdf.", the regex result replaces the name
                            ' before its extension is normalised below.
                            If sTestFileName.Contains(".pdf.") Then
                                Dim s1 = ".pdf.*?.tif.pdf"
                                sTestFileName = Regex.Match(sTestFileName, s1).Groups(".pdf").Value
                            End If

                            ' Swaps the last extension for ".pdf", so "scan.pdf" becomes "scan"
                            ' and then "scan.pdf" again.
                            sTestFileName = System.IO.Path.GetFileNameWithoutExtension(sTestFileName) & ".pdf"
                            Logging("Checkname:" & TempPath & "tiffparts\" & sTestFileName, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                            If File.Exists(TempPath & "tiffparts\" & sTestFileName) Then
                                If Dir(TempPath & "tiffparts\" & ThreadID & "_PDF_Decompile*") = "" Then
                                    Logging("File gefunden und gelöscht" & TempPath & "tiffparts\" & sTestFileName, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    File.Delete(TempPath & "tiffparts\" & sTestFileName)
                                End If
                            End If
                        Catch ex As Exception
                            ' This inner catch keeps one failing file from stopping the loop over
                            ' the remaining files.
                            Logging("Error:" & ex.Message, sErrorLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End Try

                    End If


                    If System.IO.Path.GetExtension(foundFile.Name).ToLower <> ".pdf" And System.IO.Path.GetExtension(foundFile.Name).ToLower <> ".pdf" Then
                        Logging("File:" & TempPath & "tiffparts\" & foundFile.Name, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        File.Delete(TempPath & "tiffparts\" & foundFile.Name)

                    End If
                End If
            Next

            Logging("Read Tiffparts Done!", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception
            Logging("Error:" & ex.Message, sErrorLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    Private Sub ApplyImageStamp(myfilename As String)

        Try

            Logging("ReadImageStamp:" & myfilename, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Logging("Reading Stamp:" & ImageStampFile, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Dim gdImageTemplate As New GdPicture14.GdPictureImaging
            Dim idImageStamp As Integer = gdImageTemplate.CreateGdPictureImageFromFile(ImageStampFile)

            Dim imageStampVerticalResolution As Single = gdImageTemplate.GetVerticalResolution(idImageStamp)
            Logging("imageStampVerticalResolution:" & imageStampVerticalResolution & "", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' Dividing dots per inch by 2.54 gives dots per centimetre. Pixel size divided by this
            ' value, then scaled by ImageStampFaktor percent, gives the drawn size. For example,
            ' 600 px at 300 dpi with a factor of 100 gives 600 / 118.11 ≈ 5.08.
            imageStampVerticalResolution = imageStampVerticalResolution / 2.54
            Dim ImageStampFaktorHeight As Single = gdImageTemplate.GetHeight(idImageStamp) / imageStampVerticalResolution * (Me.ImageStampFaktor / 100)
            Logging("Stampheight:" & ImageStampFaktorHeight & "", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The width calculation also uses the vertical resolution, so both dimensions share
            ' one scale.
            Dim ImageStampFaktorWidth As Single = gdImageTemplate.GetWidth(idImageStamp) / imageStampVerticalResolution * (Me.ImageStampFaktor / 100)
            Logging("StampWidth:" & ImageStampFaktorWidth & "", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Dim gdDocument As New GdPicture14.GdPicturePDF

            gdDocument.LoadFromFile(myfilename, True)
            gdDocument.SetMeasurementUnit(GdPicture14.PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
            ' With these settings, ImageStampDistanceLeft, ImageStampDistanceBottom and the stamp
            ' size are taken in millimetres relative to the top-left corner of the page.
            gdDocument.SetOrigin(GdPicture14.PdfOrigin.PdfOriginTopLeft)

            ' The stamp is added to the PDF once, and DrawImage reuses the returned resource id on
            ' each page. This lets the source image be released immediately after.
            Dim imageStampPDFID As String = gdDocument.AddImageFromGdPictureImage(idImageStamp, False, False)
            gdImageTemplate.ReleaseGdPictureImage(idImageStamp)

            If AddImageStampEveryPage = True Then
                For pageNumber As Integer = 1 To gdDocument.GetPageCount()
                    Logging("Pagenumber:" & pageNumber, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    gdDocument.SelectPage(pageNumber)
                    gdDocument.DrawImage(imageStampPDFID, Me.ImageStampDistanceLeft, Me.ImageStampDistanceBottom, ImageStampFaktorWidth, ImageStampFaktorHeight)
                Next
            Else
                'Nur Page1
                Logging("Only Page 1", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ' No SelectPage call is made here, so the stamp goes onto whichever page is
                ' current after LoadFromFile.
                gdDocument.DrawImage(imageStampPDFID, Me.ImageStampDistanceLeft, Me.ImageStampDistanceBottom, ImageStampFaktorWidth, ImageStampFaktorHeight)
            End If


            ' Overwrites the input file with the stamped version.
            gdDocument.SaveToFile(myfilename)
            gdDocument.CloseDocument()

            Logging("ReadImageStamp ready", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)


        Catch ex As Exception

            ' Errors are only logged, so the caller continues even if stamping or saving failed.
            Logging("Fehler:" & ex.Message, sErrorLog, System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the text from the first occurrence of first up to the first occurrence of last, with
    ''' every occurrence of both markers removed. For example, ("a[b]c", "[", "]") gives
    ''' Substring(1, 2) = "[b", which becomes "b". An empty last returns everything from first
    ''' onward. A missing marker or reversed order in the third branch yields "NO MATCH", but the
    ''' first two branches are not guarded.
    ''' </summary>
    Public Function GetTextBetween(fileContents As String, first As String, last As String)
        If last.Length < 1 Then
            'return remainder of string after 'First' string
            Return fileContents.Substring(fileContents.IndexOf(first))
        End If
        If first.Length < 1 Then
            'return remainder of string before 'Last' string
            Return fileContents.Substring(0, fileContents.IndexOf(last))
        Else
            Try
                'Use string functions to extract desired string
                Return fileContents.Substring(fileContents.IndexOf(first), (fileContents.IndexOf(last) - fileContents.IndexOf(first))).Replace(first, "").Replace(last, "")
            Catch ex As Exception
                Return "NO MATCH"
            End Try
        End If
    End Function

    Public Sub CleanUpThreads(ThePathToStore As String, ByVal ThreadsInWork As Integer)
        Dim sTiffPartDirectory As String = TempPath & "tiffparts\"
        Dim folderInfo As New DirectoryInfo(sTiffPartDirectory)
        Logging("Entering CleanUpThreads - waiting untill all " & ThreadsInWork & " files are converted", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim iForeund_PDF_Documents As Integer = 0
        ' Busy-waits until the number of part files equals ThreadsInWork. The target is refreshed
        ' from OcrSettings.m_pageCount on every pass, so it follows the current page count rather
        ' than the argument.
        While iForeund_PDF_Documents <> ThreadsInWork
            iForeund_PDF_Documents = folderInfo.GetFiles("_PDF_Decompile*.pdf").Length
            Logging("Found " & iForeund_PDF_Documents & " files! (waiting for " & ThreadsInWork, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ThreadsInWork = OcrSettings.m_pageCount
            Thread.Sleep(sleeptime)
        End While
        Logging("Found " & iForeund_PDF_Documents & " files - proceed with cleanup!", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Try
            ' Serialises the merge and folder deletion with any other code that locks the same
            ' object.
            SyncLock clsWorkerThread.SyncLockObj

                Using PdfDocument As New GdPicture14.GdPicturePDF

                    ' The merge order is the order in which GetFiles returns the part files.
                    Dim sortedFiles As FileInfo() = folderInfo.GetFiles("_PDF_Decompile*.pdf")

                    Dim foundRights As GdPicture14.GdPictureStatus

                    Logging("Found " & iForeund_PDF_Documents & " new Files!", sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    If Not sortedFiles Is Nothing And sortedFiles.Length > 0 Then
                        Dim arSourceFiles() As String
                        ReDim arSourceFiles(sortedFiles.Length - 1)
                        For iFileCounter As Integer = 0 To sortedFiles.Length - 1
                            arSourceFiles(iFileCounter) = sortedFiles(iFileCounter).FullName
                        Next

                        Dim sTargetFile As String = ThePathToStore
                        Logging("Targetfile:" & ThePathToStore, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        ' MergeDocuments writes all parts into ThePathToStore and reports the
                        ' result as a GdPictureStatus instead of throwing.
                        foundRights = PdfDocument.MergeDocuments(arSourceFiles, sTargetFile)

                        If foundRights = GdPicture14.GdPictureStatus.OK Then
                            Logging("Successfully save file to Temp: " & ThePathToStore, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Else
                            ' Whatever this status is, the tiffparts folder and all its contents
                            ' are deleted afterwards, still inside the lock.
                            Logging("Failed to save file to Temp: " & ThePathToStore, sLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If

                    Else
                        ' This runs when no part files are present, and it logs to the error log
                        ' instead of merging.
                        Logging("PDF-Seiten sind noch leer!", sErrorLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If

                End Using

                'Delete Tiff parts after Merge
                My.Computer.FileSystem.DeleteDirectory(sTiffPartDirectory, FileIO.DeleteDirectoryOption.DeleteAllContents)

            End SyncLock
        Catch ex As Exception
            ' Failures here, including the folder deletion, go to a separate cleanup error log.
            Logging("Error During CleanupThreads:" & ex.Message, sCleanUpErrorLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


End Class
