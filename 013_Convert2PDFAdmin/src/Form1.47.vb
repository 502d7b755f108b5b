' Reads the text of a PDF chosen by the user with the GdPicture library and sends it, with a
' prompt typed on the form, to a completion web API. The reply is shown in a message box, and
' token counts and cost are logged. The click handler collects the page text and passes it, with
' the prompt, temperature and model fields, to AskChatGPT3. AskChatGPT3 forwards to
' AskChatGPT3TEST, which calls CallChatGptApi. CallChatGptApi picks the URL and request shape from
' the model name, then posts and parses the reply. Endpoints, header names, response keys and
' messages are read through EmbeddedTextLoader.DecodeText.
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class Form1
    Inherits Form

    Private Sub ExtractPdfAndAsk(sender As Object, e As MouseEventArgs) Handles btnTestChatGPT.Click
        Try

            ' Öffnen Sie einen Dateiauswahl-Dialog, um einen Dateinamen zu erhalten
            Dim fileDialog As New OpenFileDialog

            ' The filter text is read through EmbeddedTextLoader, and only one file can be picked.
            fileDialog.Filter = EmbeddedTextLoader.DecodeText("", 58700) ' Optionaler Filter für PDF-Dateien

            fileDialog.Multiselect = False

            ' Zeigen Sie den Dialog an
            fileDialog.ShowDialog()

            ' This message appears once the dialog closes, whether or not a file was chosen.
            MsgBox(EmbeddedTextLoader.DecodeText("", 61535))

            ' Both start empty or zero, so cancelling the dialog leaves the text empty and leads
            ' to the message in the Else branch instead of an API call.
            Dim allPagesText As String = ""
            Dim AnzahlSeiten As Integer = 0


            ' Laden Sie das PDF-Dokument aus der Datei
            If Not String.IsNullOrEmpty(fileDialog.FileName) Then

                Dim file As New GdPicture14.GdPicturePDF

                ' Any status other than OK becomes an exception named after the status, which the
                ' Catch below shows in a message box.
                Dim status = file.LoadFromFile(fileDialog.FileName, False)
                If status <> GdPicture14.GdPictureStatus.OK Then
                    Throw New Exception(status.ToString())
                End If

                ' The loop selects pages 1 through this count and appends each page's text with no
                ' separator, so three pages end up as one string joined end to end.
                AnzahlSeiten = file.GetPageCount()

                ' Iterieren Sie durch jede Seite und extrahieren Sie den Text
                For pageIndex = 1 To AnzahlSeiten
                    ' Setzen Sie die aktuelle Seite auf die Seite vom Index pageIndex
                    file.SelectPage(pageIndex)

                    ' Extrahieren Sie den Text von der aktuellen Seite des PDFs
                    Dim pageText = file.GetPageText()

                    ' Fügen Sie den extrahierten Text allPagesText hinzu
                    allPagesText &= pageText

                Next

            End If

            If Not String.IsNullOrEmpty(allPagesText) Then

                ' The page count stops at AskChatGPT3, because AskChatGPT3TEST passes 0 as
                ' pageCount to CallChatGptApi.
                AskChatGPT3(Nothing, allPagesText, txbChatGptPrompt.Text, fileDialog.FileName, AnzahlSeiten, txbChatGptTemperature.Text, ddlChatGptKiModell.Text)
            Else
                MsgBox(EmbeddedTextLoader.DecodeText("", 61849))
            End If
        Catch ex As Exception

            MsgBox(ex.Message)
            Return
        End Try

    End Sub


    Public Async Function AskChatGPT3(args As String(), inputText As String, prompt As String, inputfilename As String, AnzahlSeiten As Integer, temperature As String, model As String) As Task
        ' Forwards every argument unchanged to AskChatGPT3TEST.
        Dim nc = AskChatGPT3TEST(args, inputText, prompt, inputfilename, AnzahlSeiten, temperature, model)


    End Function
    Public Async Function AskChatGPT3TEST(args As String(), inputText As String, prompt As String, inputfilename As String, AnzahlSeiten As Integer, temperature As String, model As String) As Task

        ' The prompt is put directly in front of the PDF text to form the request input. Prompt
        ' and text are also passed separately so their lengths can be logged, and the key comes
        ' from txbOpenApiKey.
        Dim result = CallChatGptApi(model, prompt + inputText, temperature, txbOpenApiKey.Text, inputfilename, prompt, inputText, 0)


    End Function
    ''' <summary>
    ''' Returns Nothing after showing the answer, the prefix text plus the raw reply JSON when no
    ''' text was found, or the prefix text plus the error message when anything in the request or
    ''' parsing throws.
    ''' </summary>
    Private Function CallChatGptApi(engine As String, input As String, temperature As Single, apiKey As String, inputfilename As String, prompt As String, inputText As String, pageCount As Integer) As Object

        Using client As New HttpClient
            Dim apiBaseUrl As String = ""
            Dim apiEndpoint As String = ""
            ' This flag chooses both the JSON body built below and the way the reply is parsed.
            Dim isChatModel As Boolean = False

            ' The counters stay 0 if the chat reply has no usage block.
            Dim promt_tokens As Integer = 0
            Dim completion_tokens As Integer = 0
            Dim total_tokens As Integer = 0

            ' A model name starting with the decoded prefix selects the chat base URL and
            ' endpoint. Any other name uses a second base URL, and its endpoint depends on whether
            ' the name contains the decoded marker.
            If engine.StartsWith(EmbeddedTextLoader.DecodeText("", 57478)) Then

                isChatModel = True

                apiBaseUrl = EmbeddedTextLoader.DecodeText("", 58588)

                apiEndpoint = EmbeddedTextLoader.DecodeText("", 62746)

            Else
                apiBaseUrl = EmbeddedTextLoader.DecodeText("", 61072)

                If engine.Contains(EmbeddedTextLoader.DecodeText("", 58781)) Then
                    apiEndpoint = EmbeddedTextLoader.DecodeText("", 59298)

                Else
                    ' String.Format puts the model name at the {0} place of the decoded template.
                    apiEndpoint = String.Format(EmbeddedTextLoader.DecodeText("", 58622), engine)

                End If
            End If

            ' The endpoint passed to PostAsync is resolved relative to this base address.
            client.BaseAddress = New Uri(apiBaseUrl)

            ' The key is sent as-is as the value of the decoded header name on every request from
            ' this client.
            client.DefaultRequestHeaders.Add(EmbeddedTextLoader.DecodeText("", 60472), apiKey)

            Dim json As String = ""

            ' Anfrage-Body je nach OpenAI-Modell erstellen
            If isChatModel Then

                ' The chat body holds the model, two entries each carrying one name/value pair,
                ' and the integer 20000. The first entry uses fixed decoded text and the second
                ' carries the combined input. Temperature is not used on this path.
                json = JsonConvert.SerializeObject(New ChatRequest(Of String, Object(), Integer)(engine, New Object() {New ChatEntry(Of String, Object())(EmbeddedTextLoader.DecodeText("", 63180), New Object() {New NameValue(Of String, String)(EmbeddedTextLoader.DecodeText("", 60090), EmbeddedTextLoader.DecodeText("", 60273))}), New ChatEntry(Of String, Object())(EmbeddedTextLoader.DecodeText("", 61605), New Object() {New NameValue(Of String, String)(EmbeddedTextLoader.DecodeText("", 60090), input)})}, 20000))

            Else
                ' The other body holds one entry whose value is the input string itself, plus the
                ' temperature.
                json = JsonConvert.SerializeObject(New ChatTemperatureRequest(Of String, Object(), Single)(engine, New Object() {New ChatEntry(Of String, String)(EmbeddedTextLoader.DecodeText("", 61605), input)}, temperature))

            End If
            Dim content As New StringContent(json, System.Text.Encoding.UTF8, EmbeddedTextLoader.DecodeText("", 59516))

            Try
                ' Reading .Result waits synchronously for the response and then for its body.
                Dim response As HttpResponseMessage = client.PostAsync(apiEndpoint, content).Result

                Dim responseContent As String = response.Content.ReadAsStringAsync.Result

                ' Überprüfen, ob die Antwort erfolgreich war
                If Not response.IsSuccessStatusCode Then
                    ' The message formats the numeric status, the reason phrase and the response
                    ' body, and the Catch below turns it into the returned text.
                    Throw New Exception(String.Format(EmbeddedTextLoader.DecodeText("", 59513), CInt(response.StatusCode), response.ReasonPhrase, responseContent))

                End If


                ' Antwort verarbeiten
                Dim result As JObject = JObject.Parse(responseContent)

                ' Das generierte_text aus der Antwort extrahieren und zurückgeben

                Dim generated_text As String = ""

                If isChatModel Then
                    ' TryCast gives Nothing when the key is missing or is not an array, so the
                    ' text stays empty.
                    Dim choices As JArray = TryCast(result(EmbeddedTextLoader.DecodeText("", 57645)), JArray)

                    If choices IsNot Nothing Then

                        ' Takes the first choice whose decoded field equals the decoded value, not
                        ' simply the first element; if none match, the result is Nothing.
                        Dim firstChoice As JObject = DirectCast(choices.FirstOrDefault(Function(x) CStr(x(EmbeddedTextLoader.DecodeText("", 58993))) = EmbeddedTextLoader.DecodeText("", 63565)), JObject)
                        If firstChoice IsNot Nothing Then
                            Dim message As JToken = firstChoice.SelectToken(EmbeddedTextLoader.DecodeText("", 63541))
                            If message IsNot Nothing Then
                                generated_text = message.ToString()

                            End If
                        End If
                    End If
                    Dim usage As JObject = DirectCast(result(EmbeddedTextLoader.DecodeText("", 61053)), JObject)
                    If usage IsNot Nothing Then
                        ' The nullable read with GetValueOrDefault turns a missing count into 0.
                        promt_tokens = usage.Value(Of Integer?)(EmbeddedTextLoader.DecodeText("", 62584)).GetValueOrDefault()
                        completion_tokens = usage.Value(Of Integer?)(EmbeddedTextLoader.DecodeText("", 58846)).GetValueOrDefault()
                        ' The total is the sum of both counts, for example 120 prompt plus 30
                        ' completion gives 150.
                        total_tokens = promt_tokens + completion_tokens

                    End If
                Else

                    generated_text = CStr(result.SelectToken(EmbeddedTextLoader.DecodeText("", 61342)))

                    Dim usage As JObject = DirectCast(result(EmbeddedTextLoader.DecodeText("", 61053)), JObject)
                    ' Here all three counts, including the total, are read from the reply as plain
                    ' integers.
                    promt_tokens = usage.Value(Of Integer)(EmbeddedTextLoader.DecodeText("", 59806))
                    completion_tokens = usage.Value(Of Integer)(EmbeddedTextLoader.DecodeText("", 63159))
                    total_tokens = usage.Value(Of Integer)(EmbeddedTextLoader.DecodeText("", 63160))

                End If

                ' The cost comes from the model and both counts and is used in the cost log and in
                ' the message box.
                Dim GPTKostenGesamt = pelvozo.KI.GetKiPreis(engine, promt_tokens, completion_tokens)

                ' kosten Loggen 
                _ipaApi.AddChatGptCOSTLog(inputfilename, engine, promt_tokens, completion_tokens, total_tokens, GPTKostenGesamt, pelvozo.KI.faktor, pageCount)


                ' log in ipa.chatgptLog eintragen Filename input output tokens
                _ipaApi.AddChatGptLog(inputfilename & EmbeddedTextLoader.DecodeText("", 57640) & engine & EmbeddedTextLoader.DecodeText("", 61321), promt_tokens, completion_tokens, total_tokens, prompt.Length, inputText.Length, pageCount)

                ' Both logs are written before this check, so an empty answer is still logged.
                If String.IsNullOrWhiteSpace(generated_text) Then


                    ' Returns the decoded prefix followed by the whole reply JSON, without a
                    ' message box.
                    Return EmbeddedTextLoader.DecodeText("", 58128) + result.ToString

                Else

                    ' The cost fills {0} of the decoded template, and the generated text sits
                    ' between two decoded pieces.
                    MsgBox(String.Format(EmbeddedTextLoader.DecodeText("", 61026), GPTKostenGesamt) + EmbeddedTextLoader.DecodeText("", 59884) + generated_text + EmbeddedTextLoader.DecodeText("", 62653))

                End If
            Catch ex As Exception

                ' Errors from the request, parsing or logging come back as decoded prefix plus
                ' message, not as an exception.
                Return EmbeddedTextLoader.DecodeText("", 61463) & ex.Message
            End Try

        End Using

    End Function

    Private Sub OpenHelpLink(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkChatGPTPrvacy.LinkClicked
        ' Öffnen des Links im Standardbrowser
        Try
            ' Opens the fixed decoded address in the default browser.
            Process.Start(EmbeddedTextLoader.DecodeText("", 60820))

        Catch ex As Exception

            ' A failure to start the browser is shown as decoded text followed by the error
            ' message.
            MsgBox(EmbeddedTextLoader.DecodeText("", 60400) + ex.Message)
            Return
        End Try

    End Sub

End Class
