' Stand-in for Chilkat.Email (not served): reads an .eml file through MimeKit and gives
' sender, subject, header fields, bodies and attachments the way the callers ask for them.
Imports MimeKit

Namespace Chilkat
    Public Class Email
        Implements IDisposable

        Private _message As MimeMessage
        Private _attachments As New List(Of MimeEntity)

        Public Property LastErrorText As String = String.Empty

        Public Function LoadEml(path As String) As Boolean
            Try
                _message = MimeMessage.Load(path)
                _attachments = _message.Attachments.ToList()
                LastErrorText = String.Empty
                Return True
            Catch ex As Exception
                _message = Nothing
                _attachments = New List(Of MimeEntity)
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        Private ReadOnly Property FirstFrom As MailboxAddress
            Get
                If _message Is Nothing Then Return Nothing
                Return _message.From.Mailboxes.FirstOrDefault()
            End Get
        End Property

        Public ReadOnly Property From As String
            Get
                If _message Is Nothing Then Return String.Empty
                Return _message.From.ToString()
            End Get
        End Property

        Public ReadOnly Property FromAddress As String
            Get
                Return If(FirstFrom?.Address, String.Empty)
            End Get
        End Property

        Public ReadOnly Property FromName As String
            Get
                Return If(FirstFrom?.Name, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Subject As String
            Get
                Return If(_message?.Subject, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Header As String
            Get
                If _message Is Nothing Then Return String.Empty
                Return String.Join(vbCrLf, _message.Headers.Select(Function(h) h.Field & ": " & h.Value))
            End Get
        End Property

        Public ReadOnly Property NumHeaderFields As Integer
            Get
                If _message Is Nothing Then Return 0
                Return _message.Headers.Count
            End Get
        End Property

        ''' <summary>
        ''' With no mail loaded or an index out of range, this stub throws from the MimeKit calls,
        ''' unlike Chilkat, whose methods do not throw but return null and set LastErrorText.
        ''' </summary>
        Public Function GetHeaderFieldName(index As Integer) As String
            Return _message.Headers(index).Field
        End Function

        Public Function GetHeaderFieldValue(index As Integer) As String
            Return _message.Headers(index).Value
        End Function

        Public ReadOnly Property HasPlainTextBody As Boolean
            Get
                Return _message IsNot Nothing AndAlso _message.TextBody IsNot Nothing
            End Get
        End Property

        Public Function GetPlainTextBody() As String
            Return If(_message?.TextBody, String.Empty)
        End Function

        Public ReadOnly Property HasHtmlBody As Boolean
            Get
                Return _message IsNot Nothing AndAlso _message.HtmlBody IsNot Nothing
            End Get
        End Property

        Public Function GetHtmlBody() As String
            Return If(_message?.HtmlBody, String.Empty)
        End Function

        ''' <summary>The plain-text body, or the HTML body where the mail has no plain text.</summary>
        Public ReadOnly Property Body As String
            Get
                If _message Is Nothing Then Return String.Empty
                Return If(_message.TextBody, If(_message.HtmlBody, String.Empty))
            End Get
        End Property

        Public ReadOnly Property NumAttachments As Integer
            Get
                Return _attachments.Count
            End Get
        End Property

        Public Function GetAttachmentFilename(index As Integer) As String
            Dim entity As MimeEntity = _attachments(index)
            Return If(entity.ContentDisposition?.FileName, If(entity.ContentType?.Name, String.Empty))
        End Function

        Public Function SaveAllAttachments(directory As String) As Boolean
            Try
                System.IO.Directory.CreateDirectory(directory)
                For i As Integer = 0 To _attachments.Count - 1
                    Dim fileName As String = GetAttachmentFilename(i)
                    If String.IsNullOrEmpty(fileName) Then Continue For
                    Using target As Stream = System.IO.File.Create(System.IO.Path.Combine(directory, fileName))
                        Dim entity As MimeEntity = _attachments(i)
                        If TypeOf entity Is MessagePart Then
                            DirectCast(entity, MessagePart).Message.WriteTo(target)
                        Else
                            DirectCast(entity, MimePart).Content.DecodeTo(target)
                        End If
                    End Using
                Next
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _message?.Dispose()
            _message = Nothing
        End Sub
    End Class
End Namespace
