' Moves files out of a WebDAV folder into a local folder. CopyAndDeleteWebDavFiles asks
' ListFilesInDirectory for a PROPFIND listing and gets it back as the ResultMessages of an
' OperationalResult, one href per message. It then downloads each listed file and sends a DELETE
' for it. Progress and errors are collected in the returned result's messages instead of being
' thrown to the caller.
Imports pelvozo
Imports System.Net
Imports System.IO
Public Class WebdavFileHandler

    ''' <summary>
    ''' Copies files from one folder over webdav to the destination folder and deltes the files on the web dav
    ''' </summary>
    ''' <param name="webdavBasisUrl"></param>
    ''' <param name="WebdavClientFolderUrl"></param>
    ''' <param name="destinationFolder"></param>
    ''' <param name="webDavUser"></param>
    ''' <param name="webDavPassword"></param>
    ''' <returns></returns>
    Public Function CopyAndDeleteWebDavFiles(webdavBasisUrl As String, WebdavClientFolderUrl As String, destinationFolder As String, webDavUser As String, webDavPassword As String) As logging.OperationalResult(Of String)
        Dim result As New logging.OperationalResult(Of String)
        Try
            result.ResultMessages.Add("Start Copy and Delete WebDav")

            ' The loop body runs only once: Exit While at its end leaves it, and an empty listing
            ' returns early.
            While True
                Dim webdavUrl = webdavBasisUrl & "/" & WebdavClientFolderUrl

                ' Erstellen eines WebClient für die Dateioperationen
                Dim WebClient As New WebClient()
                WebClient.Credentials = New NetworkCredential(webDavUser, webDavPassword)
                result.ResultMessages.Add("WebdavFileHandler: Abholen der Dateien im Verzeichnis " & webdavUrl)
                ' A failed listing returns Nothing, so reading its messages here throws and
                ' control goes to the Catch below.
                Dim files() As String = ListFilesInDirectory(webdavUrl, webDavUser, webDavPassword).ResultMessages.ToArray
                ' An empty folder is reported as Success = False, not as a successful run with
                ' nothing to do.
                If files Is Nothing OrElse files.Length = 0 Then
                    result.ResultMessages.Add("WebdavFileHandler: Keine Dateien im Verzeichnis " & webdavUrl)
                    result.Success = False
                    Return result
                End If
                result.ResultMessages.Add("WebdavFileHandler: Anzahl Dateien im Verzeichnis: " & files.Count())
                For Each item In files
                    ' An href such as "/dav/in/a%2F..%2Fx.txt" gives "a%2F..%2Fx.txt" here.
                    ' Unescaping gives "a/../x.txt", and the second GetFileName reduces that to
                    ' "x.txt", so a decoded name cannot point outside destinationFolder.
                    Dim fileName As String = Path.GetFileName(item)
                    Dim localFileName As String = Path.GetFileName(Uri.UnescapeDataString(fileName))
                    If String.IsNullOrEmpty(localFileName) OrElse localFileName = "." OrElse localFileName = ".." Then
                        result.ResultMessages.Add("WebdavFileHandler: Ungültiger Dateiname " & fileName)
                        Continue For
                    End If
                    Dim localFilePath As String = Path.Combine(destinationFolder, localFileName)

                    ' Datei abrufen von WebDav
                    WebClient.DownloadFile(webdavUrl & "/" & fileName, localFilePath)

                    ' Log the copy process
                    result.ResultMessages.Add("WebdavFileHandler: Datei kopiert " & fileName)

                    ' The DELETE runs only after the download has returned, so a failed download
                    ' throws before the remote file is removed. Files handled before the failure
                    ' stay deleted remotely.
                    WebClient.UploadString(webdavUrl & "/" & fileName, "DELETE", "")
                    result.ResultMessages.Add("WebdavFileHandler: Datei gelöscht " & fileName)
                Next
                result.ResultMessages.Add("End Copy and Delete WebDav")
                Exit While
            End While

            result.Success = True

        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
            result.ResultMessages.Add("WebdavFileHandler: Fehler bei copyandDeleteWebDavFiles " & ex.Message)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns one message per non-folder href, or Nothing when the request or XML parsing fails.
    ''' </summary>
    Private Function ListFilesInDirectory(ByVal url As String, ByVal userName As String, ByVal password As String) As logging.OperationalResult(Of String)
        Dim result As New logging.OperationalResult(Of String)
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = "PROPFIND"
            ' With Depth 1 the server lists the folder itself and its direct children, not deeper
            ' levels.
            request.Headers.Add("Depth", "1")
            request.Credentials = New NetworkCredential(userName, password)


            ' A non-success HTTP status makes GetResponse throw, which ends in the Catch.
            Dim response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            Dim files As New List(Of String)()

            Using stream As Stream = response.GetResponseStream()
                If stream Is Nothing Then
                    Throw New Exception("Failed to retrieve response stream.")
                End If

                Dim xmlDoc As New Xml.XmlDocument()
                xmlDoc.Load(stream)

                Dim nsManager As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                nsManager.AddNamespace("d", "DAV:")

                ' Matches href elements in the DAV: namespace whatever prefix the server uses.
                Dim responses As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("href", "DAV:")

                For Each r As Xml.XmlNode In responses
                    Dim itemPath As String = r.InnerText
                    ' Hrefs ending in "/" are collections, meaning the folder itself and any
                    ' subfolders, and are skipped.
                    If Not itemPath.EndsWith("/") Then
                        files.Add(itemPath)
                    End If
                Next
            End Using
            For Each file In files
                result.ResultMessages.Add(file)
            Next
            result.Success = True
        Catch ex As Exception
            result.ResultMessage = "WebdavFileHandler: Fehler bei listFilesInDirectory"
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
            Return Nothing
        End Try
        Return result
    End Function
End Class
