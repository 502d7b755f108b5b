' Turns .eml, .mbox and .msg e-mail files into one plain-text block, implementing
' IDocumentTextExtractor. ReadText dispatches on the lowercased extension: .eml and .mbox go to
' ReadEmlFile, which loads the file with the Chilkat Email object, and .msg goes to ReadMsgFile,
' which opens it with MsgReader's Storage.Message. Both builders write a sender, subject and
' header or recipient block, then one body chosen by priority, then the text of attachments whose
' extension is .eml or .msg. Those attachments are written into a fresh GUID-named temp folder,
' checked with IsPathInsideFolder and handed to DocumentTextReader, and the folder is removed on
' every exit. Failures inside the two readers come back as a DocumentTextReadResult with Success
' False instead of an exception.
Imports MsgReader.Outlook
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Public Class EmailTextExtractor
    Implements IDocumentTextExtractor

    ''' <summary>
    ''' The comparison ignores case, so ".EML" or ".Msg" are accepted too, and a Nothing extension
    ''' simply yields False.
    ''' </summary>
    Public Function CanHandle(ByVal fileExtension As String) As Boolean Implements IDocumentTextExtractor.CanHandle
        Return String.Equals(fileExtension, ".eml", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(fileExtension, ".msg", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(fileExtension, ".mbox", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function ReadText(ByVal filePath As String) As DocumentTextReadResult Implements IDocumentTextExtractor.ReadText
        ' Lowercasing here lets the plain "=" comparisons below match the same extensions that
        ' CanHandle accepts case-insensitively.
        Dim extension = IO.Path.GetExtension(filePath).ToLowerInvariant()

        If extension = ".eml" Then
            Return ReadEmlFile(filePath)
        ElseIf extension = ".msg" Then
            Return ReadMsgFile(filePath)
        ElseIf extension = ".mbox" Then
            Return ReadEmlFile(filePath) 'hier aktuell das gleiche wie bei .eml da ich noch keine Beispieldatei habe
        Else
            ' Only reached when ReadText is called for an extension CanHandle would reject;
            ' FileType stays empty because no reader was chosen.
            Return New DocumentTextReadResult With {
                .Success = False,
                .FilePath = filePath,
                .FileType = "",
                .ExtractedText = String.Empty,
                .ErrorMessage = "Nicht unterstützte Dateiendung für E-Mail-Extractor."
            }
        End If
    End Function

    Private Function ReadEmlFile(ByVal filePath As String) As DocumentTextReadResult
        ' Success starts False and ExtractedText empty, so every early Return or caught exception
        ' below hands back this failure shape unless the end of the Using block is reached.
        Dim result = New DocumentTextReadResult With {
            .Success = False,
            .FilePath = filePath,
            .FileType = "EML",
            .ExtractedText = String.Empty,
            .ErrorMessage = String.Empty
        }

        ' Declared outside the Try so the Finally block can see it; while it is still empty, for
        ' example when LoadEml fails, the Finally skips the cleanup.
        Dim attachmentTempFolder As String = String.Empty

        Try
            'Nutze Chilkat DLL zum einlesen des eml
            Using objMailMan As New Chilkat.Email()
                ' On a load failure Chilkat's LastErrorText becomes the error message and no temp
                ' folder has been created yet.
                If objMailMan.LoadEml(filePath) <> True Then
                    result.ErrorMessage = objMailMan.LastErrorText
                    Return result
                End If

                Dim sb As New System.Text.StringBuilder()

                ' === 1. Absender ===
                sb.AppendLine("=== E-MAIL ===")
                ' The address and name lines are only written when a From value exists; each adds
                ' its own blank line, and a further blank line closes the block.
                If Not String.IsNullOrWhiteSpace(objMailMan.From) Then
                    sb.AppendLine("Von: " & objMailMan.From)

                    If Not String.IsNullOrWhiteSpace(objMailMan.FromAddress) Then
                        sb.AppendLine("E-Mail: " & objMailMan.FromAddress)
                        sb.AppendLine()
                    End If
                    If Not String.IsNullOrWhiteSpace(objMailMan.FromName) Then
                        sb.AppendLine("Name: " & objMailMan.FromName)
                        sb.AppendLine()
                    End If
                    sb.AppendLine()
                End If

                ' === 3. Betreff ===
                If Not String.IsNullOrWhiteSpace(objMailMan.Subject) Then
                    sb.AppendLine("Betreff: " & objMailMan.Subject)
                    sb.AppendLine()
                End If

                ' === 4. Header nur anzeigen wenn im EML auch Header enthalten sind! ===
                If Not String.IsNullOrEmpty(objMailMan.Header) Then
                    For i As Integer = 0 To objMailMan.NumHeaderFields - 1
                        Dim name = objMailMan.GetHeaderFieldName(i)
                        Dim value = objMailMan.GetHeaderFieldValue(i)
                        Select Case name
                            Case "Reply-To:"
                                sb.AppendLine("Antwort an: " & value)
                            Case "Message-Id:"
                                sb.AppendLine("Nachricht-ID: " & value)
                            Case "Return-Path:"
                                sb.AppendLine("Return-Path: " & value)
                            Case "Received:"
                                sb.AppendLine("Erhalten: " & value)
                            Case "X-MS-Has-Attach:"
                                sb.AppendLine("Anhänge vorhanden: " & value)
                            Case "Content-Type:"
                                sb.AppendLine("Inhaltstyp: " & value)
                            Case "To:"
                                sb.AppendLine("An: " & value)
                            Case "Cc:"
                                sb.AppendLine("Kopie an: " & value)
                        End Select
                    Next
                    sb.AppendLine()
                End If

                ' === 5. Body ===
                If objMailMan.HasPlainTextBody Then
                    ' Only one body is taken: plain text wins over HTML, and the generic Body is
                    ' used only when neither typed body exists.
                    sb.AppendLine(objMailMan.GetPlainTextBody())
                ElseIf objMailMan.HasHtmlBody Then
                    sb.AppendLine(ConvertHtmlToText(objMailMan.GetHtmlBody()))
                ElseIf Not String.IsNullOrWhiteSpace(objMailMan.Body) Then
                    sb.AppendLine(objMailMan.Body)
                End If

                ' === 6. Anlagen analysieren ===
                attachmentTempFolder = IO.Path.Combine(GlobalSettings.TempBasisOrdner, "TEMP_Attachment", System.Guid.NewGuid().ToString("N"))
                ' The 32-hex-digit GUID folder under TempBasisOrdner keeps concurrent extractions
                ' from overwriting each other's attachment files.
                IO.Directory.CreateDirectory(attachmentTempFolder)
                ' All attachments are saved first; the loop below then finds each one on disk by
                ' its reported filename.
                objMailMan.SaveAllAttachments(attachmentTempFolder)

                ' Counts only the attachments that reach DocumentTextReader, so output numbering
                ' skips the deleted ones.
                Dim attachmentCounter As Integer = 0

                For attachmentIndex As Integer = 0 To objMailMan.NumAttachments - 1
                    Dim attachmentFileName = objMailMan.GetAttachmentFilename(attachmentIndex)
                    If String.IsNullOrWhiteSpace(attachmentFileName) Then Continue For

                    ' The reported filename comes from the mail itself, so it may contain "..\"
                    ' segments or be rooted; the next check rejects any path that resolves outside
                    ' the temp folder.
                    Dim attachmentPath = IO.Path.Combine(attachmentTempFolder, attachmentFileName)
                    If Not IsPathInsideFolder(attachmentTempFolder, attachmentPath) Then Continue For
                    ' Attachments that SaveAllAttachments did not write under exactly this name
                    ' are skipped.
                    If Not IO.File.Exists(attachmentPath) Then Continue For

                    ' The condition below keeps only .eml and .msg attachments; every other
                    ' extension is deleted at once and contributes no text.
                    Dim fileExt = IO.Path.GetExtension(attachmentPath).ToLower()

                    ' 'Skip .msg und .eml - aktuell werden diese in der IPA nicht an die SELVOLIO Schnittstelle übergeben
                    If Not String.Equals(fileExt, ".eml", StringComparison.OrdinalIgnoreCase) _
                        AndAlso Not String.Equals(fileExt, ".msg", StringComparison.OrdinalIgnoreCase) Then

                        ' A failed delete is ignored here because the Finally block removes the
                        ' whole temp folder anyway.
                        Try
                            IO.File.Delete(attachmentPath)
                        Catch
                        End Try

                        Continue For
                    End If

                    ' Incremented before reading, so an attachment whose text comes back empty
                    ' still uses up a number. Example: b.eml and c.msg become attachments 1 and 2
                    ' even if b.eml yields no text and so gets no heading.
                    attachmentCounter += 1

                    Dim reader As New DocumentTextReader()
                    ' The attachment is read from its temp path by the general DocumentTextReader,
                    ' which chooses the extractor for it.
                    Dim attachmentResult = reader.ReadText(attachmentPath)

                    If attachmentResult IsNot Nothing Then
                        ' A Nothing ExtractedText is treated as empty, so the heading is skipped
                        ' but the debug log still records a length of 0.
                        Dim attachmentText = If(attachmentResult.ExtractedText, String.Empty)
                        If Not String.IsNullOrEmpty(attachmentText) Then
                            sb.AppendLine()
                            sb.AppendLine($"--- Anlage {attachmentCounter.ToString()}: {attachmentFileName}")
                            sb.AppendLine(attachmentText)
                        End If

                        WorkingLogger.LogDebug($"EmailTextExtractor - Anlage verarbeitet: {attachmentPath}, FileType: {attachmentResult.FileType}, Textlänge: {attachmentText.Length.ToString()}")

                        Try
                            ' Deleting right after reading keeps the temp folder small while the
                            ' loop runs; a failure is only logged.
                            IO.File.Delete(attachmentPath)
                        Catch ex As Exception
                            WorkingLogger.LogNormal($"EmailTextExtractor - Löschen der Temp-Anlage fehlgeschlagen: {attachmentPath} - {ex.Message}")
                        End Try
                    End If
                Next

                ' Trim removes the trailing blank lines left by the block separators; text is
                ' assigned only here, so a failure anywhere earlier returns empty text.
                result.ExtractedText = sb.ToString().Trim()
                result.Success = True
                Return result
            End Using
        Catch ex As Exception
            ' ex.ToString carries the exception type and stack trace, not just the message, into
            ' ErrorMessage.
            result.ErrorMessage = ex.ToString()
            Return result
        Finally
            ' Runs after any Return inside the Try, including the early LoadEml failure, and
            ' deletes recursively whatever attachment files are still left.
            If Not String.IsNullOrWhiteSpace(attachmentTempFolder) AndAlso IO.Directory.Exists(attachmentTempFolder) Then
                Try
                    IO.Directory.Delete(attachmentTempFolder, True)
                Catch ex As Exception
                    WorkingLogger.LogNormal($"EmailTextExtractor - Löschen Temp-Verzeichnis fehlgeschlagen: {attachmentTempFolder} - {ex.Message}")
                End Try
            End If
        End Try

    End Function

    Private Function ReadMsgFile(ByVal filePath As String) As DocumentTextReadResult

        ' Same result shape as the EML path, marked "MSG", so callers can handle both readers
        ' alike.
        Dim result = New DocumentTextReadResult With {
                .Success = False,
                .FilePath = filePath,
                .FileType = "MSG",
                .ExtractedText = String.Empty,
                .ErrorMessage = String.Empty
        }

        Dim attachmentTempFolder As String = String.Empty

        Try
            'Nutze MSGReader.Core zum einlesen des MSGs
            Using mainMessage = New Storage.Message(filePath, IO.FileAccess.Read)
                Dim sb As New System.Text.StringBuilder()
                sb.AppendLine("=== E-MAIL ===")

                ' The null-conditional access keeps a message without sender information from
                ' throwing; unlike the EML path, the blank line after this block is always
                ' written.
                If Not String.IsNullOrWhiteSpace(mainMessage.Sender?.DisplayName) Then
                    sb.AppendLine("Von: " & mainMessage.Sender.DisplayName)
                End If

                If Not String.IsNullOrWhiteSpace(mainMessage.Sender?.Email) Then
                    sb.AppendLine("E-Mail: " & mainMessage.Sender.Email)
                End If
                sb.AppendLine()

                If Not String.IsNullOrWhiteSpace(mainMessage.Subject) Then
                    sb.AppendLine("Betreff: " & mainMessage.Subject)
                    sb.AppendLine()
                End If

                If mainMessage.SentOn.HasValue Then
                    ' The send time is formatted with attrAUSGABEDATUMFORMAT; messages without
                    ' SentOn get no date line.
                    sb.AppendLine("Datum: " & mainMessage.SentOn.Value.ToString(attrAUSGABEDATUMFORMAT))
                    sb.AppendLine()
                End If

                'Empfänger
                If mainMessage.Recipients IsNot Nothing AndAlso mainMessage.Recipients.Count > 0 Then
                    For Each recipient In mainMessage.Recipients
                        If recipient IsNot Nothing Then
                            ' Each recipient line starts with its type name in upper case, for
                            ' example a To recipient becomes "TO: Name <address>"; Nothing entries
                            ' are skipped.
                            sb.AppendLine(recipient.Type.ToString().ToUpper() & ": " & recipient.DisplayName & " <" & recipient.Email & ">")
                        End If
                    Next
                    sb.AppendLine()
                End If

                ' Body priority is plain text, then HTML flattened by ConvertHtmlToText, then the
                ' RTF body appended as it is.
                If Not String.IsNullOrWhiteSpace(mainMessage.BodyText) Then
                    sb.AppendLine(mainMessage.BodyText)
                ElseIf Not String.IsNullOrWhiteSpace(mainMessage.BodyHtml) Then
                    sb.AppendLine(ConvertHtmlToText(mainMessage.BodyHtml))
                ElseIf Not String.IsNullOrWhiteSpace(mainMessage.BodyRtf) Then
                    sb.AppendLine(mainMessage.BodyRtf)
                End If

                'Anlagen analysieren
                attachmentTempFolder = IO.Path.Combine(GlobalSettings.TempBasisOrdner, "TEMP", System.Guid.NewGuid().ToString("N"))
                ' A separate GUID folder under "TEMP" isolates this message's attachment files; it
                ' is created even when there are no attachments, and the Finally removes it.
                IO.Directory.CreateDirectory(attachmentTempFolder)

                Dim attachmentCounter As Integer = 0

                If mainMessage.Attachments IsNot Nothing Then

                    For Each attachment In mainMessage.Attachments

                        ' Entries that are not Storage.Attachment objects are skipped, so only
                        ' real file attachments are considered.
                        If attachment Is Nothing OrElse Not TypeOf attachment Is MsgReader.Outlook.Storage.Attachment Then
                            Continue For
                        End If

                        Dim attachmentObj = DirectCast(attachment, MsgReader.Outlook.Storage.Attachment)

                        If String.IsNullOrWhiteSpace(attachmentObj.FileName) Then
                            Continue For
                        End If

                        ' GetFileName drops any directory part the sender put into the attachment
                        ' name before it is joined to the temp folder.
                        Dim attachmentFileName = IO.Path.GetFileName(attachmentObj.FileName)
                        If String.IsNullOrWhiteSpace(attachmentFileName) Then
                            Continue For
                        End If

                        ' Checked again after combining, so a name that still resolves outside the
                        ' temp folder is never written.
                        Dim attachmentPath = IO.Path.Combine(attachmentTempFolder, attachmentFileName)
                        If Not IsPathInsideFolder(attachmentTempFolder, attachmentPath) Then
                            Continue For
                        End If
                        ' The bytes are written before the extension check because
                        ' DocumentTextReader needs a file on disk; attachments that are then
                        ' skipped are deleted straight away.
                        System.IO.File.WriteAllBytes(attachmentPath, attachmentObj.Data)

                        Dim fileExt = IO.Path.GetExtension(attachmentPath).ToLowerInvariant()

                        ' Skip .msg und .eml - aktuell werden diese in der IPA nicht an die SELVOLIO Schnittstelle übergeben
                        If Not String.Equals(fileExt, ".eml", StringComparison.OrdinalIgnoreCase) _
                            AndAlso Not String.Equals(fileExt, ".msg", StringComparison.OrdinalIgnoreCase) Then

                            Try
                                IO.File.Delete(attachmentPath)
                            Catch
                            End Try

                            Continue For
                        End If

                        ' Numbering counts only attachments handed to DocumentTextReader, as in
                        ' the EML path.
                        attachmentCounter += 1

                        Dim attachmentResult = New DocumentTextReader().ReadText(attachmentPath)

                        If attachmentResult IsNot Nothing Then
                            Dim attachmentText = If(attachmentResult.ExtractedText, String.Empty)

                            If Not String.IsNullOrEmpty(attachmentText) Then
                                sb.AppendLine()
                                ' The heading shows the attachment name as stored in the message,
                                ' not the stripped temp filename.
                                sb.AppendLine($"--- Anlage {attachmentCounter.ToString()}: {attachmentObj.FileName}")
                                sb.AppendLine(attachmentText)
                            End If

                            WorkingLogger.LogDebug($"MsgTextExtractor - Anlage verarbeitet: {attachmentPath}, FileType: {attachmentResult.FileType}, Textlänge: {attachmentText.Length.ToString()}")

                            Try
                                IO.File.Delete(attachmentPath)
                            Catch ex As Exception
                                WorkingLogger.LogNormal($"MsgTextExtractor - Löschen der Temp-Anlage fehlgeschlagen: {attachmentPath} - {ex.Message}")
                            End Try
                        End If

                    Next
                End If

                ' Trim drops the trailing blank lines; partial text is never returned, because a
                ' caught exception leaves ExtractedText empty.
                result.ExtractedText = sb.ToString().Trim()
                result.Success = True
                Return result
            End Using
        Catch ex As Exception
            result.ErrorMessage = ex.ToString()
            Return result
        Finally
            ' Runs after every exit from the Try and removes the temp folder together with any
            ' attachment files still left.
            If Not String.IsNullOrWhiteSpace(attachmentTempFolder) AndAlso IO.Directory.Exists(attachmentTempFolder) Then
                Try
                    IO.Directory.Delete(attachmentTempFolder, True)
                Catch ex As Exception
                    WorkingLogger.LogNormal($"MsgTextExtractor - Löschen Temp-Verzeichnis fehlgeschlagen: {attachmentTempFolder} - {ex.Message}")
                End Try
            End If
        End Try
    End Function

    Private Shared Function IsPathInsideFolder(ByVal folder As String, ByVal path As String) As Boolean
        ' A separator is appended after trimming so that a sibling such as "C:\T\abcd\x" does not
        ' match the folder "C:\T\abc".
        Dim fullFolder = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim fullPath = IO.Path.GetFullPath(path)
        ' Example: folder "C:\T\abc" and name "..\x.pdf" give full path "C:\T\x.pdf", which does
        ' not start with "C:\T\abc\", so the result is False; a rooted name that Path.Combine
        ' returns unchanged is rejected the same way.
        Return fullPath.StartsWith(fullFolder, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function ConvertHtmlToText(ByVal htmlContent As String) As String
        If String.IsNullOrWhiteSpace(htmlContent) Then
            Return String.Empty
        End If

        ' Each tag becomes a space so that words from neighbouring elements do not run together;
        ' entities are decoded only after the tags are gone.
        Dim textContent = Regex.Replace(htmlContent, "<[^>]+>", " ")
        textContent = WebUtility.HtmlDecode(textContent)
        ' Example: "<p>A&amp;B</p>" then a newline and "<br>C" turns into " A&amp;B " plus the
        ' newline and " C", decodes to " A&B " with the newline and " C", collapses to " A&B C"
        ' and is trimmed to "A&B C".
        textContent = Regex.Replace(textContent, "\s+", " ")

        Return textContent.Trim()
    End Function
End Class
