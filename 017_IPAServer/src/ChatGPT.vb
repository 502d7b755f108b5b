' Builds prompts for a chat-completion service from a workflow prompt, extracted document text,
' optional image URLs and the available document types, sends them over HTTP and returns the
' model's reply text or a string starting with "Error:". The constructor captures all inputs, and
' AskChatGPT, AskChatGPTImages and AskChatGPTBatch each turn them into one request. The first two
' build their prompt with BuildJsonFromPlaceholders and send it through the private
' ChatGPTAPI_Request_Images, and each parsed reply is followed by cost and usage logging through
' Service1.IpaApi. The model name picks one of two endpoint families, each with its own base
' address, API key and request and response shape, and the chosen key is kept in a shared field.
' Shared helpers check the monthly AI budget, call a warning webhook, and strip Markdown fences
' and control characters from replies.
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports pelvozo
Imports pelvozo.KI
Imports ipa_api
Imports System.Threading.Tasks
Imports pelvozo.logging

Public Class ChatGPT
    ''' <summary>
    ''' Overwritten by every request method with the key of the endpoint family picked from the
    ''' model name, so after a call it holds the key of the last request; it is sent as the
    ''' x-api-key header.
    ''' </summary>
    Private _apiKey As String
    ReadOnly _prompt As String
    ReadOnly _inputText As String
    ReadOnly _availableDoctypes As List(Of ipa_api.sellenex.ipadbconnect.objects.DocTypeObject)
    ReadOnly _inputfilename As String
    ''' <summary>
    ''' Page count; only forwarded to the cost and usage log entries.
    ''' </summary>
    ReadOnly _AnzahlSeiten As Integer
    ''' <summary>
    ''' Kept as text and parsed on every request, so a comma decimal such as "0,7" is accepted.
    ''' </summary>
    Private _temperature As String
    Private _model As String
    Private _recognizeDoctype As Boolean
    ''' <summary>
    ''' Its nullness alone picks the image endpoint in ChatGPTAPI_Request_Images, while images are
    ''' attached only when it also holds at least one entry.
    ''' </summary>
    Private _promptsImageList As List(Of KiPrompt)


    ''' <summary>
    ''' Stores every argument as given, without checks; prompt, availableDoctypes and model are
    ''' dereferenced by the ask methods, so they must be set.
    ''' </summary>
    Public Sub New(prompt As String, inputText As String, availableDoctypes As List(Of ipa_api.sellenex.ipadbconnect.objects.DocTypeObject), inputfilename As String, AnzahlSeiten As Integer, temperature As String, model As String, Optional recognizeDoctype As Boolean = False, Optional PromptsImageList As List(Of KiPrompt) = Nothing)
        _prompt = prompt
        _inputText = inputText
        _availableDoctypes = availableDoctypes
        _inputfilename = inputfilename
        _AnzahlSeiten = AnzahlSeiten
        _temperature = temperature
        _model = model
        _recognizeDoctype = recognizeDoctype
        _promptsImageList = PromptsImageList
    End Sub


    ''' <summary>
    ''' Builds a text-only prompt and returns the raw reply, or a string starting with "Error:". The
    ''' $$X marker in the workflow prompt chooses the shape: without it the model gets the doctype
    ''' list, if there is one, plus a JSON template. With it, every doctype is also listed with its
    ''' metadata field names, which costs one metadata lookup per doctype.
    ''' </summary>
    Public Function AskChatGPT() As String
        ' Doctypes als Aufzählung formatieren
        Dim doctypesList As String = ""
        ' Each name is followed by ", ", so two types give "Invoice, Contract, ", and an empty
        ' list leaves the string empty, which selects the branch without doctypes below.
        For Each doctype In _availableDoctypes
            doctypesList &= doctype.Name & ", "
        Next

        Dim prompt As String = ""

        If _prompt.Contains("$$X") = False Then


            ' Nachfrage an ChatGPT erstellen
            If String.IsNullOrEmpty(doctypesList) = False Then
                'Prompt aus dem Workflow besitzt keine Platzhalter für die Metadaten, dann wird die Liste der verfügbaren Doctypes übergeben
                Dim jsonExample As String = BuildJsonFromPlaceholders(_prompt, True)

                ' The JSON template always starts with a DocType key, showing the model where to
                ' put its choice next to the placeholder fields.
                prompt = "Which document type from the following list fits best: " & doctypesList & ". The result should be provided in plain json format like this: " & jsonExample &
                     ". I also need the corresponding metadata vor the selected document type. The prompt for the metadata is this: " & _prompt.Replace("$$X", "") &
                     " take these following information for finding the result for the prompt: " & _inputText

            Else
                'Prompt aus dem Workflow besitzt keine Platzhalter für die Metadaten, dann wird die Liste der verfügbaren Doctypes nicht übergeben
                Dim jsonExample As String = BuildJsonFromPlaceholders(_prompt, True)

                ' The template still contains DocType because includeDoctype is True, even though
                ' no list of types is offered here.
                prompt = "The result should be provided in plain json format like this: " & jsonExample &
                     " The prompt for the metadata is this: " & _prompt.Replace("$$X", "") &
                     " take these following information for finding the result for the prompt: " & _inputText
            End If
        Else

            Dim Doctypes2Metadata As String = ""
            For Each doctype In _availableDoctypes
                ' Each doctype becomes one sentence on a new line, e.g. "For the document type
                ' Invoice you can use this metadata fields:  { Field Name: Date}  { Field Name:
                ' Total} ."
                Doctypes2Metadata &= vbNewLine & "For the document type " & doctype.Name & " you can use this metadata fields: "
                ' One synchronous lookup per doctype; the entries of ResultObjectList are cast to
                ' DocTypeMetadataObject and only their name is used.
                Dim metadata As pelvozo.logging.OperationalResult(Of String) = Service1.IpaApi.GetAllMetadataFromDoctype(doctype.ID)
                For Each datum As ipa_api.sellenex.ipadbconnect.objects.DocTypeMetadataObject In metadata.ResultObjectList
                    Doctypes2Metadata &= " { Field Name: " & datum.name & "} "
                Next
                Doctypes2Metadata &= "."
            Next

            ' Only $$-prefixed words in this combined text become template keys.
            Dim jsonExample As String = BuildJsonFromPlaceholders(_prompt & " you can use this metadata fields: " & Doctypes2Metadata, True)

            ' Here $$X is removed before embedding, e.g. "Extract $$X $$TOTAL" is sent as "Extract
            ' $$TOTAL"; the list still ends with ", ", so " except NONE" follows it directly.
            prompt = "Which document type from the following list fits best: " & doctypesList & " except NONE. These Information are related to the metadata table and its corresponding document types: " & Doctypes2Metadata & ". The result should be provided in plain json format like this: " & jsonExample &
                     ". The prompt for the metadata is this: " & _prompt.Replace("$$X", "") &
                     " take these following information for finding the result for the prompt: " & _inputText & "."

        End If

        ' An empty temperature keeps 0.3; otherwise commas become dots and the value is clamped to
        ' 0.1..2, e.g. "0,7" gives 0.7 and "5" gives 2. Text that TryParse cannot read sets tmp to
        ' 0, which the clamp raises to 0.1 rather than to the 0.3 default.
        Dim tmp As Single = 0.3
        Dim t As String = Convert.ToString(_temperature)
        If String.IsNullOrEmpty(t) = False Then
            t = t.Replace(",", ".")
            ' InvariantCulture after the comma replacement makes the dot the decimal separator
            ' regardless of the server locale.
            Single.TryParse(t, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, tmp)
            tmp = Math.Min(Math.Max(tmp, 0.1), 2)
        End If

        ' Anfrage an die ChatGPT senden
        Return ChatGPTAPI_Request_Images(_model, prompt, tmp, _inputfilename, _inputText, _prompt, _AnzahlSeiten)

    End Function

    ''' <summary>
    ''' Same flow as AskChatGPT, but the wording is written for image input and tells the model to
    ''' open its answer with a ```json block and not close it, which CleanAiXml can then unwrap.
    ''' Without $$X, the doctype is requested only when _recognizeDoctype is True and types exist.
    ''' With $$X, the model must return an array with one object per detected doctype, each limited
    ''' to that doctype's fields.
    ''' </summary>
    Public Function AskChatGPTImages() As String
        ' Doctypes als Aufzählung formatieren
        Dim doctypesList As String = ""
        For Each doctype In _availableDoctypes
            doctypesList &= doctype.Name & ", "
        Next

        Dim prompt As String = ""

        If _prompt.Contains("$$X") = False Then


            ' Nachfrage an ChatGPT erstellen
            If _recognizeDoctype = True AndAlso String.IsNullOrEmpty(doctypesList) = False Then
                'Prompt aus dem Workflow besitzt keine Platzhalter für die Metadaten, dann wird die Liste der verfügbaren Doctypes übergeben
                Dim jsonExample As String = BuildJsonFromPlaceholders(_prompt, True)

                ' Single-object request: DocType plus the template fields, with the DD.MM.YYYY
                ' date format and the $$n-style placeholders given to the model as literal
                ' instructions.
                prompt = "You are an AI that extracts metadata from documents (>>[[IMAGES}}<<).

Task:
1) Identify the best-matching document type (DocType) from the list: " & doctypesList & "
Start your answer with ```json for the code-block. In this code-block: " & jsonExample & "
2) Extract all metadata values and return them strictly as a JSON object with exactly one property:
   ""DocType"" containing everything inner (the code block must only return this inner json).
