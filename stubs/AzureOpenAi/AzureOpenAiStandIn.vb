' Stand-in for the Azure OpenAI "responses" endpoint, which cannot be had here. A plain HTTP server on
' 127.0.0.1: it takes the request shape the service sends (model, input[system/user messages with
' input_text / input_file parts], max_output_tokens) and answers in the responses shape (output[message]
' with output_text, usage with token counts). The answer is built from the request's own text: for every
' key of the "ROH-JSON" the user prompt holds, the sentence of the document text that shares most words
' with that key's prompt (empty when none does). Tokens are counted as words. No api-key: 401.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Public Module Programm
    Public Sub Main(args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:5077/")
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Azure OpenAI stand-in listening on " & prefix)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Beantworte(context)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
        End While
    End Sub

    Private Sub Beantworte(context As HttpListenerContext)
        Dim status As Integer = 200
        Dim antwort As JObject
        If String.IsNullOrEmpty(context.Request.Headers("api-key")) Then
            status = 401
            antwort = New JObject(New JProperty("error", New JObject(New JProperty("code", "401"), New JProperty("message", "Access denied due to missing api-key."))))
        ElseIf context.Request.HttpMethod <> "POST" Then
            status = 405
            antwort = New JObject(New JProperty("error", New JObject(New JProperty("message", "POST expected."))))
        Else
            Dim body As String
            Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                body = reader.ReadToEnd()
            End Using
            Try
                antwort = Antworte(JObject.Parse(body))
            Catch ex As Exception
                status = 400
                antwort = New JObject(New JProperty("error", New JObject(New JProperty("message", "Invalid request: " & ex.Message))))
            End Try
        End If
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(antwort.ToString())
        context.Response.StatusCode = status
        context.Response.ContentType = "application/json"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & status.ToString() & " " & bytes.Length.ToString() & " bytes")
    End Sub

    ''' <summary>Builds the response object for one request body.</summary>
    Public Function Antworte(anfrage As JObject) As JObject
        Dim texte As New List(Of String)
        For Each nachricht As JToken In anfrage("input")
            For Each teil As JToken In nachricht("content")
                If CStr(teil("type")) = "input_text" Then texte.Add(CStr(teil("text")))
            Next
        Next
        Dim alles As String = String.Join(vbLf, texte)
        Dim dokument As String = texte.Where(Function(t) t.StartsWith("Extracted text from the document:")).
            Select(Function(t) t.Substring("Extracted text from the document:".Length)).FirstOrDefault()
        If dokument Is Nothing Then dokument = String.Empty

        Dim prompts As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(alles, "- SerializedId: (\S+) => Prompt: (.*)")
            prompts(m.Groups(1).Value) = m.Groups(2).Value.Trim()
        Next

        Dim ausgabe As String
        Dim roh As Match = Regex.Match(alles, "\{[^{}]*\}")
        If roh.Success AndAlso prompts.Count > 0 Then
            Dim gefuellt As JObject = JObject.Parse(roh.Value)
            For Each eigenschaft As JProperty In gefuellt.Properties().ToList()
                Dim prompt As String = Nothing
                prompts.TryGetValue(eigenschaft.Name, prompt)
                eigenschaft.Value = PassendsterSatz(dokument, If(prompt, eigenschaft.Name))
            Next
            ausgabe = gefuellt.ToString(Newtonsoft.Json.Formatting.None)
        Else
            ausgabe = PassendsterSatz(dokument, alles)
        End If

        Dim eingabeTokens As Integer = Woerter(alles).Count
        Dim ausgabeTokens As Integer = Woerter(ausgabe).Count
        Return New JObject(
            New JProperty("id", "resp_" & Guid.NewGuid().ToString("N")),
            New JProperty("object", "response"),
            New JProperty("model", CStr(anfrage("model"))),
            New JProperty("output", New JArray(New JObject(
                New JProperty("type", "message"),
                New JProperty("role", "assistant"),
                New JProperty("content", New JArray(New JObject(New JProperty("type", "output_text"), New JProperty("text", ausgabe))))))),
            New JProperty("usage", New JObject(
                New JProperty("input_tokens", eingabeTokens),
                New JProperty("output_tokens", ausgabeTokens),
                New JProperty("total_tokens", eingabeTokens + ausgabeTokens))))
    End Function

    Private Function Woerter(text As String) As List(Of String)
        Return Regex.Matches(If(text, String.Empty).ToLowerInvariant(), "\w{3,}").Cast(Of Match)().Select(Function(m) m.Value).ToList()
    End Function

    ''' <summary>The sentence (or line) of the text sharing most words with the prompt; empty if none shares one.</summary>
    Public Function PassendsterSatz(text As String, prompt As String) As String
        Dim gesucht As New HashSet(Of String)(Woerter(prompt))
        Dim besterSatz As String = String.Empty
        Dim besteTreffer As Integer = 0
        For Each satz As String In Regex.Split(text, "(?<=[.!?])\s+|\r?\n")
            Dim treffer As Integer = Woerter(satz).Distinct().Count(Function(w) gesucht.Contains(w))
            If treffer > besteTreffer Then
                besteTreffer = treffer
                besterSatz = satz.Trim()
            End If
        Next
        Return besterSatz
    End Function
End Module
