' Stand-in for the Limilabs Mail.dll message classes (not served): the members the callers use,
' building and reading MimeKit messages.
Imports System.Text
Imports MimeKit

Namespace Limilabs.Mail.Headers
    ''' <summary>An address of a message header: a mailbox (a group is not used by the callers).</summary>
    Public MustInherit Class MailAddress
        Public MustOverride Function GetMailboxes() As List(Of MailBox)
    End Class

    Public Class MailBox
        Inherits MailAddress
        Public Property Address As String
        Public Property Name As String
        Public Sub New(address As String)
            Me.New(address, "")
        End Sub
        Public Sub New(address As String, name As String)
            Me.Address = address
            Me.Name = name
        End Sub
        Public Overrides Function GetMailboxes() As List(Of MailBox)
            Return New List(Of MailBox) From {Me}
        End Function
        Public Overrides Function ToString() As String
            Return If(String.IsNullOrEmpty(Name), Address, Name & " <" & Address & ">")
        End Function
        Friend Shared Function FromMimeKit(a As MailboxAddress) As MailBox
            Return New MailBox(a.Address, If(a.Name, ""))
        End Function
        Friend Function ToMimeKit() As MailboxAddress
            Return New MailboxAddress(If(Name, ""), Address)
        End Function
    End Class
End Namespace

Namespace Limilabs.Mail.MIME
    ''' <summary>The MIME type of a part ("application/pdf").</summary>
    Public Class ContentType
        Public ReadOnly Property MimeType As String
        Friend Sub New(mimeType As String)
            Me.MimeType = mimeType
        End Sub
        Public Overrides Function ToString() As String
            Return MimeType
        End Function
    End Class

    ''' <summary>One attachment or inline part of a message, held in memory.</summary>
    Public Class MimeData
        Public Property FileName As String
        Public ReadOnly Property ContentType As ContentType
        Public ReadOnly Property Data As Byte()
        Friend ReadOnly Property ContentId As String

        Friend Sub New(fileName As String, contentType As String, data As Byte(), Optional contentId As String = Nothing)
            Me.FileName = fileName
            Me.ContentType = New ContentType(contentType)
            Me.Data = data
            Me.ContentId = contentId
        End Sub

        ''' <summary>The file name without directories and characters a file system refuses.</summary>
        Public ReadOnly Property SafeFileName As String
            Get
                If String.IsNullOrEmpty(FileName) Then Return ""
                Dim name = FileName.Replace("\", "/")
                name = name.Substring(name.LastIndexOf("/"c) + 1)
                For Each c In Path.GetInvalidFileNameChars().Concat({":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c})
                    name = name.Replace(c, "_"c)
                Next
                Return name
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return Data.Length
            End Get
        End Property

        Public Sub Save(fileName As String)
            File.WriteAllBytes(fileName, Data)
        End Sub

        Friend Shared Function FromEntity(entity As MimeEntity) As MimeData
            Using ms As New MemoryStream()
                Dim name As String
                If TypeOf entity Is MessagePart Then
                    Dim inner = DirectCast(entity, MessagePart).Message
                    inner.WriteTo(ms)
                    name = If(entity.ContentDisposition?.FileName, If(inner.Subject, "message") & ".eml")
                Else
                    Dim part = DirectCast(entity, MimePart)
                    part.Content.DecodeTo(ms)
                    name = If(part.FileName, "")
                End If
                Return New MimeData(name, entity.ContentType.MimeType, ms.ToArray(), entity.ContentId)
            End Using
        End Function
    End Class
End Namespace

Namespace Limilabs.Mail
    Public Interface IMail
        ReadOnly Property Message As MimeMessage
        ReadOnly Property From As List(Of Headers.MailBox)
        ReadOnly Property [To] As List(Of Headers.MailAddress)
        ReadOnly Property Cc As List(Of Headers.MailAddress)
        ReadOnly Property Sender As Headers.MailBox
        ReadOnly Property Subject As String
        ReadOnly Property [Date] As DateTime?
        ReadOnly Property Attachments As List(Of MIME.MimeData)
        ReadOnly Property Visuals As List(Of MIME.MimeData)
        ReadOnly Property NonVisuals As List(Of MIME.MimeData)
        Function GetBodyAsText() As String
        Sub SaveHtmlAs(fileName As String, overwrite As Boolean)
        Sub Save(fileName As String)
        Function Forward() As ForwardBuilder
    End Interface

    Friend Class MimeMail
        Implements IMail
        Public Sub New(message As MimeMessage)
            Me.Message = message
            For Each entity In message.BodyParts
                If entity.IsAttachment OrElse TypeOf entity Is MessagePart Then
                    NonVisuals.Add(MIME.MimeData.FromEntity(entity))
                ElseIf TypeOf entity Is MimePart AndAlso Not (TypeOf entity Is TextPart) Then
                    Visuals.Add(MIME.MimeData.FromEntity(entity))
                End If
            Next
        End Sub

        Public ReadOnly Property Message As MimeMessage Implements IMail.Message
        Public ReadOnly Property Visuals As New List(Of MIME.MimeData) Implements IMail.Visuals
        Public ReadOnly Property NonVisuals As New List(Of MIME.MimeData) Implements IMail.NonVisuals

        Public ReadOnly Property Attachments As List(Of MIME.MimeData) Implements IMail.Attachments
            Get
                Return NonVisuals.Concat(Visuals).ToList()
            End Get
        End Property

        Public ReadOnly Property From As List(Of Headers.MailBox) Implements IMail.From
            Get
                Return Message.From.Mailboxes.Select(AddressOf Headers.MailBox.FromMimeKit).ToList()
            End Get
        End Property

        Public ReadOnly Property [To] As List(Of Headers.MailAddress) Implements IMail.To
            Get
                Return Message.To.Mailboxes.Select(Function(a) CType(Headers.MailBox.FromMimeKit(a), Headers.MailAddress)).ToList()
            End Get
        End Property

        Public ReadOnly Property Cc As List(Of Headers.MailAddress) Implements IMail.Cc
            Get
                Return Message.Cc.Mailboxes.Select(Function(a) CType(Headers.MailBox.FromMimeKit(a), Headers.MailAddress)).ToList()
            End Get
        End Property

        ''' <summary>The Sender header, or the first From address where the message has none.</summary>
        Public ReadOnly Property Sender As Headers.MailBox Implements IMail.Sender
            Get
                If Message.Sender IsNot Nothing Then Return Headers.MailBox.FromMimeKit(Message.Sender)
                Return From.FirstOrDefault()
            End Get
        End Property

        Public ReadOnly Property Subject As String Implements IMail.Subject
            Get
                Return If(Message.Subject, "")
            End Get
        End Property

        Public ReadOnly Property [Date] As DateTime? Implements IMail.Date
            Get
                If Message.Headers.Contains(HeaderId.Date) Then Return Message.Date.LocalDateTime
                Return Nothing
            End Get
        End Property

        Public Function GetBodyAsText() As String Implements IMail.GetBodyAsText
            If Message.TextBody IsNot Nothing Then Return Message.TextBody
            If Message.HtmlBody Is Nothing Then Return ""
            Dim plain = RegularExpressions.Regex.Replace(Message.HtmlBody, "<(script|style)[^>]*>.*?</\1>", "", RegularExpressions.RegexOptions.Singleline Or RegularExpressions.RegexOptions.IgnoreCase)
            plain = RegularExpressions.Regex.Replace(plain, "<(br|/p|/div|/tr)[^>]*>", vbCrLf, RegularExpressions.RegexOptions.IgnoreCase)
            Return Net.WebUtility.HtmlDecode(RegularExpressions.Regex.Replace(plain, "<[^>]+>", "")).Trim()
        End Function

        ''' <summary>Writes the HTML body (a plain-text body as preformatted HTML) to a file.</summary>
        Public Sub SaveHtmlAs(fileName As String, overwrite As Boolean) Implements IMail.SaveHtmlAs
            If Not overwrite AndAlso File.Exists(fileName) Then Throw New IOException("The file exists: " & fileName)
            Dim html = Message.HtmlBody
            If html Is Nothing Then html = "<html><body><pre>" & Net.WebUtility.HtmlEncode(If(Message.TextBody, "")) & "</pre></body></html>"
            File.WriteAllText(fileName, html, System.Text.Encoding.UTF8)
        End Sub

        Public Sub Save(fileName As String) Implements IMail.Save
            Message.WriteTo(fileName)
        End Sub

        Public Function Forward() As ForwardBuilder Implements IMail.Forward
            Return New ForwardBuilder(Me)
        End Function
    End Class

    Public Class MailBuilder
        Public ReadOnly Property From As New List(Of Headers.MailBox)
        Public ReadOnly Property [To] As New List(Of Headers.MailBox)
        Public ReadOnly Property Cc As New List(Of Headers.MailBox)
        Public ReadOnly Property Bcc As New List(Of Headers.MailBox)
        Public Property Subject As String
        Public Property Html As String
        Public Property Text As String
        Private ReadOnly _attachments As New List(Of MIME.MimeData)

        Public Function AddAttachment(fileName As String) As MIME.MimeData
            Dim data As New MIME.MimeData(Path.GetFileName(fileName), MimeTypes.GetMimeType(fileName), File.ReadAllBytes(fileName))
            _attachments.Add(data)
            Return data
        End Function

        Friend Sub AddAttachment(data As MIME.MimeData)
            _attachments.Add(data)
        End Sub

        Public Function CreateFromEml(eml As Byte()) As IMail
            Using ms As New MemoryStream(eml)
                Return New MimeMail(MimeMessage.Load(ms))
            End Using
        End Function

        Public Function Create() As IMail
            Dim msg As New MimeMessage()
            msg.From.AddRange(From.Select(Function(b) b.ToMimeKit()))
            msg.To.AddRange([To].Select(Function(b) b.ToMimeKit()))
            msg.Cc.AddRange(Cc.Select(Function(b) b.ToMimeKit()))
            msg.Bcc.AddRange(Bcc.Select(Function(b) b.ToMimeKit()))
            msg.Subject = If(Subject, "")
            Dim body As New BodyBuilder() With {.HtmlBody = Html, .TextBody = Text}
            For Each a In _attachments
                body.Attachments.Add(a.FileName, a.Data, MimeKit.ContentType.Parse(a.ContentType.MimeType))
            Next
            msg.Body = body.ToMessageBody()
            Return New MimeMail(msg)
        End Function
    End Class

    ''' <summary>Builds the forward of a received message.</summary>
    Public Class ForwardBuilder
        Private ReadOnly _mail As IMail
        Public Property IncludeAttachments As Boolean
        ''' <summary>Subject of the forward; [Subject] stands for the original subject.</summary>
        Public Property SubjectReplyTemplate As String = "Fw: [Subject]"
        Public Property Html As String

        Friend Sub New(mail As IMail)
            _mail = mail
        End Sub

        Public Function Forward(from As Headers.MailBox) As MailBuilder
            Dim b As New MailBuilder()
            b.From.Add(from)
            b.Subject = If(SubjectReplyTemplate, "").Replace("[Subject]", _mail.Subject)
            Dim original = If(_mail.Message.HtmlBody, "<pre>" & Net.WebUtility.HtmlEncode(If(_mail.Message.TextBody, "")) & "</pre>")
            b.Html = If(Html, "") & "<hr/>" & original
            If IncludeAttachments Then
                For Each a In _mail.NonVisuals
                    b.AddAttachment(a)
                Next
            End If
            Return b
        End Function
    End Class
End Namespace

Namespace Limilabs.Mail.Licensing
    Public Enum LicenseStatus
        Valid
        NoLicenseFile
        Invalid
    End Enum

    ''' <summary>No licence file is shipped with the stand-in.</summary>
    Public NotInheritable Class LicenseHelper
        Public Shared Function GetLicenseStatus() As LicenseStatus
            ' This is a fixed answer here. Limilabs looks for its licence file and can also answer
            ' Valid or Invalid.
            Return LicenseStatus.NoLicenseFile
        End Function
    End Class
End Namespace
