' Converts PDF files to the PDF/A conformance level named in PDF_A_Standard using GdPicture's
' document converter, and creates the service's working folders. ConvertToPdfA loads the source,
' saves the result to a fresh temp file, then copies that file over a "_converted.pdf" target,
' retrying the copy with a wait chosen by ThreadID. CreateMyFolders makes TempPath, its work
' subfolder and AppPath's json_files folder when they are missing. Both methods log their errors
' instead of throwing them.
Imports System.Threading
Imports pelvoZo
Imports pelvoZo.my_consts

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Converts one file. The output name always ends in "_converted.pdf", and the original file
    ''' itself is never overwritten.
    ''' </summary>
    Private Sub ConvertToPdfA(file_To_Convert As String)
        Try


            Dim ns As GdPicture14.GdPictureStatus
            Logging("pdf conversion with gd " & file_To_Convert & " target " & PDF_A_Standard, itS_logging_main, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim newFilePath As String = ""

            Dim tempConvertedFile As String = ""
            ' GetTempFileName creates an empty, uniquely named file. The converter saves there
            ' first, so the target is replaced only after a save has succeeded.
            tempConvertedFile = My.Computer.FileSystem.GetTempFileName()
            Using documentConverter As New GdPicture14.GdPictureDocumentConverter
                ' An earlier result in TempPath is preferred over the source. For example, for
                ' "C:\in\report.pdf" the code first looks for TempPath\report_converted.pdf.
                ' Otherwise it loads the source only if it exists and its extension, compared
                ' case-insensitively, is ".pdf".
                If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(file_To_Convert) & "_converted.pdf") Then
                    ns = documentConverter.LoadFromFile(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(file_To_Convert) & "_converted.pdf", GdPicture14.DocumentFormat.DocumentFormatPDF)
                    newFilePath = TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(file_To_Convert) & "_converted.pdf"
                ElseIf System.IO.File.Exists(file_To_Convert) And System.IO.Path.GetExtension(file_To_Convert).ToLower = ".pdf" Then

                    ns = documentConverter.LoadFromFile(file_To_Convert, GdPicture14.DocumentFormat.DocumentFormatPDF)
                    newFilePath = file_To_Convert

                End If


                If ns = GdPicture14.GdPictureStatus.OK Then
                    ' PDF_A_Standard must exactly match one of these eight names. Any other value
                    ' becomes InvalidParameter, which logs an error and skips the copy below.
                    Select Case PDF_A_Standard

                        Case "PDF_A_1a"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_1a)
                        Case "PDF_A_1b"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_1b)
                        Case "PDF_A_2a"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_2a)

                        Case "PDF_A_2b"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_2b)

                        Case "PDF_A_2u"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_2u)

                        Case "PDF_A_3a"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_3a)

                        Case "PDF_A_3b"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_3b)

                        Case "PDF_A_3u"
                            ns = documentConverter.SaveAsPDF(tempConvertedFile, GdPicture14.PdfConformance.PDF_A_3u)

                        Case Else
                            ns = GdPicture14.GdPictureStatus.InvalidParameter
                    End Select
                    If ns = GdPicture14.GdPictureStatus.OK Then
                        Logging("converted to " & PDF_A_Standard, itS_logging_main, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Else
                        Logging("error on converting to file to  " & PDF_A_Standard & ". " & ns.ToString, itS_logging_error, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If

                Else
                    Logging("error on loading file for conversion " & PDF_A_Standard & ". " & ns.ToString, itS_logging_error, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ' The document is closed before the copy step, so the converter's work is finished
                ' before the files are replaced.
                documentConverter.CloseDocument()
            End Using

            Thread.Sleep(sleeptime)


            Dim copyAttempts As Integer = 0
copy_retry:
            Try
                ' The copy happens only when the save succeeded. In the first branch the TempPath
                ' result is replaced. In the second, a source of C:\in\report.pdf produces
                ' C:\in\report_converted.pdf next to it. Any existing target is deleted before the
                ' copy.
                If ns = GdPicture14.GdPictureStatus.OK AndAlso System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(file_To_Convert) & "_converted.pdf") Then

                    System.IO.File.Delete(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(file_To_Convert) & "_converted.pdf")
                    System.IO.File.Copy(tempConvertedFile, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(file_To_Convert) & "_converted.pdf", True)
                ElseIf ns = GdPicture14.GdPictureStatus.OK AndAlso System.IO.File.Exists(file_To_Convert) Then

                    System.IO.File.Delete(System.IO.Path.GetDirectoryName(newFilePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(newFilePath) & "_converted.pdf")
                    System.IO.File.Copy(tempConvertedFile, System.IO.Path.GetDirectoryName(newFilePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(newFilePath) & "_converted.pdf", True)
                End If
            Catch f As System.Exception
                Dim wait As Integer
                ' The retry pause depends on the calling thread: 100, 4000, 9000 or 1000 ms. Any
                ' other ThreadID leaves wait at 0.
                Select Case ThreadID
                    Case itS_threaded_main_gd_convert_to_pdfa
                        wait = 100
                    Case itS_threaded_main_gd_convert_to_pdfa_news_line
                        wait = 4000
                    Case itS_threaded_main_gd_convert_to_pdfa_via_config
                        wait = 9000
                    Case itS_threaded_main_gd_convert_to_pdfa_via_api
                        wait = 1000
                End Select
                Thread.Sleep(wait)
                copyAttempts += 1
                ' copyAttempts is incremented before the test, so a failing copy is tried up to
                ' eleven times in all. The itS_threaded_main_gd_convert_to_pdfa thread never
                ' retries: it waits 100 ms and logs. The error is logged only once, when the
                ' method gives up.
                If copyAttempts <= 10 And ThreadID <> itS_threaded_main_gd_convert_to_pdfa Then
                    GoTo copy_retry
                End If
                Logging("cannot copy converted file in temp folder " & PDF_A_Standard & ". " & " from " & ThreadID & ": " & tempConvertedFile & " " & f.Message, itS_logging_error, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End Try
            ' The temp file is removed whether or not the copy worked. A failed delete is ignored.
            Try
                System.IO.File.Delete(tempConvertedFile)
            Catch f As System.Exception

            End Try

            Logging("closing conversion gd" & file_To_Convert & "target  " & PDF_A_Standard, itS_logging_main, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As System.Exception
            ' This catches failures from loading, saving or closing, which skip the copy and
            ' cleanup steps.
            Logging("cannot converted to file to  " & PDF_A_Standard & ". " & " from " & c_thread_Converting_to_PDF & ": " & ex.Message, itS_logging_error, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Safe to call repeatedly, since each folder is created only when it is absent. An exception
    ''' stops the remaining folders from being created and is logged.
    ''' </summary>
    Sub CreateMyFolders()
        Try
            If System.IO.Directory.Exists(TempPath) = False Then
                My.Computer.FileSystem.CreateDirectory(TempPath)
            End If

            If System.IO.Directory.Exists(TempPath & "\work") = False Then
                My.Computer.FileSystem.CreateDirectory(TempPath & "\work")
            End If

            If System.IO.Directory.Exists(AppPath & "\json_files") = False Then

                My.Computer.FileSystem.CreateDirectory(AppPath & "\json_files")
            End If

        Catch ex As Exception
            Logging("cannot create necessary folders: " & ex.Message, itS_logging_error, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

End Class
