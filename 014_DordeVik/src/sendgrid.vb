' Sends a templated email to each cleaned recipient through SendGrid and awaits the send. Any
' exception is shown in a message box and not rethrown.
Imports SendGrid
Imports SendGrid.Helpers.Mail
Public Class sendgrid

    Public Shared Async Function SendGrid(_to As List(Of String), abs As String, Kommentar As String, TemplateID As String, ListOfData As List(Of Object)) As Task
        Try

            Dim client = New SendGridClient("SENDGRID_API_KEY")

            Dim from = New EmailAddress("office@company.example")
            Dim msg As New SendGridMessage()
            Dim tos = New List(Of EmailAddress)
            For Each i In _to
                ' Assigning to i changes only the loop copy, not the list. Blank results are then
                ' skipped.
                i = i.Replace("ï»¿", "")
                If Not String.IsNullOrWhiteSpace(i) Then
                    tos.Add(New EmailAddress(i))
                End If
            Next

            ' Each recipient is paired with the ListOfData entry at the same index.
            msg = MailHelper.CreateMultipleTemplateEmailsToMultipleRecipients(from, tos, TemplateID, ListOfData)
            Dim response As Response = Await client.SendEmailAsync(msg)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

End Class
