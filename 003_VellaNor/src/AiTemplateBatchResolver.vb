' Fills in string properties of a SerializedDocumentData whose current value holds a ${{...}}
' marker, using one AI request for all of them. ResolveAllPlaceholders runs the steps in a fixed
' order. CollectPromptsFromTemplate uses reflection to map property names to the marker text.
' BuildBatchRequest turns that map into a prompt list plus an empty JSON skeleton, and the
' injected service answers. ApplyBatchJsonToSerializedProperties then writes each returned value
' back into the same data object. The only state kept between calls is the service passed to the
' constructor.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Public Class AiTemplateBatchResolver

    ''' <summary>
    ''' Set once in the constructor and only read by ResolveAllPlaceholders, so one resolver can
    ''' handle many documents.
    ''' </summary>
    Private ReadOnly _service As AzureOpenAiDocumentService

    Public Sub New(service As AzureOpenAiDocumentService)
        ' Rejecting Nothing here means later calls never have to check the service.
        If service Is Nothing Then
            Throw New ArgumentNullException(NameOf(service))
        End If

        _service = service
    End Sub

    Public Sub ResolveAllPlaceholders(data As SerializedDocumentData,
                                    fi As FileInfo,
                                    dokumentText As String)

        ' dokumentText is not checked; it goes unchanged into ExtractedText, so Nothing is passed
        ' on as is.
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        If fi Is Nothing Then Throw New ArgumentNullException(NameOf(fi))

        ' 1) Template->Serialized properties sammeln (über Properties, nicht über IDs!)
        Dim promptsBySerializedProp = CollectPromptsFromTemplate(data)

        ' Without any marker no request is sent and data stays untouched.
        If promptsBySerializedProp.Count = 0 Then
            WorkingLogger.LogDebug("[AI-Batch] Keine Prompts gefunden.")
            Exit Sub
        End If

        ' 2) Request bauen
        Dim request = BuildBatchRequest(fi, dokumentText, promptsBySerializedProp)

        ' 3) Call
        Dim result = _service.AskDocument(request)
        ' Nothing has been written yet, so after this exception every property still holds its
        ' template text.
        If Not result.Success Then
            Throw New Exception("[AI-Batch] Fehler: " & result.ErrorMessage)
        End If

        ' 4) JSON auf alle Serialized-Properties anwenden
        ApplyBatchJsonToSerializedProperties(
            data,
            promptsBySerializedProp.Keys.ToList(),
            result.AnswerText)
    End Sub

    ''' <summary>
    ''' Sammelt für alle Serialized-Properties, die ein Prompt-Muster enthalten, die Prompt-Anweisung.
    ''' Rückgabe: Key=Serialized-Property-Name, Value=Prompt-Anweisung
    ''' </summary>
    Private Function CollectPromptsFromTemplate(data As SerializedDocumentData) As Dictionary(Of String, String)
        ' Keys are the property names, so each property yields at most one entry.
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Dim props = GetType(SerializedDocumentData).GetProperties(BindingFlags.Instance Or BindingFlags.Public)

        For Each p In props
            ' Only readable and writable strings qualify, which guarantees the later SetValue with
            ' a String cannot fail on type.
            If p.PropertyType IsNot GetType(String) Then Continue For
            If Not p.CanRead OrElse Not p.CanWrite Then Continue For

            ' Empty or Nothing values are skipped before the regex runs.
            Dim template = TryCast(p.GetValue(data, Nothing), String)
            If String.IsNullOrWhiteSpace(template) Then Continue For

            ' Example: "Absender: ${{ Name des Absenders }}" yields "Name des Absenders". Text
            ' outside the marker is later lost, because the whole property is overwritten.
            Dim prompt = ExtractPromptFromTemplate(template)
            If String.IsNullOrWhiteSpace(prompt) Then Continue For

            ' Zieljson = Serialized-ID = Serialized-Property-NAME (unabhängig ob String ID)
            result(p.Name) = prompt
        Next

        Return result
    End Function

    Private Function ExtractPromptFromTemplate(template As String) As String
        If String.IsNullOrWhiteSpace(template) Then Return String.Empty

        ' The lazy group with Singleline allows prompts across line breaks and stops at the first
        ' "}}". Only the first marker in a value is used.
        Dim m = Regex.Match(template, "\$\{\{(.*?)\}\}", RegexOptions.Singleline)
        If Not m.Success Then Return String.Empty

        ' A marker holding only whitespace gives an empty prompt, which the caller skips.
        Return m.Groups(1).Value.Trim()
    End Function

    Private Function BuildBatchRequest(fi As FileInfo,
                                       dokumentText As String,
                                       promptsBySerializedId As Dictionary(Of String, String)) As AzureAiDocumentRequest

        ' System Prompt (neutral/generisch)
        Dim sysPrompt As New StringBuilder()
        sysPrompt.AppendLine("Du bist ein KI-Agent zur Extraktion und Normalisierung von Informationen aus typischen Konzern-Dokumenten.")
        sysPrompt.AppendLine("Du erhältst einen Dokumenttext und genau EINEN JSON-String ROH-JSON (gleiche Key-Struktur, alle Werte leer). Deine Aufgabe: EXAKT diese Struktur befüllen.")
        sysPrompt.AppendLine("Vorgehen je Key:")
        sysPrompt.AppendLine("1) Ermittle den zugehörigen Prompt (Anweisung) aus PROMPTS_BY_SERIALIZED_ID (Key = Serialized-ID = Serialized-Property-Name).")
        sysPrompt.AppendLine("2) Extrahiere aus dem Dokument exakt das geforderte Feld gemäß Prompt." & vbCrLf &
                             "   - Strikt nur die geforderte Information. Keine zusätzlichen Hinweise, Erklärungen, Aufzählungen außerhalb des geforderten Formats." & vbCrLf &
                             "   - Wenn mehrere Werte infrage kommen: wähle den eindeutigen, im gegebenen Kontext passenden Wert gemäß Prompt (z. B. ‘Versandperson’, ‘Anzahl’, ‘Artikelbeschreibung’)." & vbCrLf &
                             "   - Wenn der Prompt nach Liste verlangt (z. B. mehrere Empfänger-Namen), gib die geforderten Items in der im Prompt beschriebenen kompaktesten Form zurück (oft als einzelner String mit Komma/Zeilenumbruch, nur wenn explizit verlangt).")
        sysPrompt.AppendLine("3) Wenn eine Information nicht verfügbar ist: gib einen leeren String zurück (keine Platzhaltertexte wie 'keine Angabe').")
        sysPrompt.AppendLine("4) Ausgabe: ein einziges valides JSON-Objekt mit denselben Keys aus ROH-JSON, gefüllt mit extrahierten Werten. Alle Keys müssen vorhanden bleiben, auch wenn der Wert leer ist.")
        sysPrompt.AppendLine("5) Halte dich strikt an die Prompt-Vorgabe (insbesondere das Output-Format)." & vbCrLf &
                             "6) Gib nur das befüllte JSON zurück, ohne Einleitung/Erklärung/Markdown-Formatierung.")

        ' User Prompt: Prompts + Template-JSON
        Dim userPrompt As New StringBuilder()
        userPrompt.AppendLine("Befülle das ROH-JSON anhand der folgenden Prompts.")
        userPrompt.AppendLine("PROMPTS_BY_SERIALIZED_ID:")
        userPrompt.AppendLine()
        userPrompt.AppendLine("Format je Zeile: SerializedId => Prompt")

        ' One line per key, so the model can pair each key in the skeleton with its instruction.
        For Each kv In promptsBySerializedId
            userPrompt.AppendLine("- SerializedId: " & kv.Key & " => Prompt: " & kv.Value)
        Next

        userPrompt.AppendLine()
        userPrompt.AppendLine("ROH-JSON (exakt diese Keys, alle leer):")

        ' Two keys Absender and Datum give {"Absender": "", "Datum": ""}, printed indented by
        ' JObject.ToString.
        Dim template = New JObject()
        For Each kv In promptsBySerializedId
            template(kv.Key) = "" ' leere Werte vorgeben
        Next
        userPrompt.AppendLine(template.ToString())

        ' PDF wie bisher
        Dim useInputPdf = String.Equals(fi.Extension, ".PDF", StringComparison.OrdinalIgnoreCase)

        Return New AzureAiDocumentRequest With {
            .SystemPrompt = sysPrompt.ToString(),
            .UserPrompt = userPrompt.ToString(),
            .ExtractedText = dokumentText,
            .PdfFilePath = If(useInputPdf, fi.FullName, Nothing),
            .InputFileName = fi.Name,
            .ExpectJson = True
        }
    End Function

    Private Sub ApplyBatchJsonToSerializedProperties(data As SerializedDocumentData,
                                                     serializedIds As List(Of String),
                                                     aiJson As String)

        ' An answer that is not a JSON object throws here, before any property is changed.
        Dim jo = JObject.Parse(aiJson)

        ' The properties are looked up again because only the names were kept.
        Dim props = GetType(SerializedDocumentData).GetProperties(BindingFlags.Instance Or BindingFlags.Public)

        For Each id In serializedIds
            ' A name that matches no property is ignored.
            Dim prop = props.FirstOrDefault(Function(p) String.Equals(p.Name, id, StringComparison.OrdinalIgnoreCase))
            If prop Is Nothing Then Continue For
            ' Repeats the type and write checks from collection, since ids could come from any
            ' caller.
            If prop.PropertyType IsNot GetType(String) OrElse Not prop.CanWrite Then Continue For

            ' A plain property name used as the path selects the top-level key of that name.
            Dim tok = jo.SelectToken(id)
            Dim value As String = String.Empty
            ' A missing key or a JSON null becomes an empty string, so the marker is still
            ' replaced. A number such as 3 becomes "3", and string tokens come back without
            ' quotes.
            If tok IsNot Nothing AndAlso tok.Type <> JTokenType.Null Then
                value = tok.ToString().Trim()
            End If

            ' Every listed id is written, which clears all templates even for keys the model left
            ' out.
            prop.SetValue(data, value, Nothing)
            WorkingLogger.LogDebug("[AI-Batch] " & id & " => '" & value & "'")
        Next
    End Sub
End Class
