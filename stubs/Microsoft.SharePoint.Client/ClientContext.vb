' Stand-in for the SharePoint client object model (Microsoft.SharePoint.Client, CSOM; not served).
' A site is a WebDAV folder on a plain HTTP server at the caller's site URL: its sub-folders are
' the document libraries, folders and files are WebDAV collections and resources. As in CSOM,
' Load and the changes only queue work; ExecuteQuery sends it (HTTP Basic with the context's
' credentials) and throws ServerException on a refusal.
Imports System.Linq.Expressions

Namespace Microsoft.SharePoint.Client
    Public Class ClientContext
        Implements IDisposable

        Private Shared ReadOnly DavNs As XNamespace = "DAV:"
        Private ReadOnly _pending As New List(Of Action)
        Friend ReadOnly SiteUri As Uri

        Public Property Credentials As ICredentials
        Public ReadOnly Property Web As Web

        Public Sub New(webFullUrl As String)
            SiteUri = New Uri(webFullUrl.TrimEnd("/"c) & "/")
            Web = New Web(Me)
        End Sub

        ''' <summary>Server-relative path of the site (no trailing slash).</summary>
        Friend ReadOnly Property SitePath As String
            Get
                Return Uri.UnescapeDataString(SiteUri.AbsolutePath).TrimEnd("/"c)
            End Get
        End Property

        ''' <summary>
        ''' The retrieval expressions are ignored: ExecuteQuery reads the whole object, where CSOM
        ''' loads just the properties they name.
        ''' </summary>
        Public Sub Load(Of T)(clientObject As T, ParamArray retrievals() As Expression(Of Func(Of T, Object)))
            Dim target As ClientObject = TryCast(clientObject, ClientObject)
            If target IsNot Nothing Then Queue(AddressOf target.Fetch)
        End Sub

        ''' <summary>Fills the site's lists at ExecuteQuery; the query is read when it is enumerated.</summary>
        Public Function LoadQuery(Of T)(clientObjects As IQueryable(Of T)) As IEnumerable(Of T)
            Queue(AddressOf Web.Lists.Fetch)
            Return clientObjects
        End Function

        Public Sub ExecuteQuery()
            Dim work As List(Of Action) = _pending.ToList()
            _pending.Clear()
            For Each action In work
                action()
            Next
        End Sub

        Friend Sub Queue(action As Action)
            _pending.Add(action)
        End Sub

        ''' <summary>Turns a server-relative (or site-relative) URL into a clean server-relative path.</summary>
        Friend Function ServerPath(url As String) As String
            Dim path As String = If(url, String.Empty).Replace("\"c, "/"c)
            If Not path.StartsWith("/") Then path = SitePath & "/" & path
            Return "/" & String.Join("/", path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries))
        End Function

        Friend Function Send(method As String, path As String, Optional body As Byte() = Nothing, Optional headers As IDictionary(Of String, String) = Nothing) As XDocument
            Dim address As New Uri(SiteUri, String.Join("/", path.Split("/"c).Select(Function(s) Uri.EscapeDataString(s))))
            Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
            request.Method = method
            Dim credential As NetworkCredential = Credentials?.GetCredential(address, "Basic")
            If credential IsNot Nothing Then
                request.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(credential.UserName & ":" & credential.Password))
            End If
            If headers IsNot Nothing Then
                For Each header In headers
                    request.Headers(header.Key) = header.Value
                Next
            End If
            If body IsNot Nothing Then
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
                Dim status As Integer = CInt(response.StatusCode)
                If status = 404 OrElse status = 409 Then Throw New ServerException("File Not Found: " & path, "System.IO.FileNotFoundException")
                If status = 401 OrElse status = 403 Then Throw New ServerException("Access denied: " & path, "System.UnauthorizedAccessException")
                If status = 405 AndAlso method = "MKCOL" Then Return Nothing
                If status = 412 Then Throw New ServerException("A file with the name " & path & " already exists.", "Microsoft.SharePoint.SPException")
                If status >= 300 Then Throw New ServerException("The server answered " & status & " to " & method & " " & path, "Microsoft.SharePoint.SPException")
                If status <> 207 Then Return Nothing
                Using stream As Stream = response.GetResponseStream()
                    Return XDocument.Load(stream)
                End Using
            End Using
        End Function

        ''' <summary>PROPFIND: the entries (server path, is collection); with depth 1 without the folder itself.</summary>
        Friend Function List(path As String, depth As Integer) As List(Of KeyValuePair(Of String, Boolean))
            Dim answer As XDocument = Send("PROPFIND", path, Nothing, New Dictionary(Of String, String) From {{"Depth", depth.ToString()}})
            Dim entries As New List(Of KeyValuePair(Of String, Boolean))
            For Each item In answer.Descendants(DavNs + "response")
                Dim href As String = Uri.UnescapeDataString(New Uri(SiteUri, item.Element(DavNs + "href").Value).AbsolutePath).TrimEnd("/"c)
                Dim isCollection As Boolean = item.Descendants(DavNs + "collection").Any()
                If depth > 0 AndAlso String.Equals(href, path.TrimEnd("/"c), StringComparison.Ordinal) Then Continue For
                entries.Add(New KeyValuePair(Of String, Boolean)(href, isCollection))
            Next
            Return entries
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _pending.Clear()
        End Sub
    End Class

    Public Class ServerException
        Inherits Exception

        Public ReadOnly Property ServerErrorTypeName As String

        Public Sub New(message As String, serverErrorTypeName As String)
            MyBase.New(message)
            Me.ServerErrorTypeName = serverErrorTypeName
        End Sub
    End Class

    Public Class SharePointOnlineCredentials
        Implements ICredentials

        Private ReadOnly _credential As NetworkCredential

        Public Sub New(username As String, password As Security.SecureString)
            _credential = New NetworkCredential(username, password)
        End Sub

        Public Function GetCredential(uri As Uri, authType As String) As NetworkCredential Implements ICredentials.GetCredential
            Return _credential
        End Function
    End Class
End Namespace
