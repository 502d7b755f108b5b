' Stand-in for the Limilabs Outlook .msg reader (not served): the members the callers use. The .msg
' file is read by MsgReader and turned into a MimeKit message.
Imports MimeKit

Namespace Limilabs.Mail.MSG
    Public Enum MsgType
        Unknown
        Note
        Appointment
        Contact
        Task
        StickyNote
    End Enum

    Public Class MsgConverter
        Implements IDisposable

        Private ReadOnly _msg As Global.MsgReader.Outlook.Storage.Message

        Public Sub New(fileName As String)
            _msg = New Global.MsgReader.Outlook.Storage.Message(fileName)
        End Sub

        Public ReadOnly Property Type As MsgType
            Get
                Dim t = _msg.Type.ToString()
                If t.StartsWith("Email") Then Return MsgType.Note
                If t.StartsWith("Appointment") Then Return MsgType.Appointment
                If t.StartsWith("Contact") Then Return MsgType.Contact
                If t.StartsWith("Task") Then Return MsgType.Task
                If t.StartsWith("StickyNote") Then Return MsgType.StickyNote
                Return MsgType.Unknown
            End Get
        End Property

        Public ReadOnly Property IsMessage As Boolean
            Get
                Return Type = MsgType.Note
            End Get
        End Property

        Public Function CreateMessage() As IMail
            Dim m As New MimeMessage()
            If _msg.Sender IsNot Nothing AndAlso Not String.IsNullOrEmpty(_msg.Sender.Email) Then
                m.From.Add(New MailboxAddress(If(_msg.Sender.DisplayName, ""), _msg.Sender.Email))
            End If
            For Each r In _msg.Recipients
                If String.IsNullOrEmpty(r.Email) Then Continue For
                Dim a As New MailboxAddress(If(r.DisplayName, ""), r.Email)
                Select Case r.Type.ToString()
                    Case "Cc" : m.Cc.Add(a)
                    Case "Bcc" : m.Bcc.Add(a)
                    Case Else : m.To.Add(a)
                End Select
            Next
            m.Subject = If(_msg.Subject, "")
            If _msg.SentOn.HasValue Then m.Date = _msg.SentOn.Value
            Dim body As New BodyBuilder() With {.TextBody = _msg.BodyText, .HtmlBody = _msg.BodyHtml}
            For Each att In _msg.Attachments
                If TypeOf att Is Global.MsgReader.Outlook.Storage.Attachment Then
                    Dim a = DirectCast(att, Global.MsgReader.Outlook.Storage.Attachment)
                    If a.Data IsNot Nothing Then body.Attachments.Add(If(a.FileName, "attachment"), a.Data)
                ElseIf TypeOf att Is Global.MsgReader.Outlook.Storage.Message Then
                    Dim inner = DirectCast(att, Global.MsgReader.Outlook.Storage.Message)
                    Using ms As New System.IO.MemoryStream()
                        inner.Save(ms)
                        body.Attachments.Add(If(inner.FileName, "message.msg"), ms.ToArray())
                    End Using
                End If
            Next
            m.Body = body.ToMessageBody()
            Return New MimeMail(m)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _msg.Dispose()
        End Sub
    End Class
End Namespace
