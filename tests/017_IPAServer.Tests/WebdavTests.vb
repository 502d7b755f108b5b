' Tests WebdavFileHandler.CopyAndDeleteWebDavFiles against DavFolder, a small HTTP server on the
' loopback interface that keeps its files in a dictionary. Each test starts its own DavFolder and
' calls the handler with the server's base URL plus "/dav" and the folder "in". It then checks the
' handler's result and the server's dictionary. In Finally it stops the listener, which ends the
' background serving thread. The serving thread and the test share Files: the server guards its
' access with SyncLock, and the test reads it only after the handler has returned.
Imports System.Net
Imports System.Threading

' WebDAV intake (ProcessWebdavFolders → WebdavFileHandler): each file of the folder is fetched into
' the watch folder and deleted on the server. The test's own WebDAV folder listens on 127.0.0.1.
Public Class WebdavTests

    ' A WebDAV folder /dav/in holding files in memory: PROPFIND (Depth 1), GET, DELETE.
    Private Class DavFolder
        Private ReadOnly _listener As New HttpListener()
        Public ReadOnly Files As New Dictionary(Of String, String)
        Public ReadOnly Deleted As New List(Of String)
        Public ReadOnly BaseUrl As String

        Public Sub New()
            ' Binding a TcpListener to port 0 lets the OS choose a free port, which is read and
            ' released so HttpListener can take it.
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            BaseUrl = "http://127.0.0.1:" & port
            _listener.Prefixes.Add(BaseUrl & "/")
            _listener.Start()
            ' A background thread cannot keep the test process alive if Stop is never reached.
            Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Sub Serve()
            ' Handles one request at a time until the listener closes. Once Stop closes the
            ' listener, GetContext throws, and the Catch ends the thread.
            While _listener.IsListening
                Dim ctx As HttpListenerContext
                Try
                    ctx = _listener.GetContext()
                Catch
                    Return
                End Try
                ' The item name is the path after /dav/in, unescaped and without its leading
                ' slash. A request for /dav/in/scan%201.pdf therefore reads the key "scan 1.pdf".
                Dim name = Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath.Substring("/dav/in".Length).TrimStart("/"c))
                Dim body As String = ""
                SyncLock Files
                    Select Case ctx.Request.HttpMethod
                        Case "PROPFIND"
                            ' Answers 207 Multi-Status with one href for the collection itself and
                            ' one escaped href per file. The Depth header is not read, so the
                            ' listing is always one level deep.
                            ctx.Response.StatusCode = 207
                            body = "<?xml version=""1.0""?><d:multistatus xmlns:d=""DAV:""><d:response><d:href>/dav/in/</d:href></d:response>" &
                                   String.Concat(Files.Keys.Select(Function(k) "<d:response><d:href>/dav/in/" & Uri.EscapeDataString(k) & "</d:href></d:response>")) &
                                   "</d:multistatus>"
                        Case "GET"
                            ' An unknown name gets 404 with an empty body.
                            If Files.ContainsKey(name) Then body = Files(name) Else ctx.Response.StatusCode = 404
                        Case "DELETE"
                            ' DELETE records the name even when it was not in Files, and answers
                            ' 204 No Content.
                            Files.Remove(name)
                            Deleted.Add(name)
                            ctx.Response.StatusCode = 204
                    End Select
                End SyncLock
                ' The status stays 200 when no case set one. An empty body writes nothing before
                ' the response is closed.
                Dim bytes = System.Text.Encoding.UTF8.GetBytes(body)
                If bytes.Length > 0 Then ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                ctx.Response.Close()
            End While
        End Sub

        Public Sub [Stop]()
            _listener.Close()
        End Sub
    End Class

    <Fact>
    Public Sub Files_of_the_webdav_folder_are_fetched_and_deleted_there()
        Dim dav As New DavFolder()
        dav.Files("scan 1.pdf") = "%PDF-1.4 first"
        dav.Files("scan2.pdf") = "%PDF-1.4 second"
        Dim dest = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dest)
        Try
            ' The handler is given the /dav root and the folder "in" separately; together they
            ' match the /dav/in prefix that Serve strips.
            Dim r = New WebdavFileHandler().CopyAndDeleteWebDavFiles(dav.BaseUrl & "/dav", "in", dest, "user", "pass")

            Assert.True(r.Success, String.Join(" | ", r.ResultMessages))
            Assert.Equal("%PDF-1.4 first", File.ReadAllText(Path.Combine(dest, "scan 1.pdf")))
            Assert.Equal("%PDF-1.4 second", File.ReadAllText(Path.Combine(dest, "scan2.pdf")))
            ' Every fetched file must also have been deleted on the server, which leaves its
            ' dictionary empty.
            Assert.Empty(dav.Files)
        Finally
            dav.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub An_empty_webdav_folder_reports_no_files()
        Dim dav As New DavFolder()
        Try
            Dim r = New WebdavFileHandler().CopyAndDeleteWebDavFiles(dav.BaseUrl & "/dav", "in", Path.GetTempPath(), "user", "pass")
            ' An empty folder counts as no success but not as an error: Success is False while
            ' HasException stays False.
            Assert.False(r.Success)
            Assert.False(r.HasException)
        Finally
            dav.Stop()
        End Try
    End Sub
End Class
