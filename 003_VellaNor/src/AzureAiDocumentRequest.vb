Public Class AzureAiDocumentRequest

    ''' <summary>
    ''' Fester System-Prompt (Rolle + Formatregeln).
    ''' </summary>
    Public Property SystemPrompt As String

    ''' <summary>
    ''' Dynamischer User-Prompt (Aufgabe / Extraktionsanweisung).
    ''' </summary>
    Public Property UserPrompt As String

    ''' <summary>
    ''' Lokal extrahierter Dokumenttext (Fallback, falls kein PDF genutzt wird).
    ''' </summary>
    Public Property ExtractedText As String

    ''' <summary>
    ''' Quell-PDF (z. B. Original). Wenn gesetzt, wird bevorzugt PDF → Responses API genutzt.
    ''' </summary>
    Public Property PdfFilePath As String

    ''' <summary>
    ''' Ursprünglicher Dateiname der Eingangsdatei (nur für Logging / Debug).
    ''' </summary>
    Public Property InputFileName As String

    ''' <summary>
    ''' Gibt an, dass der Output ein JSON-Objekt sein soll.
    ''' </summary>
    Public Property ExpectJson As Boolean = True

End Class
