' Stand-in for the Limilabs Mail.dll message classes (not served): the members the callers use,
' building a MimeKit message.
Imports MimeKit

Namespace Limilabs.Mail.Headers
    Public Class MailBox
        Public Property Address As String
        Public Property Name As String
        Public Sub New(address As String)
            Me.New(address, "")
        End Sub
        Public Sub New(address As String, name As String)
            Me.Address = address
            Me.Name = name
        End Sub
    End Class
End Namespace

Namespace Limilabs.Mail
    Public Interface IMail
        ReadOnly Property Message As MimeMessage
    End Interface

    Friend Class MimeMail
        Implements IMail
        Public Sub New(message As MimeMessage)
            Me.Message = message
        End Sub
        Public ReadOnly Property Message As MimeMessage Implements IMail.Message
    End Class

    Public Class MailBuilder
        Public ReadOnly Property From As New List(Of Headers.MailBox)
        Public ReadOnly Property [To] As New List(Of Headers.MailBox)
        Public Property Subject As String
        Public Property Html As String

        Public Function Create() As IMail
            Dim msg As New MimeMessage()
            For Each b In From
                msg.From.Add(New MailboxAddress(b.Name, b.Address))
            Next
            For Each b In [To]
                msg.To.Add(New MailboxAddress(b.Name, b.Address))
            Next
            msg.Subject = Subject
            msg.Body = New BodyBuilder() With {.HtmlBody = Html}.ToMessageBody()
            Return New MimeMail(msg)
        End Function
    End Class
End Namespace
