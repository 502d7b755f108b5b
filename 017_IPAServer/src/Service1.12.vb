' Polls one configured IMAP mailbox and turns each selected message into a single merged PDF in a
' local folder, with a text file holding the sender's address next to it. ProcessMailbox takes the
' mailbox settings from c and finds the matching conversion entry in ConfigListe by folder. For
' each message it saves the qualifying PDF attachments and, optionally, a rendered copy of the
' body into a temporary directory. It then renames those files into numbered bands so that sorting
' gives the page order, merges them, and moves the result into c.folder. It resets shared fields
' such as ReadEmailInProgress and the MailOriginal* values as it goes, and it collects every
' failure in the returned OperationalResult instead of throwing.
Imports System.ServiceProcess
Imports System.Reflection
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports Limilabs.Mail
Imports Limilabs.Mail.MIME
Imports Limilabs.Client.IMAP

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Returns a result whose ResultMessages collects the failures of each stage. Every stage is
    ''' wrapped in its own Try, so one failed attachment, body conversion or merge does not stop the
    ''' next message from being processed.
    ''' </summary>
    Private Function ProcessMailbox(ByVal c As ipa_api.sellenex.ipadbconnect.objects.Email_AltObject) As pelvozo.logging.OperationalResult(Of String)

        Dim r As New pelvozo.logging.OperationalResult(Of String)


        Try
            ' Returns at once when no server is configured. This happens before
            ' ReadEmailInProgress is set, so the flag is never left True on this path.
            If c.server = "" Then
                r.ResultMessages.Add(My.Resources.NoServerConfigured)
                r.HasError = True
                Return r
            End If

            ' MinimumAttachmentSize is held in kilobytes, so it is logged in bytes (×1024), the
            ' same unit the size check below uses.
            Logging(My.Resources.ProcessSetting & c.server & ", " & _
            My.Resources.Username & ": " & c.username & ", " & _
            My.Resources.SSL & ": " & c.ssl & ", " & _
            My.Resources.Folder & ": " & c.folder & ", " & _
            My.Resources.MinimumAttachmentSize & ": " & c.MinimumAttachmentSize * 1024, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)

            ' These class fields are shared with code outside this method. They are cleared before
            ' any message is read so that no values from an earlier mailbox run remain.
            ReadEmailInProgress = True
            MailOriginalSender = ""
            MailOriginalReceiver = ""
            MailOriginalSubject = ""
            MailOriginalSubject2 = ""
            MailOriginalBody = ""
            MailOriginalSenderName = ""
            Dim attachmentdir As String = ""
            Dim MailBodyFilePath As String = ""
            Dim movetofolder As String = ""
            Dim attachmentsaswellasbodytopdf As Boolean = False
            EmailImapMoveToFolder = ""
            Dim cFirstConfigEntry As New ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject
            Dim cConfiguratedAccounts As New List(Of ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject)
            cConfiguratedAccounts = ConfigListe
            ' Takes the first configuration entry whose FolderToWatch equals c.folder. If none
            ' matches, cFirstConfigEntry keeps its default-constructed values, and every setting
            ' read below comes from that default object.
            For Each x As ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject In cConfiguratedAccounts
                If x.FolderToWatch = c.folder Then
                    cFirstConfigEntry = x
                    Exit For
                End If
            Next
            attachmentsaswellasbodytopdf = cFirstConfigEntry.GetAlsoBodyOfEmail
            Dim savetomorefolders As Boolean = cFirstConfigEntry.EmailSaveAttachmentsInSeperateFolder
            Dim savetomorefoldersname As String = cFirstConfigEntry.EmailSaveAttachmentsInSeperateFolderName
            movetofolder = cFirstConfigEntry.EmailImapMoveToFolder
            Dim FileFormatNotConvertableFolder As String = cFirstConfigEntry.FileFormatNotConvertableFolder
            Dim FileFormatNotConvertableEmail As String = cFirstConfigEntry.FileFormatNotConvertableEmail
            Dim FileFormatNotConvertableAlwaysMail As String = cFirstConfigEntry.FileFormatNotConvertableAlwaysMail
            ' The move target is also copied into the class field EmailImapMoveToFolder, so code
            ' outside this method can read it.
            EmailImapMoveToFolder = cFirstConfigEntry.EmailImapMoveToFolder

            Try
                Using Client As New Imap()
                    'Connecting
                    If c.ssl = False Then
                        Client.Connect(c.server)
                    Else
                        If c.ssl = True Then
                            Client.ConnectSSL(c.server)
                        End If
                    End If
                    'User
                    Client.UseBestLogin(c.username, AES_Decrypt(c.password, My.Resources.EmpfangenPasswort))
                    Client.SelectInbox()

                    Dim uids As List(Of Long)

                    ' With no move-to folder configured, only unseen messages are fetched. With
                    ' one configured, every message in the inbox is fetched.
                    If movetofolder = "" Then
                        uids = Client.Search(Flag.Unseen)
                    Else
                        uids = Client.Search(Flag.All)
                    End If

                    For Each uid As Long In uids
                        'Mail
                        MailOriginalReceiver = ""
                        ' Fetches the raw message by its UID and parses it into an IMail, which
                        ' every later step reads from.
                        Dim eml As Byte() = Client.GetMessageByUID(uid)
                        Dim mail As IMail = New MailBuilder().CreateFromEml(eml)

                        Logging(My.Resources.ProcessEmail, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)

                        'Absender
                        For Each element As Limilabs.Mail.Headers.MailBox In mail.From
                            MailOriginalSender = element.Address
                            MailOriginalSenderName = element.Name
                            Logging(My.Resources.FriendlyNameSender & element.Name & " <" & element.Address & ">", My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Next
                        'Empfaenger
                        For Each element As Limilabs.Mail.Headers.MailBox In mail.To
                            ' Joins all To addresses with "; ". For example, a@x and b@y give
                            ' "a@x; b@y".
                            If MailOriginalReceiver = "" Then
                                MailOriginalReceiver = element.Address
                            Else
                                MailOriginalReceiver = MailOriginalReceiver & "; " & element.Address
                            End If

                            Logging(My.Resources.ReceiverFriendlyName & element.Name & " <" & element.Address & ">", My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Next
                        'Betreff
                        Try
                            MailOriginalSubject = mail.Subject
                            MailOriginalSubject2 = mail.Subject

                            Logging(My.Resources.Subject & MailOriginalSubject, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Catch ex As Exception
                        End Try
                        'Mail-Body
                        Try
                            MailOriginalBody = mail.GetBodyAsText

                            Logging(My.Resources.MailBodyText & MailOriginalBody, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Catch ex As Exception
                        End Try

                        ' The temporary directory is emptied or created for each message, so files
                        ' from the previous message never end up in this message's merge.
                        attachmentdir = Path.GetTempPath & My.Resources.attachmentdir
                        If Directory.Exists(attachmentdir) = False Then
                            Directory.CreateDirectory(attachmentdir)
                        Else
                            System.IO.Directory.Delete(attachmentdir, True)
                            Directory.CreateDirectory(attachmentdir)
                        End If

                        Dim i As Integer = 1
                        Dim s As Boolean = True
                        Dim currentdatetime As String
                        ' One timestamp is taken per message and shared by all its attachment
                        ' names. The counter i keeps those names apart.
                        currentdatetime = DateTime.Now.ToString(My.Resources.DateFormatforFileName)
                        Dim attachmentdirs As New List(Of String)
                        Dim allattachments As New List(Of String)
                        Dim numberofattachments As Integer = 0

                        Try
                            For Each attachment As Limilabs.Mail.MIME.MimeData In mail.Attachments

                                ' Only attachments whose lower-cased extension equals
                                ' FileFilterPDF are considered. Other attachments are skipped
                                ' without being counted.
                                If System.IO.Path.GetExtension(attachment.SafeFileName).ToLower = My.Resources.FileFilterPDF Then
                                    ' The size must be strictly greater than the limit in bytes.
                                    ' With MinimumAttachmentSize 50 the limit is 51200, so an
                                    ' attachment of exactly 51200 bytes is logged and skipped.
                                    If attachment.Size > c.MinimumAttachmentSize * 1024 Then


                                        Logging(My.Resources.AttachmentNumber & i, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                        Logging(My.Resources.EmailSize & attachment.Size & My.Resources.MaximumFileSize & c.MinimumAttachmentSize * 1024, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)

                                        ' The new name is the original base name, the timestamp
                                        ' and the counter, joined by the ConcatenationOfTimestamp
                                        ' separator, followed by the original extension.
                                        Dim filenameNeu As String = System.IO.Path.GetFileNameWithoutExtension(attachment.SafeFileName) & My.Resources.ConcatenationOfTimestamp & currentdatetime & My.Resources.ConcatenationOfTimestamp & i & System.IO.Path.GetExtension(attachment.SafeFileName)

                                        Logging(My.Resources.Filename & filenameNeu, My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                        ' When the resource pattern matches, the name is rebuilt
                                        ' from its first three underscore-separated parts, with
                                        ' the third padded to three digits. For example, a third
                                        ' part "7" becomes "007".
                                        Dim chars_first = Regex.Match(filenameNeu, My.Resources.Regex)
                                        If chars_first.Success Then
                                            Dim ts As String() = System.IO.Path.GetFileNameWithoutExtension(filenameNeu).Split("_"c)
                                            filenameNeu = ts(0) & My.Resources.ConcatenationOfTimestamp & ts(1) & My.Resources.ConcatenationOfTimestamp & ts(2).PadLeft(3, "0"c) & My.Resources.FileFilterPDF
                                        End If

                                        attachment.Save(attachmentdir & My.Resources.SlashReverse & filenameNeu)
                                        allattachments.Add(attachmentdir & My.Resources.SlashReverse & filenameNeu)
                                        ' numberofattachments counts the files actually saved. The
                                        ' merge step later uses it as the number of list entries
                                        ' to load.
                                        numberofattachments = numberofattachments + 1

                                    Else
                                        Logging(My.Resources.Attachment & i & ": " & attachment.FileName & " (" & attachment.Size & My.Resources.MaximumFileSize & c.MinimumAttachmentSize * 1024 & ")", My.Resources.CatReadEmail, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                    End If
                                    ' The counter advances for every PDF-extension attachment,
                                    ' including those too small to keep. With three PDFs where the
                                    ' second is too small, the saved files carry 1 and 3.
                                    i = i + 1
                                End If
                            Next

                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringOutputOfAttachments & ex.Message)
                        End Try

                        Try
                            ' s is only set True above, so the configuration flag
                            ' GetAlsoBodyOfEmail alone decides whether the body is rendered.
                            If attachmentsaswellasbodytopdf And s Then
                                ' The body path has no extension yet. The unedited HTML, the
                                ' edited HTML and the PDF are all derived from it by appending a
                                ' different resource suffix.
                                MailBodyFilePath = attachmentdir & My.Resources.MailExtract + DeleteForbiddenChars(MailOriginalSubject, True) + My.Resources.PathDocumentSaveFilter
                                mail.SaveHtmlAs(MailBodyFilePath & My.Resources.FileHTMLFilter, True)
                                Dim NewInfo As String = ""
                                Dim NewInfocc As String = ""
                                Dim addressIndex As Integer = 1

                                ' The To and Cc lists are joined separately, each in its own empty
                                ' catch, so a bad header leaves that list partial without blocking
                                ' the page header.
                                Try
                                    addressIndex = 1
                                    For Each element As Limilabs.Mail.Headers.MailBox In mail.To
                                        If addressIndex = 1 Then
                                            NewInfo += element.Address
                                        Else
                                            NewInfo = NewInfo & My.Resources.SemicolonWithSpace & element.Address
                                        End If
                                        addressIndex = addressIndex + 1
                                    Next
                                Catch ex As Exception
                                End Try
                                Try
                                    addressIndex = 1
                                    For Each element As Limilabs.Mail.Headers.MailBox In mail.Cc
                                        If addressIndex = 1 Then
                                            NewInfocc += element.Address
                                        Else
                                            NewInfocc = NewInfocc & My.Resources.SemicolonWithSpace & element.Address
                                        End If
                                        addressIndex = addressIndex + 1
                                    Next
                                Catch ex As Exception
                                End Try
                                ' Reads the rendered HTML back so that a header block can be
                                ' inserted into it.
                                Dim htmlContent As String = System.IO.File.ReadAllText(MailBodyFilePath & My.Resources.FileHTMLFilter, System.Text.Encoding.Default)
                                Dim StartofHTML As Integer = 0
                                ' The block goes right after the end of the StartHTMLTag text, or
                                ' at position 0 when that text is not found (-1). For example, if
                                ' the tag text ends at index 120, the insertion happens at index
                                ' 120.
                                Dim startposition As Integer = pelvozo.regexFunctions.GetEndPositionOfText(htmlContent, My.Resources.StartHTMLTag)
                                If startposition = -1 Then
                                    StartofHTML = 0
                                Else
                                    StartofHTML = startposition
                                End If

                                ' The header block is built from the Sender address, the date, the
                                ' joined To and Cc lists and the subject, separated by the BR
                                ' resources.
                                Dim str2 As String = My.Resources.FromEmailAddress & mail.Sender.Address.ToString & My.Resources.BR & My.Resources.DatumEmail & mail.Date.ToString & My.Resources.BR & My.Resources.TOEMailAddress & NewInfo & My.Resources.BR & My.Resources.CCEMailAddress & NewInfocc & My.Resources.BR & My.Resources.Subject & mail.Subject.ToString & My.Resources.BR2


                                htmlContent = htmlContent.Insert(StartofHTML, str2)

                                ' The edited HTML is written as UTF-8 under its own suffix. The
                                ' unedited file is then deleted, so only the edited version is
                                ' left for conversion.
                                System.IO.File.WriteAllText(MailBodyFilePath & My.Resources.FileHTMLFilterEdited, htmlContent, System.Text.Encoding.UTF8)
                                If System.IO.File.Exists(MailBodyFilePath & My.Resources.FileHTMLFilter) Then
                                    System.IO.File.Delete(MailBodyFilePath & My.Resources.FileHTMLFilter)
                                End If
                            End If

                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringTheAdaptationOfTheHTMLFile & ex.Message)
                        End Try


                        Try
                            ' Runs whether or not the body was rendered above. On any failure the
                            ' error is recorded, and the body PDF is neither added to the list nor
                            ' counted.
                            ConvertHtmlFileToPdf(MailBodyFilePath & My.Resources.FileHTMLFilterEdited, True)
                            ' Adds the path the merge expects the converter to have written: the
                            ' body path with the PDF extension.
                            allattachments.Add(MailBodyFilePath & My.Resources.FileFilterPDF)
                            numberofattachments = numberofattachments + 1

                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringHTMLToPDFConversion & ex.Message)
                        End Try

                        Try
                            ' Sorting and then reversing leaves the paths in descending order
                            ' before matching files are counted against the resource pattern.
                            allattachments.Sort()
                            Dim fileDeleted As New List(Of Integer)
                            Dim fileDeletedFilePath As New List(Of String)
                            allattachments.Reverse()
                            Dim fileNumber As Integer = 0
                            Dim fileRegex As New Regex(My.Resources.Regex)

                            Dim regexMatches As Integer = 0

                            For Each fileName As String In allattachments
                                If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                    regexMatches += 1
                                End If
                            Next

                            ' With one or two matches, only the first match in the descending list
                            ' is renamed into the 10000 band. Exit For is needed because RemoveAt
                            ' changes the list being enumerated, and the For Each would fail on
                            ' its next step. Any second match stays in the list and is handled by
                            ' the 50000 pass.
                            If regexMatches = 1 Or regexMatches = 2 Then
                                For Each fileName As String In allattachments
                                    If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                        Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(10000 + fileNumber) & My.Resources.FileFilterPDF

                                        System.IO.File.Move(fileName, fNewDeleted)
                                        fileDeletedFilePath.Add(fNewDeleted)
                                        allattachments.RemoveAt(fileNumber)
                                        Exit For
                                    End If
                                    ' In this branch fileNumber grows only past non-matching
                                    ' files, so it equals the list index of the first match when
                                    ' RemoveAt uses it.
                                    fileNumber = fileNumber + 1
                                Next
                            Else
                                ' With zero or three or more matches, every match except the last
                                ' is renamed. The countdown stops at one, so with three matches
                                ' the first two move and the third is left for the 50000 pass.
                                ' With zero matches nothing moves.
                                Dim regexMatchesFileNumber As Integer = regexMatches
                                For Each fileName As String In allattachments
                                    If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                        If regexMatchesFileNumber > 1 Then
                                            ' The offset added to 10000 comes from fileNumber,
                                            ' formatted with the NumberformattingforMailExcelFax
                                            ' resource format string and converted to a number.
                                            Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(10000 + CDbl(String.Format(My.Resources.NumberformattingforMailExcelFax, fileNumber))) & My.Resources.FileFilterPDF
                                            System.IO.File.Move(fileName, fNewDeleted)
                                            fileDeletedFilePath.Add(fNewDeleted)
                                            fileDeleted.Add(fileNumber)
                                            regexMatchesFileNumber -= 1
                                        End If
                                    End If
                                    fileNumber = fileNumber + 1
                                Next

                                ' Indices are removed from the highest down, so each RemoveAt
                                ' leaves the indices still to be removed unchanged.
                                For index As Integer = allattachments.Count - 1 To 0 Step -1
                                    If fileDeleted.Contains(index) Then
                                        allattachments.RemoveAt(index)
                                    End If
                                Next
                            End If

                            ' The list is sorted ascending again. Each following pass renames its
                            ' matches into its own band (20000, 30000, 40000), with fileNumber
                            ' counting positions in the current list. The matched entries are then
                            ' removed before the next pattern runs.
                            allattachments.Sort()
                            fileDeleted.Clear()
                            fileNumber = 0
                            fileRegex = New Regex(My.Resources.Regexforxlsxfiles)
                            For Each fileName As String In allattachments
                                If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                    Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(20000 + fileNumber) & My.Resources.FileFilterPDF
                                    System.IO.File.Move(fileName, fNewDeleted)
                                    fileDeletedFilePath.Add(fNewDeleted)
                                    fileDeleted.Add(fileNumber)
                                End If
                                fileNumber = fileNumber + 1
                            Next


                            For index As Integer = allattachments.Count - 1 To 0 Step -1
                                If fileDeleted.Contains(index) Then
                                    allattachments.RemoveAt(index)
                                End If
                            Next

                            fileDeleted.Clear()
                            fileNumber = 0
                            fileRegex = New Regex(My.Resources.Regexforxlsfiles)
                            For Each fileName As String In allattachments
                                If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                    Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(30000 + fileNumber) & My.Resources.FileFilterPDF
                                    System.IO.File.Move(fileName, fNewDeleted)
                                    fileDeletedFilePath.Add(fNewDeleted)
                                    fileDeleted.Add(fileNumber)
                                End If
                                fileNumber = fileNumber + 1
                            Next


                            For index As Integer = allattachments.Count - 1 To 0 Step -1
                                If fileDeleted.Contains(index) Then
                                    allattachments.RemoveAt(index)
                                End If
                            Next

                            fileDeleted.Clear()
                            fileNumber = 0
                            fileRegex = New Regex(My.Resources.Regexforxlfiles)
                            For Each fileName As String In allattachments
                                If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                    Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(40000 + fileNumber) & My.Resources.FileFilterPDF
                                    System.IO.File.Move(fileName, fNewDeleted)
                                    fileDeletedFilePath.Add(fNewDeleted)
                                    fileDeleted.Add(fileNumber)
                                End If
                                fileNumber = fileNumber + 1
                            Next


                            For index As Integer = allattachments.Count - 1 To 0 Step -1
                                If fileDeleted.Contains(index) Then
                                    allattachments.RemoveAt(index)
                                End If
                            Next

                            fileDeleted.Clear()
                            ' The remaining list is reversed once more. Any file still matching
                            ' the first pattern is renamed into the 50000 band.
                            allattachments.Reverse()
                            fileNumber = 0
                            fileRegex = New Regex(My.Resources.Regex)
                            For Each fileName As String In allattachments
                                If fileRegex.Match(System.IO.Path.GetFileName(fileName)).Success Then
                                    Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(50000 + fileNumber) & My.Resources.FileFilterPDF
                                    System.IO.File.Move(fileName, fNewDeleted)
                                    fileDeletedFilePath.Add(fNewDeleted)
                                    fileDeleted.Add(fileNumber)
                                End If
                                fileNumber = fileNumber + 1
                            Next


                            For index As Integer = allattachments.Count - 1 To 0 Step -1
                                If fileDeleted.Contains(index) Then
                                    allattachments.RemoveAt(index)
                                End If
                            Next

                            ' Every file that matched no pattern is renamed into the 60000 band,
                            ' in its current list order.
                            If allattachments.Count > 0 Then
                                fileNumber = 0
                                For Each fileName As String In allattachments
                                    Dim fNewDeleted As String = System.IO.Path.GetDirectoryName(fileName) & My.Resources.SlashReverse & CStr(60000 + fileNumber) & My.Resources.FileFilterPDF
                                    System.IO.File.Move(fileName, fNewDeleted)
                                    fileDeletedFilePath.Add(fNewDeleted)
                                    fileNumber = fileNumber + 1
                                Next
                            End If

                            ' Every renamed path lives in the same directory under a five-digit
                            ' numeric name while fewer than 10000 files share a band, so a plain
                            ' string sort orders the files by band, then by position. This sorted
                            ' list replaces allattachments.
                            fileDeletedFilePath.Sort()
                            allattachments.Clear()
                            allattachments = fileDeletedFilePath
                            fileDeletedFilePath = Nothing

                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringSortingOfAttachments & ex.Message)
                        End Try

                        Dim Savefilename As String

                        Try
                            allattachments.Sort()

                            ' One PDF object is created for each counted file, taken from the
                            ' first numberofattachments entries of the sorted list. With no files
                            ' the array is empty, pdf(0) raises, and the catch records a merge
                            ' error.
                            Dim pdf() As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF(numberofattachments - 1) {}

                            For i = 0 To numberofattachments - 1
                                pdf(i) = New GdPicture14.GdPicturePDF()
                                pdf(i).LoadFromFile(allattachments(i), False)
                            Next


                            ' The first document merges the whole array, including itself. The
                            ' result is saved under a new GUID name in the directory of the body
                            ' path.
                            Dim mergedPdf As GdPicture14.GdPicturePDF = pdf(0).MergeDocuments(pdf)
                            Savefilename = System.Guid.NewGuid.ToString()
                            mergedPdf.SaveToFile(Path.GetDirectoryName(MailBodyFilePath) & My.Resources.SlashReverse & Savefilename & My.Resources.PDFFilter)
                            mergedPdf.CloseDocument()
                            mergedPdf.Dispose()

                            ' The source documents are closed and disposed only after the merged
                            ' file has been saved.
                            For i = 0 To numberofattachments - 1
                                pdf(i).CloseDocument()
                                pdf(i).Dispose()
                            Next

                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringMergeOfAttachments & ex.Message)
                        End Try

                        ' Clears the list so that no paths from this message remain referenced.
                        allattachments = Nothing

                        Try
                            ' The text file with the sender's address is written into c.folder
                            ' before the PDF is moved there. If that write fails, the exception
                            ' skips the move, so the PDF is moved into c.folder only after its
                            ' companion file has been written. Both files share the GUID name.
                            If System.IO.File.Exists(Path.GetDirectoryName(MailBodyFilePath) & My.Resources.SlashReverse & Savefilename & My.Resources.PDFFilter) Then
                                System.IO.File.WriteAllText(c.folder & My.Resources.SlashReverse & Savefilename & My.Resources.TXT, MailOriginalSender)
                                System.IO.File.Move(Path.GetDirectoryName(MailBodyFilePath) & My.Resources.SlashReverse & Savefilename & My.Resources.PDFFilter, c.folder & My.Resources.SlashReverse & Savefilename & My.Resources.PDFFilter)
                            End If

                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringRealignment & ex.Message)
                        End Try


                        Try
                            ' The temporary directory is removed after each message, so the next
                            ' message starts from an empty directory.
                            If System.IO.Directory.Exists(attachmentdir) = True Then
                                System.IO.Directory.Delete(attachmentdir, True)
                            End If
                        Catch ex As Exception
                            r.HasException = True
                            r.ResultMessages.Add(My.Resources.ErrorDuringDeletionOfTempFiles & ex.Message)
                        End Try

                    Next

                    ' The connection is closed only after all fetched messages have been
                    ' processed.
                    Client.Close()

                    Try
                        ' Final cleanup covers a directory left behind when the per-message
                        ' deletion failed.
                        If System.IO.Directory.Exists(attachmentdir) = True Then
                            System.IO.Directory.Delete(attachmentdir, True)
                        End If
                    Catch ex As Exception
                        r.HasException = True
                        r.ResultMessages.Add(My.Resources.ErrorDuringFinalDeletionOfTempFiles & ex.Message)
                    End Try
                End Using

                ' Success is set True even when stages recorded exceptions. Callers must check
                ' HasException and ResultMessages to see whether anything failed.
                r.Success = True
            Catch ex As Exception
                r.HasException = True
                r.ResultMessages.Add(My.Resources.ErrorDuringGettingTheRequestedEmailWhileCheckingForNewEmails & ex.Message)
            End Try

            ' Also reached after the connection-level catch, so a failed login or connect still
            ' ends with Success True and HasException set.
            r.Success = True
        Catch ex As Exception
            r.HasException = True
            r.ResultMessages.Add(My.Resources.ErrorInTheGPSecondAttempt & ex.Message)
        End Try

        ' Reset on every path that set the flag, because both catches above fall through to this
        ' line rather than returning.
        ReadEmailInProgress = False

        Return r
    End Function


End Class
