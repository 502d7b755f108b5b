' Polls a POP3 mailbox described by an Email_AltObject and saves each message's attachments into
' that mailbox's folder, each with a .txt sidecar holding sender, recipients and subject, plus an
' optional HTML copy of the body with a header block. Settings come from the ConfigListe entry
' whose FolderToWatch equals the mailbox folder. Attachments with extensions outside the main list
' can be moved to a not-convertable folder, and every file flagged this way is listed in an alert
' sent through SendAlertOverFlow. Each message is deleted from the server once its steps have run.
' ReadEmailInProgress is raised during the run, and errors are collected in the returned
' OperationalResult instead of being thrown.
Imports System.IO
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Class Service1
    Inherits System.ServiceProcess.ServiceBase

    '################################################
    '######### Email Methoden #######################
#Region "Email"
    '#################################################
    Private Function ProcessMailbox2(ByVal c As Email_AltObject) As pelvozo.logging.OperationalResult(Of String)
        ' Inner failures set HasException and let the loop go on; Success is set only if the whole
        ' run reaches its end without the outer catch firing.
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            ' An empty server name returns at once with HasError, before ReadEmailInProgress is
            ' touched or any connection is made.
            If c.server = "" Then
                result.ResultMessages.Add("Server not defined.")
                result.HasError = True
                Return result
            End If
            ' MinimumAttachmentSize is in kilobytes and is multiplied by 1024 wherever it is
            ' compared, so a setting of 50 means 51200 bytes.
            Logging("Connecting Server: " & c.server & " with User: " & c.username & " and SSL: " & c.ssl & " for deleting Folder: " & c.folder & " / Min attachment Size: " & c.MinimumAttachmentSize * 1024, Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)


            ' Reset at the end of the method, after the outer Try, so it is cleared even when the
            ' outer catch handles an exception.
            ReadEmailInProgress = True
            Dim Empfaenger As String = ""
            Dim From As String = ""
            Dim MailBody As String = ""
            Dim Subject As String = ""
            Dim ZusatzInfo As String = ""
            Dim OutputDirectoryForAttachments As String = ""
            Dim AttachmentBodyHTM As String = ""
            ' FNCF, FNCE and FNCEF hold the not-convertable folder, the not-convertable mail
            ' setting and the always-mail setting taken from the matched configuration.
            Dim FNCF As String = ""
            Dim FNCE As String = ""
            Dim FNCEF As String = ""

            Dim GetAlsoBodyOfEmail As Boolean = False
            Dim SaveAttachmentsInSeperateFolder As Boolean = False
            Dim SaveAttachmentsInSeperateFolderName As String = ""

            ' If no configuration matches the folder, the settings below are read from this
            ' freshly created object, with whatever default values that type has.
            Dim ConfiguredItem As New C2PDF_Konfig_AltObject
            Dim allConfigs As New List(Of C2PDF_Konfig_AltObject)
            allConfigs = ConfigListe
            ' The first configuration whose FolderToWatch equals the mailbox folder wins, and the
            ' loop stops there.
            For Each Item As C2PDF_Konfig_AltObject In allConfigs
                If Item.FolderToWatch = c.folder Then
                    ConfiguredItem = Item
                    Exit For
                End If
            Next
            GetAlsoBodyOfEmail = ConfiguredItem.GetAlsoBodyOfEmail
            SaveAttachmentsInSeperateFolder = ConfiguredItem.EmailSaveAttachmentsInSeperateFolder
            SaveAttachmentsInSeperateFolderName = ConfiguredItem.EmailSaveAttachmentsInSeperateFolderName
            FNCF = ConfiguredItem.FileFormatNotConvertableFolder
            FNCE = ConfiguredItem.FileFormatNotConvertableEmail
            FNCEF = ConfiguredItem.FileFormatNotConvertableAlwaysMail

            ' The client is disposed in the Finally block further down, so the connection is
            ' released even when processing throws.
            Dim Pop3Client As New Limilabs.Client.POP3.Pop3()

            Try
                ' The ssl flag chooses between a plain and an SSL connection to the same server
                ' name.
                If Not c.ssl Then
                    Pop3Client.Connect(c.server) ' or ConnectSSL for SSL
                ElseIf c.ssl Then
                    Pop3Client.ConnectSSL(c.server) ' or ConnectSSL for SSL
                End If


                ' The stored password is decrypted with AES_Decrypt just before login.
                Pop3Client.UseBestLogin(c.username, AES_Decrypt(c.password, "Remove"))

                ' There are many ways of accessing the folders:
                ' - Poll all emails and then extract those that you need, the default
                ' - Get all uids, select the emails you need and then download them

                ' Here we will poll all emails and save all attachments
                For Each uid As String In Pop3Client.GetAll()
                    ' Recipients are cleared for each message so addresses from the previous
                    ' message are not carried into this one's sidecar files.
                    Empfaenger = ""
                    ' The raw message is downloaded by UID and parsed into a mail object that
                    ' every later step reads.
                    Dim Mail As Limilabs.Mail.IMail = New Limilabs.Mail.MailBuilder() _
    .CreateFromEml(Pop3Client.GetMessageByUID(uid))

                    Logging("Fetched email:", Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)

                    'Absender

                    For Each from1 As Limilabs.Mail.Headers.MailBox In Mail.From
                        ' With several From addresses, the last one in the loop is the one kept in
                        ' From.
                        From = from1.Address
                        Dim SenderName As String = from1.Name
                        Logging("Sender: " & from1.Name & " / " & from1.Address & "<br>", Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                    Next

                    'Empfänger

                    For Each mailbox As Limilabs.Mail.Headers.MailBox In Mail.To
                        If MailOriginalReceiver = "" Then
                            Empfaenger = mailbox.Address
                        Else
                            Empfaenger = Empfaenger & ";" & mailbox.Address
                        End If
                        Logging("Receiver: " & mailbox.Name & " / " & mailbox.Address & "<br>", Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                    Next
                    Subject = Mail.Subject
                    ' The plain-text body is used here only for the debug log.
                    MailBody = Mail.GetBodyAsText
                    Logging("Subject: " & Subject, Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Body: " & MailBody, Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)


                    ' Attachments go into the mailbox folder unless the subfolder option below
                    ' adds a level.
                    OutputDirectoryForAttachments = c.folder

                    ' The subfolder name comes from the configuration or, when that is empty, from
                    ' the subject; ExchangeVariables fills sender, recipients and subject
                    ' placeholders, DeleteForbiddenChars makes it usable as a folder name, and the
                    ' folder is created if missing.
                    If SaveAttachmentsInSeperateFolder = True Then
                        Dim SubfolderName As String = SaveAttachmentsInSeperateFolderName
                        If SubfolderName = "" Then SubfolderName = Subject
                        OutputDirectoryForAttachments = OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(ExchangeVariables(SubfolderName, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", From, Empfaenger, Subject, ""))
                        If Not Directory.Exists(OutputDirectoryForAttachments) Then Directory.CreateDirectory(OutputDirectoryForAttachments)
                    End If

                    ' Set by the first pass below when a PDF attachment is found without script or
                    ' auto-action markers; KonvertierterBody holds the temp path of that PDF.
                    Dim JetztKonvertierterBody As Boolean = False
                    Dim KonvertierterBody As String = ""


                    'First loop body att
                    Try
                        ' Each PDF overwrites KonvertierterBody, so it points to the last PDF
                        ' seen, while the flag, once set, stays set for the rest of this message.
                        For Each attachment2 As Limilabs.Mail.MIME.MimeData In Mail.Attachments
                            If Path.GetExtension(attachment2.SafeFileName).ToLower = ".pdf" Then
                                KonvertierterBody = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & attachment2.SafeFileName
                                attachment2.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & attachment2.SafeFileName)
                                ' The PDF is read as text only to search for the name tokens
                                ' below; the search is a plain substring test.
                                Dim inhalt As String = File.ReadAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & attachment2.SafeFileName)
                                ' A PDF containing either token falls into the empty branch and
                                ' leaves the flag unchanged.
                                If inhalt.Contains("/JavaScript") Or inhalt.Contains("/JS") Then

                                Else
                                    If inhalt.Contains("/OpenAction") Or inhalt.Contains("/AA") Then

                                    Else
                                        JetztKonvertierterBody = True
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' A failure in this pass is recorded, and the attachments are still saved
                        ' below.
                        result.HasException = True
                        result.ResultMessages.Add("Error checking attachments: " & ex.Message)
                    End Try


                    ' count numbers attachments in file names; it advances for every attachment
                    ' with a listed extension, including ones skipped for size, but not in the
                    ' Case Else branch.
                    Dim count As Integer = 1
                    ' Never changed in this method, so the body-saving conditions depend only on
                    ' GetAlsoBodyOfEmail.
                    Dim AttachmentMatchWithSize As Boolean = True
                    ' One 14-digit timestamp per message, so report.pdf as the second listed
                    ' attachment becomes report_<timestamp>_2.pdf.
                    Dim Ersatz As String = Date.Now.ToString("yyyyMMddHHmmss")

                    ' Entries are "FM;" followed by the saved path; they become the lines of the
                    ' alert text.
                    Dim FehlerdateiEinAnhang As New List(Of String)
                    For Each innerAttachment As Limilabs.Mail.MIME.MimeData In Mail.Attachments
                        ' The extension of the file-system-safe name, lower-cased, picks between
                        ' the main list and the Case Else branch.
                        Select Case Path.GetExtension(innerAttachment.SafeFileName).ToLower
                            Case ".pdf", ".doc", ".docx", ".xls", ".xlsx", ".csv", ".txt", ".pps", ".ppsx", ".ppt", ".pptx", ".vsd", ".vsx", ".jpg", ".jpeg", ".jpe", ".htm", ".html", ".msg", ".pjpeg", ".pjp", ".gif", ".tiff", ".tif", ".png", ".bmp", ".dib", ".mpd", ".dc2", ".eps", ".ffa", ".ffo", ".flr", ".g3", ".gx2"
                                'Anhang hat Größe
                                If innerAttachment.Size > (c.MinimumAttachmentSize * 1024) Then
                                    Logging("Attachment with Size " & innerAttachment.Size & " is bigger than " & (c.MinimumAttachmentSize * 1024), Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                                    Dim AttachmentName As String = Path.GetFileNameWithoutExtension(innerAttachment.SafeFileName) & "_" & Ersatz & "_" & count & Path.GetExtension(innerAttachment.SafeFileName)
                                    Logging("AttachmentName: " & AttachmentName, Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)

                                    ' The checked temp PDF is copied next to each saved attachment
                                    ' under that attachment's base name with .pdf, so invoice.docx
                                    ' as number 1 gives invoice_<timestamp>_1.pdf beside it.
                                    If JetztKonvertierterBody = True And File.Exists(KonvertierterBody) Then
                                        File.Copy(KonvertierterBody, OutputDirectoryForAttachments & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & Path.GetExtension(KonvertierterBody))
                                    End If

                                    ' The sidecar's lines are sender, recipients, subject and
                                    ' ZusatzInfo, which stays empty here; passing False replaces
                                    ' any existing file.
                                    My.Computer.FileSystem.WriteAllText(OutputDirectoryForAttachments & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & ".txt", From & vbCrLf & Empfaenger & vbCrLf & Subject & vbCrLf & ZusatzInfo, False)

                                    innerAttachment.Save(OutputDirectoryForAttachments & "\" & AttachmentName)

                                    Try
                                        Dim RemoveForbiddenCharsInSubjectHTM As String = ""

                                        ' The body HTML is written once per saved attachment; the
                                        ' file names depend only on the subject, so each pass
                                        ' overwrites the previous one.
                                        If GetAlsoBodyOfEmail = True And AttachmentMatchWithSize = True Then
                                            RemoveForbiddenCharsInSubjectHTM = OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(Subject) & ".htm"
                                            AttachmentBodyHTM = RemoveForbiddenCharsInSubjectHTM
                                            ' AttachmentBodyHTM remembers this .htm path so it can
                                            ' be deleted after the message loop; only the last
                                            ' path recorded is deleted there.
                                            Mail.SaveHtmlAs(RemoveForbiddenCharsInSubjectHTM, True)

                                            Dim Empfänger2 As String = ""
                                            Dim EmpfängerCC As String = ""

                                            ' To addresses are joined with " , " for the header
                                            ' block; the first one gets no separator.
                                            Dim mailboxIndex As Integer = 1
                                            For Each mailbox As Limilabs.Mail.Headers.MailBox In Mail.To
                                                If mailboxIndex = 1 Then
                                                    Empfänger2 = Empfänger2 & mailbox.Address
                                                Else
                                                    Empfänger2 = Empfänger2 & " , " & mailbox.Address
                                                End If
                                                mailboxIndex = mailboxIndex + 1
                                            Next
                                            ' The CC loop has its own Try with an empty catch, so
                                            ' a CC problem leaves the CC line partial or empty
                                            ' without stopping the HTML output.
                                            Try
                                                mailboxIndex = 1
                                                For Each mailbox As Limilabs.Mail.Headers.MailBox In Mail.Cc

                                                    If mailboxIndex = 1 Then
                                                        EmpfängerCC = EmpfängerCC & mailbox.Address
                                                    Else
                                                        EmpfängerCC = EmpfängerCC & " , " & mailbox.Address
                                                    End If
                                                    mailboxIndex = mailboxIndex + 1
                                                Next
                                            Catch ex As Exception

                                            End Try

                                            ' The .htm is read with the system default encoding
                                            ' and the result is written as UTF-8 to a separate
                                            ' .html file.
                                            Dim newcontent As String = File.ReadAllText(RemoveForbiddenCharsInSubjectHTM, System.Text.Encoding.Default)

                                            Dim Stelle As Integer = 0
                                            Dim Stelle2 As Integer = pelvozo.regexFunctions.GetEndPositionOfText(newcontent, "<body")

                                            ' A result of -1 from the search is treated as not
                                            ' found, and the header block then goes at the very
                                            ' start of the content.
                                            If Stelle2 = -1 Then Stelle = 0 Else Stelle = Stelle2
                                            ' Address and subject values are HTML-encoded before
                                            ' insertion, while the send date is inserted as plain
                                            ' text.
                                            Dim Kopfdaten As String = "Absender: " & System.Net.WebUtility.HtmlEncode(Mail.Sender.Address.ToString) & " Sendezeitpunkt: " & Mail.Date.ToString & "<br>" & "Empfänger: " & System.Net.WebUtility.HtmlEncode(Empfänger2) & "<br>" & "CC: " & System.Net.WebUtility.HtmlEncode(EmpfängerCC) & "<br>" & "Betreff: " & System.Net.WebUtility.HtmlEncode(Mail.Subject.ToString) & "<br>"
                                            newcontent = newcontent.Insert(Stelle, Kopfdaten)

                                            ' A subject-named sidecar with the same four lines is
                                            ' written beside the .html file.
                                            My.Computer.FileSystem.WriteAllText(OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(Subject) & ".txt", From & vbCrLf & Empfaenger & vbCrLf & Subject & vbCrLf & ZusatzInfo, False)
                                            File.WriteAllText(OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(Subject) & ".html", newcontent, System.Text.Encoding.UTF8)
                                        End If
                                    Catch ex As Exception
                                        result.HasException = True
                                        result.ResultMessages.Add("Error processing html: " & ex.Message)
                                    End Try


                                    ' A saved .txt attachment is listed for the alert only when
                                    ' both the not-convertable folder and the mail setting are
                                    ' filled.
                                    If Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".txt" And FNCF <> "" And FNCE <> "" Then
                                        FehlerdateiEinAnhang.Add("FM;" & OutputDirectoryForAttachments & "\" & AttachmentName)

                                    End If
                                    ' Listed extensions missing from this sublist, such as .jpg,
                                    ' .png or .htm, are reported whenever FNCE is filled; .txt is
                                    ' in the sublist, so it is reported only by the check above.
                                    If Not (Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".pdf" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".doc" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".docx" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".xls" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".xlsx" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".csv" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".pps" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".ppsx" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".txt" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".html" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".ppt" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".pptx" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".vsd" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".vsx" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".msg" Or Path.GetExtension(innerAttachment.SafeFileName).ToLower = ".mpd") And FNCE <> "" Then
                                        FehlerdateiEinAnhang.Add("FM;" & OutputDirectoryForAttachments & "\" & AttachmentName)

                                    End If

                                Else
                                    ' This log line uses the original FileName rather than
                                    ' SafeFileName.
                                    Logging("Attachment: " & innerAttachment.FileName & " with size " & innerAttachment.Size & " is smaller than " & (c.MinimumAttachmentSize * 1024) & " -> not saving.", Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)

                                End If
                                count = count + 1
                            ' Any extension outside the main list is saved with a sidecar, listed
                            ' for the alert when FNCE is filled, and moved to the not-convertable
                            ' folder when FNCF is filled.
                            Case Else
                                'Anhang hat Größe
                                If innerAttachment.Size > (c.MinimumAttachmentSize * 1024) Then
                                    Logging("Attachment with Size " & innerAttachment.Size & " is bigger than " & (c.MinimumAttachmentSize * 1024), Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                                    Dim AttachmentName As String = Path.GetFileNameWithoutExtension(innerAttachment.SafeFileName) & "_" & Ersatz & "_" & count & Path.GetExtension(innerAttachment.SafeFileName)
                                    Logging("AttachmentName: " & AttachmentName, Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                                    My.Computer.FileSystem.WriteAllText(OutputDirectoryForAttachments & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & ".txt", From & vbCrLf & Empfaenger & vbCrLf & Subject & vbCrLf & ZusatzInfo, False)
                                    innerAttachment.Save(OutputDirectoryForAttachments & "\" & AttachmentName)


                                    If FNCE <> "" Then
                                        FehlerdateiEinAnhang.Add("FM;" & OutputDirectoryForAttachments & "\" & AttachmentName)
                                    End If


                                    If FNCF <> "" Then
                                        ' Placeholders in FNCF are filled from the network user
                                        ' name, the fifteen meta values and the last segment of
                                        ' the output path, so C:\in\Invoices supplies "Invoices".
                                        Dim FNCFNEW As String = ExchangeVariables(FNCF, "", "", "", "", "", "", "", "", "", "", "", "", "", "", XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString, _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString, _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", OutputDirectoryForAttachments.Substring(OutputDirectoryForAttachments.LastIndexOf("\") + 1))

                                        Try
                                            If Not Directory.Exists(FNCFNEW) Then
                                                Directory.CreateDirectory(FNCFNEW)
                                            End If
                                            ' On a name clash in the target, the copy gets a
                                            ' prefix built from date and time parts without zero
                                            ' padding, so its length varies with the date.
                                            If File.Exists(FNCFNEW & "\" & AttachmentName) Then
                                                Dim Ersatz2 As String = Year(Now()) & Month(Now()) & Microsoft.VisualBasic.DateAndTime.Day(Now()) & Microsoft.VisualBasic.DateAndTime.Hour(Now()) & Microsoft.VisualBasic.DateAndTime.Minute(Now()) & Microsoft.VisualBasic.DateAndTime.Second(Now())
                                                File.Copy(OutputDirectoryForAttachments & "\" & AttachmentName, FNCFNEW & "\" & Ersatz2 & "_" & AttachmentName, True)
                                            Else
                                                File.Copy(OutputDirectoryForAttachments & "\" & AttachmentName, FNCFNEW & "\" & AttachmentName, True)
                                            End If
                                            ' Copy then delete makes this a move; the saved
                                            ' attachment no longer stays in the watch folder.
                                            File.Delete(OutputDirectoryForAttachments & "\" & AttachmentName)

                                            ' The attachment's sidecar is moved with it so both
                                            ' stay together in the target folder.
                                            If File.Exists(OutputDirectoryForAttachments & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & ".txt") Then
                                                File.Copy(OutputDirectoryForAttachments & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & ".txt", FNCFNEW & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & ".txt", True)
                                                File.Delete(OutputDirectoryForAttachments & "\" & Path.GetFileNameWithoutExtension(AttachmentName) & ".txt")
                                            End If
                                            Logging("Moving File From: " & SourceFileWhenProcessStarts & " To:" & FNCFNEW, Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                                        Catch ex As Exception
                                            ' A failed move is recorded, and the next attachment
                                            ' is still processed.
                                            result.HasException = True
                                            result.ResultMessages.Add("Error moving moving file from Folder " & SourceFileWhenProcessStarts & " ToFolder:" & FNCFNEW & " " & ex.Message)
                                        End Try
                                    End If

                                Else
                                    Logging("Attachment: " & innerAttachment.FileName & " with size " & innerAttachment.Size & " is smaller than " & (c.MinimumAttachmentSize * 1024) & " -> not saving.", Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                                End If


                        End Select

                    Next

                    Try
                        ' The temp PDF is removed only after all attachments, because the loop
                        ' above copies it once per saved attachment.
                        If JetztKonvertierterBody = True And File.Exists(KonvertierterBody) Then
                            File.Delete(KonvertierterBody)
                        End If
                    Catch ex As Exception
                        result.HasException = True
                        result.ResultMessages.Add("Error checking converting body: " & ex.Message)
                    End Try

                    ' An alert is sent only when the mail setting is filled and at least one file
                    ' was listed.
                    If FNCE <> "" And FehlerdateiEinAnhang.Count > 0 Then
                        'pack
                        Dim FehlermailCreated As String = "Auflistung von Fehlerdateien:"
                        For Each item As String In FehlerdateiEinAnhang
                            ' Each entry is followed by a line break; the first entry follows the
                            ' heading text directly.
                            FehlermailCreated &= item & vbCrLf
                        Next
                        'Senden des Fehlerfiles
                        If FNCEF Then
                            FehlermailCreated = FehlermailCreated & "Fehlerdateien-Infos " & ExchangeVariables(FNCF, "", "", "", "", "", "", "", "", "", "", "", "", "", "", XST_NetworkUsername.ToString, _Meta1.ToString, _Meta2.ToString, _Meta3.ToString, _Meta4.ToString, _Meta5.ToString, _Meta6.ToString, _Meta7.ToString, _Meta8.ToString, _Meta9.ToString, _Meta10.ToString, _Meta11.ToString, _Meta12.ToString, _Meta13.ToString, _Meta14.ToString, _Meta15.ToString, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", OutputDirectoryForAttachments.Substring(OutputDirectoryForAttachments.LastIndexOf("\") + 1)) & " (Absender: " & From & " / Empfänger: " & Empfaenger & " / Betreff: " & Subject & " / Datum: " & Mail.Date & ")"
                            SendAlertOverFlow(FehlermailCreated, "")

                        ElseIf FNCF = "" Then
                            FehlermailCreated = FehlermailCreated & "Fehlerdateien-Infos (Absender: " & From & " / Empfänger: " & Empfaenger & " / Betreff: " & Subject & " / Datum: " & Mail.Date & ")"
                            SendAlertOverFlow(FehlermailCreated, "")
                        End If

                    End If

                    Try
                        'DAS AUCH SPEICHERN

                        If GetAlsoBodyOfEmail = True And AttachmentMatchWithSize = True Then
                            Dim RemoveForbiddenCharsInSubjectHTM As String = OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(Subject) & ".htm"
                            AttachmentBodyHTM = RemoveForbiddenCharsInSubjectHTM
                            Mail.SaveHtmlAs(RemoveForbiddenCharsInSubjectHTM, True)

                            Dim Empfänger2 As String = ""
                            Dim EmpfängerCC As String = ""

                            Dim mailboxIndex As Integer = 1
                            For Each mailbox As Limilabs.Mail.Headers.MailBox In Mail.To
                                If mailboxIndex = 1 Then
                                    Empfänger2 = Empfänger2 & mailbox.Address
                                Else
                                    Empfänger2 = Empfänger2 & " , " & mailbox.Address
                                End If
                                mailboxIndex = mailboxIndex + 1
                            Next
                            Try
                                mailboxIndex = 1
                                For Each mailbox As Limilabs.Mail.Headers.MailBox In Mail.Cc
                                    If mailboxIndex = 1 Then
                                        EmpfängerCC = EmpfängerCC & mailbox.Address
                                    Else
                                        EmpfängerCC = EmpfängerCC & " , " & mailbox.Address
                                    End If
                                    mailboxIndex = mailboxIndex + 1
                                Next
                            Catch ex As Exception

                            End Try

                            Dim newcontent As String = File.ReadAllText(RemoveForbiddenCharsInSubjectHTM, System.Text.Encoding.Default)

                            Dim Stelle As Integer = 0
                            Dim Stelle2 As Integer = pelvozo.regexFunctions.GetEndPositionOfText(newcontent, "<body")

                            If Stelle2 = -1 Then Stelle = 0 Else Stelle = Stelle2
                            Dim Kopfdaten As String = "Absender: " & System.Net.WebUtility.HtmlEncode(Mail.Sender.Address.ToString) & " Sendezeitpunkt: " & Mail.Date.ToString & "<br>" & "Empfänger: " & System.Net.WebUtility.HtmlEncode(Empfänger2) & "<br>" & "CC: " & System.Net.WebUtility.HtmlEncode(EmpfängerCC) & "<br>" & "Betreff: " & System.Net.WebUtility.HtmlEncode(Mail.Subject.ToString) & "<br>"
                            newcontent = newcontent.Insert(Stelle, Kopfdaten)

                            My.Computer.FileSystem.WriteAllText(OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(Subject) & ".txt", From & vbCrLf & Empfaenger & vbCrLf & Subject & vbCrLf & ZusatzInfo, False)
                            File.WriteAllText(OutputDirectoryForAttachments & "\" & DeleteForbiddenChars(Subject) & ".html", newcontent, System.Text.Encoding.UTF8)

                        End If
                    Catch ex As Exception
                        result.HasException = True
                        result.ResultMessages.Add("Error processing html: " & ex.Message)
                    End Try

                    ' Reached only when every step for this message returned; an exception outside
                    ' the inner Try blocks, such as a failed save, goes to the outer catch, leaves
                    ' this message on the server and ends the loop.
                    Pop3Client.DeleteMessageByUID(uid)
                    Logging("Deleted Message on Server", Logtypes.Debug, Reflection.MethodBase.GetCurrentMethod.Name)

                Next

                ' The session is closed only after the message loop has finished.
                Pop3Client.Close()

                Try
                    ' Only the .htm path recorded last is deleted; the .html and .txt files
                    ' written beside it are not touched.
                    If File.Exists(AttachmentBodyHTM) Then File.Delete(AttachmentBodyHTM)
                Catch ex As Exception
                    result.HasException = True
                    result.ResultMessages.Add("Error deleting HTML: " & ex.Message)
                End Try

            Finally
                If Pop3Client IsNot Nothing Then
                    ' Dispose is called through IDisposable on every exit from the inner Try.
                    DirectCast(Pop3Client, IDisposable).Dispose()
                End If
            End Try

            ' Reached only when nothing escaped to the outer catch, even if inner steps set
            ' HasException.
            result.Success = True
        Catch ex As Exception
            result.HasException = True
            result.ResultMessages.Add("Error processing mail from Server: " & ex.Message & vbCrLf)
        End Try
        ReadEmailInProgress = False

        ' The caller reads Success, HasError, HasException and ResultMessages from this object,
        ' since errors are not rethrown.
        Return result
    End Function

#End Region 'Email Methoden

End Class
