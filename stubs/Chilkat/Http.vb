' Stand-in for Chilkat.Http, Chilkat.HttpRequest and Chilkat.HttpResponse (not served):
' HTTP calls handed on to .NET's HttpWebRequest. A call that gets any HTTP answer succeeds
' (the status is in LastStatus / StatusCode); only a call that gets no answer fails.
Imports System.Net
Imports System.Text

Namespace Chilkat
    ''' <summary>
    ''' This stub holds only the status and the body text, unlike Chilkat's HttpResponse, which also
    ''' gives the response headers.
    ''' </summary>
    Public Class HttpResponse
        Public Property StatusCode As Integer
        Public Property BodyStr As String = String.Empty
    End Class

    Public Class HttpRequest
        Friend ReadOnly Params As New List(Of KeyValuePair(Of String, String))
        Friend ReadOnly Headers As New List(Of KeyValuePair(Of String, String))
        Friend Body As Byte()

        Public Property HttpVerb As String = "GET"
        Public Property Path As String = "/"
        Public Property ContentType As String = String.Empty

        Public Sub AddParam(name As String, value As String)
            Params.Add(New KeyValuePair(Of String, String)(name, value))
        End Sub

        ''' <summary>Sets a request header (a later call with the same name replaces it).</summary>
        Public Sub AddHeader(name As String, value As String)
            Headers.RemoveAll(Function(h) String.Equals(h.Key, name, StringComparison.OrdinalIgnoreCase))
            Headers.Add(New KeyValuePair(Of String, String)(name, value))
        End Sub

        Public Function LoadBodyFromFile(filePath As String) As Boolean
            If Not IO.File.Exists(filePath) Then Return False
            Body = IO.File.ReadAllBytes(filePath)
            Return True
        End Function

        Public Function LoadBodyFromString(bodyText As String, charset As String) As Boolean
            Body = Encoding.GetEncoding(charset).GetBytes(bodyText)
            Return True
        End Function

        ''' <summary>Takes numBytes bytes of the file from offset as the body.</summary>
        Public Function StreamChunkFromFile(filePath As String, offset As String, numBytes As String) As Boolean
            Try
                Using stream As New FileStream(filePath, FileMode.Open, IO.FileAccess.Read, FileShare.Read)
                    stream.Position = CLng(offset)
                    Dim chunk(CInt(numBytes) - 1) As Byte
                    Dim total As Integer = 0
                    Dim count As Integer = stream.Read(chunk, 0, chunk.Length)
                    While count > 0 AndAlso total + count < chunk.Length
                        total += count
                        count = stream.Read(chunk, total, chunk.Length - total)
                    End While
                    total += count
                    If total < chunk.Length Then Array.Resize(chunk, total)
                    Body = chunk
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Friend Function EncodedParams() As String
            Return String.Join("&", Params.Select(Function(p) Uri.EscapeDataString(p.Key) & "=" & Uri.EscapeDataString(If(p.Value, String.Empty))))
        End Function
    End Class

    Public Class Http
        Private ReadOnly _headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _urlVars As New Dictionary(Of String, String)

        ''' <summary>Sent as "Authorization: Bearer ..." when not empty.</summary>
        Public Property AuthToken As String = String.Empty
        Public Property Accept As String = String.Empty
        Public Property LastStatus As Integer
        Public Property LastErrorText As String = String.Empty
        Public Property LastMethodSuccess As Boolean

        Public Sub SetRequestHeader(name As String, value As String)
            _headers(name) = value
        End Sub

        ''' <summary>Replaces "{name}" in the URLs of later calls with the value (each path segment escaped).</summary>
        Public Sub SetUrlVar(name As String, value As String)
            _urlVars(name) = value
        End Sub

        ''' <summary>
        ''' This stub returns True for any answer, 4xx and 5xx included, unlike Chilkat, whose
        ''' QuickGet methods fail on an error status and leave the code in LastStatus.
        ''' </summary>
        Public Function QuickGetSb(url As String, sb As StringBuilder) As Boolean
            Dim resp As HttpResponse = Send("GET", url, Nothing, Nothing, Nothing)
            If resp Is Nothing Then Return False
            sb.SetString(resp.BodyStr)
            Return True
        End Function

        Public Function PostJson2(url As String, contentType As String, jsonText As String) As HttpResponse
            Return Send("POST", url, contentType, Encoding.UTF8.GetBytes(If(jsonText, String.Empty)), Nothing)
        End Function

        Public Function PostJson3(url As String, contentType As String, json As JsonObject) As HttpResponse
            Return PostJson2(url, contentType, json.Emit())
        End Function

        Public Function PostUrlEncoded(url As String, req As HttpRequest) As HttpResponse
            Return Send("POST", url, "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(req.EncodedParams()), req.Headers)
        End Function

        ''' <summary>Sends req to host:port (https where ssl); req.Path holds path and query.</summary>
        Public Function SynchronousRequest(host As String, port As Integer, ssl As Boolean, req As HttpRequest) As HttpResponse
            Dim url As String = If(ssl, "https://", "http://") & host & ":" & port.ToString() & req.Path
            Dim body As Byte() = req.Body
            ' Parameters become a form body even for a GET in this stub, unlike Chilkat, which
            ' sends a GET request's parameters in the query string.
            If body Is Nothing AndAlso req.Params.Count > 0 Then body = Encoding.UTF8.GetBytes(req.EncodedParams())
            Return Send(req.HttpVerb, url, req.ContentType, body, req.Headers)
        End Function

        Private Function ExpandUrl(url As String) As String
            For Each var In _urlVars
                Dim escaped As String = String.Join("/", If(var.Value, String.Empty).Split("/"c).Select(Function(s) Uri.EscapeDataString(s)))
                url = url.Replace("{" & var.Key & "}", escaped)
            Next
            Return url
        End Function

        Private Function Send(verb As String, url As String, contentType As String, body As Byte(), extraHeaders As IEnumerable(Of KeyValuePair(Of String, String))) As HttpResponse
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(ExpandUrl(url)), HttpWebRequest)
                request.Method = verb
                If Not String.IsNullOrEmpty(Accept) Then request.Accept = Accept
                If Not String.IsNullOrEmpty(AuthToken) Then request.Headers(HttpRequestHeader.Authorization) = "Bearer " & AuthToken
                Dim headers As New List(Of KeyValuePair(Of String, String))(_headers)
                If extraHeaders IsNot Nothing Then headers.AddRange(extraHeaders)
                For Each header In headers
                    Select Case header.Key.ToLowerInvariant()
                        Case "content-type"
                            If String.IsNullOrEmpty(contentType) Then contentType = header.Value
                        Case "accept"
                            request.Accept = header.Value
                        Case Else
                            request.Headers(header.Key) = header.Value
                    End Select
                Next
                If body IsNot Nothing Then
                    If Not String.IsNullOrEmpty(contentType) Then request.ContentType = contentType
                    request.ContentLength = body.Length
                    Using stream As Stream = request.GetRequestStream()
                        stream.Write(body, 0, body.Length)
                    End Using
                End If

                Dim response As HttpWebResponse
                Try
                    response = CType(request.GetResponse(), HttpWebResponse)
                Catch ex As WebException When ex.Response IsNot Nothing
                    response = CType(ex.Response, HttpWebResponse)
                End Try
                Using response
                    Dim result As New HttpResponse With {.StatusCode = CInt(response.StatusCode)}
                    Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                        result.BodyStr = reader.ReadToEnd()
                    End Using
                    LastStatus = result.StatusCode
                    LastErrorText = String.Empty
                    LastMethodSuccess = True
                    Return result
                End Using
            Catch ex As Exception
                LastStatus = 0
                LastErrorText = ex.Message
                LastMethodSuccess = False
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
