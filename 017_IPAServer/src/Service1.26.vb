' Utility members of the Windows service class that sanitise strings, remove temporary and source
' files, and inspect or change PDFs through GdPicturePDF. The file helpers share class state:
' TempPath, FilenameToStoreBack, DeleteSource, DeleteOrgFilepathAfterProcess, Org_Filepath and
' AppPath. CleanUp removes the files derived from one job, and it relies on FilenameToStoreBack
' still holding that job's output name. Every deletion goes through DeleteFileWithRetry, which
' adds a file it still cannot delete to TempFilesToDelete. The PDF helpers each open their own
' document and close it before returning, so callers can run them one after another on the same
' path.
Imports System.Xml.XPath
Imports System.IO
Imports System.Net.Mail


Imports System.Security.Cryptography
Imports System.Threading


Imports System.ServiceProcess

Imports GdPicture14
Imports SautinSoft
Imports NativeSDK.NativeSDK


Imports System.Configuration.Install
Imports Microsoft.Win32
Imports HiQPdf
Imports Exception = System.Exception
Imports ImageFormat = System.Drawing.Imaging.ImageFormat
Imports IniFileClass
Imports GdPicture14.WIA
Imports Chilkat
Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' The type argument chooses the replacement set. Null or empty input comes back as it was, and
    ''' any type other than "FromServer" or "backupFileName" returns the string unchanged.
    ''' </summary>
    Public Function DeleteForbiddenChars(str As String, Optional type As String = "")
        Logging("デバッグ: 次の値を Char から Char(){} に変換できません。" + str, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
        If String.IsNullOrEmpty(str) Then
            Return str
        End If
        Dim newstr = str
        Try
            ' Braces, slashes and the two-character sequences `",`, `),` and `);` become one space
            ' each, while "[" is dropped outright. For example "{a/b}[x" becomes " a b x", with no
            ' space where the bracket was.
            If type = "FromServer" Then
                newstr = str.Replace("{", " ").Replace("}", " ").Replace("/", " ").Replace("å®Ÿè¡Œåˆžé–", " ").Replace(""",", " ").Replace("),", " ").Replace(");", " ").Replace("[", "")
            End If
            ' This set also turns ":" and "!" into spaces, so the result can be used as part of a
            ' file name.
            If type = "backupFileName" Then
                newstr = str.Replace(":", " ").Replace("{", " ").Replace("!", " ").Replace("}", " ").Replace("/", " ").Replace("å®Ÿè¡Œåˆžé–", " ").Replace(""",", " ").Replace("),", " ").Replace(");", " ").Replace("!", " ").Replace("[", "")
            End If
            ' For server strings, "!" is replaced only after the first two characters, which stay
            ' as they are. For example "!!a!b" becomes "!!a b". The length check keeps
            ' Substring(2) within range.
            If newstr.Length >= 2 AndAlso type = "FromServer" Then
                Dim tmpstr = newstr.Substring(2)
                If tmpstr.Contains("!") Then
                    tmpstr = tmpstr.Replace("!", " ")
                    newstr = newstr.Substring(0, 2) & tmpstr
                End If
            End If
        Catch ex As Exception
            Logging("DeleteForbiddenChars Exception: " + ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try
        Return newstr
    End Function

    ''' <summary>
    ''' Deletes the job's temp copy and each derived file (_ocr, _Fine, _Remove_Blank_Page,
    ''' _breakpoint) for both the input name and FilenameToStoreBack. A file that does not exist is
    ''' skipped by DeleteFileWithRetry's existence check.
    ''' </summary>
    Public Sub CleanUp(FileToProcess As String)
        Try
            Logging("CleanUp: Temp file should be deleted: " + FileToProcess, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
            DeleteFileWithRetry(TempPath + "\" + FileToProcess)
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_ocr.pdf")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_ocr.tiff")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_Fine.pdf")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_Remove_Blank_Page.tiff")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_Remove_Blank_Page.pdf")
            DeleteFileWithRetry(TempPath + "\" + FilenameToStoreBack)
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FilenameToStoreBack) + "_ocr.pdf")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FilenameToStoreBack) + "_Remove_Blank_Page.pdf")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_breakpoint.txt")
            DeleteFileWithRetry(TempPath + "\" + System.IO.Path.GetFileNameWithoutExtension(FilenameToStoreBack) + "_breakpoint.txt")
            DeleteFileWithRetry(TempPath + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_Remove_Blank_Page.pdf")
            DeleteFileWithRetry(TempPath + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "_breakpoint.txt")
            Logging("CleanUp: Temp files deleted", "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging("CleanUp: Exception: " + ex.Message, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

    ''' <summary>
    ''' Makes one retry after blocking the calling thread for five seconds. If the second attempt
    ''' fails, the path is queued in TempFilesToDelete instead of the error being raised. A missing
    ''' file is a no-op.
    ''' </summary>
    Public Sub DeleteFileWithRetry(filePath As String)
        If System.IO.File.Exists(filePath) Then
            Try
                System.IO.File.Delete(filePath)
            Catch
                Threading.Thread.Sleep(5000)
                Try
                    System.IO.File.Delete(filePath)
                Catch ex As Exception
                    TempFilesToDelete.Add(filePath)
                End Try
            End Try
        End If
    End Sub

    Public Sub DeleteSourceFile(FileToProcess As String, SourceFile As String, _sender As String)
        Try
            ' Nothing is deleted unless the DeleteSource setting is on.
            If DeleteSource Then
                ' A PDF that is its own source is kept, because deleting the source would remove
                ' the file being processed. The comparison ignores case: "C:\In\A.PDF" against
                ' "c:\in\a.pdf" matches and exits.
                If Path.GetExtension(FileToProcess).ToLower().ToLower() = ".pdf" And FileToProcess.ToLower() = SourceFile.ToLower() Then
                    Logging("DeleteSourceFile: File to be deleted is " + FileToProcess + " and the parent file is " + SourceFile, "Directory-Management", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Sub
                Else
                    Logging("DeleteSourceFile: Source file will be deleted for " + FileToProcess + " and the parent file is " + SourceFile, "Directory-Management", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' An empty SourceFile means there is no separate source to remove.
                    If SourceFile <> "" Then
                        If System.IO.File.Exists(SourceFile) Then
                            System.IO.File.Delete(SourceFile)
                        End If
                    End If
                    ' Also removes a PDF next to the source with the same base name. It then
                    ' deletes Org_Filepath, but only when that folder holds no files and no
                    ' subfolders, since Directory.Delete here is not recursive.
                    If (DeleteOrgFilepathAfterProcess = True) Then
                        If (System.IO.File.Exists(Path.ChangeExtension(SourceFile.ToLower(), ".pdf"))) Then
                            System.IO.File.Delete(Path.ChangeExtension(SourceFile.ToLower(), ".pdf"))
                        End If
                        If ((System.IO.Directory.GetFiles(Org_Filepath).Count = 0) AndAlso System.IO.Directory.GetDirectories(Org_Filepath).Count() = 0) Then
                            Directory.Delete(Org_Filepath)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures are logged and also appended to ErrorLog_getFile.txt under AppPath, so a
            ' source left behind is recorded outside the main log.
            Logging("DeleteSourceFile: Could not delete SourceFile: " + _sender + ": " + ex.Message, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)
            If System.IO.File.Exists(AppPath + "ErrorLog_getFile.txt") Then
                My.Computer.FileSystem.WriteAllText(AppPath + "ErrorLog_getFile.txt", vbNewLine + "DeleteSource File " + SourceFile + " ist nict gelÃ¶scht: " + " ist nict gelÃ¶scht: " + " ist nict gelÃ¶scht: " + " ist nict gelÃ¶scht: " + vbNewLine, True)
            Else
                ' Writes empty text first so the file exists, then appends the entry exactly as in
                ' the branch above.
                My.Computer.FileSystem.WriteAllText(AppPath + "ErrorLog_getFile.txt", "", False)
                My.Computer.FileSystem.WriteAllText(AppPath + "ErrorLog_getFile.txt", vbNewLine + "DeleteSource File " + SourceFile + " ist nict gelÃ¶scht: " + " ist nict gelÃ¶scht: " + " ist nict gelÃ¶scht: " + " ist nict gelÃ¶scht: " + vbNewLine, True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks only the first page (GdPicture pages are numbered from 1) for a text layer. Returns
    ''' False when loading fails, when the document has no pages or when an exception occurs.
    ''' </summary>
    Public Function PDFWithText(ByVal FileToProcess As String)

        Dim isTextFound As Boolean = False

        Using pdf = New GdPicturePDF()

            Try
                Dim status = pdf.LoadFromFileEx(FileToProcess, False)
                Logging("PDFToTextStripper: " + FileToProcess, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                If (status = GdPictureStatus.OK) Then
                    Dim ipageCount As Integer = pdf.GetPageCount()
                    If (ipageCount > 0) Then
                        pdf.SelectPage(1)
                        isTextFound = pdf.PageHasText()
                        Logging("PDFToTextStripper, TextConversion: " + CStr(isTextFound), "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                    pdf.CloseDocument()
                Else
                    Logging("PDFToTextStripper: " + CStr(status), "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Catch ex As Exception
                pdf.CloseDocument()
                Logging("PDFToTextStripper Exception: " + ex.Message, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)

            Finally
                pdf.CloseDocument()
            End Try
        End Using
        Return isTextFound

    End Function

    ''' <summary>
    ''' Reports True only when the private tag "ipa-status" of the page current after loading equals
    ''' exactly "done". Any load failure, empty document or exception yields False.
    ''' </summary>
    Public Function PDFAlreadyFinished(ByVal FileToProcess As String)

        Dim isFieldFound As Boolean = False

        Using pdf = New GdPicturePDF()

            Try
                Dim status = pdf.LoadFromFileEx(FileToProcess, False)
                Logging("PDFAlreadyFinished: " + FileToProcess, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                If (status = GdPictureStatus.OK) Then
                    Dim ipageCount As Integer = pdf.GetPageCount()
                    If (ipageCount > 0) Then
                        If (pdf.GetPagePrivateTag("ipa-status") = "done") Then
                            isFieldFound = True
                        End If
                        Logging("PDFAlreadyFinished, tag gefunden: " + CStr(isFieldFound), "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                    pdf.CloseDocument()
                End If
            Catch ex As Exception
                pdf.CloseDocument()
                Logging("PDFAlreadyFinished Exception: " + ex.Message, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Finally
                pdf.CloseDocument()
            End Try
        End Using
        Return isFieldFound

    End Function

    ''' <summary>
    ''' Runs only when pdfRotation is set, rotating every page by pdfRotationDegree and saving over
    ''' the input path. Passing True to LoadFromFile loads the document into memory, which allows
    ''' SaveToFile to write back to the same file. Errors are only logged.
    ''' </summary>
    Public Sub Rotate(ImportFileName As String)
        Try
            Logging("Rotate: Importfilename: " + ImportFileName + "; pdf Rotate by 270: " + CStr(pdfRotation), "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
            If pdfRotation = True Then
                Using document = New GdPicturePDF()
                    document.LoadFromFile(ImportFileName, True)
                    document.RotatePages(pdfRotationDegree)
                    document.SaveToFile(ImportFileName, False)
                    document.CloseDocument()
                End Using
                Logging("Rotate: erfoglreich", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch ex As Exception
            Logging("Rotate: Exception: " + ex.Message, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the page count as a string. Because pageCount starts at 0, an exception raised
    ''' before it is assigned makes the result "0".
    ''' </summary>
    Public Function PageCountFinalPDFSub(ImportFileName As String)
        Dim pageCount As Integer
        Try
            Logging("PageCountFinalPDF for file: " + ImportFileName, "Adobe", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Using doc_final = New GdPicturePDF()
                doc_final.LoadFromFile(ImportFileName, True)
                pageCount = doc_final.GetPageCount()
                doc_final.CloseDocument()
            End Using
            Logging("PageCountFinalPDF: " + pageCount.ToString(), "Adobe", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging("PageCountFinalPDF: Exception: " + ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try
        Return pageCount.ToString()
    End Function

End Class
