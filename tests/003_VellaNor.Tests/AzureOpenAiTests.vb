''' <summary>The Azure OpenAI call goes to the address in the service's own settings.</summary>
Public Class AzureOpenAiTests
    Public Sub New()
        Umgebung.Init()
    End Sub

    <Fact>
    Public Sub Anfrage_geht_an_die_Adresse_der_eigenen_Einstellungen()
        ' The port is drawn from 20000 to 39999, and the service receives exactly this address
        ' through its own settings object rather than any global value.
        Dim url As String = "http://127.0.0.1:" & New Random().Next(20000, 40000) & "/openai/responses/"
        Dim empfangen As New List(Of String)
        Using listener = Umgebung.Empfaenger(url, 500, empfangen)
            Dim dienst As New AzureOpenAiDocumentService(New AzureAiDocumentSettings() With {.BaseUri = url, .ApiKey = "schluessel", .Model = "modell"})
            Dim ergebnis = dienst.AskDocument(New AzureAiDocumentRequest() With {
                .SystemPrompt = "System", .UserPrompt = "Frage", .ExtractedText = "Text des Dokuments"})

            Assert.False(ergebnis.Success)
            Assert.StartsWith("(Statuscode): 500", ergebnis.ErrorMessage)
            Assert.Single(empfangen)
            ' The recorded request starts with the key from the settings followed by a space, and
            ' its body carries the extracted document text.
            Assert.StartsWith("schluessel ", empfangen(0))
            Assert.Contains("Text des Dokuments", empfangen(0))
            listener.Stop()
        End Using
    End Sub
End Class