Follow these rules:
- ""DocType"" must map 1:1 to these fields (>>[[FORMAT]]<<). You must only return what stands here in code block format. Do not end your message with ```, the json-code block needs to start with ```json and stop there.
- Keep the original key names and order of fields.
- If the field type is DATE and you have to arrange it in following way DD.MM.YYYY and the final output should also stay formatted like this in the value field. Ad to the value the exact character of the corresponding position of the prompt in the inner json for DATE format!
- Use the exact value if present. Anonymize/insert the corresponding character in all uppercase using the placeholder form exactly like this: $$1, $$5, $$20... (use one $ + two $) that stands in the right corresponding position in the prompt. Here is the prompt: " & _prompt.Replace("$$X", "")

            Else
                'Prompt aus dem Workflow besitzt keine Platzhalter für die Metadaten, dann wird die Liste der verfügbaren Doctypes nicht übergeben
                Dim jsonExample As String = BuildJsonFromPlaceholders(_prompt, True)

                ' Extraction only; the template still carries a DocType key because
                ' BuildJsonFromPlaceholders is called with includeDoctype True.
                prompt = "You are an AI that extracts metadata from documents (>>[[IMAGES}}<<).

Task:
1) Extract all metadata values and return them strictly as a JSON object:
   Start your answer with ```json for the code-block. In this code-block: " & jsonExample & " Do not end your message with ```, the json-code block needs to start with ```json and stop there.
Follow these rules:
- Keep the original key names and order of fields.
- If the field type is DATE and you have to arrange it in following way DD.MM.YYYY and the final output should also stay formatted like this in the value field. Ad to the value the exact character of the corresponding position of the prompt in the inner json for DATE format!
- Use the exact value if present. Anonymize/insert the corresponding character in all uppercase using the placeholder form exactly like this: $$1, $$5, $$20... (use one $ + two $) that stands in the right corresponding position in the prompt. Here is the prompt: " & _prompt.Replace("$$X", "")
            End If
        Else

            ' Each doctype contributes a "- Name:" line, one "- field" line per metadata field and
            ' a blank line, e.g. "- Invoice:\n- Date\n- Total\n\n".
            Dim Doctypes2Fields As String = ""
            For Each doctype In _availableDoctypes
                Doctypes2Fields &= "- " & doctype.Name & ":" & vbLf

                Dim metadata As pelvozo.logging.OperationalResult(Of String) = Service1.IpaApi.GetAllMetadataFromDoctype(doctype.ID)
                For Each datum As ipa_api.sellenex.ipadbconnect.objects.DocTypeMetadataObject In metadata.ResultObjectList
                    Doctypes2Fields &= "- " & datum.name & vbLf
                Next

                Doctypes2Fields &= vbLf
            Next

            ' Combined with the workflow prompt so that $$ placeholders in either text become
            ' template keys.
            Dim jsonExample As String = BuildJsonFromPlaceholders(_prompt & ":" & vbLf & Doctypes2Fields, True)

            ' Asks for a JSON array such as [{DocType, fields},{DocType, fields}] so one image set
            ' can yield several documents; the list, ending in ", ", is followed directly by "
            ' First".
            prompt = "Your task:
1) Identify the best-matching document type (DocType) from the list " & doctypesList & " First, you must look at the subsequent field names listed below named after the document type. Then: Work out from the image which document type you can uniquely identify and assign the subsequent field and values. At the end, choose the best-fitting document type based on both visual content and the list of corresponding field names. You must be must return as DocType the name of one of the doctypes from the list and you must not return the name of a field as doctype.
All information that belong to the same document type must belong to one json object as one building block of the json array.
All metadata fields (possibly with TYPE) are:
" & Doctypes2Fields & "
Start your answer with ```json for the code-block. In this code-block: " & jsonExample & " which is a code-block array like in the next line [{ code-block 1 },{ code-block 2 }]. Do not end your message with ```, the json-code block needs to start with ```json and stop there.
Checklist - Output only if you can follow all rules:
- The only properties are ""DocType"" and the exact field keys from the list above for the corresponding document type as values (note: Metadata fields for other documents should not go in other document type json code-blocks).
- ""DocType"" exactly equals a name from the list of document types.
- Keep the original key names and order of fields.
- If the field type is DATE and you have to arrange it in following way DD.MM.YYYY and the final output should also stay formatted like this in the value field. Ad to the value the exact character of the corresponding position of the prompt in the inner json for DATE format!
- Use the exact value if present. Anonymize/insert the corresponding character in all uppercase using the placeholder form exactly like this: $$1, $$5, $$20... (use one $ + two $) that stands in the right corresponding position in the prompt. Here is the prompt: " & _prompt.Replace("$$X", "")

        End If

        ' Same temperature rule as AskChatGPT: empty keeps 0.3, unreadable text ends at 0.1, and
        ' parsed values are clamped to 0.1..2.
        Dim tmp As Single = 0.3
        Dim t As String = Convert.ToString(_temperature)
        If String.IsNullOrEmpty(t) = False Then
            t = t.Replace(",", ".")
            Single.TryParse(t, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, tmp)
            tmp = Math.Min(Math.Max(tmp, 0.1), 2)
        End If

        ' Anfrage an die ChatGPT senden
        Return ChatGPTAPI_Request_Images(_model, prompt, tmp, _inputfilename, _inputText, _prompt, _AnzahlSeiten)

    End Function

    ''' <summary>
    ''' Sends one chat request and returns the reply text. Every failure, including a non-success
    ''' status, a parse error or an exception from logging, becomes a string starting with "Error:".
    ''' Only the second endpoint family is sent the temperature; the first gets a fixed system
    ''' message and max_tokens instead. Usage and cost are logged before the empty-reply check, so a
    ''' reply that yields no text is still recorded.
    ''' </summary>
    Private Function ChatGPTAPI_Request_Images(aiModel As String, aiPrompt As String, aiTemperature As Single, inputfilename As String, inputText As String, noPPtxt As String, AnzahlSeiten As Integer) As String

        ' A new HttpClient per call, disposed at the end of the Using block; the five-minute
        ' timeout bounds slow completions.
        Using client As New HttpClient()
            ' Maximale Zeit warten
            client.Timeout = TimeSpan.FromMinutes(5)

            Dim baseUri As String = ""
            Dim endpoint As String = ""
            Dim mistral5France As Boolean = False

            ' The model-name prefix picks the first family; every other name falls to the second.
            If aiModel.StartsWith("mistral-medium-3.5") Then
                mistral5France = True
                baseUri = GlobalSettings.ChatRequestBaseUri5France
                ' An absolute address, so it takes the place of the BaseAddress set below when the
                ' request is sent.
                endpoint = "https://api.scaleway.ai/YOUR_PROJECT_ID/v1/chat/completions"
                _apiKey = GlobalSettings.ChatApiKey5France
            Else
                baseUri = GlobalSettings.ChatRequestBaseUri3und4
                ' Model names containing "01-al" map to gpt-4o-mini and all others to
                ' gpt-3.5-turbo; the mapped name fills the endpoint format strings.
                Dim tmpAiModel As String = If(aiModel.Contains("01-al"), "gpt-4o-mini", "gpt-3.5-turbo")
                ' A non-null but empty image list still selects the image endpoint, while the body
                ' below then carries only the prompt.
                If IsNothing(_promptsImageList) = False Then
                    endpoint = String.Format(GlobalSettings.ChatBaseUri2ImagesEndpoint, tmpAiModel)
                Else
                    ' The format string receives the requested model first and the mapped name
                    ' second.
                    endpoint = String.Format(GlobalSettings.ChatBaseUriEndpoint, aiModel, tmpAiModel)
                End If
                _apiKey = GlobalSettings.ChatApiKey3und4
            End If

            client.BaseAddress = New Uri(baseUri)
            ' The key is added as a default header on this client only.
            client.DefaultRequestHeaders.Add("x-api-key", _apiKey)


            Dim jsonContent As String = ""

            If mistral5France = True Then
                ' First-family body: content is given as arrays of text parts, with a fixed system
                ' message and max_tokens of 50000 and no temperature field.
                jsonContent = JsonConvert.SerializeObject(New With {
                    .model = aiModel,
                    .messages = New Object() {
                        New With {
                            .role = "system",
                            .content = New Object() {New With {.type = "text", .text = "You are a helpful assistant."}}
                        },
                        New With {
                            .role = "user",
                            .content = New Object() {New With {.type = "text", .text = aiPrompt}}
                        }
                    },
                    .max_tokens = 50000
                })
            Else
                Dim tmpContent As New List(Of Object)

                ' Images go in a separate user message before the prompt: one text part followed
                ' by one image_url part per KiPrompt, so three images give four parts.
                If IsNothing(_promptsImageList) = False AndAlso _promptsImageList.Count > 0 Then
                    '' STARTE Images Content List
                    Dim urlContentList As New List(Of Object)
                    urlContentList.Add(New With {Key .type = "text", Key .text = "Here are the images to analyze: "})

                    For Each img As KiPrompt In _promptsImageList
                        urlContentList.Add(New With {Key .type = "image_url", Key .image_url = New With {Key .url = img.image_url}})
                    Next

                    tmpContent.Add(New With {Key .role = "user", Key .content = urlContentList.ToArray}) '  ENDE Content List Images

                    '' Request zPrompt
                    tmpContent.Add(New With {Key .role = "user", Key .content = aiPrompt})
                Else
                    tmpContent.Add(New With {Key .role = "user", Key .content = aiPrompt})
                End If

                '' Nicht 5 France
                jsonContent = JsonConvert.SerializeObject(New With {
                Key .model = aiModel,
                Key .messages = tmpContent,
                Key .temperature = aiTemperature
                })
            End If

            ' Anfrage vorbereiten
            Dim content = New StringContent(jsonContent, Encoding.UTF8, "application/json")

            ' Blocks synchronously on .Result; everything inside is caught, so callers must check
            ' for the "Error:" prefix rather than catch exceptions.
            Try
                ' API-Anfrage senden
                Dim response = client.PostAsync(endpoint, content).Result
                ' The body is read before the status check so it can go into the error text.
                Dim responseContent = response.Content.ReadAsStringAsync().Result

                If Not response.IsSuccessStatusCode Then
                    ' Caught below and returned with a second prefix, e.g. "Error: Error:
                    ' InternalServerError, Response: <body>".
                    Throw New Exception($"Error: {response.StatusCode}, Response: {responseContent}")
                End If

                ' Antwort auswerten
                Dim responseObject = JObject.Parse(responseContent)

                Dim responseMessage As String = ""

                Dim prompt_tokens As Integer = 0
                Dim completion_tokens As Integer = 0
                Dim total_tokens As Integer = 0

                If mistral5France = True Then

                    ' The JSONPath filter selects the choice whose message role is assistant.
                    responseMessage = responseObject.SelectToken("choices[?(@.message.role == 'assistant')].message.content")?.ToString()

                    prompt_tokens = responseObject("usage")?.Value(Of Integer?)("prompt_tokens")
                    completion_tokens = responseObject("usage")?.Value(Of Integer?)("completion_tokens")
                    ' The total is derived here as prompt plus completion, e.g. 1200 + 300 = 1500,
                    ' and is not read from the reply.
                    total_tokens = prompt_tokens + completion_tokens

                Else
                    ' Versuch, die Nachricht zu extrahieren, unabhängig vom Modelltyp
                    Dim messageToken = responseObject.SelectToken("choices[0].message")
                    If messageToken IsNot Nothing Then
                        Dim contentToken = messageToken.SelectToken("content")
                        ' Content may be an array of parts, from which the first text part is
                        ' taken, or a plain string.
                        If TypeOf contentToken Is JArray Then
                            ' Erstes Element aus gpt-4o-Arrayantwort
                            responseMessage = contentToken.SelectTokens("$[*].text").FirstOrDefault()?.ToString()
                        Else
                            ' Direktes string-content z. B. aus gpt-3.5-turbo
                            responseMessage = messageToken("content")?.ToString()
                        End If
                    End If

                    prompt_tokens = responseObject("usage")?.Value(Of Integer)("prompt_tokens")
                    completion_tokens = responseObject("usage")?.Value(Of Integer)("completion_tokens")
                    ' On this branch all three counts are read from the reply's usage object.
                    total_tokens = responseObject("usage")?.Value(Of Integer)("total_tokens")

                End If

                'openAI hat die gesamt tokens 

                Dim kiKosten As Double = pelvozo.KI.GetKiPreis(aiModel, prompt_tokens, completion_tokens)

                ' The cost comes from pelvozo.KI.GetKiPreis for the model and both token counts
                ' and is logged with pelvozo.KI.faktor and the page count; the second entry adds
                ' the lengths of the extracted text and of the workflow prompt.
                Service1.IpaApi.AddChatGptCOSTLog(inputfilename, aiModel, prompt_tokens, completion_tokens, total_tokens, kiKosten, pelvozo.KI.faktor, AnzahlSeiten)
                Service1.IpaApi.AddChatGptLog($"ChatGPT: {inputfilename} - {aiModel} - Images", prompt_tokens, completion_tokens, total_tokens, inputText.Length, noPPtxt.Length, AnzahlSeiten)


                ' Missing or whitespace-only text yields an error string that embeds the full
                ' parsed reply.
                If String.IsNullOrWhiteSpace(responseMessage) Then
                    Return $"Error: Antwort konnte nicht geparst werden. Vollständige Antwort: {responseObject}"
                End If

                Return responseMessage

            Catch ex As Exception
                Return $"Error: {ex.Message}"
            End Try
        End Using

    End Function

    ''' <summary>
    ''' Sends the stored workflow prompt unchanged, without doctypes, template or images, and
    ''' returns the reply or an "Error:" string. Unlike the other ask methods, it builds the
    ''' second-family endpoint here as "/model/mapped" relative to the base address, defaults the
    ''' temperature to 0.2 and gives the first family max_tokens of 40000.
    ''' </summary>
    Public Function AskChatGPTBatch() As String
        ' API-Endpunkt und Headers
        Dim apiUrl As String = ""
        Dim endpointUri As String = ""

        ' Default 0.2 when no temperature is given; otherwise the same comma handling and 0.1..2
        ' clamp as above.
        Dim tmp As Single = 0.2
        Dim t As String = Convert.ToString(_temperature)
        If String.IsNullOrEmpty(t) = False Then
            t = t.Replace(",", ".")
            Single.TryParse(t, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, tmp)
            tmp = Math.Min(Math.Max(tmp, 0.1), 2)
        End If


        ' A case-insensitive prefix test, whereas ChatGPTAPI_Request_Images compares the prefix
        ' case-sensitively.
        Dim mistral5France As Boolean = _model.StartsWith("mistral-medium-3.5", StringComparison.OrdinalIgnoreCase)

        ' Anfrage-Daten vorbereiten
        Dim jsonContent As String = ""

        If mistral5France = True Then
            jsonContent = JsonConvert.SerializeObject(New With {
                .model = _model,
                .messages = New Object() {
                    New With {
                        .role = "system",
                        .content = New Object() {New With {.type = "text", .text = "You are a helpful assistant."}}
                    },
                    New With {
                        .role = "user",
                        .content = New Object() {New With {.type = "text", .text = _prompt}}
                    }
                },
                .max_tokens = 40000
            })
        Else
            jsonContent = JsonConvert.SerializeObject(New With {
            Key .model = _model,
            Key .messages = New Object() {New With {Key .role = "user", Key .content = _prompt}},
            Key .temperature = tmp
        })
        End If

        ' HttpClient initialisieren
        Using client As New HttpClient()
            ' Maximale Zeit warten
            client.Timeout = TimeSpan.FromMinutes(5)

            If mistral5France = True Then
                apiUrl = GlobalSettings.ChatRequestBaseUri5France
                endpointUri = "https://api.scaleway.ai/YOUR_PROJECT_ID/v1/chat/completions"
                _apiKey = GlobalSettings.ChatApiKey5France
            Else
                apiUrl = GlobalSettings.ChatRequestBaseUri3und4
                ' Here "01-al" maps to gpt-4o instead of gpt-4o-mini.
                Dim tmpAiModel As String = If(_model.Contains("01-al"), "gpt-4o", "gpt-3.5-turbo")

                ' A relative path resolved against BaseAddress, e.g. model "m1" without "01-al"
                ' gives "/m1/gpt-3.5-turbo".
                endpointUri = $"/{_model}/{tmpAiModel}"
                _apiKey = GlobalSettings.ChatApiKey3und4
            End If

            client.BaseAddress = New Uri(apiUrl)
            client.DefaultRequestHeaders.Add("x-api-key", _apiKey)

            ' Anfrage vorbereiten
            Dim content = New StringContent(jsonContent, Encoding.UTF8, "application/json")

            Try
                ' API-Anfrage senden
                Dim response = client.PostAsync(endpointUri, content).Result

                Dim responseContent = response.Content.ReadAsStringAsync().Result
                If Not response.IsSuccessStatusCode Then
                    ' Returned as "Error: Error: 429 - Too Many Requests - Response content: ..."
                    ' once the catch adds its own prefix.
                    Throw New Exception($"Error: {CInt(response.StatusCode)} - {response.ReasonPhrase} - Response content: {responseContent}")
                End If

                Dim responseObject = JObject.Parse(responseContent)

                ' Antwort-Text extrahieren
                Dim responseMessage As String = ""

                ' Token-Anzahl extrahieren
                Dim prompt_tokens As Integer = 0
                Dim completion_tokens As Integer = 0
                Dim total_tokens As Integer = 0

                If mistral5France = True Then
                    ' Takes the first element of choices whose own role property is "assistant"
                    ' and reads message.content from it; if none matches, responseMessage stays
                    ' empty and the error string below is returned.
                    Dim choices = TryCast(responseObject("choices"), JArray)
                    If choices IsNot Nothing Then
                        Dim assistantMsg = choices.FirstOrDefault(Function(x) CStr(x("role")) = "assistant")
                        If assistantMsg IsNot Nothing Then
                            Dim contentToken = assistantMsg.SelectToken("message.content")
                            If contentToken IsNot Nothing Then
                                responseMessage = contentToken.ToString()
                            End If
                        End If
                    End If

                    Dim usage As JObject = responseObject("usage")
                    If usage IsNot Nothing Then
                        prompt_tokens = usage.Value(Of Integer?)("prompt_tokens").Value
                        completion_tokens = usage.Value(Of Integer?)("completion_tokens").Value
                        ' The total is the sum of the two counts, as in ChatGPTAPI_Request_Images.
                        total_tokens = prompt_tokens + completion_tokens
                    End If

                Else
                    ' A missing content token converts to Nothing, which leads to the error string
                    ' below.
                    responseMessage = CStr(responseObject.SelectToken("choices[0].message.content"))


                    prompt_tokens = responseObject("usage").Value(Of Integer)("prompt_tokens")
                    completion_tokens = responseObject("usage").Value(Of Integer)("completion_tokens")
                    total_tokens = responseObject("usage").Value(Of Integer)("total_tokens")

                End If

                ' Priced with the stored model name and the two token counts.
                Dim kiKosten As Double = pelvozo.KI.GetKiPreis(_model, prompt_tokens, completion_tokens)

                Service1.IpaApi.AddChatGptCOSTLog(_inputfilename, _model, prompt_tokens, completion_tokens, total_tokens, kiKosten, pelvozo.KI.faktor, _AnzahlSeiten)
                ' Logged with the instance fields; the usage entry is labelled "- Batch" and
                ' records the lengths of _inputText and _prompt.
                Service1.IpaApi.AddChatGptLog(_inputfilename & " - " & _model & " - Batch", prompt_tokens, completion_tokens, total_tokens, _inputText.Length, _prompt.Length, _AnzahlSeiten)

                If String.IsNullOrWhiteSpace(responseMessage) Then
                    Return $"Error: Antwort konnte nicht geparst werden. Vollständige Antwort: {responseObject.ToString()}"
                End If

                Return responseMessage

            Catch ex As Exception
                Return $"Error: {ex.Message}"
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Posts jsonData to the AI-over-limit webhook with a new HttpClient and writes the outcome to
    ''' the console; a failed status is only printed, while exceptions from sending propagate to the
    ''' caller.
    ''' </summary>
    Public Shared Async Function SendJsonToWebhook(jsonData As String) As Task
        Dim webhookUrl As String = GlobalSettings.webhookUrl_WarningAiOverlimit

        Using client As New HttpClient()
            Dim content As New StringContent(jsonData, Encoding.UTF8, "application/json")
            Dim response As HttpResponseMessage = Await client.PostAsync(webhookUrl, content)

            If response.IsSuccessStatusCode Then
                Console.WriteLine("Webhook erfolgreich aufgerufen.")
            Else
                Console.WriteLine("Webhook-Aufruf fehlgeschlagen: " & response.StatusCode.ToString())
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns True only when this month's cost log has an entry, its first entry's total is within
    ''' AiBudget and the notifier check finishes. No entry, an exceeded budget (after the warning
    ''' webhook is sent) or any exception gives False. With AiBudget 100, a total of 120 sends the
    ''' warning and returns False, while 80 runs the notifier and returns True.
    ''' </summary>
    Public Shared Function CheckKiBudget() As Boolean
        Try
            Dim logs As pelvozo.logging.OperationalResult(Of String) = Service1.IpaApi.GetAllChatGptCOSTLogsOfActualMonth
            If logs.ResultObjectList.Count = 0 Then
                Return False
            End If

            ' Only the first entry is read, and its members are resolved at run time because it is
            ' typed Object.
            Dim log As Object = logs.ResultObjectList(0)
            ' A strict comparison, so costs exactly equal to the budget count as within it.
            If log.gesamt_kosten > GlobalSettings.AiBudget Then
                ' The values go into a string dictionary, so numbers and dates are converted to
                ' text before serialization.
                Dim data As New Dictionary(Of String, String) From {
                    {"RequestedAiBudget", GlobalSettings.AiBudget},
                    {"ActualAccumulatedCosts", log.gesamt_kosten},
                    {"CurrencyUnit", "€"},
                    {"To", GlobalSettings.notificationErrorTo},
                    {"LicenseKey", GlobalSettings.LicensekeyString},
                    {"Username", GlobalSettings.LicenseLicensedUserEmail},
                    {"LicenseValidUntil", log.abodatum},
                    {"ipainstance", log.ipainstance}
                }
                ' .Wait() blocks until the webhook call ends; its exceptions reach the Catch and
                ' turn the result into False.
                SendJsonToWebhook(JsonConvert.SerializeObject(data)).Wait()
                Return False
            End If

            'Alles ok
            Dim bnw As New BudgetWebhookNotifier(GlobalSettings.webhookUrl_WarningAiOverlimit, GlobalSettings.AiBudget, GlobalSettings.notificationErrorTo, GlobalSettings.LicenseLicensedUserEmail, log.abodatum, log.ipainstance)
            bnw.CheckAndSendAsync(log.gesamt_kosten).Wait()

            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Unwraps a model reply for parsing: null or whitespace is returned unchanged; otherwise outer
    ''' fences, a leading BOM and disallowed control characters are removed. Example:
    ''' "```json\n{\"a\":1}\n```" loses its first line and its closing fence and becomes {"a":1}.
    ''' </summary>
    Public Shared Function CleanAiXml(raw As String) As String
        If String.IsNullOrWhiteSpace(raw) Then Return raw

        Dim s As String = raw

        ' Text trimmen und BOM am Anfang entfernen (falls vorhanden)
        s = s.Trim()
        If s.Length > 0 AndAlso s(0) = ChrW(&HFEFF) Then s = s.Substring(1)

        ' Erste Zeile mit dem öffnenden ``` abschneiden
        If s.StartsWith("```") Then
            ' Either LF or CR ends the fence line; with CRLF the LF stays at the start and is
            ' removed by the later Trim.
            Dim firstNewline = s.IndexOfAny(New Char() {ControlChars.Lf, ControlChars.Cr})
            ' A fence with no newline after it, or with its newline as the last character, is left
            ' as it is.
            If firstNewline >= 0 AndAlso firstNewline + 1 < s.Length Then
                s = s.Substring(firstNewline + 1)
            End If
        End If

        ' Das Markdown-Fence am Ende entfernen, falls vorhanden
        If s.EndsWith("```") Then
            ' Cuts at the last ```, so the final fence and anything after it are dropped.
            Dim lastFence = s.LastIndexOf("```", StringComparison.Ordinal)
            If lastFence >= 0 Then
                s = s.Substring(0, lastFence)
            End If
        End If

        s = s.Trim()

        ' Optional: Falls mehrere Markdown-Blöcke vorhanden sind,
        ' startet man das erste mit ```json und endet bei dem dazugehörigen schließenden ```.
        Dim startIdx As Integer = s.IndexOf("```json", StringComparison.OrdinalIgnoreCase)
        If startIdx >= 0 Then
            Dim endIdx As Integer = s.IndexOf(GlobalSettings.ApiAiEndBlock, startIdx, StringComparison.OrdinalIgnoreCase)
            If endIdx > startIdx Then
                ' The length includes the end marker itself, e.g. start 10, end 40 and a marker of
                ' length 3 give Substring(10, 33).
                s = s.Substring(startIdx, (endIdx - startIdx) + GlobalSettings.ApiAiEndBlock.Length)
            End If
        End If

        ' Unsichtbare Steuerzeichen entfernen (z. B. \b oder andere Kontrollzeichen)
        Dim sb As New System.Text.StringBuilder(s.Length)
        ' Works per UTF-16 unit: surrogate halves are dropped, so characters outside the Basic
        ' Multilingual Plane disappear, as do U+FFFE, U+FFFF and every control code other than
        ' tab, LF and CR.
        For Each ch In s
            Dim code = AscW(ch)
            ' Erlaubt: Tab (9), LF (10), CR (13) und Zeichen ab Space (32) außerhalb der Surrogat-Range
            If code = 9 OrElse code = 10 OrElse code = 13 _
           OrElse (code >= 32 AndAlso code <= &HD7FF) _
           OrElse (code >= &HE000 AndAlso code <= &HFFFD) Then
                sb.Append(ch)
            End If
        Next
        s = sb.ToString().Trim()

        Return s
    End Function

    ''' <summary>
    ''' Turns $$ placeholders into a JSON template whose values are all "...", optionally led by a
    ''' DocType key; names keep first-seen order and duplicates are dropped case-insensitively.
    ''' Example: "Get $$INVOICEDATE, $$Total and $$invoicedate" gives the keys DocType, INVOICEDATE
    ''' and Total. Null input gives a template with only DocType, or just { and } on separate lines
    ''' without it.
    ''' </summary>
    Public Function BuildJsonFromPlaceholders(ByVal input As String, Optional ByVal includeDoctype As Boolean = True) As String
        If input Is Nothing Then input = String.Empty

        'Feldnamen aus Platzhaltern extrahieren

        'Platzhalter finden z.B. $$INVOICEDATE | $$DATE
        Dim pattern As String = "\$\$(?!1\b)([A-Za-z][A-Za-z0-9_]*)"

        Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(input, pattern)

        ' Platzhaltern Feldnamen zuordnen und Duplikate entfernen, Reihenfolge bewahren
        Dim uniqueNames As New List(Of String)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If includeDoctype Then
            uniqueNames.Add("DocType")
            ' Pre-seeding seen makes a $$DocType placeholder in the input a duplicate, so the key
            ' appears once.
            seen.Add("DocType")
        End If

        For Each m As System.Text.RegularExpressions.Match In matches
            Dim name As String = m.Groups(1).Value.Trim()
            If name <> String.Empty AndAlso Not seen.Contains(name) Then
                uniqueNames.Add(name)
                seen.Add(name)
            End If
        Next

        'JSON-Schablone aus den Feldnamen erstellen
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("{")

        For i As Integer = 0 To uniqueNames.Count - 1
            Dim fieldName As String = uniqueNames(i)


            sb.Append("  ")
            sb.Append(""""c)
            sb.Append(JsonEscape(fieldName))
            sb.Append(""": ")
            sb.Append("""...""")
            ' A comma follows every entry except the last, which keeps the template valid JSON.
            If i < uniqueNames.Count - 1 Then sb.Append(",")
            sb.AppendLine()
        Next

        sb.Append("}")
        Return sb.ToString()
    End Function

    Private Function JsonEscape(ByVal s As String) As String
        ' Nothing yields an empty string rather than an exception.
        If s Is Nothing Then Return String.Empty

        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In s
            Select Case ch
                Case """"c : sb.Append("\""")
                Case "\"c : sb.Append("\\")
                Case ControlChars.Back : sb.Append("\b")
                Case ControlChars.FormFeed : sb.Append("\f")
                Case ControlChars.Cr : sb.Append("\r")
                Case ControlChars.Lf : sb.Append("\n")
                Case ControlChars.Tab : sb.Append("\t")
                Case Else
                    If AscW(ch) < 32 Then
                        sb.Append("\u")
                        sb.Append(AscW(ch).ToString("x4"))
                    Else
                        sb.Append(ch)
                    End If
            End Select
        Next

        Return sb.ToString()
    End Function

End Class
