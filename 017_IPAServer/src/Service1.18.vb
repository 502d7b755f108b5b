' Turns incoming documents into PDF or barcoded TIFF output and watches the temp folder for new
' work. ConvertInputFormatSaut and ConvertHtmlFileToPdf share one pattern. When CreateBackup is
' set and BackupPath is not empty, each first copies the input into a dated backup folder. Each
' then writes a PDF beside the input and deletes the input once the PDF step succeeds. WatchTemp
' polls TempPath through IsFolderEmpty and hands off to StartProcess, while fileinuse lets callers
' wait on files still locked by a writer. AddBarcodeSub stamps a barcode on a TIFF's first page.
Imports System.IO
Imports GdPicture14
Imports System.Threading
Imports System.Threading.Thread
Imports System.Security.Cryptography
Imports pelvozo.string_helper
Imports GdPicture14.GdPictureDocumentConverter
Imports System.Xml.Serialization
Imports System.Drawing
Imports pelvozo
Imports pelvozo.database_helper_mysql
Imports System.Net.Mail

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports pelvozo.logging

Imports System.Text.Encoding


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Needs either the enterprise flag or the master-server flag. The inner Catch sends conversion
    ''' errors to the error log and exits. The outer Catch only sees failures outside that block and
    ''' writes to the normal log.
    ''' </summary>
    Sub ConvertInputFormatSaut(ByVal FileToProzess As String)
        Try
            If IsEnterprise = True Or IsMasterServer = True Then
                Try
                    ' The outer gate accepts only filters that mention rtf, docx or txt. A match
                    ' is a plain substring test on the lowercased filter string.
                    If fileFilterOCR.ToLower.Contains("rtf") = True Or fileFilterOCR.ToLower.Contains("docx") = True Or fileFilterOCR.ToLower.Contains("txt") = True Then
                        _pdfConverter.Serial = "T900100911316494-840663720"
                        If CreateBackup = True And BackupPath <> "" Then
                            Logging("Create Backup Input Path: " & FileToProzess, LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' The backup folder is BackupPath\year\month\day with no zero padding.
                            ' Month and day therefore give folders like 3 or 12, not 03.
                            If Not Directory.Exists(BackupPath & "\" & Year(Now) & "\" & Month(Now) & "\" & Day(Now)) Then
                                Directory.CreateDirectory(BackupPath & "\" & Year(Now) & "\" & Month(Now) & "\" & Day(Now))
                            End If
                            ' The time prefix is hour, minute and second joined without separators
                            ' or padding. So 1:15:03 and 11:05:03 both give "1153_", and the copy
                            ' overwrites any file of the same name.
                            File.Copy(FileToProzess, BackupPath & "\" & Year(Now) & "\" & Month(Now) & "\" & Day(Now) & "\" & Hour(Now) & Minute(Now) & Second(Now) & "_" & Path.GetFileName(FileToProzess), True)
                        End If
                        If Not _pdfConverter Is Nothing Then
                            Dim SourceType As String
                            Dim DestinationType As String
                            Dim iResult As Integer
                            SourceType = FileToProzess
                            ' The PDF goes into the input's own folder. ChangeExtension swaps only
                            ' the last extension, so "a.b.docx" becomes "a.b.pdf".
                            DestinationType = Path.ChangeExtension(SourceType, "pdf")
                            ' A branch is taken only when the file extension and the filter entry
                            ' both match. An .rtf file is ignored if the filter lacks "rtf", even
                            ' though the outer gate passed.
                            If Path.GetExtension(SourceType).ToLower = ".rtf" And fileFilterOCR.ToLower.Contains("rtf") = True Then
                                iResult = _pdfConverter.RtfToPdfConvertFile(SourceType, DestinationType)
                                ' The source is removed only on a zero return. On any other code
                                ' the original stays in place next to whatever partial output
                                ' exists.
                                If iResult = 0 Then
                                    File.Delete(FileToProzess)
                                End If
                            ElseIf Path.GetExtension(SourceType).ToLower = ".docx" And fileFilterOCR.ToLower.Contains("docx") = True Then
                                iResult = _pdfConverter.DocxToPdfConvertFile(SourceType, DestinationType)
                                If iResult = 0 Then
                                    File.Delete(FileToProzess)
                                End If
                            ElseIf Path.GetExtension(SourceType).ToLower = ".html" And fileFilterOCR.ToLower.Contains("html") = True Then
                                iResult = _pdfConverter.HtmlToPdfConvertFile(SourceType, DestinationType)
                                If iResult = 0 Then
                                    File.Delete(FileToProzess)
                                End If
                            ElseIf Path.GetExtension(SourceType).ToLower = ".txt" And fileFilterOCR.ToLower.Contains("txt") = True Then
                                iResult = _pdfConverter.TextToPdfConvertFile(SourceType, DestinationType)
                                If iResult = 0 Then
                                    File.Delete(FileToProzess)
                                End If
                            End If
                            ' iResult is checked once after the branches, so the same success or
                            ' error message covers all four converters.
                            If iResult = 0 Then
                                Logging("Successfull Converted to PDF: " & FileToProzess, LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            Else
                                Logging("Error occured when trying to convert to PDF", ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                        End If
                    Else
                        Logging("OCR not enabled and converter not enabled (or input format not enabled)", LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If

                Catch ex As Exception
                    Logging("Error: " & ex.Message, ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Sub
                End Try
            Else
                Logging("No Enterprise License found - feature can only used with enterprise Version of iQx", ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch ex As Exception
            Logging("Error: " & ex.Message.ToString, LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Converts an HTML file with HiQPdf instead of the GdPicture converter. Errors come back
    ''' through the returned OperationalResult rather than being logged, so the caller must inspect
    ''' HasException and ExceptionMessage.
    ''' </summary>
    Private Function ConvertHtmlFileToPdf(HtmlFile As String, Optional ByVal paperSize As Boolean = True) As OperationalResult(Of String)
        Dim oResult As New OperationalResult(Of String)
        Try
            If CreateBackup = True And BackupPath <> "" Then
                ' This backup message goes to ErrorLogFilePath, while ConvertInputFormatSaut logs
                ' the same step to LogFilePath.
                Logging("Create Backup Input Path: " & HtmlFile, ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                If Not Directory.Exists(BackupPath & "\" & Year(Now) & "\" & Month(Now) & "\" & Day(Now)) Then
                    Directory.CreateDirectory(BackupPath & "\" & Year(Now) & "\" & Month(Now) & "\" & Day(Now))
                End If
                File.Copy(HtmlFile, BackupPath & "\" & Year(Now) & "\" & Month(Now) & "\" & Day(Now) & "\" & Hour(Now) & Minute(Now) & Second(Now) & "_" & Path.GetFileName(HtmlFile), True)
            End If
            Dim SourceType As String
            Dim DestinationType As String
            SourceType = HtmlFile
            DestinationType = Path.ChangeExtension(SourceType, "pdf")
            Dim oHtmlToPdf As HiQPdf.HtmlToPdf = New HiQPdf.HtmlToPdf()
            oHtmlToPdf.SerialNumber = "bbMItZy4-m4yJuISl-ZYannca2-ctqanIab7J3p-nZbIjoiI/IJn5eDl6Ojp5e6q4vLi4+Lp"
            oHtmlToPdf.Document.PdfStandard = HiQPdf.PdfStandard.Pdf
            ' Passing paperSize = False stops the HTML from being scaled to the page width and
            ' height. The default True leaves the library's fitting behaviour untouched.
            If paperSize = False Then
                oHtmlToPdf.Document.FitPageWidth = False
                oHtmlToPdf.Document.FitPageHeight = False
            End If
            oHtmlToPdf.Document.Margins = New HiQPdf.PdfMargins(5)
            ' Conversion fires after a fixed wait rather than on a page event, which gives scripts
            ' in the page time to run.
            oHtmlToPdf.TriggerMode = HiQPdf.ConversionTriggerMode.WaitTime
            oHtmlToPdf.WaitBeforeConvert = 1
            ' The local file path is handed over as the URL to load.
            oHtmlToPdf.ConvertUrlToFile(SourceType, DestinationType)

            ' The HTML source is deleted only if the PDF now exists. Success is set to True
            ' whenever no exception was thrown, whether or not the file appeared.
            If File.Exists(DestinationType) = True Then
                File.Delete(SourceType)
            End If
            oResult.Success = True
        Catch ex As Exception
            oResult.HasException = True
            oResult.ExceptionMessage = ex.Message
        End Try

        Return oResult
    End Function

    ''' <summary>
    ''' Probes whether another process holds the file by opening it with an exclusive read-write
    ''' lock. A missing file counts as not in use.
    ''' </summary>
    Public Function fileinuse(file2check As String, Optional waittime As Integer = 2000) As Boolean
        Try
            Dim iFileNumber As Integer = FreeFile()
            fileinuse = False
            If Not File.Exists(file2check) Then
                Exit Function
            End If
            Try
                ' Opening with LockReadWrite fails while any other handle is open. Closing
                ' straight away releases the probe's own lock again.
                FileOpen(iFileNumber, file2check, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(iFileNumber)
                fileinuse = fileinuse
            Catch
                ' Before reporting True, the call sleeps waittime milliseconds (default 2000). A
                ' caller that polls in a loop is throttled without any extra delay of its own.
                fileinuse = True
                Thread.Sleep(waittime)
                fileinuse = fileinuse
            End Try
        Catch ex As Exception
            Logging("Error:" & ex.Message, LogFilePath2, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Runs until EndAllLoops becomes True, sleeping sleeptime before each check. StartProcess is
    ''' called only when TempPath holds at least one file; subfolders are not counted.
    ''' </summary>
    Sub WatchTemp()
        Logging("Watching Temp Directory for new Files", LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim FirstCheck As Boolean = True
        Do Until EndAllLoops = True
            Try
                Thread.Sleep(sleeptime)
                If Not IsFolderEmpty(TempPath) Then
                    StartProcess()
                End If
            Catch ex As Exception
                ' FirstCheck is never set back to True, so only the first exception in the whole
                ' run is logged. Later failures are swallowed quietly and the loop carries on.
                If FirstCheck = True Then
                    Logging("Error on Start Reading Queue for Jobs" & ex.Message, ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                FirstCheck = False
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' A missing or unreadable folder returns False, meaning "not empty", so WatchTemp will still
    ''' call StartProcess in that case.
    ''' </summary>
    Public Function IsFolderEmpty(ByVal Folder As String) As Boolean
        Try
            If Directory.GetFiles(Folder).Length = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Logging("Error:" & ex.Message, ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs only when AddBarcode is on. The three counters and Org_Filename are the only values
    ''' handed to ExchangeVariables to fill placeholders in AddBarcodeData.
    ''' </summary>
    Public Sub AddBarcodeSub(ByVal FileToProcess As String, Optional ByVal foldercounter As String = "", Optional ByVal maincounter As String = "", Optional ByVal totalpagecounter As String = "")
        Try
            If AddBarcode = True Then
                Dim AddBarcodeData_tmp As String
                Dim BarcodeSizeExtHeight As Integer
                Dim BarcodeSizeExtWidth As Integer
                Logging("Adding Barcodes to File: " & FileToProcess, LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Logging("BarcodeData: " & AddBarcodeData, LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)

                Dim g_gpTif As New GdPictureImaging
                AddBarcodeData_tmp = ExchangeVariables(AddBarcodeData, "", "", "", "", "", "", "", "", "", "", foldercounter, maincounter, totalpagecounter, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", Org_Filename, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")

                'Tiff öffnen
                Dim MainImageId As Integer = g_gpTif.TiffCreateMultiPageFromFile(FileToProcess)

                ' The multipage image must be opened for write before pages can be drawn on and
                ' saved back.
                g_gpTif.TiffOpenMultiPageForWrite(True)
                'check barcode minimal settings
                BarcodeSizeExtWidth = g_gpTif.Barcode1DWriteGetMinWidth(CType(26, Barcode1DWriterType), AddBarcodeData_tmp)
                ' The height is one third of the scaled width. For example, a minimum width of 120
                ' with a factor of 2 gives 240 by 80, and 250 / 3 rounds to 83.
                BarcodeSizeExtWidth = AddBarcodeFactorWidth * BarcodeSizeExtWidth
                BarcodeSizeExtHeight = CInt(BarcodeSizeExtWidth / 3)

                ' Only page 1 gets the barcode, placed at the configured left and top distances.
                g_gpTif.SelectPage(MainImageId, 1)
                g_gpTif.Barcode1DWrite(MainImageId, CType(26, Barcode1DWriterType), AddBarcodeData_tmp, AddBarcodeDistanceLeft, AddBarcodeDistanceTop, BarcodeSizeExtWidth, BarcodeSizeExtHeight, Color.Black)

                ' The result is saved as a separate _tmp.tif first. The source image stays open
                ' while the new file is written, and only then is the source released.
                g_gpTif.TiffSaveMultiPageToFile(MainImageId, Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & "_tmp.tif", TiffCompression.TiffCompressionCCITT4, 100)

                g_gpTif.TiffCloseMultiPageFile(MainImageId)
                g_gpTif.ReleaseGdPictureImage(MainImageId)

                ' The temp file is renamed to the .tiff name with overwrite. An input already
                ' named .tiff is therefore replaced, while a .tif input stays beside the new
                ' .tiff.
                My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & "_tmp.tif", Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tiff", True)
                Logging("Converted File saved to: " & Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tiff", LogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        Catch ex As Exception
            Logging("Error:" & ex.Message, ErrorLogFilePath, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
