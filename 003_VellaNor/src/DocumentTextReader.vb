' Chooses a text extractor for a file by its lowercased extension and returns that extractor's own
' result. Path, existence and unsupported-type problems come back as a failed result instead of an
' exception.
Imports System.IO

Public Class DocumentTextReader
    ''' <summary>
    ''' Order matters: the first extractor whose CanHandle accepts the extension is the one used.
    ''' </summary>
    Private ReadOnly _extractors As New List(Of IDocumentTextExtractor) From {
        New PdfTextExtractor(),
        New WordTextExtractor(),
        New EmailTextExtractor()
    }

    Public Function ReadText(filePath As String) As DocumentTextReadResult
        ' Starts as a failure with empty text, so each early return only has to set ErrorMessage.
        Dim result As New DocumentTextReadResult With {
            .Success = False,
            .FilePath = filePath,
            .ExtractedText = String.Empty,
            .ErrorMessage = String.Empty
        }

        Try
            If String.IsNullOrWhiteSpace(filePath) Then
                result.ErrorMessage = "A fájl elérési útja üres."
                Return result
            End If

            If Not File.Exists(filePath) Then
                result.ErrorMessage = "A feldolgozandó fájl nem található: " & filePath
                Return result
            End If

            Dim extension As String = Path.GetExtension(filePath).ToLowerInvariant()

            Dim extractor As IDocumentTextExtractor =
            _extractors.FirstOrDefault(Function(x) x.CanHandle(extension))

            If extractor Is Nothing Then
                result.ErrorMessage = "Nem támogatott fájltípus a szövegkinyeréshez: " & extension
                Return result
            End If

            Return extractor.ReadText(filePath)

        Catch ex As Exception
            ' Also catches exceptions thrown by the chosen extractor; the full exception text,
            ' stack trace included, becomes ErrorMessage.
            result.ErrorMessage = ex.ToString()
            Return result
        End Try
    End Function

End Class
