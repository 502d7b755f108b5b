' Runs a small HTTP server on a free loopback port that answers the token request and the Graph
' site, drive and item requests used by the SharePoint Graph tests. The constructor creates the
' temporary Root folder, picks a port, starts the listener and hands the request loop to a
' background task. Serve takes one request at a time and passes it to Handle, which maps URL paths
' onto files and folders under Root. Item ids encode the item's path relative to Root, and PATCH
' decodes that id to find the file. Dispose closes the listener, which ends the loop.
Imports System.Net.Sockets
Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' A small stand-in for Microsoft's sign-in and Graph endpoints on 127.0.0.1 for the tests of
''' SharePointOnlineOAuth2: client credentials give a token (secret "secret" only); one site
''' with one drive "Documents" whose items live in a temporary folder.
''' </summary>
Public NotInheritable Class GraphStandIn
    Implements IDisposable

    Private Const Token As String = "graph-token"
    Private ReadOnly _listener As New HttpListener()
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), UniqueName("graph"))
    Public ReadOnly BaseUrl As String

    Public Sub New()
        Directory.CreateDirectory(Root)
        ' Binding to port 0 lets the system choose a free port; the probe is stopped again so that
        ' HttpListener can take that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        BaseUrl = "http://127.0.0.1:" & port
        _listener.Prefixes.Add(BaseUrl & "/")
        _listener.Start()
        Task.Run(AddressOf Serve)
    End Sub

    Private Sub Serve()
        ' GetContext throws once Dispose has closed the listener, and the Catch then ends the loop
        ' quietly.
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim status As Integer = 200
            Dim body As String
            Try
                ' Handle sets the status through its ByRef argument; any exception becomes a 500
                ' with the exception message as the body.
                body = Handle(context.Request, status)
            Catch ex As Exception
                status = 500
                body = ex.Message
            End Try
            ' The If expression turns a Nothing body into an empty string, so GetBytes always
            ' receives a string.
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(body, String.Empty))
            context.Response.StatusCode = status
            context.Response.ContentType = "application/json"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End While
    End Sub

    Private Function Item(relative As String) As String
        Dim full As String = Path.Combine(Root, relative)
        ' The id is the relative path encoded as UTF-8 Base64, with '/' swapped for '_' so it fits
        ' into one URL segment; only directories get a "folder" property, and that property is how
        ' callers tell folders from files.
        Dim json As New JObject From {{"id", Convert.ToBase64String(Encoding.UTF8.GetBytes(relative)).Replace("/"c, "_"c)}, {"name", Path.GetFileName(relative)}, {"webUrl", ""}}
        If Directory.Exists(full) Then json("folder") = New JObject()
        Return json.ToString()
    End Function

    Private Function Handle(request As HttpListenerRequest, ByRef status As Integer) As String
        Dim rawPath As String = request.RawUrl.Split("?"c)(0)
        Dim requestPath As String = Uri.UnescapeDataString(rawPath)
        Dim content As String = New StreamReader(request.InputStream).ReadToEnd()
        If requestPath.EndsWith("/oauth2/v2.0/token") Then
            ' The form body is split into key/value pairs; a pair without '=' or a repeated key
            ' throws, and the client then gets a 500.
            Dim form = content.Split("&"c).Select(Function(p) p.Split("="c)).ToDictionary(Function(p) p(0), Function(p) Uri.UnescapeDataString(p(1)))
            If form("grant_type") <> "client_credentials" OrElse form("client_secret") <> "secret" Then status = 401 : Return "{""error"":""invalid_client""}"
            Return "{""access_token"":""" & Token & """,""token_type"":""Bearer"",""expires_in"":3600}"
        End If
        ' Every request other than the token request must carry exactly the issued bearer token,
        ' otherwise it gets a 401.
        If request.Headers("Authorization") <> "Bearer " & Token Then status = 401 : Return "{""error"":{""code"":""InvalidAuthenticationToken""}}"
        ' The drives check must come before the bare site check, because both paths start with
        ' /v1.0/sites/.
        If requestPath.StartsWith("/v1.0/sites/") AndAlso requestPath.EndsWith("/drives") Then Return "{""value"":[{""id"":""drive-1"",""name"":""Documents""}]}"
        If requestPath.StartsWith("/v1.0/sites/") Then Return "{""id"":""site-1""}"
        If requestPath.StartsWith("/v1.0/drives/drive-1/items/") AndAlso request.HttpMethod = "PATCH" Then
            ' 27 is the length of "/v1.0/drives/drive-1/items/", so the remainder is the item id;
            ' undoing the '_' swap and the Base64 gives the relative path. The rename keeps the
            ' parent folder and replaces only the file name.
            Dim relative As String = Encoding.UTF8.GetString(Convert.FromBase64String(requestPath.Substring(27).Replace("_"c, "/"c)))
            Dim renamed As String = Path.Combine(Path.GetDirectoryName(relative), JObject.Parse(content)("name").ToString())
            IO.File.Move(Path.Combine(Root, relative), Path.Combine(Root, renamed))
            Return Item(renamed)
        End If
        ' /v1.0/drives/drive-1/root[:/path[:[/children|/content]]] or /root/children
        Dim rest As String = requestPath.Substring("/v1.0/drives/drive-1/root".Length)
        Dim action As String = String.Empty
        ' ":/children" and ":/content" are tested before "/children" and ":", so the longer suffix
        ' wins, and only the first match is stripped; the example ends as ":/in/2024" and then,
        ' after the trims, as "in/2024".
        For Each suffix In {":/children", ":/content", "/children", ":"}
            If rest.EndsWith(suffix) Then rest = rest.Substring(0, rest.Length - suffix.Length) : action = suffix : Exit For
        Next
        Dim relativePath As String = rest.TrimStart(":"c).Trim("/"c)
        Dim full As String = Path.Combine(Root, relativePath)
        Select Case request.HttpMethod
            Case "POST"
                ' POST creates a child folder, named in the JSON body, under the addressed path;
                ' for the root, relativePath is empty and the new folder lands directly in Root.
                Dim created As String = Path.Combine(relativePath, JObject.Parse(content)("name").ToString()).TrimStart("/"c)
                Directory.CreateDirectory(Path.Combine(Root, created))
                status = 201
                Return Item(created)
            Case "PUT"
                ' PUT stores the request body as text and replaces any existing file; if the
                ' parent folder is missing, WriteAllText throws and the client gets a 500.
                IO.File.WriteAllText(full, content)
                status = 201
                Return Item(relativePath)
            Case "DELETE"
                ' File.Delete does not throw when the file is absent, so DELETE on a missing file
                ' still answers 204.
                IO.File.Delete(full)
                status = 204
                Return String.Empty
            Case Else
                ' Any other method, such as GET, is a lookup that returns a 404 with itemNotFound
                ' unless a file or folder exists at the path.
                If Not IO.File.Exists(full) AndAlso Not Directory.Exists(full) Then status = 404 : Return "{""error"":{""code"":""itemNotFound""}}"
                Return Item(relativePath)
        End Select
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub
End Class
