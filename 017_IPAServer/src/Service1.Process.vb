' Each temp-folder job runs from its pointer file to its output. StartProcess scans TempPath and
' reads the original's path from the matching .tmp file. It loads that folder's configuration into
' shared fields, then dispatches by extension to ProcessPdfJob or ProcessTiffJob, which run the
' enabled steps and end in WriteBack. These methods pass state through class fields rather than
' arguments: SourceFileWhenProcessStarts, Org_Filename and Org_Filepath are set per file, and the
' BC1Value..BC7Value fields that ProcessTiffJob fills are read by HandToCloudOutputs when it calls
' ExchangeVariables. ConfigLoadFromDB must therefore succeed before any step runs, and files are
' handled one after another within a pass.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects

' The drivers that join the service's loops to its processing steps: the temp-folder job
' (StartProcess), the watch-folder handler, the mail intake of type A, the background loop, the
' placeholder exchange and the SMTP OAuth2 token refresh.
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "Temp folder job"

    ''' <summary>
    ''' Takes each file that ReadINWORKDATA_v6 copied into TempPath (with its pointer file
    ''' name.tmp holding the original path) through the steps that the configuration of the
    ''' original's folder switches on, and hands the result to WriteBack.
    ''' </summary>
    Public Sub StartProcess()
        ' GetFiles returns a snapshot, so files written during this loop are not visited in this
        ' pass. Examples are split parts and their pointers; any that are left in TempPath wait
        ' for the next call.
        For Each f As String In Directory.GetFiles(TempPath)
            Dim fileName As String = Path.GetFileName(f)
            Dim ext As String = Path.GetExtension(fileName).ToLower()
            ' The pointer shares the base name, so for scan.pdf it is TempPath\scan.tmp.
            Dim pointerFile As String = TempPath & "\" & Path.GetFileNameWithoutExtension(fileName) & ".tmp"
            ' Skips the pointer files themselves, files that have no pointer, and files that
            ' fileinuse reports as busy. A skipped file stays where it is and is checked again on
            ' the next call.
            If ext = ".tmp" OrElse Not File.Exists(pointerFile) OrElse fileinuse(f, 1) Then Continue For
            Try
                ' The three fields set here are read by later steps instead of being passed to
                ' them. Trim removes stray whitespace or line breaks from the pointer so the Path
                ' calls get a plain path.
                SourceFileWhenProcessStarts = File.ReadAllText(pointerFile).Trim()
                Org_Filename = Path.GetFileName(SourceFileWhenProcessStarts)
                Org_Filepath = Path.GetDirectoryName(SourceFileWhenProcessStarts)
                Logging("StartProcess: " & fileName & " from " & SourceFileWhenProcessStarts, "info", MethodBase.GetCurrentMethod().Name)

                ' Without a configuration the job is dropped: CleanUp runs for the file and its
                ' pointer is deleted. Because the file no longer has a pointer, the next scan
                ' skips it.
                If Not ConfigLoadFromDB(SourceFileWhenProcessStarts) Then
                    Logging("StartProcess: no configuration for " & SourceFileWhenProcessStarts, "error", MethodBase.GetCurrentMethod().Name)
                    CleanUp(fileName)
                    DeleteFileWithRetry(pointerFile)
                    Continue For
                End If

                ' The extension was lower-cased, so SCAN.PDF is a PDF job. Any other format goes
                ' to WriteBack as it is, with the upper-cased extension as its type, e.g. ".docx"
                ' becomes "DOCX".
                Select Case ext
                    Case ".pdf"
                        ProcessPdfJob(fileName)
                    Case ".tif", ".tiff"
                        ProcessTiffJob(fileName)
                    Case Else
                        Logging("StartProcess: format not processed: " & fileName, "info", MethodBase.GetCurrentMethod().Name)
                        WriteBack(fileName, ext.TrimStart("."c).ToUpper())
                End Select

                ' Source deletion and cleanup run only when the job method returns normally. If a
                ' step throws, the Catch skips them, so the file and its pointer remain and the
                ' next scan retries the job.
                If DeleteSource Then DeleteSourceFile(fileName, SourceFileWhenProcessStarts, "StartProcess")
                CleanUp(fileName)
                DeleteFileWithRetry(pointerFile)
            Catch ex As Exception
                ' A failure is logged for this file only, and the loop goes on with the next one.
                Logging("StartProcess: " & fileName & ": " & ex.Message, "error", MethodBase.GetCurrentMethod().Name)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' PDF: fixed page splitting, OCR, barcode stamp, PDF/A, then WriteBack of each part. The splitting
    ''' reads the original's path from TempPath\pdf\name.xml and writes one name_pNNNN.xml per part.
    ''' With barcode separation the original becomes a TIFF in its own folder (barcodes are read on
    ''' TIFF pages) and comes back through the queue as a TIFF job.
    ''' </summary>
    Public Sub ProcessPdfJob(fileName As String)
        Dim full As String = TempPath & "\" & fileName
        Dim baseName As String = Path.GetFileNameWithoutExtension(fileName)
        Dim parts As New List(Of String)

        ' Barcode separation overrides every other PDF step: after the TIFF conversion the method
        ' returns without splitting, OCR or WriteBack. StartProcess still runs its source deletion
        ' and cleanup afterwards.
        If BarcodeSplitting Then
            ConvertUPFRONTToTiff_v6(SourceFileWhenProcessStarts, fileName)
            Return
        End If

        ' The splitter is given the original's path through TempPath\pdf\<base>.xml, which is
        ' written first. For example, scan.pdf gets scan.xml holding the source path.
        If FixedPageSplitting Then
            Directory.CreateDirectory(TempPath & "\pdf")
            File.WriteAllText(TempPath & "\pdf\" & baseName & ".xml", SourceFileWhenProcessStarts)
            FixedPageSplittingPDFSub(fileName)
            ' Parts are collected as <base>_p*.pdf in TempPath. Because the page numbers are
            ' zero-padded, sorting by name keeps _p0001 before _p0002.
            For Each p In Directory.GetFiles(TempPath, baseName & "_p*.pdf").OrderBy(Function(x) x)
                ' Every part gets its own .tmp pointer like a normal job. If the splitter wrote a
                ' per-part XML, it is copied over (replacing any existing pointer) and then
                ' deleted; otherwise the original's path is written.
                Dim partXml As String = TempPath & "\pdf\" & Path.GetFileNameWithoutExtension(p) & ".xml"
                If File.Exists(partXml) Then
                    File.Copy(partXml, TempPath & "\" & Path.GetFileNameWithoutExtension(p) & ".tmp", True)
                    DeleteFileWithRetry(partXml)
                Else
                    File.WriteAllText(TempPath & "\" & Path.GetFileNameWithoutExtension(p) & ".tmp", SourceFileWhenProcessStarts)
                End If
                parts.Add(p)
            Next
            ' The splitter's input XML is removed only after every part has its pointer.
            DeleteFileWithRetry(TempPath & "\pdf\" & baseName & ".xml")
        End If
        ' Without splitting, or when the splitter left no matching parts, the whole file is the
        ' only part.
        If parts.Count = 0 Then parts.Add(full)

        ' Each part goes through the steps in a fixed order: OCR, then barcode stamp, then PDF/A,
        ' then cloud upload, and WriteBack comes last.
        For Each part In parts
            If ocrActive Then OCR_PDF(part)
            ' The stamp factor is text. Val reads its leading number and CInt rounds half to even,
            ' so "1.5" gives 2, "2.5" gives 2, and text without a number gives 0.
            If AddBarcodeStamp Then AddBarcodeStampSub(part, AddBarcodeStampValue, AddBarcodeStampEveryPage, AddBarcodeStampDistLeft, AddBarcodeStampDistTop, CInt(Val(AddBarcodeStampFaktor)))
            If MakePDFA Then ConvertToPdfA(part)
            HandToCloudOutputs(part)
            WriteBack(Path.GetFileName(part), "PDF")
            ' Only split parts are cleaned up here. The whole file and its pointer are cleaned up
            ' by StartProcess after this method returns.
            If part <> full Then
                CleanUp(Path.GetFileName(part))
                DeleteFileWithRetry(TempPath & "\" & Path.GetFileNameWithoutExtension(part) & ".tmp")
            End If
        Next
    End Sub

    ''' <summary>TIFF: barcode separation, barcode values, then OCR (or image-only PDF) and WriteBack.</summary>
    Public Sub ProcessTiffJob(fileName As String)
        ' If the whole file is still in TempPath after splitting, it is processed below as one
        ' document.
        If BarcodeSplitting Then
            SplitTiffByBarcode(fileName)
            ' Split: the parts wait in TempPath under their own names and the whole file is gone.
            If Not File.Exists(TempPath & "\" & fileName) Then Return
        End If
        ' Zones 1 to 7 are read in turn. The BC fields are overwritten for each TIFF job, so they
        ' keep the last job's values until the next one sets them.
        For bc As Integer = 1 To 7
            Dim value As String = CStr(BC_Sub_v6(fileName, bc))
            Select Case bc
                Case 1 : BC1Value = value
                Case 2 : BC2Value = value
                Case 3 : BC3Value = value
                Case 4 : BC4Value = value
                Case 5 : BC5Value = value
                Case 6 : BC6Value = value
                Case 7 : BC7Value = value
            End Select
        Next
        ' Both branches get the full path, and either way the job then goes to WriteBack as a PDF.
        If ocrActive Then
            OCR_TIF(TempPath & "\" & fileName)
        Else
            NO_OCR_TIF(TempPath & "\" & fileName)
        End If
        WriteBack(fileName, "PDF")
    End Sub

    ''' <summary>
    ''' The cloud outputs the folder's configuration switches on get the finished file before WriteBack
    ''' moves it on: FTP/FTPS/SFTP (UploadFile), Dropbox (UploadToDropBox), SharePoint (UploadToSharePoint).
    ''' File and folder names may hold the placeholders of ExchangeVariables.
    ''' </summary>
    Private Sub HandToCloudOutputs(file As String)
        Dim ext As String = Path.GetExtension(file)
        ' The base name comes from the original file when its name is known. A split part such as
        ' Invoice_p0001.pdf whose original is Invoice.pdf is therefore uploaded as "Invoice"
        ' unless a pattern sets another name.
        Dim baseName As String = Path.GetFileNameWithoutExtension(If(String.IsNullOrEmpty(Org_Filename), file, Org_Filename))
        ' named returns the fallback for an empty pattern and otherwise the filled-in pattern. For
        ' example, "<barcode1>_<TheFilename>" with BC1Value "4711" and base "Invoice" gives
        ' "4711_Invoice".
        Dim named = Function(pattern As String, fallback As String) If(String.IsNullOrEmpty(pattern), fallback,
            ExchangeVariables(pattern, BC1Value, BC2Value, BC3Value, BC4Value, BC5Value, BC6Value, BC7Value, TheFilename:=baseName, Org_Filename:=Org_Filename))
        If ftp_enabled Then
            ' Base folder and resolved folder name are joined with no separator added, so any
            ' separator between them must already be in one of the two values. Only the FTP result
            ' messages are logged.
            Dim r = UploadFile(file, named(ftp_filename, baseName) & ext, ftp_Basefolder & named(ftp_foldername, ""), False, ftp_OverwriteIfExists)
            Logging("FTP upload of " & file & ": " & String.Join(" / ", r.ResultMessages), "info", MethodBase.GetCurrentMethod().Name)
        End If
        ' Folder and file are joined with a backslash, so an empty folder pattern gives a path
        ' that starts with "\".
        If Dropbox_enabled Then UploadToDropBox(file, named(Dropbox_foldername, "") & "\" & named(Dropbox_filename, baseName) & ext, Dropbox_OverwriteIfExists, Dropbox_NewVersionIfExists)
        If SharePoint_enabled Then UploadToSharePoint(file, named(SharePoint_foldername, ""), named(SharePoint_foldername, "") & "\" & named(SharePoint_filename, baseName) & ext, SharePoint_NewVersionIfExists, SharePoint_OverwriteIfExists)
    End Sub

#End Region

#Region "Watch folder, mail, background"

    ''' <summary>Created/Renamed handler of the root folder watcher (WatchForPictures).</summary>
    Private Sub OnCreated_v6(sender As Object, e As FileSystemEventArgs)
        ' Created and Renamed also fire for folders. These are ignored, so only files reach
        ' ProcessWatchfolderFile.
        If Directory.Exists(e.FullPath) Then Return
        ProcessWatchfolderFile(e, "")
    End Sub

    ''' <summary>Mail intake of a type-A mailbox (ReadMailDATA_v6): IMAP or Office 365 with the filter.</summary>
    Private Function ProcessEmailAsync(E As Email_AltObject) As Task(Of OperationalResult(Of String))
        ' Returns ReadFromMail's task directly, without awaiting it here.
        Return ReadFromMail(E)
    End Function

    ''' <summary>Background loop of the master server: resends the files that Tocco refused.</summary>
    Private Sub RunBackgroundWorkAsync(state As Object)
        WatchToccoFolder()
    End Sub

    ''' <summary>Renews the Office 365 token of the SMTP account (smtpConfig OAuth2) when it is missing or expired.</summary>
    Private Async Function ProcessPendingAsync() As Task
        ' The token is renewed five minutes before it expires: one that expires at 10:00 UTC is
        ' replaced from 09:55 on. A missing result always leads to a connect.
        If SmtpAuthResult IsNot Nothing AndAlso SmtpAuthResult.ExpiresOn > DateTimeOffset.UtcNow.AddMinutes(5) Then Return
        ' The folder of the token cache file is created before Connect is called. AppPath is
        ' joined directly, so it must end with a separator.
        Directory.CreateDirectory(AppPath & "tokens\smtp")
        SmtpAuthResult = Await pelvozo.OAuth.Office365.Connect(SmtpO365OAuth2Object.clientID, AppPath & "tokens\smtp\.json")
        ' If Connect returns Nothing, SmtpAuthResult becomes Nothing and the object keeps its old
        ' token and username, so the next call tries again.
        If SmtpAuthResult IsNot Nothing Then
            SmtpO365OAuth2Object.token = SmtpAuthResult.AccessToken
            SmtpO365OAuth2Object.username = SmtpAuthResult.Account.Username
        End If
    End Function

#End Region

#Region "Helpers"

    ''' <summary>A file name without the characters a file system refuses.</summary>
    Private Function GetSafeFileName(name As String) As String
        ' Null or empty names become "_", so callers always get a non-empty name.
        If String.IsNullOrEmpty(name) Then Return "_"
        ' The explicit list adds characters that GetInvalidFileNameChars does not return on every
        ' platform. On Unix, for example, it gives only NUL and '/', so ':' and '*' would
        ' otherwise pass.
        Dim invalid = Path.GetInvalidFileNameChars().Concat({"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}).ToArray()
        Dim chars = name.Select(Function(ch) If(invalid.Contains(ch), "_"c, ch)).ToArray()
        ' Replacement happens before trimming. For example, "a:b?. " becomes "a_b_. ", then
        ' "a_b_." and finally "a_b_"; a name made only of dots ends up empty and is returned as
        ' "_".
        Dim safe As String = New String(chars).Trim().TrimEnd("."c)
        Return If(safe = "", "_", safe)
    End Function

    ''' <summary>File extension for a MIME type ("application/pdf" → ".pdf"); ".bin" where unknown.</summary>
    Private Function GetExtensionForContentType(contentType As String) As String
        ' Only the media type before any ';' counts, and case is ignored, so "Application/PDF;
        ' name=x.pdf" gives ".pdf". Nothing is treated as an empty string and gives ".bin".
        Select Case If(contentType, "").Split(";"c)(0).Trim().ToLowerInvariant()
            Case "application/pdf" : Return ".pdf"
            Case "image/tiff" : Return ".tif"
            Case "image/jpeg", "image/jpg" : Return ".jpg"
            Case "image/png" : Return ".png"
            Case "image/gif" : Return ".gif"
            Case "image/bmp" : Return ".bmp"
            Case "text/plain" : Return ".txt"
            Case "text/html" : Return ".htm"
            Case "text/xml", "application/xml" : Return ".xml"
            Case "message/rfc822" : Return ".eml"
            Case "application/vnd.ms-outlook" : Return ".msg"
            Case "application/msword" : Return ".doc"
            Case "application/vnd.openxmlformats-officedocument.wordprocessingml.document" : Return ".docx"
            Case "application/vnd.ms-excel" : Return ".xls"
            Case "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet" : Return ".xlsx"
            Case "application/rtf", "text/rtf" : Return ".rtf"
            Case "application/zip" : Return ".zip"
            Case Else : Return ".bin"
        End Select
    End Function

    ''' <summary>Settings of an INI file beside a launcher (TryLoadNearestConfig): the [IPA_Server] keys of ConfigLoadStartIni.</summary>
    Private Sub ConfigLoad(iniFile As String, logSettings As Boolean)
        ' Only three keys are read. An empty result leaves the current setting as it is, so this
        ' file overrides earlier settings key by key.
        Dim ini As New iniFileClass.INIDatei With {.Pfad = iniFile}
        Dim v As String = ini.WertLesen("IPA_Server", "RootFolderToWatch", "", 1024)
        If v <> "" Then RootFolderToWatch = v
        v = ini.WertLesen("IPA_Server", "fileFilterOCR", "", 1024)
        If v <> "" Then fileFilterOCR = v
        v = ini.WertLesen("IPA_Server", "sleeptime", "", 1024)
        ' CInt throws on text such as "5s". The exception leaves this method with the first two
        ' keys already applied and sleeptime unchanged.
        If v <> "" Then sleeptime = CInt(v)
        If logSettings Then Logging("ConfigLoad: " & iniFile, "info", MethodBase.GetCurrentMethod().Name)
    End Sub

    ''' <summary>
    ''' Replaces the placeholders &lt;name&gt; in str (name as in ChangeableVariablesInExchangeVariables,
    ''' case-insensitive, and &lt;guid&gt;) with the values passed; the arguments come in the order of that class.
    ''' </summary>
    Public Function ExchangeVariables(str As String,
            Optional barcode1 As String = "", Optional barcode2 As String = "", Optional barcode3 As String = "", Optional barcode4 As String = "",
            Optional barcode5 As String = "", Optional barcode6 As String = "", Optional barcode7 As String = "",
            Optional TheFilename As String = "", Optional TheFilepath As String = "", Optional pagesInPDF As String = "",
            Optional folderCounter As String = "", Optional mainCounter As String = "", Optional totalpageCounter As String = "",
            Optional LoggedInUser As String = "",
            Optional Meta1 As String = "", Optional Meta2 As String = "", Optional Meta3 As String = "", Optional Meta4 As String = "", Optional Meta5 As String = "",
            Optional Meta6 As String = "", Optional Meta7 As String = "", Optional Meta8 As String = "", Optional Meta9 As String = "", Optional Meta10 As String = "",
            Optional Meta11 As String = "", Optional Meta12 As String = "", Optional Meta13 As String = "", Optional Meta14 As String = "", Optional Meta15 As String = "",
            Optional LDAProot As String = "",
            Optional TextExtract1 As String = "", Optional TextExtract2 As String = "", Optional TextExtract3 As String = "", Optional TextExtract4 As String = "",
            Optional TextExtract5 As String = "", Optional TextExtract6 As String = "", Optional TextExtract7 As String = "",
            Optional Org_Filename As String = "",
            Optional EMailOriginalSender As String = "", Optional EMailOriginalReceiver As String = "", Optional EMailOriginalSubject As String = "",
            Optional TextExtractZone1 As String = "", Optional TextExtractZone2 As String = "", Optional TextExtractZone3 As String = "", Optional TextExtractZone4 As String = "",
            Optional TextExtractZone5 As String = "", Optional TextExtractZone6 As String = "", Optional TextExtractZone7 As String = "",
            Optional TMVar1 As String = "", Optional TMVar2 As String = "", Optional TMVar3 As String = "", Optional TMVar4 As String = "",
            Optional TMVar5 As String = "", Optional TMVar6 As String = "", Optional TMVar7 As String = "",
            Optional TMName As String = "", Optional TMAnker1 As String = "", Optional TMAnker2 As String = "",
            Optional DataMatrixBarcodeOnLastPage As String = "", Optional AllBarcodesInDocument As String = "", Optional Org_Filepath As String = "",
            Optional extra As String = "") As String
        ' Null or empty input is returned as it is, so Nothing stays Nothing.
        If String.IsNullOrEmpty(str) Then Return str
        ' Keys ignore case, so <BARCODE1> and <barcode1> both resolve. The guid entry comes from
        ' the member of that name in scope, not from an argument.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"barcode1", barcode1}, {"barcode2", barcode2}, {"barcode3", barcode3}, {"barcode4", barcode4}, {"barcode5", barcode5}, {"barcode6", barcode6}, {"barcode7", barcode7},
            {"TheFilename", TheFilename}, {"TheFilepath", TheFilepath}, {"pagesInPDF", pagesInPDF}, {"folderCounter", folderCounter}, {"mainCounter", mainCounter},
            {"totalpageCounter", totalpageCounter}, {"LoggedInUser", LoggedInUser},
            {"Meta1", Meta1}, {"Meta2", Meta2}, {"Meta3", Meta3}, {"Meta4", Meta4}, {"Meta5", Meta5}, {"Meta6", Meta6}, {"Meta7", Meta7}, {"Meta8", Meta8},
            {"Meta9", Meta9}, {"Meta10", Meta10}, {"Meta11", Meta11}, {"Meta12", Meta12}, {"Meta13", Meta13}, {"Meta14", Meta14}, {"Meta15", Meta15},
            {"LDAProot", LDAProot},
            {"TextExtract1", TextExtract1}, {"TextExtract2", TextExtract2}, {"TextExtract3", TextExtract3}, {"TextExtract4", TextExtract4},
            {"TextExtract5", TextExtract5}, {"TextExtract6", TextExtract6}, {"TextExtract7", TextExtract7},
            {"Org_Filename", Org_Filename}, {"EMailOriginalSender", EMailOriginalSender}, {"EMailOriginalReceiver", EMailOriginalReceiver}, {"EMailOriginalSubject", EMailOriginalSubject},
            {"TextExtractZone1", TextExtractZone1}, {"TextExtractZone2", TextExtractZone2}, {"TextExtractZone3", TextExtractZone3}, {"TextExtractZone4", TextExtractZone4},
            {"TextExtractZone5", TextExtractZone5}, {"TextExtractZone6", TextExtractZone6}, {"TextExtractZone7", TextExtractZone7},
            {"TMVar1", TMVar1}, {"TMVar2", TMVar2}, {"TMVar3", TMVar3}, {"TMVar4", TMVar4}, {"TMVar5", TMVar5}, {"TMVar6", TMVar6}, {"TMVar7", TMVar7},
            {"TMName", TMName}, {"TMAnker1", TMAnker1}, {"TMAnker2", TMAnker2},
            {"DataMatrixBarcodeOnLastPage", DataMatrixBarcodeOnLastPage}, {"AllBarcodesInDocument", AllBarcodesInDocument}, {"Org_Filepath", Org_Filepath},
            {"guid", guid}}
        ' Only tags made of letters, digits and underscores match, and unknown tags stay
        ' unchanged. For example, "<x>_<barcode1>" with barcode1 "42" gives "<x>_42", and a value
        ' of Nothing is replaced by an empty string.
        Return System.Text.RegularExpressions.Regex.Replace(str, "<([A-Za-z_0-9]+)>",
            Function(m)
                Dim v As Object = Nothing
                If values.TryGetValue(m.Groups(1).Value, v) Then Return CStr(If(v, ""))
                Return m.Value
            End Function)
    End Function

#End Region

End Class
