' Stand-in for the DotNetBox Dropbox client library (not served; Dropbox cannot be reached here).
' The Dropbox space is a WebDAV folder on a plain HTTP server whose base URL is the setting
' DOTNETBOX_ENDPOINT (environment variable, e.g. http://127.0.0.1:8089/dropbox); the access
' token goes with every request as a bearer token. Paths are Dropbox paths ("/a/b", "" = root).
' As on Dropbox, creating an existing folder, uploading onto an existing file and moving onto
' an existing item are refused.

Namespace DotNetBox
    Public Class Metadata
        Public Property Name As String = String.Empty
        Public Property PathDisplay As String = String.Empty
        Public Property IsFolder As Boolean
    End Class

    ''' <summary>
    ''' Id is set to the cleaned folder path, so it changes when the folder is moved or renamed.
    ''' Dropbox instead gives each item an opaque id that stays the same across moves and renames.
    ''' </summary>
    Public Class FolderMetadata
        Inherits Metadata

        ''' <summary>The folder's path stands as its id.</summary>
        Public Property Id As String
    End Class

    Public Class ListFolderResult
        Public Property Entries As Metadata()
    End Class

    Public Class DropboxException
        Inherits Exception

        Public ReadOnly Property StatusCode As Integer

        Public Sub New(message As String, statusCode As Integer)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub
    End Class

    Public Class DropboxClient
        Private Shared ReadOnly DavNs As XNamespace = "DAV:"
        Private ReadOnly _accessToken As String

        Public ReadOnly Property Files As DropboxFiles

        Public Sub New(accessToken As String)
            _accessToken = accessToken
            Files = New DropboxFiles(Me)
        End Sub

        Public Function CheckConnection() As Task(Of Boolean)
            Return Task.Run(Function()
                                Try
                                    Return Stat("") IsNot Nothing
                                Catch ex As Exception
                                    Return False
                                End Try
                            End Function)
        End Function

        Friend Shared Function Clean(path As String) As String
            Dim parts = If(path, String.Empty).Replace("\"c, "/"c).Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Return If(parts.Length = 0, String.Empty, "/" & String.Join("/", parts))
        End Function

        Friend Function Address(path As String) As Uri
            Dim endpoint As String = Environment.GetEnvironmentVariable("DOTNETBOX_ENDPOINT")
            If String.IsNullOrEmpty(endpoint) Then Throw New DropboxException("No Dropbox endpoint is set (DOTNETBOX_ENDPOINT).", 0)
            Return New Uri(endpoint.TrimEnd("/"c) & String.Join("/", Clean(path).Split("/"c).Select(Function(s) Uri.EscapeDataString(s))))
        End Function

        ''' <summary>Sends one request; returns the status (2xx) and the answer, throws DropboxException otherwise.</summary>
        Friend Function Send(method As String, path As String, Optional body As Byte() = Nothing, Optional headers As IDictionary(Of String, String) = Nothing) As Tuple(Of Integer, XDocument)
            Dim request As HttpWebRequest = CType(WebRequest.Create(Address(path)), HttpWebRequest)
            request.Method = method
            request.Headers(HttpRequestHeader.Authorization) = "Bearer " & _accessToken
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
                If status >= 300 Then Throw New DropboxException(method & " " & Clean(path) & ": " & status & " " & response.StatusDescription, status)
                If status <> 207 Then Return Tuple.Create(status, CType(Nothing, XDocument))
                Using stream As Stream = response.GetResponseStream()
                    Return Tuple.Create(status, XDocument.Load(stream))
                End Using
            End Using
        End Function

        ''' <summary>The entries of a folder (depth 1) or the item itself (depth 0); Nothing where it is missing.</summary>
        Friend Function List(path As String, depth As Integer) As List(Of Metadata)
            Dim answer As Tuple(Of Integer, XDocument)
            Try
                answer = Send("PROPFIND", path, Nothing, New Dictionary(Of String, String) From {{"Depth", depth.ToString()}})
            Catch ex As DropboxException When ex.StatusCode = 404
                Return Nothing
            End Try
            Dim self As String = Address(path).AbsolutePath.TrimEnd("/"c)
            Dim root As String = Address("").AbsolutePath.TrimEnd("/"c)
            Dim entries As New List(Of Metadata)
            For Each item In answer.Item2.Descendants(DavNs + "response")
                Dim href As String = New Uri(Address(""), item.Element(DavNs + "href").Value).AbsolutePath.TrimEnd("/"c)
                If depth > 0 AndAlso href = self Then Continue For
                Dim itemPath As String = Uri.UnescapeDataString(href.Substring(Math.Min(root.Length, href.Length)))
                entries.Add(New Metadata With {
                    .Name = itemPath.Substring(itemPath.LastIndexOf("/"c) + 1),
                    .PathDisplay = itemPath,
                    .IsFolder = item.Descendants(DavNs + "collection").Any()
                })
            Next
            Return entries
        End Function

        ''' <summary>Creates each missing folder along path.</summary>
        Friend Sub EnsureFolders(path As String)
            Dim current As String = String.Empty
            For Each part In Clean(path).Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
                current &= "/" & part
                If Stat(current) Is Nothing Then Send("MKCOL", current & "/")
            Next
        End Sub

        Friend Function Stat(path As String) As Metadata
            Return List(path, 0)?.FirstOrDefault()
        End Function
    End Class

    Public Class DropboxFiles
        Private ReadOnly _client As DropboxClient

        Friend Sub New(client As DropboxClient)
            _client = client
        End Sub

        Public Function ListFolder(path As String) As Task(Of ListFolderResult)
            Return Task.Run(Function()
                                Dim entries As List(Of Metadata) = _client.List(path, 1)
                                If entries Is Nothing Then Throw New DropboxException("path/not_found: " & DropboxClient.Clean(path), 409)
                                Return New ListFolderResult With {.Entries = entries.ToArray()}
                            End Function)
        End Function

        Public Function FolderExists(path As String) As Task(Of Boolean)
            Return Task.Run(Function()
                                Dim item As Metadata = _client.Stat(path)
                                Return item IsNot Nothing AndAlso item.IsFolder
                            End Function)
        End Function

        Public Function FileExists(path As String) As Task(Of Boolean)
            Return Task.Run(Function()
                                Dim item As Metadata = _client.Stat(path)
                                Return item IsNot Nothing AndAlso Not item.IsFolder
                            End Function)
        End Function

        ''' <summary>Creates the folder and any missing parents; an existing folder is refused.</summary>
        Public Function CreateFolder(path As String) As Task(Of FolderMetadata)
            Return Task.Run(Function()
                                Dim target As String = DropboxClient.Clean(path)
                                If target.Length = 0 OrElse _client.Stat(target) IsNot Nothing Then Throw New DropboxException("path/conflict/folder: " & target, 409)
                                _client.EnsureFolders(target)
                                Return New FolderMetadata With {.Id = target, .Name = target.Substring(target.LastIndexOf("/"c) + 1), .PathDisplay = target, .IsFolder = True}
                            End Function)
        End Function

        ''' <summary>Moves a file or folder; an existing target is refused.</summary>
        Public Function Move(fromPath As String, toPath As String) As Task(Of Metadata)
            Return Task.Run(Function()
                                Dim headers As New Dictionary(Of String, String) From {
                                    {"Destination", _client.Address(toPath).AbsoluteUri},
                                    {"Overwrite", "F"}
                                }
                                _client.Send("MOVE", fromPath, Nothing, headers)
                                Return _client.Stat(toPath)
                            End Function)
        End Function

        Public Function Delete(path As String) As Task(Of Metadata)
            Return Task.Run(Function()
                                Dim item As Metadata = _client.Stat(path)
                                If item Is Nothing Then Throw New DropboxException("path_lookup/not_found: " & DropboxClient.Clean(path), 409)
                                _client.Send("DELETE", path)
                                Return item
                            End Function)
        End Function

        ''' <summary>Uploads a local file, creating missing folders; an existing file at remotePath is refused.</summary>
        Public Function Upload(localPath As String, remotePath As String) As Task(Of Metadata)
            Return Task.Run(Function()
                                Dim content As Byte() = IO.File.ReadAllBytes(localPath)
                                Dim target As String = DropboxClient.Clean(remotePath)
                                _client.EnsureFolders(target.Substring(0, Math.Max(0, target.LastIndexOf("/"c))))
                                _client.Send("PUT", remotePath, content, New Dictionary(Of String, String) From {{"If-None-Match", "*"}})
                                Return _client.Stat(remotePath)
                            End Function)
        End Function
    End Class
End Namespace
