' Checks how mail is read from a local IMAP mailbox into a watch folder. Each test makes a fresh
' GUID user name and temp folder, so mailboxes and files of different tests never meet. Deliver
' appends test mails to the user's inbox. Setup builds a Service1 with one watch configuration and
' a mailbox record whose password is encrypted the way the service expects. ReadMailbox then calls
' the non-public reader for the mailbox type through reflection, and the test checks the folder
' and what is left on the server. Setup also replaces the shared static Service1.IpaApi, so every
' test that calls it resets that global.
Imports System.Reflection
Imports MailKit
Imports MailKit.Net.Imap
Imports ipa_api.sellenex.ipadbconnect.objects

' Mail intake of a type-A mailbox (ReadMailDATA_v6 → ProcessEmailAsync → ReadFromMail) from the
' local IMAP server of 017_IPAServer/run/dovecot.conf (127.0.0.1:143, any user, password ipa017).
Public Class MailInTests

    ' The mailbox password as the admin program (013 Form1.10) stores it: AES_Encrypt(password, "Remove").
    Private Shared Function Encrypted(plain As String) As String
        Using aes As New System.Security.Cryptography.RijndaelManaged(), md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
            ' key(31) declares 32 bytes, because the bound in Visual Basic is the last index.
            Dim key(31) As Byte
            Dim h = md5.ComputeHash(Text.Encoding.ASCII.GetBytes("Remove"))
            Array.Copy(h, 0, key, 0, 16)
            ' The 16-byte MD5 hash fills bytes 0 to 15, then is copied again into bytes 15 to 30.
            ' Byte 15 is overwritten with the hash's first byte, and byte 31 stays 0.
            Array.Copy(h, 0, key, 15, 16)
            aes.Key = key
            ' ECB needs no IV. With the default PKCS7 padding, the six bytes of "ipa017" become
            ' one 16-byte block, which is 24 Base64 characters.
            aes.Mode = System.Security.Cryptography.CipherMode.ECB
            Dim b = Text.Encoding.ASCII.GetBytes(plain)
            Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
        End Using
    End Function

    Private Shared Function Inbox(user As String) As ImapClient
        Dim c As New ImapClient()
        ' This is a plain connection on port 143 with no TLS. The caller disposes the client.
        c.Connect("127.0.0.1", 143, MailKit.Security.SecureSocketOptions.None)
        c.Authenticate(user, "ipa017")
        c.Inbox.Open(FolderAccess.ReadWrite)
        Return c
    End Function

    ' Type A (IMAP, ProcessEmailAsync) or type B (POP3, ProcessMailbox2), as ReadMailDATA_v6 calls them.
    Private Shared Function ReadMailbox(svc As Service1, mailbox As Email_AltObject) As pelvozo.logging.OperationalResult(Of String)
        ' Only "B" selects the POP3 reader; any other type goes to the IMAP reader.
        If mailbox.emailtyp = "B" Then
            Dim pop = GetType(Service1).GetMethod("ProcessMailbox2", BindingFlags.NonPublic Or BindingFlags.Instance)
            Return CType(pop.Invoke(svc, {mailbox}), pelvozo.logging.OperationalResult(Of String))
        End If
        Dim m = GetType(Service1).GetMethod("ProcessEmailAsync", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Invoke returns the Task, and .Result blocks until the mail has been read.
        Return CType(m.Invoke(svc, {mailbox}), Threading.Tasks.Task(Of pelvozo.logging.OperationalResult(Of String))).Result
    End Function

    Private Shared Sub Deliver(user As String, Optional subject As String = "Rechnung")
        Dim msg As New MimeKit.MimeMessage()
        msg.From.Add(New MimeKit.MailboxAddress("Scanner", "scanner@example.org"))
        msg.To.Add(New MimeKit.MailboxAddress("In", user & "@example.org"))
        msg.Subject = subject
        Dim body As New MimeKit.BodyBuilder() With {.TextBody = "Anbei"}
        ' The PDF attachment starts with a PDF header and is over 200 bytes long.
        body.Attachments.Add("rechnung.pdf", Text.Encoding.ASCII.GetBytes("%PDF-1.4 rechnung " & New String("x"c, 200)))
        ' The exe attachment is not in the .pdf filter, so the tests expect it never to reach the
        ' watch folder.
        body.Attachments.Add("notiz.exe", Text.Encoding.ASCII.GetBytes("MZ not watched"))
        msg.Body = body.ToMessageBody()
        Using c = Inbox(user)
            c.Inbox.Append(msg)
        End Using
    End Sub

    Private Shared Function Setup(user As String, folder As String, ByRef mailbox As Email_AltObject) As Service1
        Service1.IpaApi = New ipa_api.sellenex.ipadbconnect.IPA_API()
        Dim svc As New Service1()
        svc.ConfigListe = New List(Of C2PDF_Konfig_AltObject) From {
            New C2PDF_Konfig_AltObject With {.ID = 1, .FolderToWatch = folder, .fileFilterOCR = ".pdf", .EmailImapMoveToFolder = ""}}
        ' deletemail is True, so the tests expect an empty inbox afterwards. The password is
        ' stored in the same encrypted form the service decrypts.
        mailbox = New Email_AltObject With {.server = "127.0.0.1", .username = user, .password = Encrypted("ipa017"), .ssl = False,
            .folder = folder, .deletemail = True, .MinimumAttachmentSize = 0, .emailtyp = "A"}
        Return svc
    End Function

    <Fact>
    Public Sub A_pdf_attachment_of_an_unseen_mail_lands_in_the_watch_folder()
        Dim user = "in" & Guid.NewGuid().ToString("N")
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & user)
        Directory.CreateDirectory(folder)
        Deliver(user)
        Dim mailbox As Email_AltObject = Nothing
        Dim svc = Setup(user, folder, mailbox)

        Dim r = ReadMailbox(svc, mailbox)

        ' The failure message joins the result messages and the exception text, so a failing run
        ' shows why.
        Assert.True(r.Success, String.Join("; ", r.ResultMessages) & r.ExceptionMessage)
        Dim pdfs = Directory.GetFiles(folder, "rechnung*.pdf")
        Assert.Single(pdfs)
        Assert.StartsWith("%PDF-1.4 rechnung", File.ReadAllText(pdfs(0)))
        ' A .txt file is written next to the PDF and carries the sender's address.
        Assert.Contains("scanner@example.org", File.ReadAllText(Path.ChangeExtension(pdfs(0), ".txt")))
        Assert.Empty(Directory.GetFiles(folder, "*.exe"))
        Using c = Inbox(user)
            Assert.Equal(0, c.Inbox.Count)
        End Using
    End Sub

    <Fact>
    Public Sub With_an_archive_folder_the_read_mail_is_moved_there()
        Dim user = "in" & Guid.NewGuid().ToString("N")
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & user)
        Directory.CreateDirectory(folder)
        Deliver(user)
        Dim mailbox As Email_AltObject = Nothing
        Dim svc = Setup(user, folder, mailbox)
        ' With an archive folder set, the mail is expected to leave the inbox and land in Archiv.
        svc.ConfigListe(0).EmailImapMoveToFolder = "Archiv"

        Dim r = ReadMailbox(svc, mailbox)

        Assert.True(r.Success, String.Join("; ", r.ResultMessages) & r.ExceptionMessage)
        Assert.Single(Directory.GetFiles(folder, "rechnung*.pdf"))
        Using c = Inbox(user)
            Assert.Equal(0, c.Inbox.Count)
            Dim archive = c.GetFolder("Archiv")
            archive.Open(FolderAccess.ReadOnly)
            Assert.Equal(1, archive.Count)
        End Using
    End Sub

    <Fact>
    Public Sub A_pop3_mailbox_hands_pdfs_to_the_watch_folder_and_other_formats_to_the_rejected_folder()
        Dim user = "pop" & Guid.NewGuid().ToString("N")
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & user)
        Directory.CreateDirectory(folder)
        Deliver(user)
        Dim mailbox As Email_AltObject = Nothing
        Dim svc = Setup(user, folder, mailbox)
        mailbox.emailtyp = "B"
        ' Formats that are not in the filter go to this folder. The exe attachment is expected
        ' there, with a suffix after its name.
        svc.ConfigListe(0).FileFormatNotConvertableFolder = Path.Combine(folder, "rejected")

        Dim r = ReadMailbox(svc, mailbox)

        ' Here the POP3 result is judged by HasError and HasException instead of Success.
        Assert.False(r.HasError OrElse r.HasException, String.Join("; ", r.ResultMessages))
        Dim pdfs = Directory.GetFiles(folder, "rechnung_*.pdf")
        Assert.Single(pdfs)
        Assert.StartsWith("%PDF-1.4 rechnung", File.ReadAllText(pdfs(0)))
        ' In the POP3 case the .txt file begins with the sender's address, a stricter check than
        ' the Contains used for IMAP.
        Assert.StartsWith("scanner@example.org", File.ReadAllText(Path.ChangeExtension(pdfs(0), ".txt")))
        Assert.Empty(Directory.GetFiles(folder, "*.exe"))
        Assert.Single(Directory.GetFiles(Path.Combine(folder, "rejected"), "notiz_*.exe"))
        Using c = Inbox(user)
            Assert.Equal(0, c.Inbox.Count)
        End Using
    End Sub

    <Fact>
    Public Sub A_mailbox_without_server_is_not_read_and_reports_it()
        Dim user = "in" & Guid.NewGuid().ToString("N")
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & user)
        Directory.CreateDirectory(folder)
        Dim mailbox As Email_AltObject = Nothing
        Dim svc = Setup(user, folder, mailbox)
        ' An empty server name is reported as an error naming the missing server address, and no
        ' file is written.
        mailbox.server = ""

        Dim r = ReadMailbox(svc, mailbox)

        Assert.False(r.Success)
        Assert.True(r.HasError)
        Assert.Contains("E-Mailserveradresse", r.ResultMessages(0))
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

    ' Attachments kept in a folder per mail, named after its subject where no folder name is set.
    <Fact>
    Public Sub Without_a_subfolder_name_each_mail_gets_the_folder_of_its_own_subject()
        Dim user = "in" & Guid.NewGuid().ToString("N")
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & user)
        Directory.CreateDirectory(folder)
        Deliver(user, "Rechnung1")
        Deliver(user, "Rechnung2")
        Dim mailbox As Email_AltObject = Nothing
        Dim svc = Setup(user, folder, mailbox)
        svc.ConfigListe(0).EmailSaveAttachmentsInSeperateFolder = True
        ' With separate folders on and no folder name set, each mail's attachments go to a
        ' subfolder named after its subject.
        svc.ConfigListe(0).EmailSaveAttachmentsInSeperateFolderName = ""

        ReadMailbox(svc, mailbox)

        Assert.Single(Directory.GetFiles(Path.Combine(folder, "Rechnung1"), "rechnung*.pdf"))
        Assert.Single(Directory.GetFiles(Path.Combine(folder, "Rechnung2"), "rechnung*.pdf"))
    End Sub

    ' A mail file in a watch folder without direct attach and without a final store path stays on disk.
    <Fact>
    Public Sub A_mail_file_with_nowhere_to_go_is_kept()
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim name = "ipa017_" & Guid.NewGuid().ToString("N") & ".eml"
        Dim msg As New MimeKit.MimeMessage()
        msg.From.Add(New MimeKit.MailboxAddress("Scanner", "scanner@example.org"))
        msg.To.Add(New MimeKit.MailboxAddress("In", "in@example.org"))
        msg.Subject = "Rechnung"
        msg.Body = New MimeKit.TextPart("plain") With {.Text = "Anbei"}
        msg.WriteTo(Path.Combine(folder, name))
        ' A sleeptime of 0 keeps the watch-folder handler from waiting.
        Dim svc As New Service1() With {.sleeptime = 0}
        svc.ConfigListe = New List(Of C2PDF_Konfig_AltObject) From {
            New C2PDF_Konfig_AltObject With {.ID = 1, .FolderToWatch = folder, .fileFilterOCR = ".eml", .DAenabled = False, .FinalStorePath = "", .DATags = ""}}

        ' The first argument of ProcessWatchfolderFile is passed as Nothing.
        GetType(Service1).GetMethod("ProcessWatchfolderFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(svc, {Nothing, Path.Combine(folder, name)})

        ' The test passes if the file is still in the watch folder or was moved to IPA_Helpers
        ' under the temp path.
        Assert.True(File.Exists(Path.Combine(folder, name)) OrElse File.Exists(Path.Combine(Path.GetTempPath(), "IPA_Helpers", name)), "the mail is gone")
    End Sub
End Class
