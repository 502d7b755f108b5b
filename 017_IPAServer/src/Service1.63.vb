' Takes one file reported from a watched folder and, from the folder's configuration record and
' the file's extension, either uploads it as mail, converts it on the spot, sets it aside as
' unconvertible, or queues it as a process record. It skips finished PDFs, pauses and checks the
' file exists, looks up configuration under the LadeConfigsNach/ProzessLaeuft handshake, applies
' an extension filter, and lets a Select Case handle or dismiss most types. Survivors wait on a
' companion marker, pass per-type conversion branches, and are renamed and enqueued through
' IpaApi.AddProcessFile. ConfigListe, both flags, Me.guid, the _Meta fields and the SMTP settings
' are class state.
Imports System.IO
Imports System.ServiceProcess
Imports GdPicture14
Imports System.Reflection
Imports zalratec
Imports pelvozo
Imports pelvozo.encryption
Imports pelvozo.logging

Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' Handles a single watch-folder file. A non-empty _filePath takes precedence over the watcher
    ''' event, so the same routine can be driven without a FileSystemEventArgs. As an Async Sub it
    ''' cannot be awaited by callers, and everything before its one Await runs synchronously on the
    ''' caller's thread, including every Thread.Sleep below. Despite its name, the local Extension
    ''' holds a file name such as "scan.TIF" (or, from the event, the name relative to the watched
    ''' folder), and Path.GetExtension is applied to it wherever the real extension is needed.
    ''' </summary>
    Private Async Sub ProcessWatchfolderFile(_eventArgs As FileSystemEventArgs, _filePath As String)
        Dim fullPath As String = ""
        Dim Extension As String = ""
        ' With an explicit path the name is derived from it and _eventArgs is never read. Without
        ' one, FullPath and Name come from the watcher event, whose Name is relative to the
        ' watched folder and may therefore include a subfolder part.
        If _filePath <> "" Then
            fullPath = _filePath
            Extension = IO.Path.GetFileName(_filePath)
        Else
            fullPath = _eventArgs.FullPath
            Extension = _eventArgs.Name
        End If

        Try
            ' Finished PDFs are dropped immediately unless IgnorePDFfinishedFlag is set. The
            ' extension test runs on the lower-cased name, so "A.PDF" is treated like "a.pdf". If
            ' PDFAlreadyFinished throws, the error is only logged and the file continues into
            ' normal processing rather than being skipped.
            If Path.GetExtension(Extension.ToLower) = ".pdf" AndAlso PDFAlreadyFinished(fullPath) = True AndAlso IgnorePDFfinishedFlag = False Then
                Return
            End If
        Catch ex As Exception
            Logging("Watchfolder PDFalreadyfinished Error: " & ex.Message.ToString, "4", MethodBase.GetCurrentMethod().Name)
        End Try

        Try
            Logging("External", "7", MethodBase.GetCurrentMethod().Name)
            Logging("Neue Datei in Watchfolder erkannt: " & fullPath, "7", MethodBase.GetCurrentMethod().Name)

            ' The existence check that follows runs only after this pause of sleeptime
            ' milliseconds. A file that was removed or renamed during the pause therefore ends
            ' processing quietly with a log entry instead of an exception further down.
            System.Threading.Thread.Sleep(sleeptime)

            Logging("Datei wird geprüft:" & Extension, "7", MethodBase.GetCurrentMethod().Name)

            If IO.File.Exists(fullPath) = False Then
                Logging("Prüfung fehlgeschlagen, Datei:" & fullPath & " nicht da", "7", MethodBase.GetCurrentMethod().Name)
                Return
            End If

            Logging("Pruefe " & Extension, "7", MethodBase.GetCurrentMethod().Name)
            ' A name without an extension, for example a newly created directory, is logged and
            ' delayed by ten seconds, but there is no Return here. It continues into the
            ' configuration lookup and is normally dropped later by the filter gate or the Case
            ' Else branch.
            If Path.GetExtension(Extension) = "" Then
                Logging("Prüfung fehlgeschlagen, Datei:" & fullPath & " Patters nicht gefunden oder Verzeichnis", "7", MethodBase.GetCurrentMethod().Name)
                System.Threading.Thread.Sleep(10000)
            End If

            ' These defaults apply whenever no configuration record matches the folder. Note that
            ' deleteSource starts as True, so the unconvertible branch would delete the source
            ' unless a matching record says otherwise.
            Dim configFound As Boolean = False
            Dim createMetafile As Boolean = False
            Dim sapExportfile As Boolean = False
            Dim extractTextAsMetafile As Boolean = False
            Dim metafileExtension As String = ""
            Dim _text1 As String = ""
            Dim notConvertableFolder As String = ""
            Dim deleteSource As Boolean = True
            Dim alwaysMail As Boolean = False
            Dim scaleImageEnabled As Boolean = False
            Dim convertXmlToPdf As Boolean = False
            Dim folderPriority As String = ""
            Dim folderResponseDelay As Integer = 0
            Dim fileFilterOcr As String = ""
            Dim createBackup As Boolean = False
            ' This freshly created list is replaced by the reference to ConfigListe during the
            ' lookup below, so the initial instance is never filled or read.
            Dim configList As New List(Of ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject)

            Dim convertXmlDeleteXml As Boolean
            ' _lines is never initialised here and stays Nothing unless a matching configuration
            ' has a non-empty OCR filter. A Nothing value makes the filter gate after the lookup
            ' skip all further handling, so a file whose folder has no matching configuration is
            ' silently ignored.
            Dim _lines As String()
            Dim _arguments As Object()
            Dim _text2 As String
            Dim _flag As Boolean
            Dim _text3 As String
            ' Meaning of the anonymous locals as filled from the configuration:
            ' _floatValue1/_floatValue2 are the width and height thresholds,
            ' _floatValue3/_floatValue4 the width and height targets, _floatValue5 the resolution
            ' and _text4 the interpolation for ScaleImage. _text1 is the not-convertible
            ' notification address, _text2 the backup path, _flag and _text3 the
            ' move-after-process switch and target name.
            Dim _floatValue1, _floatValue2, _floatValue3, _floatValue4, _floatValue5 As Single
            Dim _text4 As String
            Dim _index As Integer

            Try
                ' Polls every 10 ms until LadeConfigsNach is False, then raises ProzessLaeuft
                ' while ConfigListe is being read. ProzessLaeuft is cleared right after this Try
                ' block, and because its Catch is empty the flag is cleared even when the lookup
                ' throws.
                Do While LadeConfigsNach
                    System.Threading.Thread.Sleep(10)
                Loop
                ProzessLaeuft = True

                ' configList now refers to the same List object as ConfigListe; nothing is copied,
                ' so the loops below iterate the shared list itself.
                configList = ConfigListe

                For Each config As ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject In configList
                    ' The first pass requires plain string equality between FolderToWatch and the
                    ' file's directory, with no normalisation of trailing separators. The first
                    ' record that matches wins because of the Exit For, and later records for the
                    ' same folder are never consulted.
                    If config.FolderToWatch = Path.GetDirectoryName(fullPath) Then
                        configFound = True
                        _text1 = config.FileFormatNotConvertableEmail
                        notConvertableFolder = config.FileFormatNotConvertableFolder
                        deleteSource = config.DeleteSource
                        alwaysMail = config.FileFormatNotConvertableAlwaysMail

                        scaleImageEnabled = config.ScaleImageEnabled

                        _floatValue1 = config.ScaleImageWidthThreshold
                        _floatValue3 = config.ScaleImageWidthTarget
                        _floatValue2 = config.ScaleImageHeightThreshold
                        _floatValue4 = config.ScaleImageHeightTarget
                        _text4 = config.ScaleImageInterpolation
                        _floatValue5 = config.ScaleImageResolution
                        convertXmlToPdf = config.ConvertXmlToPDF
                        convertXmlDeleteXml = config.ConvertXmlToPDFDeleteXml
                        folderPriority = config.FolderPriority
                        ' An empty FolderPriority becomes "1000000". The value stays a string
                        ' until it is passed through CInt when the process record is built and is
                        ' also used as the prefix of timestamped folder names.
                        If folderPriority = "" Then folderPriority = "1000000"
                        folderResponseDelay = config.FolderResponseDelay
                        fileFilterOcr = config.fileFilterOCR
                        If fileFilterOcr <> "" Then
                            ' The filter is lower-cased and split on commas without trimming. Each
                            ' entry is compared with Path.GetExtension, which includes the leading
                            ' dot. Example: ".pdf,.tif" gives {".pdf", ".tif"}, and "scan.TIF"
                            ' yields ".tif", which matches; an entry written as " .tif" or "tif"
                            ' would not match.
                            _lines = Split(fileFilterOcr.ToLower, ",")
                        Else
                            _lines = Nothing
                        End If
                        createMetafile = config.CreateMetafile
                        sapExportfile = config.SAPExportfile
                        extractTextAsMetafile = config.ExtractTextAsMetafile
                        metafileExtension = config.MetafileExtension
                        createBackup = config.CreateBackup
                        _text2 = config.BackupPath

                        _flag = config.InputMoveFileAfterProcess
                        _text3 = config.InputMoveFileAfterProcessName
                        Exit For

                    End If

                Next

                ' This second pass runs only when subfolders is True and the exact match failed.
                ' It compares the file's directory by prefix, so a record watching "C:\in" also
                ' serves a file in "C:\in\sub". Again the first matching record in list order is
                ' taken.
                If subfolders = True AndAlso configFound = False Then
                    For Each config As ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject In configList
                        If Path.GetDirectoryName(fullPath).StartsWith(config.FolderToWatch) Then
                            configFound = True
                            _text1 = config.FileFormatNotConvertableEmail
                            notConvertableFolder = config.FileFormatNotConvertableFolder
                            deleteSource = config.DeleteSource
                            alwaysMail = config.FileFormatNotConvertableAlwaysMail

                            scaleImageEnabled = config.ScaleImageEnabled

                            _floatValue1 = config.ScaleImageWidthThreshold
                            _floatValue3 = config.ScaleImageWidthTarget
                            _floatValue2 = config.ScaleImageHeightThreshold
                            _floatValue4 = config.ScaleImageHeightTarget
                            _text4 = config.ScaleImageInterpolation
                            _floatValue5 = config.ScaleImageResolution
                            convertXmlToPdf = config.ConvertXmlToPDF
                            convertXmlDeleteXml = config.ConvertXmlToPDFDeleteXml
                            folderPriority = config.FolderPriority
                            If folderPriority = "" Then folderPriority = "1000000"
                            folderResponseDelay = config.FolderResponseDelay
                            fileFilterOcr = config.fileFilterOCR
                            If fileFilterOcr <> "" Then
                                _lines = Split(fileFilterOcr.ToLower, ",")
                            Else
                                _lines = Nothing
                            End If
                            createMetafile = config.CreateMetafile
                            sapExportfile = config.SAPExportfile
                            extractTextAsMetafile = config.ExtractTextAsMetafile
                            metafileExtension = config.MetafileExtension
                            createBackup = config.CreateBackup
                            _text2 = config.BackupPath
                            _flag = config.InputMoveFileAfterProcess
                            _text3 = config.InputMoveFileAfterProcessName
                            Exit For

                        End If

                    Next
                    ' The catch-all record with FolderToWatch "ungebunden" is consulted only
                    ' inside the subfolders branch and only when the prefix pass also failed. With
                    ' subfolders False there is no fallback at all, and an unmatched folder keeps
                    ' the defaults declared above.
                    If configFound = False Then
                        For Each config As ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject In configList
                            If config.FolderToWatch = "ungebunden" Then
                                configFound = True
                                _text1 = config.FileFormatNotConvertableEmail
                                notConvertableFolder = config.FileFormatNotConvertableFolder
                                deleteSource = config.DeleteSource
                                alwaysMail = config.FileFormatNotConvertableAlwaysMail

                                scaleImageEnabled = config.ScaleImageEnabled

                                _floatValue1 = config.ScaleImageWidthThreshold
                                _floatValue3 = config.ScaleImageWidthTarget
                                _floatValue2 = config.ScaleImageHeightThreshold
                                _floatValue4 = config.ScaleImageHeightTarget
                                _text4 = config.ScaleImageInterpolation
                                _floatValue5 = config.ScaleImageResolution
                                convertXmlToPdf = config.ConvertXmlToPDF
                                convertXmlDeleteXml = config.ConvertXmlToPDFDeleteXml
                                folderPriority = config.FolderPriority
                                If folderPriority = "" Then folderPriority = "1000000"
                                folderResponseDelay = config.FolderResponseDelay
                                fileFilterOcr = config.fileFilterOCR
                                If fileFilterOcr <> "" Then
                                    _lines = Split(fileFilterOcr.ToLower, ",")
                                Else
                                    _lines = Nothing
                                End If
                                createMetafile = config.CreateMetafile
                                sapExportfile = config.SAPExportfile
                                extractTextAsMetafile = config.ExtractTextAsMetafile
                                metafileExtension = config.MetafileExtension
                                createBackup = config.CreateBackup
                                _text2 = config.BackupPath
                                _flag = config.InputMoveFileAfterProcess
                                _text3 = config.InputMoveFileAfterProcessName
                                Exit For

                            End If

                        Next

                    End If


                End If


            Catch ex As Exception
            End Try

            ' Cleared on both the normal path and after a swallowed lookup exception. Any
            ' assignments that completed before such an exception remain in effect.
            ProzessLaeuft = False


            ' Array.Find returns Nothing when no entry matches, and in VB a Nothing string
            ' compares equal to "", so the first operand is True for "no match". With And both
            ' sides are evaluated. The Then branch is empty, so processing continues only when
            ' _lines exists and either an entry matches the extension or the full path's extension
            ' equals the value decoded from 63171, the same value used below as the target
            ' extension when the convertXmlToPdf branch renames a file.
            If IsNothing(_lines) OrElse (Array.Find(_lines, Function(filter As String) filter = Path.GetExtension(Extension).ToLower) = "" And (Path.GetExtension(fullPath).ToLower <> StringDecoder.DecodeString("", 63171))) Then

            Else

                ' The extension is taken from the lower-cased name, and every Case compares
                ' against lower-case or decoded strings. Cases that end in Return finish the file
                ' here; cases that fall through continue with the marker waits after End Select.
                Dim ext As String = System.IO.Path.GetExtension(Extension.ToLower)
                Select Case ext
                    ' Mail files are moved into a temporary helper folder, a .msg is converted to
                    ' .eml, attachments are extracted, and the sender, recipients and subject are
                    ' read. The mail is then either stored through IpaApi with tag metadata
                    ' (direct attach) or copied to the configured final path. On success every
                    ' temporary copy is deleted.
                    Case ".msg", ".eml"
                        Dim istemail As Boolean = False

                        Dim folder4 As String = Nothing,
                            tagno4 As String = Nothing,
                            doctyp4 As String = Nothing,
                            currentTag41 As String = Nothing
                        Dim hasWFTs1 As Boolean = False
                        Dim aktuellerKunde As String = ""

                        Try
                            ' This lookup uses only exact folder equality, with no prefix or
                            ' catch-all fallback. A file that matched its configuration through
                            ' those fallbacks therefore keeps istemail False and an empty
                            ' aktuellerKunde, and the direct attach branch is not taken.
                            For Each config As ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject In configList
                                If config.FolderToWatch = Path.GetDirectoryName(fullPath) Then
                                    If config.DAenabled = True Then
                                        istemail = True
                                    End If

                                    aktuellerKunde = config.FinalStorePath

                                    ' DATags is split on commas. Example: "12~3~7" gives one part
                                    ' containing "~", so _arguments becomes {"12","3","7"} and
                                    ' folder4="12", tagno4="3", doctyp4="7". With
                                    ' "12~3~7,Betreff^x~" the first part supplies the same three
                                    ' values, and the second becomes currentTag41 after its last
                                    ' character is dropped, giving "Betreff^x".
                                    Dim kstags As String() = System.Text.RegularExpressions.Regex.Split(config.DATags, ",")
                                    If kstags.Count = 1 Then
                                        If config.DATags.Contains("~") Then
                                            _arguments = config.DATags.Split("~")
                                        ElseIf config.DATags.Contains(",") Then
                                            If Not config.DATags.Contains("~") Then
                                                _arguments = config.DATags.Split(",")
                                            End If
                                        End If
                                    Else
                                        _arguments = kstags(0).Split("~")
                                    End If

                                    ' Exactly three tilde-separated parts are needed. Otherwise
                                    ' folder4, tagno4 and doctyp4 remain Nothing and are passed to
                                    ' the store call as such.
                                    If _arguments IsNot Nothing AndAlso _arguments.Length = 3 Then
                                        folder4 = CStr(_arguments(0))
                                        tagno4 = CStr(_arguments(1))
                                        doctyp4 = CStr(_arguments(2))
                                    End If

                                    If kstags.Count >= 2 AndAlso Not String.IsNullOrEmpty(kstags(1)) Then
                                        currentTag41 = kstags(1).Substring(0, kstags(1).Length - 1)
                                        If System.Text.RegularExpressions.Regex.IsMatch(currentTag41, ",$") Then
                                            currentTag41 = ""
                                        End If
                                    End If

                                    Exit For
                                End If
                            Next

                            Try
                                ' Me.guid is an instance field, so every concurrent invocation on
                                ' this service object writes the same field. It is reset to ""
                                ' only on the successful path just before Return, not when the
                                ' surrounding Try catches an exception.
                                Me.guid = System.Guid.NewGuid.ToString
                            Catch ex As Exception
                                Me.guid = ""
                            End Try


                            ' The helper folder lives under the system temp path. An older file
                            ' with the same name is deleted first so that File.Move cannot fail on
                            ' an existing target. After the move the file is no longer in the
                            ' watched folder, which is why later existence checks on fullPath
                            ' usually find nothing.
                            Dim BasePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, "IPA_Helpers")
                            If Not Directory.Exists(BasePath) Then Directory.CreateDirectory(BasePath)

                            Dim originalFileName As String = IO.Path.GetFileName(fullPath)
                            Dim fullMSGpathname As String = System.IO.Path.Combine(BasePath, originalFileName)

                            If File.Exists(fullMSGpathname) Then
                                File.Delete(fullMSGpathname)
                            End If

                            System.IO.File.Move(fullPath, fullMSGpathname)
                            Dim emlPathname As String = fullMSGpathname

                            Dim EmbeddedEMLFiles As List(Of String) = Nothing

                            ' For .msg files, ConvertMsgToEml returns the path of the converted
                            ' copy, and attachments are taken from that .eml. An .eml is used as
                            ' it is. Either way, EmbeddedEMLFiles lists the attachment files saved
                            ' into the helper folder, which are uploaded or deleted later.
                            If System.IO.Path.GetExtension(fullMSGpathname).ToLowerInvariant() = ".msg" Then
                                emlPathname = ConvertMsgToEml(fullMSGpathname, Nothing, True)
                                EmbeddedEMLFiles = SaveAttachmentsUniqueFromEml_Limilabs(emlPathname, BasePath, False)
                            Else
                                EmbeddedEMLFiles = SaveAttachmentsUniqueFromEml_Limilabs(emlPathname, BasePath, False)
                            End If

                            Dim mailBuilder = New Limilabs.Mail.MailBuilder()
                            Dim fileContent As Byte() = IO.File.ReadAllBytes(emlPathname)
                            ' The whole file is read into memory and parsed by the Limilabs
                            ' MailBuilder; the resulting IMail supplies the header values used as
                            ' metadata.
                            Dim mail As Limilabs.Mail.IMail = mailBuilder.CreateFromEml(fileContent)

                            Dim Absender As String = ""
                            ' The Sender header is preferred, and the first From mailbox is used
                            ' only when Sender is absent. For either source the address is taken,
                            ' or the display name when the address is empty or whitespace. If
                            ' neither header is present, Absender stays "".
                            Dim senderAddress As Limilabs.Mail.Headers.MailBox = mail.Sender

                            If senderAddress Is Nothing AndAlso mail.From IsNot Nothing AndAlso mail.From.Count > 0 Then
                                senderAddress = mail.From(0)
                            End If

                            If senderAddress IsNot Nothing Then
                                Dim senderEmailAddress As String = senderAddress.Address
                                Dim senderDisplayName As String = senderAddress.Name
                                Absender = If(String.IsNullOrWhiteSpace(senderEmailAddress), senderDisplayName, senderEmailAddress)
                            End If


                            Dim Empfaenger As String = ""
                            If mail.To IsNot Nothing AndAlso mail.To.Count > 0 Then
                                Dim recipientList As New List(Of String)()
                                For Each toAddress As Limilabs.Mail.Headers.MailAddress In mail.To
                                    ' GetMailboxes expands each To entry, including groups, into
                                    ' individual mailboxes. Each contributes its address, or its
                                    ' display name when the address is blank, and all are joined
                                    ' with ";". For example, two mailboxes give "first;second" in
                                    ' header order.
                                    For Each mailboxDuplicate As Limilabs.Mail.Headers.MailBox In toAddress.GetMailboxes() ' Iteriert über tatsächliche E-Mail-Adressen
                                        Dim recipientEmailAddress As String = mailboxDuplicate.Address
                                        Dim recipientDisplayName As String = mailboxDuplicate.Name
                                        recipientList.Add(If(String.IsNullOrWhiteSpace(recipientEmailAddress), recipientDisplayName, recipientEmailAddress))
                                    Next
                                Next
                                Empfaenger = String.Join(";", recipientList)
                            End If

                            Dim Betreff As String = mail.Subject


                            Logging("Sendemail message to " & emlPathname, "7", MethodBase.GetCurrentMethod().Name)
                            Dim sendDMSdokuDA As OperationalResult(Of String)
                            sendDMSdokuDA = New OperationalResult(Of String)

                            ' In direct attach mode the converted mail is stored first, and its
                            ' ResultMessage is used as the document id. Each embedded file is then
                            ' stored and bound to the main document in both directions. hasWFTs1
                            ' is initialised False above, so embedded files take the call with -1
                            ' in the doctype position.
                            If istemail Then
                                sendDMSdokuDA = IpaApi.AddFileToCloudDocStore(emlPathname, doctyp4, tagno4, folder4, 1000000, "", "", False, 4000000L, "")

                                For Each emeslPath As String In EmbeddedEMLFiles
                                    Dim embeddedMailItemDMSDoku As OperationalResult(Of String)
                                    Logging("AddFileToCloudDocStore EmbeddedEMLFiles path " & emeslPath, "7", MethodBase.GetCurrentMethod().Name)
                                    ' hier iterieren wir über die Sub-eml anhand der eingelesenen tags beim Start der IPA
                                    If hasWFTs1 Then
                                        embeddedMailItemDMSDoku = IpaApi.AddFileToCloudDocStore(emeslPath, doctyp4, tagno4, folder4, 1000000, "", "", False, 4000000L, "")
                                    Else
                                        embeddedMailItemDMSDoku = IpaApi.AddFileToCloudDocStore(emeslPath, -1, tagno4, folder4, 1000000, "", "", False, 4000000L, "")
                                    End If

                                    IpaApi.BindDocToMainDoc(sendDMSdokuDA.ResultMessage, embeddedMailItemDMSDoku.ResultMessage)
                                    IpaApi.BindDocToMainDoc(embeddedMailItemDMSDoku.ResultMessage, sendDMSdokuDA.ResultMessage)
                                Next

                                ' The tag string holds key^value pairs separated by "~"; a
                                ' trailing "~" is removed first. Example: "Betreff^x~Kunde^y"
                                ' gives pairs "Betreff^x" and "Kunde^y". Each key is compared with
                                ' a property of every metadata definition returned for
                                ' CInt(folder4), and a matching value is stored on the main
                                ' document. A pair without "^" never matches because
                                ' keyValue.Length must exceed 1.
                                If Not String.IsNullOrEmpty(currentTag41) Then
                                    If currentTag41.EndsWith("~") Then
                                        currentTag41 = currentTag41.Substring(0, currentTag41.Length - 1)
                                    End If

                                    Dim pairs As String() = currentTag41.Split("~"c)
                                    For Each pair As String In pairs
                                        Try
                                            If Not String.IsNullOrEmpty(pair) Then
                                                Dim keyValue As String() = pair.Split("^"c)
                                                ' The metadata list is fetched again for each pair.
                                                ' A non-numeric folder4 makes CInt throw, and the
                                                ' per-pair Catch logs this and moves on to the next
                                                ' pair.
                                                Dim doctype1 As Integer = CInt(folder4)
                                                Dim AllMetaFields = IpaApi.GetAllMetadataFromDoctype(doctype1)
                                                For Each metadata As Object In CType(AllMetaFields.ResultObjectList, List(Of Object))
                                                    Try
                                                        If CallByName(metadata, StringDecoder.DecodeString("", 57646), CallType.Get) = keyValue(0) AndAlso keyValue.Length > 1 Then
                                                            Dim metavalue As String = keyValue(1)

                                                            ' The value is expanded by ExchangeVariables with
                                                            ' only the sender, recipient list and subject filled
                                                            ' in; every other positional argument is an empty
                                                            ' string, so only those three placeholders can carry
                                                            ' content here.
                                                            metavalue = ExchangeVariables(metavalue,
                                                                "", "", "", "", "", "", "", "", "", "",
                                                                "", "", "", "", "", "", "", "", "", "",
                                                                "", "", "", "", "", "", "", "", "", "",
                                                                "", "", "", "", "", "", "", "",
                                                                Absender, Empfaenger, Betreff,
                                                                "", "", "", "", "", "", "", "", "", "",
                                                                "", "", "", "", "", "", "", "", "", "")

                                                            IpaApi.AddWertForMetadataAndDoc(CallByName(metadata, StringDecoder.DecodeString("", 57646), CallType.Get), sendDMSdokuDA.ResultMessage, metavalue)
                                                        End If

                                                    Catch ex As Exception
                                                        Logging("Error adding metadata value: " & ex.Message, "4", MethodBase.GetCurrentMethod().Name)
                                                    End Try
                                                Next
                                            End If
                                        Catch ex As Exception
                                            Logging("Error processing metadata pair: " & ex.Message, "4", MethodBase.GetCurrentMethod().Name)
                                        End Try
                                    Next
                                End If
                            Else
                                ' Without direct attach, the .eml is copied to FinalStorePath
                                ' under the original incoming file name, so a converted .msg keeps
                                ' its .msg name at the target. File.Copy does not overwrite, so an
                                ' existing target throws into the outer Catch. When FinalStorePath
                                ' is empty, nothing is copied and the temporary files are left in
                                ' the helper folder.
                                If Not String.IsNullOrEmpty(aktuellerKunde) Then
                                    File.Copy(emlPathname, aktuellerKunde & "\" & originalFileName)

                                    If System.IO.File.Exists(emlPathname) = True Then
                                        System.IO.File.Delete(emlPathname)
                                    End If
                                    If System.IO.File.Exists(fullMSGpathname) = True Then System.IO.File.Delete(fullMSGpathname)

                                    For Each f In EmbeddedEMLFiles
                                        If System.IO.File.Exists(f) = True Then System.IO.File.Delete(f)
                                    Next
                                End If
                            End If

                            ' Cleanup depends on the store result: on success the .eml, the moved
                            ' original, any leftover source and all extracted attachments are
                            ' removed. On failure only a log entry is written and the helper
                            ' folder keeps the files.
                            If sendDMSdokuDA.Success Then
                                If System.IO.File.Exists(emlPathname) = True Then System.IO.File.Delete(emlPathname)
                                If System.IO.File.Exists(fullMSGpathname) = True Then System.IO.File.Delete(fullMSGpathname)
                                If System.IO.File.Exists(fullPath) = True Then System.IO.File.Delete(fullPath)

                                For Each f In EmbeddedEMLFiles
                                    If System.IO.File.Exists(f) = True Then System.IO.File.Delete(f)
                                Next
                            Else
                                Logging("File not sent to DMS " & sendDMSdokuDA.ExceptionMessage & " end", "7", MethodBase.GetCurrentMethod().Name)
                            End If
                            Me.guid = ""
                            ' The normal end of mail handling. If anything in this Try throws, the
                            ' Catch only logs, and because it has no Return, execution leaves the
                            ' Select and continues with the marker waits and the later branches,
                            ' including the .eml conversion further down.
                            Return
                        Catch ex As Exception
                            Logging("Watchfolder Direct Attach: " + ex.Message, "7", MethodBase.GetCurrentMethod().Name)
                        End Try

                    Case ".pdf"
                        Try
                            Using pdfCheck As New GdPicturePDF()
                                ' The PDF is opened once only to test for encryption. An encrypted
                                ' file with a clean status jumps to the unconvertible handling,
                                ' and leaving the Using block through GoTo still disposes
                                ' pdfCheck. Unencrypted or unloadable PDFs, and any exception
                                ' here, continue past End Select.
                                If pdfCheck.LoadFromFile(fullPath, False) = GdPictureStatus.OK Then
                                    Dim isEncrypted As Boolean = pdfCheck.IsEncrypted()
                                    If pdfCheck.GetStat() = GdPictureStatus.OK Then
                                        If isEncrypted Then GoTo handleUnconvertable
                                    End If
                                    pdfCheck.CloseDocument()
                                End If
                            End Using
                        Catch ex As Exception
                            Logging(StringDecoder.DecodeString("", 57798) & ex.Message.ToString, "7", MethodBase.GetCurrentMethod().Name)
                        End Try

                    Case StringDecoder.DecodeString("", 60618)
                        ' This case runs only when convertXmlToPdf is enabled and on enterprise
                        ' installations. GetXRechnungTyp classifies the file; three recognised
                        ' results cause a copy to the extension decoded from 63171 and the
                        ' original is deleted, while other results are logged. Every path through
                        ' this case returns, so such a file is never enqueued directly.
                        If convertXmlToPdf Then
                            If IsEnterprise Then
                                Logging(StringDecoder.DecodeString("", 57565) & Extension & StringDecoder.DecodeString("", 59759), "7", MethodBase.GetCurrentMethod().Name)
                                Dim xRechnungTyp As String = GetXRechnungTyp(fullPath)
                                If xRechnungTyp = StringDecoder.DecodeString("", 63618) Then
                                    ' Copy followed by Delete acts as a rename. File.Copy does not
                                    ' overwrite, so an existing file with the new extension throws
                                    ' into the outer Catch and the original stays in place.
                                    File.Copy(fullPath, Path.ChangeExtension(fullPath, StringDecoder.DecodeString("", 63171)))
                                    File.Delete(fullPath)
                                ElseIf xRechnungTyp = StringDecoder.DecodeString("", 62184) Or xRechnungTyp = StringDecoder.DecodeString("", 57987) Then
                                    File.Copy(fullPath, Path.ChangeExtension(fullPath, StringDecoder.DecodeString("", 63171)))
                                    File.Delete(fullPath)
                                Else
                                    Logging(StringDecoder.DecodeString("", 59683) & Extension & StringDecoder.DecodeString("", 58980), "4", MethodBase.GetCurrentMethod().Name)
                                End If
                            Else
                                Logging(StringDecoder.DecodeString("", 57921) & Extension & StringDecoder.DecodeString("", 62118), "7", MethodBase.GetCurrentMethod().Name)
                            End If
                        Else
                            Logging(StringDecoder.DecodeString("", 58444) & Extension & StringDecoder.DecodeString("", 63102), "4", MethodBase.GetCurrentMethod().Name)
                        End If
                        Return

                    Case StringDecoder.DecodeString("", 61902)
                        ' The file is converted to PDF directly unless it is to be kept for an SAP
                        ' export, text extraction, or a metafile whose extension is this same one.
                        ' In those cases a log entry is written and the file falls through past
                        ' End Select to the enterprise conversion branch further down, which lists
                        ' this extension.
                        If Not (sapExportfile Or extractTextAsMetafile Or (createMetafile AndAlso metafileExtension = StringDecoder.DecodeString("", 61902))) Then
                            Dim message As OperationalResult(Of String) = gd_routines.ConvertFileToPDF(fullPath, "ipa", True, "")
                            If message.Success = True Then
                                Logging("Imagedatei erfolgreich umgebaut", "7", MethodBase.GetCurrentMethod().Name)
                            Else
                                Logging("Fehler beim Konverter " + message.ResultMessage + message.ExceptionMessage, "7", MethodBase.GetCurrentMethod().Name)
                            End If
                            Return
                        Else
                            Logging("Unbekannte Kondition erreicht", "7", MethodBase.GetCurrentMethod().Name)
                        End If

                    Case StringDecoder.DecodeString("", 59282), StringDecoder.DecodeString("", 61822), StringDecoder.DecodeString("", 58704),
                         StringDecoder.DecodeString("", 61310), StringDecoder.DecodeString("", 62426), StringDecoder.DecodeString("", 59975),
                         StringDecoder.DecodeString("", 58244), StringDecoder.DecodeString("", 62555), StringDecoder.DecodeString("", 63473),
                         StringDecoder.DecodeString("", 59982), StringDecoder.DecodeString("", 63127), StringDecoder.DecodeString("", 63407),
                         StringDecoder.DecodeString("", 60039), StringDecoder.DecodeString("", 61877)

' Reached through the Case list or by GoTo for an encrypted PDF. isUnconvertable starts True. Only
' for the extension decoded from 60039 does it depend on notConvertableFolder: with a folder set
' the file is handled here, and without one it falls through past End Select to the conversion
' branch that handles that extension later.
handleUnconvertable:
                        Dim isUnconvertable As Boolean = True
                        If Path.GetExtension(Extension.ToLower) = StringDecoder.DecodeString("", 60039) And notConvertableFolder <> "" Then
                            isUnconvertable = True
                        ElseIf Path.GetExtension(Extension.ToLower) = StringDecoder.DecodeString("", 60039) Then
                            isUnconvertable = False
                        End If
                        If isUnconvertable = True Then
                            Dim moveto As String

                            Dim sendNotification As Object
                            ' sendNotification is an Object holding a Boolean. It starts True
                            ' whenever a notification address is configured and may be cleared
                            ' after a successful move.
                            If _text1 <> "" Then
                                sendNotification = True
                            Else
                                sendNotification = False
                            End If
                            If notConvertableFolder <> "" Then
                                Logging("PDF wird in unconvertables verschoben " + fullPath + " | " + notConvertableFolder, "7", MethodBase.GetCurrentMethod().Name)
                                Dim repfol As String = Path.GetDirectoryName(fullPath)
                                Dim lastFolder As String = repfol.Substring(repfol.LastIndexOf("\") + 1)
                                ' The target folder is expanded through ExchangeVariables with the
                                ' network user, the fifteen _Meta values, the original mail
                                ' sender, receiver and subject, and, as the last argument, the
                                ' name of the file's immediate folder. Example: for
                                ' "D:\watch\Kunde1\file.ext" that last argument is "Kunde1".
                                moveto = ExchangeVariables(notConvertableFolder,
                                    "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "",
                                    XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString,
                                    _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString,
                                    _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString,
                                    "", "", "", "", "", "", "", "",
                                    MailOriginalSender, MailOriginalReceiver, MailOriginalSubject,
                                    "", "", "", "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "", "", "",
                                    Path.GetDirectoryName(fullPath).Substring(Path.GetDirectoryName(fullPath).LastIndexOf("\") + 1))

                                Try
                                    If Directory.Exists(moveto) = False Then Directory.CreateDirectory(moveto)

                                    If Directory.Exists(moveto) = True Then

                                        ' On a name clash the copy gets a prefix of year, month,
                                        ' day, hour, minute and second concatenated without zero
                                        ' padding. A .txt file of the same base name records the
                                        ' full original path, so the origin can be traced after
                                        ' the source is deleted.
                                        If File.Exists(moveto & "\" & Path.GetFileName(fullPath)) Then

                                            Dim time1 As String = CStr(Year(Now)) & CStr(Month(Now)) & CStr(Day(Now)) & CStr(Hour(Now)) & CStr(Minute(Now)) & CStr(Second(Now))

                                            File.Copy(fullPath, moveto & "\" & time1 & "_" & Path.GetFileName(fullPath), True)
                                            File.WriteAllText(moveto & "\" & time1 & "_" & Path.GetFileNameWithoutExtension(fullPath) & ".txt", fullPath) 'move original path
                                        Else

                                            File.Copy(fullPath, moveto & "\" & Path.GetFileName(fullPath), True)
                                            File.WriteAllText(moveto & "\" & Path.GetFileNameWithoutExtension(fullPath) & ".txt", fullPath) 'move original path
                                        End If

                                        ' The source is removed only when deleteSource is set;
                                        ' otherwise it stays in the watched folder. Once the move
                                        ' has succeeded, a notification is still sent only when
                                        ' alwaysMail is set. If the copy throws, sendNotification
                                        ' keeps its earlier value, so a configured address is
                                        ' still notified.
                                        If deleteSource = True Then
                                            File.Delete(fullPath)

                                        End If
                                        If alwaysMail = False Then
                                            sendNotification = False
                                        End If
                                        Logging("PDF wird in unconvertables verschoben " & fullPath & StringDecoder.DecodeString("", 62409) & moveto, "7", MethodBase.GetCurrentMethod().Name)
                                    End If

                                Catch ex As Exception
                                    Logging("Konnte PDF nicht nach " & fullPath & " nach " & moveto & " verstossen" & ex.Message, "4", MethodBase.GetCurrentMethod().Name)
                                End Try
                            Else
                                Logging(StringDecoder.DecodeString("", 58444) & Extension & StringDecoder.DecodeString("", 63102), "7", MethodBase.GetCurrentMethod().Name)
                            End If

                            ' For one authentication type ProcessPendingAsync is awaited first.
                            ' This is the method's only Await, and code after it may continue on a
                            ' different thread. The stored password is decrypted with
                            ' StringEntschluesseln before use. Only the two listed authentication
                            ' types send anything; any other value results in no mail, and send
                            ' errors are only logged.
                            If sendNotification = True Then
                                Try
                                    If smtpConfig.AuthType = StringDecoder.DecodeString("", 61728) Then
                                        Await ProcessPendingAsync()
                                    End If
                                    Dim smtpHost As String = smtpConfig.Host
                                    Dim smtpUser As String = smtpConfig.User
                                    Dim smtpPassword As String = StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, StringDecoder.DecodeString("", 61350))
                                    Dim smtpSsl As String = CStr(smtpConfig.SSL)
                                    Dim smtpPort As String = smtpConfig.Port
                                    If smtpConfig.AuthType = StringDecoder.DecodeString("", 61224) Then
                                        OtherFunctions.SendEmail2(smtpUser, "", _text1, StringDecoder.DecodeString("", 60358), StringDecoder.DecodeString("", 61827), smtpUser, smtpPassword, smtpHost, smtpPort, CBool(smtpSsl))
                                    ElseIf smtpConfig.AuthType = StringDecoder.DecodeString("", 61728) Then
                                        ' The OAuth2 path takes its user and token from
                                        ' SmtpO365OAuth2Object rather than from smtpConfig, and
                                        ' uses a decoded host with fixed port 587 and the SSL flag
                                        ' False.
                                        OtherFunctions.SendEmailO365OAuth2(SmtpO365OAuth2Object.username, "", _text1, StringDecoder.DecodeString("", 60358), StringDecoder.DecodeString("", 61827), SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token, StringDecoder.DecodeString("", 63447), 587, False)
                                    End If
                                Catch ex As Exception
                                    Logging(StringDecoder.DecodeString("", 61942) & ex.Message, "4", MethodBase.GetCurrentMethod().Name)
                                End Try
                            End If
                            ' Unconvertible files always stop here, whether or not they were moved
                            ' or a notification went out.
                            Return
                        End If

                    ' These extensions have an empty Case body on purpose: they fall through past
                    ' End Select into the marker waits and the per-type conversion branches.
                    ' Anything not named in any Case is logged by Case Else and dropped.
                    Case StringDecoder.DecodeString("", 59218), StringDecoder.DecodeString("", 58394), StringDecoder.DecodeString("", 62626),
                         StringDecoder.DecodeString("", 59199), StringDecoder.DecodeString("", 61389), StringDecoder.DecodeString("", 63405),
                         StringDecoder.DecodeString("", 62176), StringDecoder.DecodeString("", 59944), StringDecoder.DecodeString("", 60346),
                         StringDecoder.DecodeString("", 63055), StringDecoder.DecodeString("", 58362), StringDecoder.DecodeString("", 57469),
                         StringDecoder.DecodeString("", 57539), StringDecoder.DecodeString("", 63232), StringDecoder.DecodeString("", 63171)

                    Case Else

                        Logging(StringDecoder.DecodeString("", 58444) & Extension & StringDecoder.DecodeString("", 63102), "7", MethodBase.GetCurrentMethod().Name)
                        Return
                End Select

                Dim waitCounter As Integer = 0
                waitCounter = 0
                ' If a directory named after the file's base name plus the suffix decoded from
                ' 61389 exists beside it, processing waits for it to disappear, polling once per
                ' second for at most 180 tries (about three minutes). Progress is logged every 30
                ' tries. After the limit the method carries on regardless.
                If Directory.Exists(Path.GetDirectoryName(fullPath) & "\" & Path.GetFileNameWithoutExtension(Extension) & StringDecoder.DecodeString("", 61389)) Then
                    Do Until Not Directory.Exists(Path.GetDirectoryName(fullPath) & "\" & Path.GetFileNameWithoutExtension(Extension) & StringDecoder.DecodeString("", 61389)) Or waitCounter >= 180
                        Logging(StringDecoder.DecodeString("", 61879) & Extension & StringDecoder.DecodeString("", 63238), "7", MethodBase.GetCurrentMethod().Name)
                        System.Threading.Thread.Sleep(1000)
                        waitCounter += 1
                        If waitCounter = 30 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 60 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 90 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 120 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 150 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 180 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                    Loop
                End If
                waitCounter = 0
                ' The same wait is repeated for a marker file of that name. Unlike the directory
                ' wait, a marker file still present after 180 seconds makes the method set the
                ' file and its related files aside instead of processing them.
                If File.Exists(Path.GetDirectoryName(fullPath) & "\" & Path.GetFileNameWithoutExtension(Extension) & StringDecoder.DecodeString("", 61389)) Then
                    Do Until Not File.Exists(Path.GetDirectoryName(fullPath) & "\" & Path.GetFileNameWithoutExtension(Extension) & StringDecoder.DecodeString("", 61389)) Or waitCounter >= 180
                        Logging(StringDecoder.DecodeString("", 59577) & Extension & StringDecoder.DecodeString("", 60421), "7", MethodBase.GetCurrentMethod().Name)
                        System.Threading.Thread.Sleep(1000)
                        waitCounter += 1
                        If waitCounter = 30 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 60 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 90 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 120 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 150 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        If waitCounter = 180 Then
                            Logging(StringDecoder.DecodeString("", 62506) & CStr(waitCounter), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                    Loop
                    If File.Exists(Path.GetDirectoryName(fullPath) & "\" & Path.GetFileNameWithoutExtension(Extension) & StringDecoder.DecodeString("", 61389)) Then
                        Logging(StringDecoder.DecodeString("", 59577) & Extension & StringDecoder.DecodeString("", 60452), "4", MethodBase.GetCurrentMethod().Name)
                        Dim lockTime As DateTime = DateTime.Now
                        ' The folder name is the folder priority, an underscore, the current date
                        ' and time down to milliseconds with unpadded parts, and a trailing
                        ' underscore. Example: priority "1000000" gives "1000000_<stamp>_". The
                        ' folder is created under AppPath with a decoded sub-path.
                        Dim lockStamp As String = lockTime.Year.ToString & lockTime.Month.ToString & lockTime.Day.ToString & lockTime.Hour.ToString & lockTime.Minute.ToString & lockTime.Second.ToString & lockTime.Millisecond.ToString
                        lockStamp = folderPriority & "_" & lockStamp & "_"
                        Directory.CreateDirectory(AppPath & StringDecoder.DecodeString("", 62001) & lockStamp)
                        Try
                            Dim sourceFolder As New DirectoryInfo(Path.GetDirectoryName(fullPath))
                            ' Files in the same directory that match the base name plus a decoded
                            ' pattern are moved along (copy, then delete), except those with the
                            ' two decoded extensions and .pdf. A failure is logged and the main
                            ' file is still moved afterwards.
                            Dim relatedFiles As FileInfo() = sourceFolder.GetFiles(Path.GetFileNameWithoutExtension(fullPath) & StringDecoder.DecodeString("", 60251))
                            Logging(StringDecoder.DecodeString("", 60781) & CStr(relatedFiles.Count), "7", MethodBase.GetCurrentMethod().Name)
                            For Each relatedFile As FileInfo In relatedFiles
                                If Path.GetExtension(Path.GetDirectoryName(fullPath) & "\" & relatedFile.ToString).ToLower <> StringDecoder.DecodeString("", 58394) And Path.GetExtension(Path.GetDirectoryName(fullPath) & "\" & relatedFile.ToString).ToLower <> StringDecoder.DecodeString("", 59218) And Path.GetExtension(Path.GetDirectoryName(fullPath) & "\" & relatedFile.ToString).ToLower <> ".pdf" Then
                                    Logging(StringDecoder.DecodeString("", 59364) & Path.GetDirectoryName(fullPath) & "\" & relatedFile.ToString & StringDecoder.DecodeString("", 58502) & AppPath & StringDecoder.DecodeString("", 62001) & lockStamp & "\" & Path.GetFileName(relatedFile.ToString), "7", MethodBase.GetCurrentMethod().Name)
                                    File.Copy(Path.GetDirectoryName(fullPath) & "\" & relatedFile.ToString, AppPath & StringDecoder.DecodeString("", 62001) & lockStamp & "\" & Path.GetFileName(relatedFile.ToString), True)
                                    File.Delete(Path.GetDirectoryName(fullPath) & "\" & relatedFile.ToString)
                                End If
                            Next
                        Catch ex As Exception
                            Logging(StringDecoder.DecodeString("", 59782) & AppPath & StringDecoder.DecodeString("", 59120) & ex.Message.ToString, "4", MethodBase.GetCurrentMethod().Name)
                        End Try
                        Logging(StringDecoder.DecodeString("", 59651) & fullPath & StringDecoder.DecodeString("", 58502) & AppPath & StringDecoder.DecodeString("", 62001) & lockStamp & "\" & Extension, "7", MethodBase.GetCurrentMethod().Name)
                        If File.Exists(fullPath) Then
                            ' An empty marker with the same suffix the waits above check for is
                            ' written into the target folder first, then the file is copied and
                            ' the source deleted, and finally the marker is removed. The marker is
                            ' therefore present for the whole time the copy is incomplete.
                            My.Computer.FileSystem.WriteAllText(AppPath & StringDecoder.DecodeString("", 62001) & lockStamp & "\" & Path.GetFileNameWithoutExtension(fullPath) & StringDecoder.DecodeString("", 61389), String.Empty, False)
                            File.Copy(fullPath, AppPath & StringDecoder.DecodeString("", 62001) & lockStamp & "\" & Path.GetFileName(fullPath), True)
                            File.Delete(fullPath)
                            File.Delete(AppPath & StringDecoder.DecodeString("", 62001) & lockStamp & "\" & Path.GetFileNameWithoutExtension(fullPath) & StringDecoder.DecodeString("", 61389))
                        End If
                        Logging(StringDecoder.DecodeString("", 59298), "7", MethodBase.GetCurrentMethod().Name)
                        Return
                    End If
                End If

                Logging(StringDecoder.DecodeString("", 61302) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                If Path.GetExtension(Extension.ToLower) = ".pdf" Then
                    Using pdfDocument As New GdPicturePDF()
                        ' The PDF is loaded again to check encryption before anything else is done
                        ' with it. An encrypted file triggers SendAlertOverFlow, to the
                        ' notification address when one is set, is logged with a decoded level,
                        ' and the method returns without enqueueing it.
                        pdfDocument.LoadFromFile(fullPath, True)
                        If pdfDocument.IsEncrypted() Then
                            If _text1 <> "" Then
                                SendAlertOverFlow(StringDecoder.DecodeString("", 61675) & Extension, _text1)
                            Else
                                SendAlertOverFlow(StringDecoder.DecodeString("", 61675) & Extension, "")
                            End If
                            Logging(StringDecoder.DecodeString("", 60881) & Extension, StringDecoder.DecodeString("", 62934), MethodBase.GetCurrentMethod().Name)
                            Logging(StringDecoder.DecodeString("", 62649), StringDecoder.DecodeString("", 62934), MethodBase.GetCurrentMethod().Name)
                            Return
                        End If
                        pdfDocument.CloseDocument()
                    End Using
                End If

                Logging(StringDecoder.DecodeString("", 61491) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                ' A second pause of sleeptime milliseconds precedes the type branches. The
                ' extension decoded from 59218 is then turned into the one decoded from 58394 by
                ' copy with overwrite and delete, and the method returns; the renamed file is not
                ' enqueued here.
                System.Threading.Thread.Sleep(sleeptime)
                If Path.GetExtension(Extension.ToLower) = StringDecoder.DecodeString("", 59218) Then
                    Logging(StringDecoder.DecodeString("", 58132) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                    My.Computer.FileSystem.CopyFile(fullPath, Path.GetDirectoryName(fullPath) & "\" & Path.GetFileNameWithoutExtension(fullPath) & StringDecoder.DecodeString("", 58394), True)
                    My.Computer.FileSystem.DeleteFile(fullPath)
                    Return
                End If

                ' Image-type files continue only if the OCR filter text contains one of seven
                ' decoded tokens. The test is a substring match on the whole filter string, so a
                ' token inside a longer entry also counts. Otherwise the file is logged and
                ' dropped without conversion.
                If Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 59199) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 62626) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 62176) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 61389) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 63405) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 59944) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 57539) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 60346) Or Path.GetExtension(Extension).ToLower = StringDecoder.DecodeString("", 63232) Then
                    If fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 62441)) Or fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 58418)) Or fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 60398)) Or fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 63083)) Or fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 63330)) Or fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 63227)) Or fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 58835)) Then
                        ' The backup goes into Year\Month\Day below the backup path, with an
                        ' unpadded hour-minute-second prefix on the file name, and overwrites an
                        ' existing file. Both createBackup and a non-empty backup path are
                        ' required.
                        If createBackup And _text2 <> "" Then
                            Logging(StringDecoder.DecodeString("", 61870) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                            If Not Directory.Exists(_text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now))) Then
                                Directory.CreateDirectory(_text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now)))
                            End If
                            File.Copy(fullPath, _text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now)) & "\" & CStr(Hour(Now)) & CStr(Minute(Now)) & CStr(Second(Now)) & "_" & Path.GetFileName(fullPath), True)
                        End If
                        If _flag And _text3 <> "" Then
                            Logging(StringDecoder.DecodeString("", 61581) & _text3, "7", MethodBase.GetCurrentMethod().Name)
                            ' The move-after-process target is expanded with the network user, the
                            ' _Meta values and, last, the file's full directory;
                            ' DeleteForbiddenChars then cleans the result. The file is only copied
                            ' there, and the source stays for conversion.
                            Dim moveTarget As String = ExchangeVariables(_text3,
                                "", "", "", "", "", "", "",
                                "", "", "", "", "", "", "",
                                XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString,
                                _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString,
                                _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString,
                                "", "", "", "", "", "", "", "", "", "",
                                "", "", "", "", "", "", "", "", "", "",
                                "", "", "", "", "", "", "", "", "", "",
                                Path.GetDirectoryName(fullPath))
                            moveTarget = CStr(DeleteForbiddenChars(moveTarget, StringDecoder.DecodeString("", 62353)))
                            If Not Directory.Exists(moveTarget) Then
                                Directory.CreateDirectory(moveTarget)
                            End If
                            File.Copy(fullPath, moveTarget & "\" & Path.GetFileName(fullPath), True)
                        End If
                        If scaleImageEnabled Then
                            ' Scaling writes back over the source file, because source and target
                            ' path are the same. Its result is only logged, and conversion
                            ' proceeds whether it succeeded or not.
                            Dim scaleResult As OperationalResult(Of String) = gd_routines.ScaleImage(fullPath, _floatValue1, _floatValue2, _floatValue3, _floatValue4, fullPath, _text4, _floatValue5)
                            Logging(StringDecoder.DecodeString("", 63373) & CStr(scaleResult.Success), "7", MethodBase.GetCurrentMethod().Name)
                        End If
                        Dim convertResult As OperationalResult(Of String) = gd_routines.ConvertImagefileToXXX(fullPath, StringDecoder.DecodeString("", 61291))
                        ' A successful conversion deletes the source and ends processing. On
                        ' HasError the file is set aside in a timestamped folder under AppPath,
                        ' with the same marker sequence as above plus CleanUp for its name. A
                        ' result that is neither successful nor flagged as an error falls through
                        ' to the rename and enqueue at the end.
                        If convertResult.Success Then
                            File.Delete(fullPath)
                            Logging(StringDecoder.DecodeString("", 57852) & Path.GetExtension(Extension) & StringDecoder.DecodeString("", 57585), "7", MethodBase.GetCurrentMethod().Name)
                            Return
                        End If
                        If convertResult.HasError Then
                            Logging(StringDecoder.DecodeString("", 60995) & Path.GetExtension(Extension) & StringDecoder.DecodeString("", 59483) & convertResult.ResultMessage, "4", MethodBase.GetCurrentMethod().Name)
                            Dim errorTime As DateTime = DateTime.Now
                            Dim errorStamp As String = errorTime.Year.ToString & errorTime.Month.ToString & errorTime.Day.ToString & errorTime.Hour.ToString & errorTime.Minute.ToString & errorTime.Second.ToString & errorTime.Millisecond.ToString
                            errorStamp = folderPriority & "_" & errorStamp & "_"
                            Directory.CreateDirectory(AppPath & StringDecoder.DecodeString("", 62001) & errorStamp)
                            Logging(StringDecoder.DecodeString("", 59651) & fullPath & StringDecoder.DecodeString("", 58502) & AppPath & StringDecoder.DecodeString("", 62001) & errorStamp & "\" & Extension, "7", MethodBase.GetCurrentMethod().Name)
                            If File.Exists(fullPath) Then
                                My.Computer.FileSystem.WriteAllText(AppPath & StringDecoder.DecodeString("", 62001) & errorStamp & "\" & Path.GetFileNameWithoutExtension(fullPath) & StringDecoder.DecodeString("", 61389), String.Empty, False)
                                File.Copy(fullPath, AppPath & StringDecoder.DecodeString("", 62001) & errorStamp & "\" & Path.GetFileName(fullPath), True)
                                File.Delete(fullPath)
                                CleanUp(Path.GetFileName(fullPath))
                                File.Delete(AppPath & StringDecoder.DecodeString("", 62001) & errorStamp & "\" & Path.GetFileNameWithoutExtension(fullPath) & StringDecoder.DecodeString("", 61389))
                            End If
                            Logging(StringDecoder.DecodeString("", 59298), "7", MethodBase.GetCurrentMethod().Name)
                            Return
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 57784), "7", MethodBase.GetCurrentMethod().Name)
                        Return
                    End If
                End If

                If Path.GetExtension(fullPath).ToLower = StringDecoder.DecodeString("", 63055) Or Path.GetExtension(fullPath).ToLower = StringDecoder.DecodeString("", 60039) Or Path.GetExtension(fullPath).ToLower = StringDecoder.DecodeString("", 61902) Then
                    ' These three extensions are converted only on enterprise installations;
                    ' otherwise a log entry is written. Each path through this block returns, so
                    ' none of these files is enqueued as a process record.
                    If IsEnterprise Then
                        If createBackup And _text2 <> "" Then
                            Logging(StringDecoder.DecodeString("", 62197) & fullPath, "7", MethodBase.GetCurrentMethod().Name)
                            If Not Directory.Exists(_text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now))) Then
                                Directory.CreateDirectory(_text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now)))
                            End If
                            File.Copy(fullPath, _text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now)) & "\" & CStr(Hour(Now)) & CStr(Minute(Now)) & CStr(Second(Now)) & "_" & Path.GetFileName(fullPath), True)
                        End If
                        If Path.GetExtension(fullPath).ToLower = StringDecoder.DecodeString("", 60039) Then
                            Try
                                ' The converted output is accepted unless ResultMessage contains a
                                ' decoded token, in which case an error is logged. Exceptions are
                                ' caught and logged, and the source is not deleted on any path
                                ' here.
                                If Not gd_routines.ConvertFileToPDF_v2(fullPath, "ipa", True, "").ResultMessage.Contains(StringDecoder.DecodeString("", 61865)) Then
                                    fullPath = Path.ChangeExtension(fullPath, ".pdf")
                                Else
                                    Logging(StringDecoder.DecodeString("", 60971), "4", MethodBase.GetCurrentMethod().Name)
                                End If
                            Catch ex As Exception
                                Logging(StringDecoder.DecodeString("", 61762), "4", MethodBase.GetCurrentMethod().Name)
                            End Try
                        Else
                            Try
                                ' The converter's Serial property is assigned from a decoded value
                                ' on every call, before any conversion and before the optional
                                ' backup copy.
                                _pdfConverter.Serial = StringDecoder.DecodeString("", 57985)
                                If createBackup And _text2 <> "" Then
                                    Logging(StringDecoder.DecodeString("", 59592) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                                    If Not Directory.Exists(_text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now))) Then
                                        Directory.CreateDirectory(_text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now)))
                                    End If
                                    File.Copy(fullPath, _text2 & "\" & CStr(Year(Now)) & "\" & CStr(Month(Now)) & "\" & CStr(Day(Now)) & "\" & CStr(Hour(Now)) & CStr(Minute(Now)) & CStr(Second(Now)) & "_" & Path.GetFileName(fullPath))
                                End If
                                If _pdfConverter IsNot Nothing Then
                                    Dim sourceFile As String = fullPath
                                    Dim targetFile As String = Path.ChangeExtension(sourceFile, ".pdf")
                                    ' Each conversion also requires a decoded token in the OCR
                                    ' filter text. The source is deleted right after the converter
                                    ' call, whatever value it returns. _index starts at 0, so when
                                    ' neither condition holds, nothing is converted and no error
                                    ' is logged.
                                    If Path.GetExtension(sourceFile).ToLower = StringDecoder.DecodeString("", 63055) And fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 63387)) Then
                                        _index = _pdfConverter.RtfToPdfConvertFile(sourceFile, targetFile)
                                        File.Delete(fullPath)
                                        Logging(StringDecoder.DecodeString("", 58973) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                                    ElseIf Path.GetExtension(sourceFile).ToLower = StringDecoder.DecodeString("", 60039) And fileFilterOcr.ToLower.Contains(StringDecoder.DecodeString("", 61263)) Then
                                        _index = _pdfConverter.DocxToPdfConvertFile(sourceFile, targetFile)
                                        File.Delete(fullPath)
                                        Logging(StringDecoder.DecodeString("", 57656) & Extension, "7", MethodBase.GetCurrentMethod().Name)
                                    End If
                                    If _index <> 0 Then
                                        Logging(StringDecoder.DecodeString("", 62710), "4", MethodBase.GetCurrentMethod().Name)
                                    End If
                                End If
                            Catch ex As Exception
                                Logging(StringDecoder.DecodeString("", 61740), "4", MethodBase.GetCurrentMethod().Name)
                            End Try
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 62098), "4", MethodBase.GetCurrentMethod().Name)
                    End If
                    Return
                End If

                If Path.GetExtension(fullPath).ToLower = StringDecoder.DecodeString("", 58362) Or Path.GetExtension(fullPath).ToLower = StringDecoder.DecodeString("", 57469) Then
                    ' The two web-document extensions go to ConvertHtmlFileToPdf with True as the
                    ' second argument; a failure is logged with its exception message. Either way
                    ' the method ends here.
                    Dim htmlResult As OperationalResult(Of String) = ConvertHtmlFileToPdf(fullPath, True)
                    If Not htmlResult.Success Then
                        Logging(StringDecoder.DecodeString("", 57730) & htmlResult.ExceptionMessage, "4", MethodBase.GetCurrentMethod().Name)
                    End If
                    Return
                End If

                ' An .eml reaches this point only when the mail handling above threw an exception,
                ' because every other path through that Case returns. The file is converted with
                ' ConvertFileToPDF and the third argument False, and is deleted only on success.
                If Path.GetExtension(fullPath).ToLower = ".eml" Then
                    Dim emlResult As OperationalResult(Of String) = gd_routines.ConvertFileToPDF(fullPath, "ipa", False, "")
                    If Not emlResult.Success Then
                        Logging(StringDecoder.DecodeString("", 60862) & emlResult.ExceptionMessage, "4", MethodBase.GetCurrentMethod().Name)
                    Else
                        File.Delete(fullPath)
                    End If
                    Return
                End If

                Dim originalName As String = Extension
                Dim processPath As String = fullPath
                Try
                    ' Every occurrence of one decoded character in the full path, directories
                    ' included, is replaced by another decoded string. A sibling file with the
                    ' same base name and the extension decoded from 61039 is renamed to match. If
                    ' any move throws, the empty Catch leaves processPath as the original path.
                    Dim pathChars As Char() = processPath.ToCharArray()
                    Dim cleanedPath As String = ""
                    Dim folderPrefix As String
                    For Each pathChar As Char In pathChars
                        If CStr(pathChar) <> StringDecoder.DecodeString("", 61095) Then
                            cleanedPath &= CStr(pathChar)
                        Else
                            cleanedPath &= StringDecoder.DecodeString("", 61233)
                        End If
                    Next
                    folderPrefix = Path.GetDirectoryName(processPath) & "\"
                    If File.Exists(folderPrefix & Path.GetFileNameWithoutExtension(processPath) & StringDecoder.DecodeString("", 61039)) Then
                        File.Move(folderPrefix & Path.GetFileNameWithoutExtension(processPath) & StringDecoder.DecodeString("", 61039), folderPrefix & Path.GetFileNameWithoutExtension(cleanedPath) & StringDecoder.DecodeString("", 61039))
                    End If
                    File.Move(processPath, cleanedPath)
                    processPath = cleanedPath
                Catch ex As Exception
                End Try

                Logging(StringDecoder.DecodeString("", 58347) & originalName, "7", MethodBase.GetCurrentMethod().Name)
                Logging(StringDecoder.DecodeString("", 60484) & originalName, "7", MethodBase.GetCurrentMethod().Name)
                ' The queued record carries the possibly renamed path, a fresh GUID plus the
                ' original extension as its process name (for example "<guid>.pdf"), and one try.
                ' NextTry is now, or now plus folderResponseDelay seconds, so a delay of 30
                ' schedules it 30 seconds later. A non-numeric priority makes CInt throw into the
                ' outer Catch, and then no record is added.
                Dim processName As String = System.Guid.NewGuid.ToString
                Dim processFile As New ipa_api.sellenex.ipadbconnect.objects.File_AltObject
                processFile.OriginalFile = processPath
                processFile.Processname = processName & Path.GetExtension(originalName)
                processFile.ScanDateTime = Now
                processFile.Tries = 1
                If folderResponseDelay = 0 Then
                    processFile.NextTry = Now
                Else
                    processFile.NextTry = Now.AddSeconds(folderResponseDelay)
                End If
                If folderPriority = "" Then folderPriority = "1000000"
                processFile.Priority = CInt(folderPriority)
                processFile.ReservedByServer = ""
                ' The result of AddProcessFile is not checked, so a failed insert leaves the file
                ' in place without a log entry here.
                IpaApi.AddProcessFile(processFile)
            End If

        Catch ex As Exception
            ' Any exception not handled in an inner block ends processing of this file with a
            ' single log entry. Files that were already moved, copied or deleted stay in that
            ' state.
            Logging(StringDecoder.DecodeString("", 62812) & ex.Message.ToString, "7", MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

End Class
