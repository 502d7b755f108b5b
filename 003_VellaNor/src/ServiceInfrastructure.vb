' Provides leveled file logging and document text extraction for the Windows service. Each log
' call re-reads the configured level, drops messages below it, and appends the rest under a shared
' lock to one text file, hiding any write failure. Text extraction works through an interface that
' lets callers check an extension before reading. The Word extractor reads only .docx content, and
' for .doc or other files it returns a failed result instead of throwing.
Imports System.IO
Imports System.Text

'-------------- Für Logik von Windows-Dienst ------------
Public NotInheritable Class WorkingLogger
    Private Sub New()
    End Sub

    Private Enum LogLevel
        debug = 1
        normal = 2
        [error] = 3
    End Enum

    ''' <summary>
    ''' One lock object is shared by all log calls, so concurrent writes within this process do not
    ''' interleave lines.
    ''' </summary>
    Private Shared ReadOnly _syncObj As New Object()
    'Logdatei
    Private Shared ReadOnly _logFile As String = Path.Combine(GlobalSettings.IPA_Logdatei_Ordner, "tasklog.txt")

    Public Shared Sub LogDebug(text As String)
        If Not ShouldLog(LogLevel.debug) Then Exit Sub
        WriteTaskLog("DEBUG", text)
    End Sub

    Public Shared Sub LogNormal(text As String)
        If Not ShouldLog(LogLevel.normal) Then Exit Sub
        WriteTaskLog("NORMAL", text)
    End Sub

    Public Shared Sub LogError(text As String)
        If Not ShouldLog(LogLevel.error) Then Exit Sub
        WriteTaskLog("ERROR", text)
    End Sub

    'Checkt ob das vorgegebene Loglevel vom aktuellen Level unterschritten wird. (In dem Fall nicht loggen)
    '> true wenn geloggt werden soll
    Private Shared Function ShouldLog(level As LogLevel) As Boolean
        ' The level setting is read again on every call, not cached.
        Dim currentLevel As LogLevel = GetConfiguredLogLevel()
        ' Example: with the level set to normal (2), debug (1 >= 2) is skipped and error (3 >= 2)
        ' is written.
        Return CInt(level) >= CInt(currentLevel)
    End Function

    Private Shared Function GetConfiguredLogLevel() As LogLevel
        Dim configuredValue As String = GlobalSettings.IPA_RA_LogLevel
        ' An empty setting logs everything, while an unrecognized value falls back to normal.
        If String.IsNullOrWhiteSpace(configuredValue) Then
            Return LogLevel.debug
        End If
        ' Matching is done on the upper-cased value, so the GL level constants must be upper-case
        ' to match.
        Dim normalizedValue As String = configuredValue.Trim().ToUpperInvariant()
        Select Case normalizedValue
            Case GL.ipa_RA_debuglog
                Return LogLevel.debug
            Case GL.ipa_RA_normallog
                Return LogLevel.normal
            Case GL.ipa_RA_errorlog
                Return LogLevel.error
            Case Else
                Return LogLevel.normal
        End Select
    End Function

    Private Shared Sub WriteTaskLog(level As String, text As String)
        ' Any failure, including directory creation or file access, silently drops the entry.
        Try
            SyncLock _syncObj
                Dim directoryPath As String = Path.GetDirectoryName(_logFile)
                ' GetDirectoryName gives an empty result for a bare file name, and then no
                ' directory is created.
                If Not String.IsNullOrWhiteSpace(directoryPath) AndAlso Not Directory.Exists(directoryPath) Then
                    Directory.CreateDirectory(directoryPath)
                End If

                ' Example entry: "05.03.2024 14:07:09 [ERROR] text".
                Dim logEntry As String = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss") & " [" & level & "] " & text & Environment.NewLine
                File.AppendAllText(_logFile, logEntry, Encoding.UTF8)
            End SyncLock
        Catch
            ' Bewusst keine Exception nach außen geben
        End Try
    End Sub

End Class 'WorkingLogger

Public Interface IDocumentTextExtractor

    Function CanHandle(fileExtension As String) As Boolean

    Function ReadText(filePath As String) As DocumentTextReadResult

End Interface

'-------------------------------------------wordReader-----------------------------------
Public Class WordTextExtractor
    Implements IDocumentTextExtractor

    Public Function CanHandle(fileExtension As String) As Boolean Implements IDocumentTextExtractor.CanHandle
        Return String.Equals(fileExtension, GL.fileextension_docx, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(fileExtension, GL.fileextension_doc, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function ReadText(filePath As String) As DocumentTextReadResult Implements IDocumentTextExtractor.ReadText
        ' The extension is lower-cased and compared with "=", so this matches only lower-case GL
        ' constants, unlike the case-insensitive CanHandle.
        Dim fileExtension As String = Path.GetExtension(filePath).ToLowerInvariant()
        If fileExtension = GL.fileextension_docx Then
            Return ReadTextFromDocx(filePath)
        End If

        If fileExtension = GL.fileextension_doc Then
            ' Legacy .doc files are not read, and this result leaves ExtractedText unset.
            Return New DocumentTextReadResult With {.Success = False, .FilePath = filePath, .FileType = GL.datentyp_worddokument, .ErrorMessage = GL.errormsgtext_legacy_not_implemented}
        End If

        Return New DocumentTextReadResult With {.Success = False, .FilePath = filePath, .FileType = GL.datentyp_unknown, .ExtractedText = String.Empty, .ErrorMessage = GL.errormsgtext_unsupported_extension}
    End Function

    Private Function ReadTextFromDocx(filePath As String) As DocumentTextReadResult
        ' The result stays a failure unless the whole read completes.
        Dim result As New DocumentTextReadResult With {.Success = False, .FilePath = filePath, .FileType = GL.datentyp_worddokument, .ExtractedText = String.Empty, .ErrorMessage = String.Empty}

        Try
            Dim txtBuilder As New System.Text.StringBuilder()
            ' Opened read-only (isEditable False).
            Using wordDocument As DocumentFormat.OpenXml.Packaging.WordprocessingDocument = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(filePath, False)
                Dim body As DocumentFormat.OpenXml.Wordprocessing.Body = wordDocument.MainDocumentPart.Document.Body
                ' Each Text element gets its own line, so a word split across several runs comes
                ' out split across lines.
                For Each text As DocumentFormat.OpenXml.Wordprocessing.Text In body.Descendants(Of DocumentFormat.OpenXml.Wordprocessing.Text)()
                    txtBuilder.Append(text.Text)
                    ' Ein Zeilenumbruch nach dem geschriebenen Text
                    txtBuilder.AppendLine()
                Next
            End Using

            ' Trim removes the trailing line break. A document with no text gives an empty string
            ' that still counts as success.
            result.ExtractedText = txtBuilder.ToString().Trim()
            result.Success = True
            Return result
        Catch ex As Exception
            ' Stores the full exception text, including the stack trace.
            result.ErrorMessage = ex.ToString()
            Return result
        End Try
    End Function

End Class
