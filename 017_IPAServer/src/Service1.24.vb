' Runs OCR on every page of a PDF with GdPicture and saves the OCR'd document back over the
' original file. The method loads the file, OCRs pages 1 through the page count, saves to a
' sibling ".ocr" file, closes the document, waits, and then moves the ".ocr" file over the source.
' If PDF_A_Standard is set to something other than "PDF", the result is then converted with
' ConvertToPdfA. Errors are logged rather than rethrown, so the caller gets no failure signal.
Imports System.IO
Imports Newtonsoft.Json
Imports System.Collections.Concurrent
Imports System.Threading
Imports NativeSDK
Imports GdPicture14
Imports System.IO.Path
Imports System.Threading.Thread
Imports System.Security.Cryptography
Imports Azure.Storage.Blobs ' Namespace for Blob storage types
Imports itscom
Imports System.Net.Http
Imports System.Management
Imports System.Text.Encoding
Imports HiQPdf
Imports SautinSoft

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    Public Sub OCR_PDF(ImportfileName As String)
        Try
            Logging("Starting OCR_PDF", "OCR_PDF", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Logging("Starting OCR_PDF " & ImportfileName, "OCR_PDF", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim fic As New GdPicturePDF
            'load file
            Try
                'Load your PDF file into a GdPicturePDF Object
                If fic.LoadFromFileEx(ImportfileName, True) = GdPictureStatus.OK Then
                    'Get the number of pages of the document (necessary to OCR all the pages).
                    Dim numPages As Integer = fic.GetPageCount
                    ' A zero page count skips OCR, saving and conversion, and only logs. The range
                    ' string covers the whole document, so 12 pages give "1-12".
                    If numPages > 0 Then
                        Logging("We need to process " & numPages & " pages.", "OCR_PDF", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        'OCR the document page per page.
                        If MainOCRWithWhitelist <> "" Then
                            ' Enterprise mode OCRs with MaxThreadsToUse threads; otherwise one
                            ' thread is used. Both branches pass the same language, resource
                            ' folder, 300 DPI and accuracy mode, and differ only in the whitelist.
                            If IsEnterprise = True Then
                                fic.OcrPages("1-" & numPages, CInt(MaxThreadsToUse), ocrlanguage, AppPath & "redist\ocr\", MainOCRWithWhitelist, 300, OCRMode.FavorAccuracy, 0, True)
                            Else
                                fic.OcrPages("1-" & numPages, 1, ocrlanguage, AppPath & "redist\ocr\", MainOCRWithWhitelist, 300, OCRMode.FavorAccuracy, 0, True)
                            End If

                        Else
                            If IsEnterprise = True Then
                                fic.OcrPages("1-" & numPages, CInt(MaxThreadsToUse), ocrlanguage, AppPath & "redist\ocr\", "", 300, OCRMode.FavorAccuracy, 0, True)
                            Else
                                fic.OcrPages("1-" & numPages, 1, ocrlanguage, AppPath & "redist\ocr\", "", 300, OCRMode.FavorAccuracy, 0, True)
                            End If

                        End If

                        Logging("Saving file " & ImportfileName, "OCR_PDF", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        ' The directory and file name rebuild the full path, so C:\in\a.pdf is
                        ' saved as C:\in\a.pdf.ocr. It is saved to a separate file because the
                        ' source is still open in the loaded document.
                        fic.SaveToFile(GetDirectoryName(ImportfileName) & "\" & GetFileName(ImportfileName) & ".ocr", False)
                        ' The document is closed before the move so that the source file is
                        ' released and can be overwritten.
                        fic.CloseDocument()
                        Threading.Thread.Sleep(sleeptime)
                        Try
                            ' Overwrite is True, so the OCR'd copy replaces the source. A failed
                            ' move is only logged, and the original is left as it was.
                            My.Computer.FileSystem.MoveFile(GetDirectoryName(ImportfileName) & "\" & GetFileName(ImportfileName) & ".ocr", GetDirectoryName(ImportfileName) & "\" & GetFileName(ImportfileName), True)
                        Catch ex As Exception
                            Logging("Error " & ex.Message, "FoundNewDocuments", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End Try
                        ' This removes any ".ocr" file left behind by a failed move.
                        If File.Exists(ImportfileName & ".ocr") Then
                            File.Delete(ImportfileName & ".ocr")
                        End If

                        If PDF_A_Standard <> "" And PDF_A_Standard <> "PDF" Then
                            ConvertToPdfA(GetDirectoryName(ImportfileName) & "\" & GetFileName(ImportfileName))
                        End If
                    Else
                        Logging("0 pages found in " & ImportfileName, "OCR_PDF", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If


                Else
                    Logging("Can t load file " & ImportfileName, "OCR_PDF", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Finally
                ' The Finally block disposes the GdPicture object on every path, including load
                ' failures and exceptions.
                If fic IsNot Nothing Then
                    fic.Dispose()
                End If

            End Try
        Catch ex As Exception
            Logging("Error : " & ex.Message, "FoundNewDocuments", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
End Class
