' Handles documents inside the Windows service. It stamps a QR code onto a PDF in place, collects
' 1D barcode values from a multi-page TIFF into one string, and uploads a local file to Google
' Drive or SharePoint. Each method catches its own exceptions and only passes them to Logging, so
' callers never receive an exception. The two upload methods follow the same order of calls: check
' the target folder, create it if missing, check whether the file exists, then upload under the
' original name or a timestamped one. Connection settings, placeholder values and the imaging
' object come from class-level fields of the partial class.
Imports System.IO
Imports ipa_api.Model
Imports Newtonsoft.Json
Imports ipa_api
Imports ipa_api.Repositories
Imports System.Net.Http
Imports ipa_api.Blob
Imports ipa_api.Authentification
Imports garnodex
Imports NativeSDK.Settings
Imports zalratecrive


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Opens the PDF at FileToProcess, draws the same QR code on page 1 or on every page, and saves
    ''' the result over the same path. Pages are 1-based, so a 3-page file with BarcodeOnEveryPage
    ''' True gets SelectPage(1), (2) and (3). Errors are only logged, so the caller cannot tell a
    ''' stamped file from an untouched one.
    ''' </summary>
    Public Sub AddBarcodeStampSub(FileToProcess As String, barcodeValue As String, BarcodeOnEveryPage As Boolean, BarcodeDistLeft As Integer, BarcodeDistBottom As Integer, BarcodeFaktor As Integer)
        Try
            Logging("FileToProcess:" & FileToProcess, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            'BarcodeOnEveryPage: False = only on first page ||| True = every page
            Using ioPDF As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF()
                Dim pageCount As Integer
                Dim i As Integer
                ' The document stays loaded until CloseDocument. If loading, drawing or saving
                ' throws, the Using block still disposes the PDF object before the Catch logs the
                ' error.
                ioPDF.LoadFromFile(FileToProcess, True)
                If BarcodeOnEveryPage Then
                    Logging("Barcode on every Page", System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Get page count
                    pageCount = ioPDF.GetPageCount()
                    For i = 1 To pageCount
                        ioPDF.SelectPage(i)
                        ' QR numeric mode encodes only the digits 0–9, so barcodeValue is expected
                        ' to hold digits. H is the highest QR error-correction level.
                        ' BarcodeFaktor, BarcodeDistLeft and BarcodeDistBottom are passed
                        ' unchanged, so every page gets the code at the same spot and size.
                        ioPDF.DrawBarcodeQrCode(barcodeValue, GdPicture14.BarcodeQREncodingMode.BarcodeQREncodingModeNumeric, GdPicture14.BarcodeQRErrorCorrectionLevel.BarcodeQRErrorCorrectionLevelH, Nothing, BarcodeFaktor, BarcodeDistLeft, BarcodeDistBottom, System.Drawing.Color.Black)
                    Next
                Else
                    Logging("Barcode on First Page oot every Page", System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Navigate to first page
                    ioPDF.SelectPage(1)
                    ioPDF.DrawBarcodeQrCode(barcodeValue, GdPicture14.BarcodeQREncodingMode.BarcodeQREncodingModeNumeric, GdPicture14.BarcodeQRErrorCorrectionLevel.BarcodeQRErrorCorrectionLevelH, Nothing, BarcodeFaktor, BarcodeDistLeft, BarcodeDistBottom, System.Drawing.Color.Black)
                End If
                ' Saving to the path the file was loaded from replaces the input file.
                ' CloseDocument then releases the document before the Using block ends.
                ioPDF.SaveToFile(FileToProcess)
                ioPDF.CloseDocument()
            End Using
            Logging("Stamped:" & FileToProcess, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch oException As Exception
            Logging("Error stampBarcode Document: " & oException.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Scans each page of a .tif or .tiff file for Code 128 and Code 39 barcodes and joins all
    ''' values into one string separated by "; ". The function has no As clause, so the string is
    ''' returned as Object. For any other extension the result is "". After an exception, the result
    ''' is whatever had been collected before the failure.
    ''' </summary>
    Private Function ReadBarcodesFromTiff(FullFileName As String)
        Dim barcodeResult As String = ""
        Try
            ' Both sides are lowercased, so ".TIF" and ".Tiff" also match.
            If Path.GetExtension(FullFileName).ToLower = ".tiff" Or Path.GetExtension(FullFileName).ToLower = ".tif" Then
                ' The returned integer is the image handle that every later imaging call uses. It
                ' is closed and released after the page loop.
                Dim MultiPageTifFile As Integer = oGdPictureImaging.TiffCreateMultiPageFromFile(FullFileName)
                Dim PageCount As Integer = oGdPictureImaging.GetPageCount(MultiPageTifFile)
                Logging("PageCount: " & PageCount & " of ", System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ' Or combines the two reader-type flags, so a single scan per page looks for both
                ' symbologies.
                Dim barcodeTypes As GdPicture14.Barcode1DReaderType = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode128 Or GdPicture14.Barcode1DReaderType.Barcode1DReaderCode39
                For i As Integer = 1 To PageCount
                    oGdPictureImaging.SelectPage(MultiPageTifFile, i)
                    Dim status As GdPicture14.GdPictureStatus = oGdPictureImaging.Barcode1DReaderDoScan(MultiPageTifFile, GdPicture14.Barcode1DReaderScanMode.BestSpeed, barcodeTypes, False, 1)
                    If status = GdPicture14.GdPictureStatus.OK Then
                        ' Example: page 1 has values A and B, and page 2 has C. Page 1 adds "A; "
                        ' in the inner loop, then "B". Page 2 first adds "; ", its inner loop runs
                        ' zero times, then it adds "C". The result is "A; B; C".
                        If i > 1 Then
                            barcodeResult &= "; "
                        End If
                        ' Barcode indices are 1-based. Every value except the last gets a trailing
                        ' "; ", and the last one is appended on the next line without a separator.
                        For a As Integer = 1 To oGdPictureImaging.Barcode1DReaderGetBarcodeCount - 1
                            barcodeResult &= oGdPictureImaging.Barcode1DReaderGetBarcodeValue(a) & "; "
                        Next
                        barcodeResult &= oGdPictureImaging.Barcode1DReaderGetBarcodeValue(oGdPictureImaging.Barcode1DReaderGetBarcodeCount)
                    Else
                        ' No barcode detected.
                    End If
                Next
                ' The multi-page file is closed before its image handle is released.
                oGdPictureImaging.TiffCloseMultiPageFile(MultiPageTifFile)
                oGdPictureImaging.ReleaseGdPictureImage(MultiPageTifFile)
                Logging("Barcode Tiff Done", System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Else
                Logging("Not a tiff: " & Path.GetExtension(FullFileName).ToLower, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch oException As Exception
            Logging("Error ReadBarcodeTiff: " & oException.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return barcodeResult
    End Function
    ''' <summary>
    ''' Logs in to Google Drive with the class-level credentials and makes sure the folder part of
    ''' TargetPath exists. It then uploads FileToProcess under TargetPath. If VersionIfExists is
    ''' True and a file of that name is already present, it uploads under a timestamped name
    ''' instead. Nothing is returned; the outcome appears only in the log via ResultMessage.
    ''' </summary>
    Private Sub UploadToGoogleDrive(FileToProcess As String, TargetPath As String, VersionIfExists As Boolean)
        Try
            Logging("Start Processing: " & FileToProcess, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim driveService = New GoogleDriveService()
            Logging("GDrive_Username:" & GDrive_Username, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The client key is never written to the log. Only "***" is logged when it is set, and
            ' "" when it is empty.
            Logging("GDrive_Clientkey: " & If(String.IsNullOrEmpty(GDrive_Clientkey), "", "***"), System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Logging("GDrive_ApplicationName: " & GDrive_ApplicationName, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' Wait blocks until the login finishes, because every later driveService call expects
            ' an authenticated service.
            driveService.CreateDriveServiceAsyn(GDrive_ClientID, GDrive_Clientkey, GDrive_ApplicationName, GDrive_Username).Wait()
            Logging("End Login to GDrive-Account:" & GDrive_Username, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim resultoptr As New pelvozo.logging.OperationalResult(Of Boolean)
            ' Only the directory part of TargetPath is checked. An empty string means the folder
            ' was not found. .Result blocks the same way Wait does above.
            Dim folderexists As String = driveService.FolderExist(Path.GetDirectoryName(TargetPath)).Result

            If String.IsNullOrEmpty(folderexists) Then
                driveService.CreateFoldersWithChildern(Path.GetDirectoryName(TargetPath))
                Logging("Create Directory:" & TargetPath, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ' driveService.FolderId is read only after the folder check and creation calls, so
                ' those calls must keep coming first.
                If driveService.FileInDriveExist(Path.GetFileName(TargetPath), driveService.FolderId).Result Then
                    If VersionIfExists Then
                        ' The local time in yyyy-MM-dd_HH-mm-ss form becomes the suffix of the
                        ' versioned file name.
                        Dim myTime As String = Convert.ToString(Now.ToString("yyyy-MM-dd_HH-mm-ss"))
                        ' The versioned name is rebuilt from TargetPath's directory, base name,
                        ' "_", the timestamp and the extension, using "\" as separator. For
                        ' example, Docs\inv.pdf becomes Docs\inv_<timestamp>.pdf.
                        resultoptr = driveService.UploadFileToFolder(FileToProcess, driveService.FolderId, Path.GetDirectoryName(TargetPath) & "\" & Path.GetFileNameWithoutExtension(TargetPath) & "_" & myTime & Path.GetExtension(TargetPath), False, Nothing)
                        Logging("Uploaded " & FileToProcess & " to " & resultoptr.ResultMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Else
                        resultoptr = driveService.UploadFileToFolder(FileToProcess, driveService.FolderId, TargetPath, False, Nothing)
                        Logging("Uploaded " & FileToProcess & " to " & resultoptr.ResultMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                Else
                    resultoptr = driveService.UploadFileToFolder(FileToProcess, driveService.FolderId, TargetPath, False, Nothing)
                    Logging("Uploaded " & FileToProcess & " to " & resultoptr.ResultMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Else
                ' The folder already exists, so this takes the same exists/version decisions as
                ' the branch above, without creating anything.
                If driveService.FileInDriveExist(Path.GetFileName(TargetPath), driveService.FolderId).Result Then
                    If VersionIfExists Then
                        Dim myTime As String = Convert.ToString(Now.ToString("yyyy-MM-dd_HH-mm-ss"))
                        resultoptr = driveService.UploadFileToFolder(FileToProcess, driveService.FolderId, Path.GetDirectoryName(TargetPath) & "\" & Path.GetFileNameWithoutExtension(TargetPath) & "_" & myTime & Path.GetExtension(TargetPath), False, Nothing)
                        Logging("Uploaded " & FileToProcess & " to " & resultoptr.ResultMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Else
                        resultoptr = driveService.UploadFileToFolder(FileToProcess, driveService.FolderId, TargetPath, False, Nothing)
                        Logging("Uploaded " & FileToProcess & " to " & resultoptr.ResultMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                Else
                    resultoptr = driveService.UploadFileToFolder(FileToProcess, driveService.FolderId, TargetPath, False, Nothing)
                    Logging("Uploaded " & FileToProcess & " to " & resultoptr.ResultMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            End If
            driveService = Nothing
        Catch ex As Exception
            Logging("Error: " & ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves placeholders in the SharePoint address, user e-mail and folder settings, then
    ''' connects. If the folder part of TargetFilename is missing, it creates it. FileToProcess is
    ''' then uploaded to TargetPath\TargetFilename, with a timestamped alternative name when the
    ''' file exists and SharePoint_NewVersionIfExists is set. The returned OperationalResult is the
    ''' upload's result. It is a new, unfilled instance when no upload ran or an exception occurred.
    ''' </summary>
    Private Function UploadToSharePoint(FileToProcess As String, TargetPath As String, TargetFilename As String, VersionIfExists As Boolean, Overwrite As Boolean) As pelvozo.logging.OperationalResult(Of String)
        Dim oOperationalResult As New pelvozo.logging.OperationalResult(Of String)()
        Try
            Logging($"Create SharepointService {SharePoint_uri}, {SharePoint_useremail}, {SharePoint_Folder}", System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' ExchangeVariables fills placeholders from the barcode values BC1–BC7, the network
            ' user name, _Meta1 to _Meta15 and the original mail sender, receiver and subject. All
            ' other slots get "". The same argument list is used for the e-mail and folder
            ' settings below.
            Dim SharePoint_uriX As String = ExchangeVariables(SharePoint_uri, BC1Value, BC2Value, BC3Value, BC4Value, BC5Value, BC6Value, BC7Value, "", "", "", "", "", "", "", XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString, _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString, _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString, "", "", "", "", "", "", "", "", MailOriginalSender, MailOriginalReceiver, MailOriginalSubject, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            Dim SharePoint_useremailX As String = ExchangeVariables(SharePoint_useremail, BC1Value, BC2Value, BC3Value, BC4Value, BC5Value, BC6Value, BC7Value, "", "", "", "", "", "", "", XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString, _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString, _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString, "", "", "", "", "", "", "", "", MailOriginalSender, MailOriginalReceiver, MailOriginalSubject, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            Dim SharePoint_FolderX As String = ExchangeVariables(SharePoint_Folder, BC1Value, BC2Value, BC3Value, BC4Value, BC5Value, BC6Value, BC7Value, "", "", "", "", "", "", "", XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString, _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString, _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString, "", "", "", "", "", "", "", "", MailOriginalSender, MailOriginalReceiver, MailOriginalSubject, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            Logging($"Create SharepointService {SharePoint_uriX}, {SharePoint_useremailX}, {SharePoint_FolderX}", System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The password goes in as stored. Only the address, e-mail and folder pass through
            ' substitution, and the password is never logged.
            Dim oSharepointService As New garnodex.ITSComSharepoint.SharepointService2013(SharePoint_useremailX, SharePoint_userpass, SharePoint_uriX, SharePoint_FolderX)
            ' The check uses the directory part of TargetFilename, not TargetPath. A Result of ""
            ' means the folder is missing.
            Dim bexist = oSharepointService.FolderExist(Path.GetDirectoryName(TargetFilename))
            If bexist.Result = "" Then
                Dim bCreated = oSharepointService.CreateFoldersWithChildern(Path.GetDirectoryName(TargetFilename))
                ' If folder creation does not report success, no upload happens and the method
                ' returns the empty result created at the start.
                If bCreated.Success Then
                    If oSharepointService.FileInDriveExist(TargetFilename).Result Then
                        ' The choice between the same name and a timestamped name is made by the
                        ' class-level SharePoint_NewVersionIfExists setting.
                        If SharePoint_NewVersionIfExists Then
                            Dim myTime As String = Convert.ToString(Now.ToString("yyyy-MM-dd_HH-mm-ss"))
                            ' The last argument is the alternative file name: base name, "_", the
                            ' local time in yyyy-MM-dd_HH-mm-ss form, and the original extension.
                            ' For example, inv.pdf becomes inv_<timestamp>.pdf.
                            oOperationalResult = oSharepointService.UploadFileToFolder(FileToProcess, TargetPath & "\" & TargetFilename, True, Path.GetFileNameWithoutExtension(TargetFilename) & "_" & myTime & Path.GetExtension(TargetFilename))
                        Else
                            oOperationalResult = oSharepointService.UploadFileToFolder(FileToProcess, TargetPath & "\" & TargetFilename, True, Nothing)
                        End If
                    Else
                        oOperationalResult = oSharepointService.UploadFileToFolder(FileToProcess, TargetPath & "\" & TargetFilename, False, Nothing)
                    End If
                End If
            Else
                ' The folder already exists. The file-exists and version decisions repeat those
                ' above, but with the third argument set differently for the versioned upload.
                If oSharepointService.FileInDriveExist(TargetFilename).Result Then
                    If SharePoint_NewVersionIfExists Then
                        Dim myTime As String = Convert.ToString(Now.ToString("yyyy-MM-dd_HH-mm-ss"))
                        oOperationalResult = oSharepointService.UploadFileToFolder(FileToProcess, TargetPath & "\" & TargetFilename, False, Path.GetFileNameWithoutExtension(TargetFilename) & "_" & myTime & Path.GetExtension(TargetFilename))
                    Else
                        oOperationalResult = oSharepointService.UploadFileToFolder(FileToProcess, TargetPath & "\" & TargetFilename, True, Nothing)
                    End If
                Else
                    oOperationalResult = oSharepointService.UploadFileToFolder(FileToProcess, TargetPath & "\" & TargetFilename, False, Nothing)
                End If
            End If
            oSharepointService = Nothing
        Catch oException As Exception
            Logging("Error CopySubworkflowSharepoint: " & oException.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        ' Because oOperationalResult is created before the Try, this always returns an object,
        ' never Nothing.
        Return oOperationalResult
    End Function

End Class
