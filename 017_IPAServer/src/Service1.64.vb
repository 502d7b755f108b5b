' Polls one IMAP mailbox described by an Email_AltObject and writes each selected message to disk
' as attachment files, tab-separated sidecar text files and, if configured, a rendered copy of the
' body. ReadFromMail first picks the C2PDF configuration whose FolderToWatch equals the mailbox
' folder. It then reads an optional JSON filter stored with that configuration's first email
' record, which supplies rejection rules, OAuth2 parameters and the output mode. It logs in either
' with username and decrypted password or with an OAuth2 token cached per configuration ID. It
' then searches the mailbox, and each message is rejected through emailFilter, or expanded and
' saved, and finally deleted, left in place or moved. The shared ReadEmailInProgress flag is set
' while the method runs and cleared before each of its returns, and failures are collected in the
' returned OperationalResult instead of being thrown.
Imports Limilabs.Client.IMAP
Imports Limilabs.Mail
Imports Limilabs.Mail.Headers
Imports Limilabs.Mail.MIME
Imports Limilabs.Mail.MSG
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports pelvozo.regexFunctions

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Only the OAuth2 token calls are awaited; all IMAP, file and filter work runs synchronously
    ''' on the calling thread. The result ends with Success True whenever the IMAP block finishes
    ''' without an escaping exception, even if individual messages recorded HasException and
    ''' messages in ResultMessages. Early configuration problems return with HasError True instead.
    ''' </summary>
    Private Async Function ReadFromMail(Email As Email_AltObject) As Task(Of pelvozo.logging.OperationalResult(Of String))
        Dim Result As New OperationalResult(Of String)
        Try
            ' MinimumAttachmentSize is held in kilobytes and is multiplied by 1024 wherever it is
            ' compared or logged, so a setting of 5 is logged and used as 5120 bytes.
            Logging("Server: " & Email.server & " / Benutzer: " & Email.username & " / SSL: " & Email.ssl & " / Ordner: " & Email.folder & " / Mindestgröße: " & Email.MinimumAttachmentSize * 1024, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Shared state: this flag stays True for the whole run. Each early Return below sets
            ' it back to False first, and the end of the method clears it after the outer Try, so
            ' it is also cleared after an exception.
            ReadEmailInProgress = True

            ' Cc ends up holding the sender address taken from the From header, not a carbon-copy
            ' address. It is not reset per message, so it only changes when a message has a From
            ' entry.
            Dim Cc As String = ""
            ' Comma-joined addresses from the To header of the current message; reset at the start
            ' of every message.
            Dim empfänger_emm As String = ""
            ' Starts as the message subject and may be replaced by the expanded FaxMailaddress
            ' template; it is then used as the subject in sidecar files, subfolder names and alert
            ' texts.
            Dim AttachmentType As String = ""
            ' Receives the raw subject and keeps it even when AttachmentType is rewritten, so
            ' sidecar files carry both values.
            Dim MessageId As String = ""
            Dim body_email As String = ""
            Dim filenamein As String = ""
            ' Path stem of the last rendered body file. It is shared across messages and
            ' attachments and drives the .html cleanup calls after each message and after the
            ' loop.
            Dim ReplyTo As String = ""
            Dim Token As String = ""
            Dim Label As String = ""
            Dim Key As String = ""
            Dim HasAttachments As Boolean = False
            Dim AttachmentName As String = ""
            Dim FolderName As String = ""
            Dim HasReply As Boolean = False
            ' EmailImapMoveToFolder is a class field and not a local; it is cleared here and set
            ' again from the configuration below, so a previous run's value never carries over.
            EmailImapMoveToFolder = ""
            Dim Bcc As String = ""
            Dim oauth2_pop3_imapfoldertowatch As String = ""
            Dim saveMailAsEml As Boolean = False

            'Suche passende Konfiguration
            Dim Config As New C2PDF_Konfig_AltObject
            ' configList only refers to the shared ConfigListe; the loop below reads it without
            ' changing it.
            Dim configList As New List(Of C2PDF_Konfig_AltObject)
            configList = ConfigListe
            ' The first configuration whose FolderToWatch equals the mailbox folder wins. If none
            ' matches, Config stays the freshly constructed object, and every setting below comes
            ' from its default values.
            For Each c2p As C2PDF_Konfig_AltObject In configList
                If c2p.FolderToWatch = Email.folder Then
                    Config = c2p
                    Exit For
                End If
            Next
            ' GetAlsoBodyOfEmail decides whether the body of the message and of embedded mails is
            ' saved as a rendered .eml file.
            HasReply = Config.GetAlsoBodyOfEmail
            ' When True, every message gets its own subfolder under the watched folder, named from
            ' EmailSaveAttachmentsInSeperateFolderName or from the subject.
            HasAttachments = Config.EmailSaveAttachmentsInSeperateFolder
            AttachmentName = Config.EmailSaveAttachmentsInSeperateFolderName
            ' A non-empty move target changes the search below from unseen to all messages, and
            ' each processed message is moved there instead of being deleted or left in place.
            FolderName = Config.EmailImapMoveToFolder
            ' Token holds a folder template for attachments that are not convertible. Label must
            ' be non-empty for the "not convertible" alert list to be collected. Key is later
            ' parsed with CBool to decide whether that alert always includes the storage folder.
            Token = Config.FileFormatNotConvertableFolder
            Label = Config.FileFormatNotConvertableEmail
            Key = Config.FileFormatNotConvertableAlwaysMail
            EmailImapMoveToFolder = Config.EmailImapMoveToFolder
            ' FaxMailaddress is used as a subject template, not as an address: when set,
            ' ExchangeVariables rewrites the subject through it for each message.
            Bcc = Config.FaxMailaddress
            ' Class field read in the save loop: when False, attachments whose extension is
            ' missing from the fileFilterOCR list are skipped entirely.
            Email_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted = Config.ProcessJPG
            ' Split on commas without trimming, so the entries must match the lower-case extension
            ' exactly, dot included. For example ".pdf,.tif" yields {".pdf", ".tif"}, while ".pdf,
            ' .tif" yields " .tif", which never matches.
            Dim Tokens As String() = Config.fileFilterOCR.Split(","c)

            'Filterobjekt für E-Mails prüfen
            Dim verifySourceEmail As Boolean = False
            ' Kept as strings and compared to an Integer count further down, so VB converts them
            ' numerically at that point; a non-numeric value throws there and is caught as a
            ' filter error.
            Dim minAttachmentCount As String = ""
            Dim maxAttachmentCount As String = ""
            Dim oauth2TokenEndpoint As String = ""
            Dim oauth2_scope As String = ""
            ' Declared As Object so that the deserialized JSON is accessed by late binding with
            ' string keys, and each value is converted into the declared local type on assignment.
            Dim filterSettings As Object

            ' Only the first email record of this configuration is used as the filter source; any
            ' further records are ignored. With no record, filterSettings stays Nothing, so
            ' filtering, OAuth2 and .email saving are all off.
            Dim filterobject As List(Of Email_AltObject) = IpaApi.GetAllEmailByConfID(Config.ID)
            If filterobject.Count > 0 Then
                Dim filterJson As String = filterobject(0).Config
                ' DeserializeObject without a target type returns a generic JSON object; a JSON
                ' null gives Nothing, which the next check handles.
                filterSettings = Newtonsoft.Json.JsonConvert.DeserializeObject(filterJson)
                If Not IsNothing(filterSettings) Then
                    ' Filtering of incoming messages only runs when this flag is true, and the
                    ' whole filterSettings object is also handed to emailFilter below.
                    verifySourceEmail = filterSettings("verify_source_email")
                    Dim rejectEmailMailaddress As String = filterSettings("forward_rejected_mail_to_mailaddress")
                    Dim rejectbehaviour As String = filterSettings("rejectbehaviour")
                    Dim email_processAttachmentsAlways As Boolean = filterSettings("forwardMailAlwaysWithAttachments")
                    Dim attachmentverification_filterattachmentname As String = filterSettings("attachmentverification_filterattachmentname")
                    Dim attachmentverification_attachmentchksum As String = filterSettings("attachmentverification_attachmentchksum")
                    Dim attachmentverification_attachmentchksumencoding As String = filterSettings("attachmentverification_attachmentchksumencoding")
                    Dim attachmentverification_fieldvaluecompare As String = filterSettings("attachmentverification_fieldvaluecompare")
                    Dim rejectfunction As String = filterSettings("rejectfunction")
                    ' Despite the key names, these two bounds are compared only with the number of
                    ' accepted attachments in the rejection check below.
                    minAttachmentCount = filterSettings("email_rejectedifemailbodylessthanelements")
                    maxAttachmentCount = filterSettings("email_rejectedifemailbodymorethanelements")
                    ' A non-empty token endpoint combined with an empty server address selects the
                    ' OAuth2 login path below.
                    oauth2TokenEndpoint = filterSettings("oauth2_tokenendpoint")
                    oauth2_scope = filterSettings("oauth2_scope")
                    ' When true, the whole message is stored as a single .email file, and
                    ' attachment extraction and body rendering are skipped.
                    saveMailAsEml = filterSettings("saveMailAsEml")
                    ' Optional IMAP folder that replaces the inbox after an OAuth2 login.
                    oauth2_pop3_imapfoldertowatch = filterSettings("oauth2_pop3_imapfoldertowatch")
                End If
            End If
            'Filterobjekt Ende

            If Email.server = "" AndAlso String.IsNullOrEmpty(oauth2TokenEndpoint) Then
                ' Reached only when both the server address and the OAuth2 endpoint are empty, so
                ' there is no way to connect; the run ends here with HasError.
                ReadEmailInProgress = False
                Result.ResultMessages.Add("E-Mailserveradresse ist nicht definiert")
                Result.HasError = True
                Return Result
            End If

            ' Exactly one of the two sources must be set. If both a server and an endpoint are
            ' configured, the type stays empty and neither login branch below runs.
            Dim imap_connection_type As String = ""
            If Not String.IsNullOrEmpty(oauth2TokenEndpoint) AndAlso String.IsNullOrEmpty(Email.server) Then
                imap_connection_type = "oauth2_tokenendpoint"
            ElseIf String.IsNullOrEmpty(oauth2TokenEndpoint) AndAlso Not String.IsNullOrEmpty(Email.server) Then
                imap_connection_type = "imapsearetc.server"
            End If

            Try
                ' The Using block disposes the IMAP client, and with it the connection, on every
                ' path out of the block, including the early Return in the OAuth2 branch.
                Using ImapClient As New Limilabs.Client.IMAP.Imap
                    'Login
                    If imap_connection_type = "imapsearetc.server" Then
                        Try
                            ' The ssl flag chooses between a plain connection and an implicit-TLS
                            ' connection on the library's default ports.
                            If Not Email.ssl Then
                                ImapClient.Connect(Email.server)
                            ElseIf Email.ssl Then
                                ImapClient.ConnectSSL(Email.server)
                            End If

                            Logging("Try: Vor dem einloggen", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                            ' The stored password is decrypted just before use and is never
                            ' logged. UseBestLogin leaves the choice of login mechanism to the
                            ' library.
                            ImapClient.UseBestLogin(Email.username, AES_Decrypt(Email.password, "Remove"))
                            Logging("Try: Nach dem einloggen", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ImapClient.SelectInbox()

                        Catch ex As Exception
                            Logging("Catch: Vor dem einloggen", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                            ' Fallback used when connecting, the first login attempt or
                            ' SelectInbox threw. It retries with a plain Login on the same client
                            ' without reconnecting, and an exception here leaves this block and
                            ' ends the run in the connection-level catch near the end.
                            ImapClient.Login(Email.username, AES_Decrypt(Email.password, "Remove"))
                            Logging("Catch: Nach dem einloggen", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ImapClient.SelectInbox()

                        End Try
                    ElseIf imap_connection_type = "oauth2_tokenendpoint" Then

                        ' OAuth2 Token aus dem Object Container holen, wenn abgelaufen, dann neu holen
                        Try
                            ' The scope is checked as a required parameter for this path; an empty
                            ' scope ends the run with an error before any token is requested.
                            If String.IsNullOrEmpty(oauth2_scope) Then
                                ReadEmailInProgress = False
                                Result.ResultMessages.Add("imap type: oauth2_tokenendpoint - Parameter für die Tokenabfrage nicht definiert")
                                Result.HasError = True
                                Return Result
                            End If

                            ' Token cache shared across runs, with at most one entry per
                            ' configuration ID: the code below removes the old entry before adding
                            ' a refreshed one.
                            Dim linqFind As ObjectContainer.O365OAuth2TokenToGetEmailsForProcess = ListOfO365OAuth2TokensToGetEmailsInProcess.Find(Function(con)
                                                                                                                                                       Return con.configID = Config.ID
                                                                                                                                                   End Function)

                            Dim oauth2_tokenendpoint_authresult As Microsoft.Identity.Client.AuthenticationResult
                            ' No cached entry: a token is requested from the endpoint using the
                            ' per-configuration file AppPath & "tokens\" & ID & "\.json". For ID 7
                            ' that is the file named ".json" in the folder tokens\7. The result is
                            ' cached only when it is not Nothing.
                            If IsNothing(linqFind) Then
                                'Normalerweise steht die Konfiguration des Tokens im Containerobjekt
                                oauth2_tokenendpoint_authresult = Await pelvozo.OAuth.Office365.Connect(oauth2TokenEndpoint, AppPath & "tokens\" & Config.ID & "\.json")

                                If Not IsNothing(oauth2_tokenendpoint_authresult) Then
                                    Dim container_auth_result As New ObjectContainer.O365OAuth2TokenToGetEmailsForProcess With
                                    {
                                        .configID = Config.ID,
                                        .authresult = oauth2_tokenendpoint_authresult
                                    }

                                    ListOfO365OAuth2TokensToGetEmailsInProcess.Add(container_auth_result)

                                End If
                            Else
                                ' A cached entry exists, but its token file is missing. The run
                                ' ends with an error, and the cache entry is left in place.
                                If Not IO.File.Exists(AppPath & "tokens\" & Config.ID & "\.json") Then
                                    ReadEmailInProgress = False
                                    Result.ResultMessages.Add("imap type: oauth2_tokenendpoint - Erster Datensatz mit Tokenrohrdaten nicht vorhanden")
                                    Result.HasError = True
                                    Return Result
                                End If
                                oauth2_tokenendpoint_authresult = linqFind.authresult

                                ' The token is renewed when it is missing or expires within five
                                ' minutes. Example: ExpiresOn at 10:03 UTC and the current time
                                ' 10:00 UTC gives 10:03 <= 10:05, so a new token is requested.
                                ' ExpiresOn is compared with the current time converted to UTC.
                                If IsNothing(oauth2_tokenendpoint_authresult) OrElse oauth2_tokenendpoint_authresult.ExpiresOn <= Now.ToUniversalTime().AddMinutes(5) Then
                                    'nothing wenn die eigentliche Abfrage nicht funktioniert, z.b. wegen Problemen mit dem Netzwerk oder Server
                                    ListOfO365OAuth2TokensToGetEmailsInProcess.RemoveAll(Function(con)
                                                                                             Return con.configID = Config.ID
                                                                                         End Function)

                                    ' If this request returns Nothing, the entry stays removed, so
                                    ' the next run takes the first branch again and requests a
                                    ' token from scratch.
                                    oauth2_tokenendpoint_authresult = Await pelvozo.OAuth.Office365.Connect(oauth2TokenEndpoint, AppPath & "tokens\" & Config.ID & "\.json")
                                    If Not IsNothing(oauth2_tokenendpoint_authresult) Then
                                        Dim container_auth_result As New ObjectContainer.O365OAuth2TokenToGetEmailsForProcess With
                                        {
                                            .configID = Config.ID,
                                            .authresult = oauth2_tokenendpoint_authresult
                                        }

                                        ListOfO365OAuth2TokensToGetEmailsInProcess.Add(container_auth_result)

                                    End If

                                End If

                            End If

                            'Konnektion aufbauen
                            If Not IsNothing(oauth2_tokenendpoint_authresult) Then

                                ' The OAuth2 path always connects to the fixed host
                                ' outlook.office365.com, regardless of Email.server, which is
                                ' empty on this path.
                                Logging("Bekommen die Anzahl der Mails aus dem Ordner", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                ImapClient.ConnectSSL("outlook.office365.com")

                                Try
                                    ' XOAUTH2 login with the account name from the token result
                                    ' and its access token.
                                    ImapClient.LoginOAUTH2(oauth2_tokenendpoint_authresult.Account.Username, oauth2_tokenendpoint_authresult.AccessToken)
                                Catch ex1 As Exception
                                    ' Second attempt over a plain connection upgraded with
                                    ' STARTTLS. If this fails too, the exception is caught and
                                    ' only kept in a local variable, and execution goes on to
                                    ' SelectInbox.
                                    Try
                                        ImapClient.Connect("outlook.office365.com")
                                        ImapClient.StartTLS()
                                        ImapClient.LoginOAUTH2(oauth2_tokenendpoint_authresult.Account.Username, oauth2_tokenendpoint_authresult.AccessToken)
                                    Catch ex2 As Exception
                                        Dim errorMessage As String = ex2.Message
                                    End Try
                                End Try

                                ' The inbox is always selected first; a configured folder then
                                ' replaces it as the folder that is searched.
                                ImapClient.SelectInbox()
                                If Not String.IsNullOrEmpty(oauth2_pop3_imapfoldertowatch) Then
                                    ImapClient.Select(oauth2_pop3_imapfoldertowatch)
                                End If
                            Else
                                ' Unlike the earlier checks this does not return, so execution
                                ' goes on to the search below with the client in whatever state it
                                ' is in.
                                Result.HasError = True
                                Result.ResultMessages.Add("Es konnten keine Tokens heruntergeladen werden. Config mit dieser ID löschen und StandbyLicensse aufbauen.: " & oauth2TokenEndpoint)
                            End If

                        Catch ex As Exception
                            ' Any exception in the token or login steps is recorded with the same
                            ' message as the missing-token case, and execution still goes on to
                            ' the search.
                            Result.HasError = True
                            Result.ResultMessages.Add("Es konnten keine Tokens heruntergeladen werden. Config mit dieser ID löschen und StandbyLicensse aufbauen.: " & oauth2TokenEndpoint)
                        End Try

                    End If

                    ' Get a collection of the uids
                    Dim uids As List(Of Long)

                    ' Without a move target, only unseen messages are taken, because processed
                    ' messages stay in the folder and were marked seen. With a move target, every
                    ' processed message leaves the folder, so everything still there is treated as
                    ' pending, read or not.
                    If FolderName = "" Then
                        uids = ImapClient.Search(Limilabs.Client.IMAP.Flag.Unseen)
                    Else
                        uids = ImapClient.Search(Limilabs.Client.IMAP.Flag.All)
                    End If

                    ' If the search threw, for example on an unconnected client, this line is
                    ' never reached and the connection-level catch ends the run.
                    Logging("search results: " & uids.Count.ToString, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    ' Each UID is processed inside its own Try, so one failing message is recorded
                    ' with its UID and the loop continues with the next one.
                    For Each uid As Long In uids

                        Try
                            empfänger_emm = ""

                            'Load Message
                            Dim emlByteContent As Byte() = ImapClient.GetMessageByUID(uid)
                            ' The message is marked seen right after download and before any
                            ' processing, so a failure later on still keeps it out of the next
                            ' Unseen search.
                            ImapClient.MarkMessageSeenByUID(uid)
                            ' The raw EML bytes are parsed into a mail object; all header, body
                            ' and attachment access below works on this parsed copy.
                            Dim message As Limilabs.Mail.IMail = New Limilabs.Mail.MailBuilder().CreateFromEml(emlByteContent)

                            Logging("Anschließen Für jede E-Mail", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            Try
                                ' If several From addresses exist, Cc keeps the last one.
                                ' Exceptions while reading the header are only logged.
                                For Each receiver As Limilabs.Mail.Headers.MailBox In message.From
                                    Cc = receiver.Address
                                    Dim tmp_von As String = receiver.Name
                                    Try
                                        Logging("Are From" & receiver.Name & "<" & receiver.Address & ">", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    Catch
                                    End Try
                                Next receiver

                            Catch ex1 As Exception
                                Logging("Von Gofunden", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End Try

                            Try
                                For Each receiver As Limilabs.Mail.Headers.MailBox In message.To
                                    If empfänger_emm = "" Then
                                        empfänger_emm = receiver.Address
                                    Else
                                        empfänger_emm = empfänger_emm & "," & receiver.Address
                                    End If

                                    Try
                                        Logging("Are To" & receiver.Name & "<" & receiver.Address & ">", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    Catch
                                    End Try

                                Next receiver
                            Catch ex1 As Exception
                                Logging("An gefunden", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End Try

                            'Check if Filterobject is correct
                            Try
                                ' The filter only runs when the JSON enabled it and was parsed. A
                                ' message that passes falls through to normal saving.
                                If verifySourceEmail AndAlso Not IsNothing(filterSettings) Then
                                    Dim emailfilterobject As New emailFilter(message, filterSettings)

                                    Dim formatnotwatchedcount As Integer = 0
                                    Dim rejected As Boolean = False
                                    ' Starts at the total number of attachments and is reduced
                                    ' only for attachments that the filter does not allow but does
                                    ' whitelist. Example: a.pdf allowed, b.jpg not allowed but
                                    ' whitelisted, c.exe neither gives 3 - 1 = 2, and c.exe also
                                    ' sets rejected.
                                    Dim attachmentcount As Integer = message.Attachments.Count

                                    For Each attachment As Limilabs.Mail.MIME.MimeData In message.Attachments
                                        Dim attachmentValidFileExtension As OperationalResult(Of String) = emailfilterobject.AllowedFormat(attachment.SafeFileName)
                                        ' Only a clear "not allowed" result counts, that is
                                        ' Success False without an exception; results that carry
                                        ' an exception neither reject the mail nor change the
                                        ' count.
                                        If attachmentValidFileExtension.Success = False AndAlso attachmentValidFileExtension.HasException = False Then
                                            formatnotwatchedcount = formatnotwatchedcount + 1

                                            Dim attachmentWhitelistedFileExtension As OperationalResult(Of String) = emailfilterobject.WhitelistedFormat(attachment.SafeFileName)
                                            If attachmentWhitelistedFileExtension.Success = False AndAlso attachmentWhitelistedFileExtension.HasException = False Then
                                                Logging("Attachment hat ein unbekanntes Format (Illegal Format). Die E-Mail soll abgelehnt werden.", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                rejected = True
                                            Else
                                                attachmentcount = attachmentcount - 1
                                                Logging("Attachment kann mit OCR umgewandelt werden.", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If
                                        End If
                                    Next

                                    ' The bounds are exclusive. With a minimum of "2" a count of 1
                                    ' rejects, and with a maximum of "5" a count of 6 rejects; an
                                    ' empty bound is not checked.
                                    If Not String.IsNullOrEmpty(minAttachmentCount) AndAlso attachmentcount < minAttachmentCount Then
                                        Logging("Email wird wegen zu geringer Anzahl von validen Anlagen abgelehnt.", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                        rejected = True
                                    End If
                                    If Not String.IsNullOrEmpty(maxAttachmentCount) AndAlso attachmentcount > maxAttachmentCount Then
                                        Logging("Email wird wegen zu hoher Anzahl von validen Anlagen abgelehnt.", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                        rejected = True
                                    End If

                                    'Email ablehnen
                                    If rejected = True Then
                                        ' rejectEmail is asynchronous, and reading .Result blocks
                                        ' until it completes. Its outcome decides below whether
                                        ' the Forwarded flag is set.
                                        Dim rejectResult As Task(Of OperationalResult(Of String)) = emailfilterobject.rejectEmail(smtpConfig)
                                        If rejectResult.Result.Success Then
                                            If String.IsNullOrEmpty(rejectResult.Result.ResultMessage) Then
                                                Logging("E-Mail wurde erfolgreich abgelehnt. Keine Meldung.", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            Else
                                                Logging("E-Mail wurde abgelehnt. Meldung: " & rejectResult.Result.ResultMessage, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If
                                        Else
                                            Logging("rejectemail() is not successful()" & rejectResult.Result.HasException & "Message: " & rejectResult.Result.ExceptionMessage, "warn", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                        End If

                                        ' With no move target, a rejected message is either
                                        ' deleted or kept as seen, and it is flagged Forwarded
                                        ' only when the rejection succeeded without a result
                                        ' message.
                                        If FolderName = "" Then
                                            If Email.deletemail Then
                                                ImapClient.DeleteMessageByUID(uid)
                                                Logging("Delete Email", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            Else

                                                ImapClient.FlagMessageByUID(uid, Limilabs.Client.IMAP.Flag.Seen)
                                                If rejectResult.Result.Success AndAlso String.IsNullOrEmpty(rejectResult.Result.ResultMessage) Then
                                                    ImapClient.FlagMessageByUID(uid, Limilabs.Client.IMAP.Flag.Forwarded)
                                                End If

                                                Logging("Skip Email", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If

                                        Else
                                            ' The existence check compares folder names with
                                            ' FolderName, while creation and the move use
                                            ' EmailImapMoveToFolder; both are loaded from the same
                                            ' configuration value above.
                                            Dim KalenderFP As List(Of Limilabs.Client.IMAP.FolderInfo) = ImapClient.GetFolders()
                                            If KalenderFP.Exists(Function(folder) folder.Name = FolderName) = False Then
                                                ImapClient.CreateFolder(EmailImapMoveToFolder)
                                                Logging("Move an Account Email to ARCHIV: " & EmailImapMoveToFolder, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If
                                            ImapClient.FlagMessageByUID(uid, Limilabs.Client.IMAP.Flag.Seen)
                                            If rejectResult.Result.Success AndAlso String.IsNullOrEmpty(rejectResult.Result.ResultMessage) Then
                                                ImapClient.FlagMessageByUID(uid, Limilabs.Client.IMAP.Flag.Forwarded)
                                            End If

                                            ImapClient.MoveByUID(uid, EmailImapMoveToFolder)
                                            Logging("Moving Email to: " & EmailImapMoveToFolder, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                        End If

                                        ' One tab-separated line with time, sender, recipients and
                                        ' subject is appended per rejected message, into a text
                                        ' file named after the recipients.
                                        Dim text As String = Now.ToString() & vbTab & Cc & vbTab & empfänger_emm & vbTab & message.Subject & vbNewLine
                                        Dim filteredEmailsFileName As String = "filtered_emails_" & String.Concat(empfänger_emm.Split(IO.Path.GetInvalidFileNameChars())) & ".txt"
                                        My.Computer.FileSystem.WriteAllText(AppPath & filteredEmailsFileName, text, True)
                                        ' A rejected message skips all saving steps below and the
                                        ' final delete or move, because it was already handled
                                        ' above.
                                        Continue For

                                    End If

                                End If
                            Catch ex As Exception
                                ' A filter failure is recorded, but the message is then treated as
                                ' not rejected and goes on to normal saving.
                                Result.HasException = True
                                Result.ResultMessages.Add("Error getting Config of E-Mail for Overflow: " & ex.Message)
                            End Try

                            'Betreff
                            Try
                                AttachmentType = message.Subject
                                MessageId = message.Subject

                                Logging("Betreff: " & AttachmentType, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                If Not String.IsNullOrEmpty(Bcc) Then
                                    ' The "<guid>" check ignores case and sets the instance field
                                    ' guid to a new value before the template is expanded,
                                    ' presumably for ExchangeVariables to use.
                                    If Bcc.ToLower.Contains("<guid>") Then
                                        Me.guid = System.Guid.NewGuid.ToString()
                                    End If
                                    ' The template receives sender, recipients and original
                                    ' subject as its last positional arguments; any exception in
                                    ' this block is swallowed, and AttachmentType then keeps
                                    ' whatever value it had.
                                    AttachmentType = ExchangeVariables(Bcc, , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , Cc, empfänger_emm, AttachmentType)
                                End If

                            Catch ex As Exception
                            End Try

                            'Message to Body_EMM
                            Try
                                ' The plain-text body is only written to the debug log here.
                                body_email = message.GetBodyAsText
                                Logging("Betreff: " & body_email, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            Catch ex As Exception
                            End Try

                            ' Default output folder is the watched folder path itself, which is
                            ' also the value matched against FolderToWatch above.
                            filenamein = Email.folder

                            'SaveIn SubDir
                            Try
                                If HasAttachments = True Then

                                    ' The subfolder name comes from the configured template or,
                                    ' when that is empty, from the subject, and is expanded with
                                    ' sender, recipients and subject.
                                    Dim subfolderName As String = AttachmentName
                                    If subfolderName = "" Then
                                        subfolderName = AttachmentType
                                    End If
                                    Dim filenameLogic_In_AS_EMM As String = ExchangeVariables(subfolderName, , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , Cc, empfänger_emm, AttachmentType)
                                    ' Example: folder D:\in and subject "Rechnung 42" give
                                    ' D:\in\Rechnung 42, after forbidden characters and any ">"
                                    ' have been removed.
                                    filenamein = filenamein & "\" & DeleteForbiddenChars(filenameLogic_In_AS_EMM).Replace(">", "")

                                    ' The whole path is cut to 254 characters before the directory
                                    ' is created.
                                    If filenamein.Length > 254 Then filenamein = filenamein.Substring(0, 254)
                                    If IO.Directory.Exists(filenamein) = False Then
                                        IO.Directory.CreateDirectory(filenamein)
                                    End If
                                End If

                            Catch ex As Exception
                            End Try
                            Logging("here filenamein:" & filenamein, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                            ' Save Mail as Email Objekt instead of EML File
                            If saveMailAsEml = True Then
                                ' Subjects of 50 or more characters are cut to their first 49 for
                                ' the file name "<sender> - <subject>.email"; in this mode nothing
                                ' else is written for the message.
                                If AttachmentType.Length >= 50 Then
                                    message.Save(filenamein & "\" & GetSafeFileName(Cc) & " - " & GetSafeFileName(AttachmentType.Substring(0, 49)) & ".email")
                                Else
                                    message.Save(filenamein & "\" & GetSafeFileName(Cc) & " - " & GetSafeFileName(AttachmentType) & ".email")
                                End If
                            Else
                                ' FCHQ_nr numbers the saved attachments of this message from 1.
                                ' FCHQ_date is never changed, so HasReply alone decides whether
                                ' bodies are rendered.
                                Dim FCHQ_nr As Integer = 1
                                Dim FCHQ_date As Boolean = True
                                Dim EDI As New System.Random()
                                ' Suffix shared by every attachment of this message: a 14-digit
                                ' timestamp, with a 12-hour hour field, followed by a random
                                ' number from 1 to 9999.
                                Dim FCHQ_data_unique As String = System.DateTime.Now.ToString("yyyyMMddhhmmss") & EDI.Next(1, 10000).ToString
                                Dim email_textpflicht As New List(Of String)

                                'First check whether there is a .msg attachment to collect a text file from it
                                Dim hasTextFile As Boolean = False
                                ' When several .msg attachments exist, msgTextFile ends up
                                ' pointing at the last one saved to the temp folder.
                                Dim msgTextFile As String = ""
                                Try
                                    For Each mimeData As Limilabs.Mail.MIME.MimeData In message.Attachments

                                        Select Case IO.Path.GetExtension(mimeData.SafeFileName).ToLower
                                            Case ".msg"
                                                msgTextFile = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & mimeData.SafeFileName
                                                mimeData.Save(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & mimeData.SafeFileName)
                                                Dim temp_read_msg As String = IO.File.ReadAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\" & mimeData.SafeFileName)
                                                ' A .msg counts as a text source only if its
                                                ' content, read as text, contains none of "ASR",
                                                ' "asr", "ens" or "ENS".
                                                If temp_read_msg.Contains("ASR") Or temp_read_msg.Contains("asr") Then
                                                Else
                                                    If temp_read_msg.Contains("ens") Or temp_read_msg.Contains("ENS") Then
                                                    Else
                                                        hasTextFile = True
                                                    End If
                                                End If
                                        End Select
                                    Next
                                Catch ex As Exception
                                    Result.HasException = True
                                    Result.ResultMessages.Add("Fehler beim Prüfen der MSG-Anlagen: " & ex.Message)
                                End Try

                                ' The list of attachments to save: each .msg or .eml attachment is
                                ' replaced by the attachments found inside it, and every other
                                ' attachment is kept unchanged.
                                Dim MimeDataListAfterProcess = New List(Of Limilabs.Mail.MIME.MimeData)

                                'Attachments of attached .msg and .eml files are added to the new attachment list
                                Try
                                    For Each mimeData As Limilabs.Mail.MIME.MimeData In message.Attachments
                                        Select Case IO.Path.GetExtension(mimeData.SafeFileName).ToLower
                                            Case ".msg"
                                                ' Each embedded file is saved under a new GUID name
                                                ' so that attachments with the same name cannot
                                                ' overwrite each other in the temp folder.
                                                Dim targetDirectory As String = IO.Path.GetTempPath() 'save in windows temp
                                                Dim uniqueFN As String = System.Guid.NewGuid().ToString
                                                ' Save the attachment.
                                                mimeData.Save(targetDirectory & "\" & uniqueFN & ".msg")

                                                Using converter = New Limilabs.Mail.MSG.MsgConverter(targetDirectory & "\" & uniqueFN & ".msg")
                                                    ' Read MSG information.
                                                    Dim type = converter.Type
                                                    ' Only MSG files of type Note are converted into a
                                                    ' mail; other MSG types contribute no attachments
                                                    ' and no body.
                                                    Dim isNote = (type = Limilabs.Mail.MSG.MsgType.Note)
                                                    If isNote Then
                                                        ' Access RFC822 message:
                                                        Dim message3 = converter.CreateMessage()

                                                        'adding all attachments of .msg file to new attach list
                                                        For Each attach As Limilabs.Mail.MIME.MimeData In message3.Attachments
                                                            ' The "Attach_" prefix marks attachments that came
                                                            ' from an embedded mail, for example a.pdf becomes
                                                            ' Attach_a.pdf. Attachments nested one level deeper
                                                            ' are not expanded again.
                                                            attach.FileName = "Attach_" & attach.FileName
                                                            MimeDataListAfterProcess.Add(attach)
                                                        Next
                                                        If HasReply And FCHQ_date Then
                                                            Dim subject As String = DeleteForbiddenChars(message3.Subject)
                                                            ' The subject is shortened so that folder plus name
                                                            ' stay near 243 characters. Example: a 200-character
                                                            ' folder and a 60-character subject give 260 > 243,
                                                            ' so the subject is cut to 231 - 200 = 31
                                                            ' characters. A folder longer than 231 makes
                                                            ' Substring throw, which ends the expansion loop.
                                                            If filenamein.Length + subject.Length > 243 Then
                                                                subject = subject.Substring(0, 231 - filenamein.Length)
                                                            End If
                                                            ' The resulting stem ends in ".htm", and the library
                                                            ' then writes ReplyTo & ".html", so the rendered
                                                            ' file is named like Attach_subj.htm.html.
                                                            subject = "Attach_" & subject & ".htm"

                                                            ReplyTo = filenamein & "\" & subject
                                                            message3.SaveHtmlAs(ReplyTo & ".html", True)

                                                            Dim To_Mail_ As String = ""
                                                            Dim CC_Mail_ As String = ""
                                                            Dim namecounter_ As Integer = 1

                                                            Try
                                                                namecounter_ = 1
                                                                For Each receiver As Limilabs.Mail.Headers.MailBox In message3.To
                                                                    If namecounter_ = 1 Then
                                                                        To_Mail_ = To_Mail_ & receiver.Address
                                                                    Else
                                                                        To_Mail_ = To_Mail_ & ", " & receiver.Address
                                                                    End If
                                                                    namecounter_ = namecounter_ + 1
                                                                Next receiver
                                                            Catch ex As Exception

                                                            End Try

                                                            Try
                                                                namecounter_ = 1
                                                                For Each carbon As Limilabs.Mail.Headers.MailBox In message3.Cc
                                                                    If namecounter_ = 1 Then
                                                                        CC_Mail_ = CC_Mail_ & carbon.Address
                                                                    Else
                                                                        CC_Mail_ = CC_Mail_ & ", " & carbon.Address
                                                                    End If
                                                                    namecounter_ = namecounter_ + 1
                                                                Next carbon

                                                            Catch ex As Exception

                                                            End Try

                                                            'Get body of email
                                                            Dim text_mail__1 As String = System.IO.File.ReadAllText(ReplyTo & ".html", System.Text.Encoding.Default)

                                                            ' The header block is inserted where
                                                            ' GetEndPositionOfText reports the end of
                                                            ' "subject:"; when the helper returns -1, it goes to
                                                            ' the start of the text.
                                                            Dim index_mail_ As Integer = 0 'beginning of the file
                                                            Dim end_index_mail_2_ As Integer = GetEndPositionOfText(text_mail__1, "subject:")

                                                            If end_index_mail_2_ = -1 Then
                                                                index_mail_ = 0
                                                            Else
                                                                index_mail_ = end_index_mail_2_
                                                            End If

                                                            'Added New Info to Mail
                                                            Dim Added_Info_Mail As String = "Sender: " & message3.Sender.Address.ToString & "; Sendzeit: " & message3.Date.ToString & vbCrLf & "To: " & To_Mail_ & "; CC: " & CC_Mail_ & vbCrLf & "Betreff: " & message3.Subject.ToString & vbCrLf
                                                            text_mail__1 = text_mail__1.Insert(index_mail_, Added_Info_Mail)

                                                            ' The sidecar holds the outer message's sender,
                                                            ' recipients, subject and raw subject,
                                                            ' tab-separated, and overwrites any earlier file
                                                            ' with the same name.
                                                            My.Computer.FileSystem.WriteAllText(ReplyTo & ".txt", Cc & vbTab & empfänger_emm & vbTab & AttachmentType & vbTab & MessageId, False)

                                                            ' The ".eml" output contains the rendered HTML text
                                                            ' with the inserted header block, written as UTF-8.
                                                            IO.File.WriteAllText(ReplyTo & ".eml", text_mail__1, System.Text.Encoding.UTF8)

                                                        End If
                                                        ' The intermediate .html file is removed, so only
                                                        ' the .txt and .eml files stay next to the
                                                        ' attachments.
                                                        If System.IO.File.Exists(ReplyTo & ".html") Then
                                                            System.IO.File.Delete(ReplyTo & ".html")
                                                        End If

                                                    End If
                                                End Using

                                                ' Delete the msg temporary file
                                                System.IO.File.Delete(targetDirectory & "\" & uniqueFN & ".msg")
                                            ' Embedded EML files have no type check; every one is
                                            ' parsed, and its attachments are added with the same
                                            ' "Attach_" prefix.
                                            Case ".eml"
                                                'All .eml files will be converted to mime and their attachments added to the new attachment list
                                                Dim targetDirectory As String = IO.Path.GetTempPath() 'save in windows temp

                                                Dim uniqueFN As String = System.Guid.NewGuid().ToString
                                                ' Save the attachment.
                                                mimeData.Save(targetDirectory & "\" & uniqueFN & ".eml")
                                                ' The bytes are read back and the temp file is
                                                ' deleted before parsing, so a parse failure leaves
                                                ' no temp file behind.
                                                Dim fileBytes As Byte() = IO.File.ReadAllBytes(targetDirectory & "\" & uniqueFN & ".eml")
                                                'Delete File
                                                System.IO.File.Delete(targetDirectory & "\" & uniqueFN & ".eml")

                                                Dim embeddedMail As Limilabs.Mail.IMail = (New Limilabs.Mail.MailBuilder()).CreateFromEml(fileBytes)
                                                For Each attach As Limilabs.Mail.MIME.MimeData In embeddedMail.Attachments
                                                    attach.FileName = "Attach_" & attach.FileName
                                                    MimeDataListAfterProcess.Add(attach)
                                                Next
                                                If HasReply And FCHQ_date Then
                                                    Dim subject As String = DeleteForbiddenChars(embeddedMail.Subject)

                                                    ' Same length rule as for embedded MSG mails: the
                                                    ' folder length plus the subject may exceed 243 only
                                                    ' before the subject is cut to 231 minus the folder
                                                    ' length.
                                                    If filenamein.Length + subject.Length > 243 Then
                                                        subject = subject.Substring(0, 231 - filenamein.Length)
                                                    End If
                                                    subject = "Attach_" & subject & ".htm"

                                                    ReplyTo = filenamein & "\" & subject
                                                    embeddedMail.SaveHtmlAs(ReplyTo & ".html", True)
                                                    Dim To_Mail_ As String = ""
                                                    Dim CC_Mail_ As String = ""

                                                    Dim namecounter_ As Integer = 1
                                                    Try
                                                        namecounter_ = 1
                                                        For Each receiver As Limilabs.Mail.Headers.MailBox In embeddedMail.To
                                                            If namecounter_ = 1 Then
                                                                To_Mail_ = To_Mail_ & receiver.Address
                                                            Else
                                                                To_Mail_ = To_Mail_ & ", " & receiver.Address
                                                            End If
                                                            namecounter_ = namecounter_ + 1
                                                        Next receiver
                                                    Catch ex As Exception

                                                    End Try

                                                    Try
                                                        namecounter_ = 1
                                                        For Each carbon As Limilabs.Mail.Headers.MailBox In embeddedMail.Cc
                                                            If namecounter_ = 1 Then
                                                                CC_Mail_ = CC_Mail_ & carbon.Address
                                                            Else
                                                                CC_Mail_ = CC_Mail_ & ", " & carbon.Address
                                                            End If
                                                            namecounter_ = namecounter_ + 1
                                                        Next carbon

                                                    Catch ex As Exception

                                                    End Try

                                                    'Get Body of email
                                                    Dim text_mail_ As String = System.IO.File.ReadAllText(ReplyTo & ".html", System.Text.Encoding.Default)

                                                    Dim index_mail As Integer = 0 'beginning of the file
                                                    Dim end_index_mail_2 As Integer = GetEndPositionOfText(text_mail_, "subject:")

                                                    If end_index_mail_2 = -1 Then
                                                        index_mail = 0
                                                    Else
                                                        index_mail = end_index_mail_2
                                                    End If

                                                    'Added New Info to Mail
                                                    Dim Added_Info_Mail As String = "Sender: " & embeddedMail.Sender.Address.ToString & "; Sendzeit: " & embeddedMail.Date.ToString & vbCrLf & "To: " & To_Mail_ & "; CC: " & CC_Mail_ & vbCrLf & "Betreff: " & embeddedMail.Subject.ToString & vbCrLf
                                                    text_mail_ = text_mail_.Insert(index_mail, Added_Info_Mail)

                                                    My.Computer.FileSystem.WriteAllText(ReplyTo & ".txt", Cc & vbTab & empfänger_emm & vbTab & AttachmentType & vbTab & MessageId, False)

                                                    IO.File.WriteAllText(ReplyTo & ".eml", text_mail_, System.Text.Encoding.UTF8)

                                                End If
                                                If System.IO.File.Exists(ReplyTo & ".html") Then
                                                    System.IO.File.Delete(ReplyTo & ".html")
                                                End If
                                            ' Attachments that are not mail files pass through
                                            ' unchanged.
                                            Case Else
                                                MimeDataListAfterProcess.Add(mimeData)
                                        End Select
                                    Next
                                Catch ex As Exception
                                    ' An exception stops the expansion of the remaining
                                    ' attachments; whatever was already added to the list is still
                                    ' saved below.
                                    Result.HasException = True
                                    Result.ResultMessages.Add("Fehler beim Entpacken angehängter E-Mails: " & ex.Message)
                                End Try

                                'Save the attachments
                                Try
                                    For Each attachment As Limilabs.Mail.MIME.MimeData In MimeDataListAfterProcess

                                        ' Lower-cased extension with its dot, for example Scan.PDF
                                        ' gives ".pdf"; this is the form compared with Tokens and
                                        ' with the lists below.
                                        Dim Extension As String = IO.Path.GetExtension(attachment.SafeFileName).ToLower

                                        Try
                                            ' Array.Find returns Nothing when no entry matches, so
                                            ' with download of unwatched formats off and Tokens
                                            ' {".pdf"}, a ".jpg" attachment is skipped.
                                            If Email_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted = False AndAlso String.IsNullOrEmpty(Array.Find(Tokens, Function(fileFormat) fileFormat = Extension)) Then
                                                Logging("Datei kommt nicht mit der erlaubten Erweiterung herein: " & attachment.SafeFileName.ToString, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                Continue For
                                            End If
                                        Catch ex As Exception
                                            Result.ResultMessages.Add("Fehler bei der Prüfung der Dateierweiterung: " & ex.Message)
                                        End Try

                                        ' Extensions in this list take the convertible branch; any
                                        ' other extension goes to the not-convertible branch
                                        ' further down.
                                        If Extension = ".tif" Or Extension = ".tiff" Or Extension = ".pdf" Or Extension = ".jpg" Or Extension = ".jpeg" Or Extension = ".png" Or Extension = ".gif" Or
                                            Extension = ".htm" Or Extension = ".txt" Or Extension = ".xml" Or Extension = ".doc" Or Extension = ".docx" Or Extension = ".rtf" Or Extension = ".xds" Or
                                            Extension = ".xdsx" Or Extension = ".xlsm" Or Extension = ".emf" Or Extension = ".octet-stream" Or Extension = ".pem" Or Extension = ".xlsx" Or
                                            Extension = ".eml" Or Extension = ".bmp" Or Extension = ".xls" Or Extension = ".html" Or Extension = ".jfif" Or Extension = ".msg" Then

                                            ' The size must be strictly larger than the threshold.
                                            ' With a setting of 5, a file of exactly 5120 bytes is
                                            ' only logged as too small, and a setting of 0 accepts
                                            ' any non-empty attachment.
                                            If attachment.Size > Email.MinimumAttachmentSize * 1024 Then

                                                Logging("Anlage größer als Definition: " & FCHQ_nr, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                Logging("Attachmentsize: " & attachment.Size & " > " & Email.MinimumAttachmentSize * 1024, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                ' Example: scan.pdf with unique suffix U and counter
                                                ' 2 becomes scan_U_2.pdf.
                                                Dim new_filnamer_eml As String = System.IO.Path.GetFileNameWithoutExtension(attachment.SafeFileName) & "_" & FCHQ_data_unique & "_" & FCHQ_nr & System.IO.Path.GetExtension(attachment.SafeFileName)
                                                Logging("New Attachmentfile countered: " & new_filnamer_eml, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                                Logging("Speichern des Anhangs: " & new_filnamer_eml, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                                ' The last temp .msg file is copied next to every
                                                ' saved attachment under the attachment's base name,
                                                ' for as long as it exists; it is deleted only after
                                                ' the loop.
                                                If hasTextFile And IO.File.Exists(msgTextFile) Then
                                                    IO.File.Copy(msgTextFile, filenamein & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_eml) & IO.Path.GetExtension(msgTextFile))
                                                End If

                                                ' Sidecar with the same base name and a .txt
                                                ' extension, using the same four tab-separated
                                                ' fields as the body sidecars.
                                                My.Computer.FileSystem.WriteAllText(filenamein & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_eml) & ".txt", Cc & vbTab & empfänger_emm & vbTab & AttachmentType & vbTab & MessageId, False)

                                                attachment.Save(filenamein & "\" & new_filnamer_eml)

                                                ' A GIF goes on the alert list only when both the
                                                ' not-convertible folder and the alert setting are
                                                ' set.
                                                If Extension = ".gif" And Token <> "" AndAlso Label <> "" Then
                                                    email_textpflicht.Add("- " & filenamein & "\" & new_filnamer_eml)
                                                End If

                                                ' The extensions accepted above but not named here
                                                ' (htm, txt, xml, doc, docx, rtf, xds, xdsx, xlsm,
                                                ' emf, octet-stream, pem, xlsx) go on the alert list
                                                ' whenever Label is set.
                                                If Not (Extension = ".tif" Or Extension = ".tiff" Or Extension = ".pdf" Or Extension = ".jpg" Or Extension = ".jpeg" Or Extension = ".png" Or Extension = ".gif" Or
                                                    Extension = ".eml" Or Extension = ".bmp" Or Extension = ".xls" Or Extension = ".html" Or Extension = ".jfif" Or Extension = ".msg") AndAlso Label <> "" Then
                                                    email_textpflicht.Add("- " & filenamein & "\" & new_filnamer_eml)
                                                End If

                                                ' The portfolio check is awaited synchronously
                                                ' through .Result on the file just saved.
                                                If Extension = ".pdf" AndAlso CBool(zalratec.gd_routines.CheckIfPdfPortfolio(filenamein & "\" & new_filnamer_eml).Result) Then

                                                    If IO.File.Exists(filenamein & "\" & new_filnamer_eml) Then
                                                        Try
                                                            ' The deletion is retried once after one second, and
                                                            ' a second failure is ignored.
                                                            IO.File.Delete(filenamein & "\" & new_filnamer_eml)
                                                        Catch ex As Exception
                                                            System.Threading.Thread.Sleep(1000)
                                                            Try
                                                                IO.File.Delete(filenamein & "\" & new_filnamer_eml)
                                                            Catch ex2 As Exception
                                                            End Try
                                                        End Try
                                                    End If
                                                    Logging("Anlage " & FCHQ_nr & ": " & attachment.FileName & " is a PDF Portfolio and will be deleted because there is no usefull information inside it.", "warn", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                                    ' The jump makes the portfolio be saved again under
                                                    ' the same name and handled as not convertible. The
                                                    ' size is not checked again, and the increment of
                                                    ' FCHQ_nr below is skipped for it.
                                                    GoTo processNotConvertable
                                                End If

                                            Else
                                                ' Attachments that are too small are only logged,
                                                ' but they still use up a counter number.
                                                Logging("Anlage " & FCHQ_nr & ": " & attachment.FileName & " is smaller than predefined (" & attachment.Size & " <= " & Email.MinimumAttachmentSize * 1024 & ")", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                            End If

                                            ' The counter advances for every attachment of a
                                            ' convertible type that reaches this point, saved or
                                            ' not. Example: small.png is skipped as too small, and
                                            ' the following big.pdf gets _2.
                                            FCHQ_nr = FCHQ_nr + 1

                                        Else

                                            ' FCHQ_nr is not incremented in this branch, so
                                            ' not-convertible attachments reuse the current number
                                            ' and differ only by their original names.
                                            If attachment.Size > Email.MinimumAttachmentSize * 1024 Then
processNotConvertable:
                                                Logging("Attachmentsize: " & attachment.Size & " > " & Email.MinimumAttachmentSize * 1024, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                Dim new_filnamer_rejected_eml As String = System.IO.Path.GetFileNameWithoutExtension(attachment.SafeFileName) & "_" & FCHQ_data_unique & "_" & FCHQ_nr & System.IO.Path.GetExtension(attachment.SafeFileName)

                                                Logging("New rejected attachmentfile named: " & new_filnamer_rejected_eml, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                Logging("Speichern des Anhangs: " & new_filnamer_rejected_eml, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                                My.Computer.FileSystem.WriteAllText(filenamein & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_rejected_eml) & ".txt", Cc & vbTab & empfänger_emm & vbTab & AttachmentType & vbTab & MessageId, False)

                                                attachment.Save(filenamein & "\" & new_filnamer_rejected_eml)

                                                ' Every saved not-convertible attachment is listed
                                                ' for the alert when Label is set.
                                                If Label <> "" Then
                                                    email_textpflicht.Add("- " & filenamein & "\" & new_filnamer_rejected_eml)
                                                End If

                                                If Token <> "" Then
                                                    ' The folder template is expanded with the network
                                                    ' user name, Meta1 to Meta15 and the last segment of
                                                    ' the output folder. For D:\in\Rechnung 42 that
                                                    ' segment is "Rechnung 42", and with no backslash it
                                                    ' is the whole string.
                                                    Dim notConvertableFolder As String = ExchangeVariables(Token, , , , , , , , , , , , , , , XST_NetworkUsername.ToString(), _Meta1.ToString(), _Meta2.ToString(), _Meta3.ToString(), _Meta4.ToString(), _Meta5.ToString(), _Meta6.ToString(), _Meta7.ToString(), _Meta8.ToString(), _Meta9.ToString(), _Meta10.ToString(), _Meta11.ToString(), _Meta12.ToString(), _Meta13.ToString(), _Meta14.ToString(), _Meta15.ToString(), , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , filenamein.Substring(filenamein.LastIndexOf("\") + 1))
                                                    Try
                                                        If Not IO.Directory.Exists(notConvertableFolder) Then
                                                            IO.Directory.CreateDirectory(notConvertableFolder)
                                                        End If
                                                        ' On a name clash the copy gets a prefix built from
                                                        ' year, month, day, hour, minute and second, joined
                                                        ' without padding.
                                                        If IO.File.Exists(notConvertableFolder & "\" & new_filnamer_rejected_eml) Then
                                                            Dim timeStamp As String = Year(Now) & Month(Now) & Day(Now) & Hour(Now) & Minute(Now) & Second(Now)
                                                            IO.File.Copy(filenamein & "\" & new_filnamer_rejected_eml, notConvertableFolder & "\" & timeStamp & "_" & new_filnamer_rejected_eml, True)
                                                        Else
                                                            IO.File.Copy(filenamein & "\" & new_filnamer_rejected_eml, notConvertableFolder & "\" & new_filnamer_rejected_eml, True)
                                                        End If
                                                        ' The sidecar follows the attachment by being copied
                                                        ' and then deleted, so both end up only in the
                                                        ' not-convertible folder.
                                                        If IO.File.Exists(filenamein & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_rejected_eml) & ".txt") Then
                                                            IO.File.Copy(filenamein & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_rejected_eml) & ".txt", notConvertableFolder & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_rejected_eml) & ".txt", True)
                                                            IO.File.Delete(filenamein & "\" & IO.Path.GetFileNameWithoutExtension(new_filnamer_rejected_eml) & ".txt")
                                                        End If
                                                        ' The original copy in the output folder is removed
                                                        ' with one retry after one second; if both attempts
                                                        ' fail, the file stays in place.
                                                        Try
                                                            IO.File.Delete(filenamein & "\" & new_filnamer_rejected_eml)
                                                        Catch ex As Exception
                                                            System.Threading.Thread.Sleep(1000)
                                                            Try
                                                                IO.File.Delete(filenamein & "\" & new_filnamer_rejected_eml)
                                                            Catch ex2 As Exception
                                                            End Try
                                                        End Try
                                                        Logging("Datei verschoben: " & SourceFileWhenProcessStarts & " nach " & notConvertableFolder, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                                    Catch ex As Exception
                                                        Result.HasException = True
                                                        Result.ResultMessages.Add("Fehler beim Verschieben von " & SourceFileWhenProcessStarts & " nach " & notConvertableFolder & ": " & ex.Message)
                                                    End Try
                                                End If

                                            Else
                                                Logging("Anlage " & FCHQ_nr & ": " & attachment.FileName & " is smaller than predefined (" & attachment.Size & " <= " & Email.MinimumAttachmentSize * 1024 & ")", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)

                                            End If
                                        End If

                                    Next
                                Catch ex As Exception
                                    ' An exception here stops saving the remaining attachments of
                                    ' this message; body saving and the move still run.
                                    Result.HasException = True
                                    Result.ResultMessages.Add("Error getting Config of E-Mail for Overflow: " & ex.Message)

                                End Try

                                Try
                                    ' The temp .msg file is removed only when it counted as a text
                                    ' source; otherwise it stays in the temp folder.
                                    If hasTextFile And IO.File.Exists(msgTextFile) Then
                                        IO.File.Delete(msgTextFile)
                                    End If
                                Catch ex As Exception
                                    Result.HasException = True
                                    Result.ResultMessages.Add("Fehler beim Löschen der temporären MSG-Datei: " & ex.Message)
                                End Try

                                'Meldung über nicht konvertierbare Anlagen
                                If Label <> "" And email_textpflicht.Count > 0 Then
                                    Dim mailText As String = "Folgende Anlagen konnten nicht konvertiert werden: "
                                    For Each entry As String In email_textpflicht
                                        mailText = mailText & entry & vbCrLf
                                    Next
                                    ' CBool accepts texts such as "True" or "False"; any other
                                    ' text throws, and that exception ends this message at the
                                    ' per-message catch, before the body is saved or the message
                                    ' moved.
                                    If CBool(Key) Then
                                        mailText = mailText & " Ablageordner: " & ExchangeVariables(Token, , , , , , , , , , , , , , , XST_NetworkUsername.ToString(), _Meta1.ToString(), _Meta2.ToString(), _Meta3.ToString(), _Meta4.ToString(), _Meta5.ToString(), _Meta6.ToString(), _Meta7.ToString(), _Meta8.ToString(), _Meta9.ToString(), _Meta10.ToString(), _Meta11.ToString(), _Meta12.ToString(), _Meta13.ToString(), _Meta14.ToString(), _Meta15.ToString(), , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , , filenamein.Substring(filenamein.LastIndexOf("\") + 1)) & "; Absender: " & Cc & "; Empfänger: " & empfänger_emm & "; Betreff: " & AttachmentType & "; Datum: " & message.Date & ";"
                                        SendAlertOverFlow(mailText, "")
                                    ElseIf Token = "" Then
                                        mailText = mailText & " Absender: " & Cc & "; Empfänger: " & empfänger_emm & "; Betreff: " & AttachmentType & "; Datum: " & message.Date & ";"
                                        SendAlertOverFlow(mailText, "")
                                    End If
                                End If

                                'Body der E-Mail speichern
                                Try
                                    If HasReply And FCHQ_date Then
                                        ' The main body is named after the possibly templated
                                        ' subject, without the "Attach_" prefix, so the cut keeps
                                        ' folder plus subject at 243. Example: a 200-character
                                        ' folder and a 60-character subject leave 43 characters.
                                        Dim subject As String = DeleteForbiddenChars(AttachmentType)
                                        If filenamein.Length + subject.Length > 243 Then
                                            subject = subject.Substring(0, 243 - filenamein.Length)
                                        End If
                                        subject = subject & ".htm"

                                        ReplyTo = filenamein & "\" & subject
                                        ' As for embedded mails, the rendered file is ReplyTo &
                                        ' ".html"; it stays on disk until the cleanup after the
                                        ' delete or move step.
                                        message.SaveHtmlAs(ReplyTo & ".html", True)
                                        Dim To_Mail As String = ""
                                        Dim CC_Mail As String = ""
                                        Dim namecounter As Integer = 1

                                        Try
                                            namecounter = 1
                                            For Each receiver As Limilabs.Mail.Headers.MailBox In message.To
                                                If namecounter = 1 Then
                                                    To_Mail = To_Mail & receiver.Address
                                                Else
                                                    To_Mail = To_Mail & ", " & receiver.Address
                                                End If
                                                namecounter = namecounter + 1
                                            Next receiver
                                        Catch ex As Exception

                                        End Try

                                        Try
                                            namecounter = 1
                                            For Each carbon As Limilabs.Mail.Headers.MailBox In message.Cc
                                                If namecounter = 1 Then
                                                    CC_Mail = CC_Mail & carbon.Address
                                                Else
                                                    CC_Mail = CC_Mail & ", " & carbon.Address
                                                End If
                                                namecounter = namecounter + 1
                                            Next carbon
                                        Catch ex As Exception

                                        End Try

                                        Dim text_mail As String = System.IO.File.ReadAllText(ReplyTo & ".html", System.Text.Encoding.Default)

                                        Dim index_mail As Integer = 0 'beginning of the file
                                        Dim end_index_mail_2 As Integer = GetEndPositionOfText(text_mail, "subject:")

                                        If end_index_mail_2 = -1 Then
                                            index_mail = 0
                                        Else
                                            index_mail = end_index_mail_2
                                        End If

                                        ' The header is built from the Sender header, while the
                                        ' sidecars use the From address stored in Cc.
                                        Dim Added_Info_Mail As String = "Sender: " & message.Sender.Address.ToString & "; Sendzeit: " & message.Date.ToString & vbCrLf & "To: " & To_Mail & "; CC: " & CC_Mail & vbCrLf & "Betreff: " & message.Subject.ToString & vbCrLf
                                        text_mail = text_mail.Insert(index_mail, Added_Info_Mail)

                                        My.Computer.FileSystem.WriteAllText(ReplyTo & ".txt", Cc & vbTab & empfänger_emm & vbTab & AttachmentType & vbTab & MessageId, False)

                                        IO.File.WriteAllText(ReplyTo & ".eml", text_mail, System.Text.Encoding.UTF8)
                                    End If
                                Catch ex As Exception
                                    Result.HasException = True
                                    Result.ResultMessages.Add("Fehler beim Speichern des E-Mail-Textes: " & ex.Message)
                                End Try
                            End If

                            'E-Mail löschen oder verschieben
                            Try
                                ' Without a move target, the message is deleted or simply left in
                                ' place, where it already carries the seen flag set after
                                ' download.
                                If FolderName = "" Then
                                    If Email.deletemail Then
                                        ImapClient.DeleteMessageByUID(uid)
                                        Logging("Delete Email", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    Else
                                        Logging("Skip Email", "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                Else
                                    ' A missing target folder is created before the move; the move
                                    ' then removes the message from the searched folder, so the
                                    ' All search will not return it again.
                                    Dim KalenderFP As List(Of Limilabs.Client.IMAP.FolderInfo) = ImapClient.GetFolders()
                                    If KalenderFP.Exists(Function(folder) folder.Name = FolderName) = False Then
                                        ImapClient.CreateFolder(EmailImapMoveToFolder)
                                        Logging("Move an Account Email to ARCHIV: " & EmailImapMoveToFolder, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ImapClient.MoveByUID(uid, EmailImapMoveToFolder)
                                    Logging("Moving Email to: " & EmailImapMoveToFolder, "debug", System.Reflection.MethodBase.GetCurrentMethod().Name)
                                End If
                            Catch ex As Exception
                                Result.HasException = True
                                Result.ResultMessages.Add("Fehler beim Löschen oder Verschieben der E-Mail: " & ex.Message)
                            End Try

                            Try
                                ' ReplyTo is not reset per message, so this may check a path from
                                ' an earlier message; File.Exists then returns False and nothing
                                ' is deleted.
                                If IO.File.Exists(ReplyTo & ".html") Then
                                    IO.File.Delete(ReplyTo & ".html")
                                End If
                            Catch ex As Exception
                                Result.HasException = True
                                Result.ResultMessages.Add("Fehler beim Löschen der HTML-Datei: " & ex.Message)
                            End Try

                        Catch ex As Exception
                            ' Per-message catch: the UID and the error are recorded, and the loop
                            ' continues with the next message.
                            Result.HasException = True
                            Result.ResultMessages.Add("Fehler bei E-Mail mit UID " & uid & ": " & ex.Message)
                        End Try

                    Next

                    Try
                        ' Final cleanup for the last rendered body left after the loop.
                        If IO.File.Exists(ReplyTo & ".html") Then
                            IO.File.Delete(ReplyTo & ".html")
                        End If
                    Catch ex As Exception
                        Result.HasException = True
                        Result.ResultMessages.Add("Fehler beim Löschen der HTML-Datei: " & ex.Message)
                    End Try
                End Using

                ' Success is set even if single messages failed; callers have to look at
                ' HasException and ResultMessages for those.
                Result.Success = True

            Catch ex As Exception
                ' Connection-level failure, for example a failed fallback login or a search on an
                ' unconnected client: the run is marked as failed and the exception text is
                ' stored.
                Result.Success = False

                Result.HasError = True
                Result.HasException = True
                Result.ExceptionMessage = ex.Message

            End Try

        Catch ex As Exception
            ' Catches failures before the IMAP block, such as a missing filter list or an
            ' unreadable filter JSON; these are recorded as an exception without setting HasError.
            Result.HasException = True
            Result.ResultMessages.Add("Fehler beim Lesen der E-Mails: " & ex.Message)
        End Try

        ' Cleared on the normal path and after the catches above, so the flag never stays set
        ' after this method returns.
        ReadEmailInProgress = False
        Return Result

    End Function

End Class
