' Sends a system prompt and a user prompt to an Azure OpenAI endpoint as one JSON POST, together
' with an attached PDF, extracted document text, or both, and returns the answer in an
' AzureAiDocumentResult. AskDocument drives the flow: it validates settings and request, builds
' the body in BuildResponsesApiRequestJson, and posts it through one HttpClient shared by all
' instances. It then reads the answer and token counts with ExtractAnswerText and AddUsageToResult
' and writes usage and cost entries. The constructor creates the shared client and replaces it
' whenever an instance is built with a different timeout. SendJsonToWebhook is a standalone helper
' with its own client.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class AzureOpenAiDocumentService

    ''' <summary>
    ''' Settings are kept as given; they are checked on every AskDocument call, not here.
    ''' </summary>
    Private ReadOnly _settings As AzureAiDocumentSettings

    ''' <summary>
    ''' One client for every instance; _sharedTimeoutMinutes records the timeout it was built with,
    ''' so a change can be detected.
    ''' </summary>
    Private Shared _sharedHttpClient As HttpClient
    Private Shared _sharedTimeoutMinutes As Integer = -1
    Private Shared ReadOnly _syncObj As New Object()

    Public Sub New(settings As AzureAiDocumentSettings)

        If settings Is Nothing Then
            Throw New ArgumentNullException(NameOf(settings))
        End If

        _settings = settings
        ' Because the client is shared, building an instance with a different TimeoutMinutes
        ' replaces the client that all existing instances use.
        InitializeSharedHttpClient(settings.TimeoutMinutes)

    End Sub

    ''' <summary>
    ''' AskDocument reports failures through ErrorMessage with Success left False; exceptions from
    ''' validation, I/O or the HTTP call are caught and returned, not thrown.
    ''' </summary>
    Public Function AskDocument(ByVal request As AzureAiDocumentRequest) As AzureAiDocumentResult

        ' Every early return then carries non-null strings.
        Dim result As New AzureAiDocumentResult() With {
            .Success = False,
            .AnswerText = String.Empty,
            .RawResponse = String.Empty,
            .ErrorMessage = String.Empty
        }

        Try

            Hilfsfunktionen.Lizenzsperre()

            ValidateSettings()
            ValidateRequest(request)

            ' Name used only in the usage and cost logs; for example, an empty PdfFilePath and an
            ' InputFileName of "a.pdf" give "a.pdf", and both empty give "unknown".
            Dim docLogInfo As String = If(Not String.IsNullOrWhiteSpace(request.PdfFilePath),
                                      request.PdfFilePath,
                                      If(Not String.IsNullOrWhiteSpace(request.InputFileName),
                                         request.InputFileName,
                                         "unknown"))

            Dim endpointUrl As String = GetEndpointUrl()
            Dim requestBodyJson As String = BuildResponsesApiRequestJson(request)

            Dim rawJson As String = String.Empty
            ' Status details are copied out so they stay usable after the response is disposed.
            Dim httpStatusCode As System.Net.HttpStatusCode
            Dim httpReasonPhrase As String = String.Empty
            Dim httpIsSuccessStatusCode As Boolean = False

            Using httpRequestMessage As New HttpRequestMessage(HttpMethod.Post, endpointUrl)
                httpRequestMessage.Headers.Add("api-key", _settings.ApiKey)

                Using content As New StringContent(requestBodyJson, Encoding.UTF8, "application/json")
                    httpRequestMessage.Content = content

                    ' .Result blocks the calling thread until the whole response body has arrived
                    ' or the client timeout expires.
                    Using response As HttpResponseMessage = _sharedHttpClient.SendAsync(httpRequestMessage).Result

                        httpStatusCode = response.StatusCode
                        httpReasonPhrase = response.ReasonPhrase
                        httpIsSuccessStatusCode = response.IsSuccessStatusCode

                        rawJson = response.Content.ReadAsStringAsync().Result

                    End Using

                End Using

            End Using

            ' The debug log gets a copy without the "output" array, so status and usage are logged
            ' without the answer itself; a body that is not a JSON object is logged unchanged.
            Dim log As String = rawJson

            Try

                Dim logObject As JObject = JObject.Parse(log)
                logObject.Remove("output")

                log = logObject.ToString()

            Catch

            End Try


            WorkingLogger.LogDebug("(Statuscode): " & CInt(httpStatusCode).ToString() & "; (Reason)" & httpReasonPhrase & "; " & vbNewLine & log)

            ' The raw body is kept even for HTTP errors, so callers can inspect the service's
            ' error JSON.
            result.RawResponse = rawJson

            If Not httpIsSuccessStatusCode Then
                result.ErrorMessage = "(Statuscode): " & CInt(httpStatusCode).ToString() & "; (Reason)" & httpReasonPhrase & "; " & vbNewLine & log
                Return result
            End If

            ' Not guarded: a success status with a non-JSON body ends in the outer catch.
            Dim root As JObject = JObject.Parse(rawJson)
            result.AnswerText = ExtractAnswerText(root)

            ' Usage is read before the empty-answer check, so token counts and cost are logged
            ' even when no answer text comes back.
            AddUsageToResult(root, result)

            ' The price is computed from the model name and the token counts and is passed with
            ' them to the cost log.
            Dim price As Double = pelvozo.KI.GetKiPreis(_settings.Model, result.InputTokens, result.OutputTokens)
            Dim res As pelvozo.logging.OperationalResult(Of String) =
                VellaNor.IpaClient.AddChatGptCOSTLog(docLogInfo, _settings.Model, result.InputTokens, result.OutputTokens, result.TotalTokens, price, pelvozo.KI.faktor, -1)

            If Not res.Success Then
                WorkingLogger.LogDebug("Error: failed to add chatgpt log.")

                Environment.Exit(0)
            End If

            ' The size figures are character counts: the extracted text (0 when Nothing) and both
            ' prompts together, which validation has already ensured are not empty.
            VellaNor.IpaClient.AddChatGptLog(docLogInfo & " (" & _settings.Model & ")", result.InputTokens, result.OutputTokens, result.TotalTokens, If(request.ExtractedText, String.Empty).Length, request.SystemPrompt.Length + request.UserPrompt.Length, -1)

            WorkingLogger.LogDebug($"Successfully added chatgpt log. Success: {res.Success}, file: {docLogInfo}, price: {price}$")

            If String.IsNullOrWhiteSpace(result.AnswerText) Then
                result.ErrorMessage = "The Azure OpenAI response did not contain output_text."
                Return result
            End If

            ' With ExpectJson the answer must parse as a JSON object; a top-level array such as
            ' "[1,2]" fails here. A valid object is stored re-serialized in indented form.
            If request.ExpectJson Then

                Try

                    Dim answerObject As JObject = JObject.Parse(result.AnswerText)
                    result.AnswerText = answerObject.ToString()

                Catch ex As Exception

                    result.ErrorMessage = "The response was expected to contain JSON, but the answer text was not valid JSON. Answer text: " & result.AnswerText
                    Return result

                End Try

            End If

            result.Success = True
            Return result

        Catch ex As Exception

            ' ex.ToString() includes the stack trace and inner exceptions; the blocking .Result
            ' calls surface network failures and timeouts as an AggregateException.
            result.ErrorMessage = "An error occured when communicating with Azure OpenAI: " & ex.ToString()
            Return result

        End Try

    End Function

    ''' <summary>
    ''' A missing "usage" object leaves the token properties unchanged; a missing or null field
    ''' becomes 0 through GetValueOrDefault, and a value that cannot convert is silently ignored.
    ''' </summary>
    Private Sub AddUsageToResult(ByVal rootObject As JObject, ByVal result As AzureAiDocumentResult)

        Try

            Dim usageObject As JObject = TryCast(rootObject("usage"), JObject)

            If usageObject Is Nothing Then
                Return
            End If

            result.InputTokens = usageObject.Value(Of Integer?)("input_tokens").GetValueOrDefault()
            result.OutputTokens = usageObject.Value(Of Integer?)("output_tokens").GetValueOrDefault()
            result.TotalTokens = usageObject.Value(Of Integer?)("total_tokens").GetValueOrDefault()

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Only checks that values are present; the BaseUri format is not checked until the HTTP
    ''' request is built.
    ''' </summary>
    Private Sub ValidateSettings()

        If String.IsNullOrWhiteSpace(_settings.BaseUri) Then
            Throw New Exception("The Azure OpenAI BaseUri must not be empty.")
        End If

        If String.IsNullOrWhiteSpace(_settings.ApiKey) Then
            Throw New Exception("The Azure OpenAI ApiKey must not be empty.")
        End If

        If String.IsNullOrWhiteSpace(_settings.Model) Then
            Throw New Exception("The Azure OpenAI model must not be empty.")
        End If

    End Sub

    Private Sub ValidateRequest(ByVal request As AzureAiDocumentRequest)

        If request Is Nothing Then
            Throw New ArgumentNullException(NameOf(request))
        End If

        If String.IsNullOrWhiteSpace(request.SystemPrompt) Then
            Throw New Exception("The SystemPrompt must not be empty.")
        End If

        If String.IsNullOrWhiteSpace(request.UserPrompt) Then
            Throw New Exception("The UserPrompt must not be empty.")
        End If

        ' At least one source is required; when both are present, both can be sent.
        Dim isPdfInputAvailable As Boolean = Not String.IsNullOrWhiteSpace(request.PdfFilePath)
        Dim isExtractedTextAvailable As Boolean = Not String.IsNullOrWhiteSpace(request.ExtractedText)

        If Not isPdfInputAvailable AndAlso Not isExtractedTextAvailable Then
            Throw New Exception("Either PdfFilePath or ExtractedText must be provided.")
        End If

        If isPdfInputAvailable Then

            If Not File.Exists(request.PdfFilePath) Then
                Throw New FileNotFoundException("The PDF file was not found.", request.PdfFilePath)
            End If

            If Not String.Equals(Path.GetExtension(request.PdfFilePath), ".pdf", StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("Only PDF files are supported. Invalid file: " & request.PdfFilePath)
            End If

        End If

    End Sub

    ''' <summary>
    ''' BaseUri is the complete request URL, only trimmed; nothing is appended.
    ''' </summary>
    Private Function GetEndpointUrl() As String
        Return _settings.BaseUri.Trim()
    End Function

    Private Function BuildResponsesApiRequestJson(ByVal request As AzureAiDocumentRequest) As String

        Dim extractedTextForModel As String = String.Empty

        ' Extracted text is only sent when SendExtractedTextAlways is set; otherwise it is ignored
        ' even when no PDF is given, and the user message then holds only the prompt.
        If _settings.SendExtractedTextAlways Then
            extractedTextForModel = LimitText(request.ExtractedText, _settings.MaxExtractedTextChars)
        End If

        Dim systemMessageContent As Object() =
            {
                New With {
                    .type = "input_text",
                    .text = request.SystemPrompt
                }
            }

        Dim inputMessageContent As New List(Of Object)

        If Not String.IsNullOrWhiteSpace(request.PdfFilePath) Then

            ' The whole file is loaded into memory and Base64 grows it by about a third, so a 3 MB
            ' PDF becomes about 4 MB of request text.
            Dim pdfBytes As Byte() = File.ReadAllBytes(request.PdfFilePath)
            Dim pdfBase64 As String = Convert.ToBase64String(pdfBytes)
            ' InputFileName, when given, overrides the name taken from the path.
            Dim fileName As String = If(String.IsNullOrWhiteSpace(request.InputFileName), Path.GetFileName(request.PdfFilePath), request.InputFileName)
            Dim convertedPdfDataUrl As String = "data:application/pdf;base64," & pdfBase64

            inputMessageContent.Add(New With {
                .type = "input_file",
                .filename = fileName,
                .file_data = convertedPdfDataUrl
            })

        End If

        ' User content order is file, then prompt, then extracted text.
        inputMessageContent.Add(New With {
            .type = "input_text",
            .text = request.UserPrompt
        })

        If Not String.IsNullOrWhiteSpace(extractedTextForModel) Then

            inputMessageContent.Add(New With {
                .type = "input_text",
                .text = "Extracted text from the document: " & extractedTextForModel
            })

        End If

        ' The anonymous type's property names become the JSON keys as written, so their exact
        ' spelling and case must match what the endpoint expects.
        Dim requestObject As New With {
            .model = _settings.Model,
            .input = New Object() {
                New With {
                    .role = "system",
                    .content = systemMessageContent
                },
                New With {
                    .role = "user",
                    .content = inputMessageContent.ToArray()
                }
            },
            .max_output_tokens = _settings.MaxOutputTokens
        }

        Return JsonConvert.SerializeObject(requestObject)

    End Function

    ''' <summary>
    ''' A maxChars of zero or less means no limit; with maxChars 4, "abcdefghij" becomes "abcd".
    ''' Null or whitespace-only text becomes empty.
    ''' </summary>
    Private Function LimitText(ByVal text As String, ByVal maxChars As Integer) As String

        If String.IsNullOrWhiteSpace(text) Then
            Return String.Empty
        End If

        If maxChars <= 0 Then
            Return text
        End If

        If text.Length <= maxChars Then
            Return text
        End If

        Return text.Substring(0, maxChars)

    End Function

    Private Function ExtractAnswerText(ByVal rootObject As JObject) As String

        ' A non-empty top-level output_text wins; the output array is searched only when it is
        ' missing or blank.
        Dim directOutputText As String = rootObject("output_text")?.ToString()

        If Not String.IsNullOrWhiteSpace(directOutputText) Then
            Return directOutputText
        End If

        Dim outputArray As JArray = TryCast(rootObject("output"), JArray)

        If outputArray Is Nothing Then
            Return String.Empty
        End If

        ' Returns the first non-empty text of the first matching content item, scanning only items
        ' of type "message"; any later messages or content parts are ignored.
        For Each item As JToken In outputArray

            If Not String.Equals(item("type")?.ToString(), "message", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            Dim contentArray As JArray = TryCast(item("content"), JArray)

            If contentArray Is Nothing Then
                Continue For
            End If

            For Each contentItem As JToken In contentArray

                ' Each content part is read from "text" first, then from "output_text".
                Dim textValue As String = contentItem("text")?.ToString()

                If String.IsNullOrWhiteSpace(textValue) Then
                    textValue = contentItem("output_text")?.ToString()
                End If

                If Not String.IsNullOrWhiteSpace(textValue) Then
                    Return textValue
                End If

            Next

        Next

        Return String.Empty

    End Function

    ''' <summary>
    ''' The lock keeps concurrent constructors from building or disposing the shared client twice.
    ''' </summary>
    Private Shared Sub InitializeSharedHttpClient(timeoutMinutes As Integer)

        SyncLock _syncObj
            If _sharedHttpClient Is Nothing OrElse _sharedTimeoutMinutes <> timeoutMinutes Then
                If _sharedHttpClient IsNot Nothing Then _sharedHttpClient.Dispose()
                ' This sets the process-wide protocol to TLS 1.2 only, which affects every
                ' connection in the process, not just this client.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                _sharedHttpClient = New HttpClient()
                ' HttpClient rejects a zero or negative timeout, so TimeoutMinutes must be
                ' positive or the constructor throws.
                _sharedHttpClient.Timeout = TimeSpan.FromMinutes(timeoutMinutes)
                _sharedTimeoutMinutes = timeoutMinutes
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Uses a new client per call; the outcome is only written to the console, a non-success status
    ''' raises no exception, and network exceptions reach the awaiting caller.
    ''' </summary>
    Public Shared Async Function SendJsonToWebhook(jsonData As String, webhookUrl As String) As Task

        Using httpClient As New HttpClient()
            Using content As New StringContent(jsonData, System.Text.Encoding.UTF8, "application/json")
                Using response As HttpResponseMessage = Await httpClient.PostAsync(webhookUrl, content)

                    If response.IsSuccessStatusCode Then
                        Console.WriteLine("JSON data successfully sent to the webhook.")
                    Else
                        Console.WriteLine("Error sending JSON data to the webhook. Status Code: " & response.StatusCode.ToString())
                    End If
                End Using
            End Using
        End Using

    End Function

End Class
