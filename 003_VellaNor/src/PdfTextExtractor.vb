' Turns a PDF file into plain text for IDocumentTextExtractor. It first reads the file's text
' layer and, only when that yields nothing, runs OCR and reads the text layer again. The result
' reports Success only when some text was found.
Imports zalratec
Imports pelvozo.logging
Imports System.Text

Public Class PdfTextExtractor
    Implements IDocumentTextExtractor

    ''' <summary>
    ''' Matches ".pdf" with its leading dot in any case, so ".PDF" gives True, while "pdf" or
    ''' Nothing gives False.
    ''' </summary>
    Public Function CanHandle(fileExtension As String) As Boolean Implements IDocumentTextExtractor.CanHandle
        Return String.Equals(fileExtension, ".pdf", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function ReadText(filePath As String) As DocumentTextReadResult Implements IDocumentTextExtractor.ReadText
        Dim result As New DocumentTextReadResult() With {
            .Success = False,
            .FilePath = filePath,
            .FileType = "PDF",
            .ExtractedText = String.Empty,
            .ErrorMessage = String.Empty
        }

        Try
            Dim extractedText As New StringBuilder()

            ' Primär den bestehenden PDF-Textleser verwenden
            Dim resultGdExtractText As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(filePath)
            If Not String.IsNullOrWhiteSpace(resultGdExtractText.ResultMessage) Then
                extractedText.AppendLine(resultGdExtractText.ResultMessage)
            End If
            WorkingLogger.LogDebug("PDF-Textextraktion abgeschlossen. Datei: " & filePath & ", Zeichen: " & If(resultGdExtractText.ResultMessage, String.Empty).Length.ToString)
            result.ExtractedText = extractedText.ToString().Trim()

            ' Wenn kein Text gefunden wurde, OCR anstossen
            If String.IsNullOrEmpty(result.ExtractedText) Then
                WorkingLogger.LogDebug("Kein Text in PDF gefunden - Starte OCR (TesseractPortable) für: " & filePath)

                Dim ocrResult = OCR_routines.OcrImagePDF(filePath, "PLACEHOLDER_OCR_ARG_1", "PLACEHOLDER_OCR_ARG_2", "", 300.0F, True, "")
                If ocrResult.Success Then
                    ' Neu verarbeiten
                    Dim resultGdExtractText_nachOCR As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(filePath)
                    If Not String.IsNullOrWhiteSpace(resultGdExtractText_nachOCR.ResultMessage) Then
                        extractedText.AppendLine(resultGdExtractText_nachOCR.ResultMessage)
                    End If

                    result.ExtractedText = extractedText.ToString().Trim()
                Else
                    WorkingLogger.LogDebug("OCR fehlgeschlagen für: " & filePath)
                End If
            End If

            ' When no text is found and OCR fails, ErrorMessage stays empty, so callers can tell
            ' this case apart only by Success = False.
            If Not String.IsNullOrEmpty(result.ExtractedText) Then
                result.Success = True
            Else
                result.Success = False
            End If

            Return result
        Catch ex As Exception
            ' The full exception text, stack trace included, is kept, and Success stays False.
            result.ErrorMessage = ex.ToString()
            Return result
        End Try
    End Function
End Class
