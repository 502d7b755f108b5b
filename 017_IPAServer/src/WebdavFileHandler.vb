' Moves files from a WebDAV folder into a local folder, deleting each remote file once it has been
' downloaded. The public method asks the private listing method for file hrefs through a PROPFIND
' request, then checks each derived local path against the destination folder before downloading
' and deleting the file. Progress, skips and errors are reported as text in an OperationalResult.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports pelvozo.logging
Imports System.Xml

Public Class WebdavFileHandler
    ''' <summary>
    ''' The remote folder URL is webdavBasisUrl and WebdavClientFolderUrl joined with "/". An
    ''' exception stops the remaining files, but files already handled stay downloaded and deleted.
    ''' </summary>
    Public Function CopyAndDeleteWebDavFiles(webdavBasisUrl As String, WebdavClientFolderUrl As String, destinationFolder As String, webDavUser As String, webDavPassword As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)()

        Try
            result.ResultMessages.Add("Start CopyAndDeleteWebDavFiles")

            While -10 < -1
                ' Construct the full URL for the client folder
                Dim folderUrl As String = webdavBasisUrl & "/" & WebdavClientFolderUrl

                ' Create a WebClient instance
                Dim webClient As New WebClient()
                webClient.Credentials = New NetworkCredential(webDavUser, webDavPassword)

                ' Get list of files in the WebDAV folder
                result.ResultMessages.Add("Start CopyAndDeleteWebDavFiles" & folderUrl)
                ' The listing method returns hrefs in ResultMessages, and it adds none when it
                ' fails, so a failed listing shows up here as an empty array.
                Dim listOfFiles = GetListOfFilesInFolder(folderUrl, webDavUser, webDavPassword).ResultMessages.ToArray()

                ' An empty folder is reported as failure, with Success False, and not as a
                ' successful run.
                If listOfFiles Is Nothing OrElse listOfFiles.Length = 0 Then
                    result.ResultMessages.Add("No files found in WebDav folder: " & folderUrl)
                    result.Success = False
                    Return result
                End If

                result.ResultMessages.Add("Files Found " & listOfFiles.Count)

                ' Download each file to the destination folder, then delete it on WebDAV
                For Each file In listOfFiles
                    ' An href is usually a full path, so only its last segment is kept. It stays
                    ' URL-escaped because it is reused to build the download and delete URLs.
                    Dim fileName As String = Path.GetFileName(file)
                    ' Unescaping can expose separators, so the name is trimmed again: "a%2Fb.txt"
                    ' becomes "a/b.txt", then "b.txt".
                    Dim localFileName As String = Path.GetFileName(Uri.UnescapeDataString(fileName))
                    Dim destinationFilePath As String = Path.Combine(destinationFolder, localFileName)

                    ' Names that would resolve outside destinationFolder are recorded and left on
                    ' the server without being downloaded or deleted.
                    If Not IsInsideFolder(destinationFolder, destinationFilePath) Then
                        result.ResultMessages.Add("Skipped File: " & fileName)
                        Continue For
                    End If

                    ' Download the file from WebDAV
                    webClient.DownloadFile(folderUrl & "/" & fileName, destinationFilePath)
                    result.ResultMessages.Add("Downloaded File: " & fileName)

                    ' Delete the file from WebDAV (upload an empty string as a workaround to delete)
                    webClient.UploadString(folderUrl & "/" & fileName, "DELETE", "")
                    ' The delete is only attempted after DownloadFile has returned without an
                    ' exception.
                    result.ResultMessages.Add("Deleted File: " & fileName)
                Next

                result.ResultMessages.Add("Finished CopyAndDeleteWebDavFiles")
                Exit While
            End While
            result.Success = True
        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
            result.ResultMessages.Add("Exception in CopyAndDeleteWebDavFiles " & ex.Message)
        End Try

        Return result
    End Function

    Private Function IsInsideFolder(folder As String, filePath As String) As Boolean
        ' Normalises the base to a full path ending in exactly one separator. An empty folder
        ' means the current directory.
        Dim baseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(filePath)
        ' For a base of "C:\out", "C:\out\x.txt" passes. "C:\out" itself fails the length test,
        ' and "C:\outer\x" fails the prefix test. Case is ignored.
        Return fullPath.Length > baseFull.Length AndAlso fullPath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function GetListOfFilesInFolder(folderUrl As String, webDavUser As String, webDavPassword As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)()

        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(folderUrl), HttpWebRequest)
            request.Method = "PROPFIND" ' WebDAV command to list files in a directory
            request.Headers.Add("Depth", "1") ' Retrieve immediate children only
            request.Credentials = New NetworkCredential(webDavUser, webDavPassword)

            Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim fileNames As List(Of String) = New List(Of String)()

            Using stream As Stream = response.GetResponseStream()
                If stream Is Nothing Then
                    Throw New Exception("Response stream is null")
                End If

                Dim xmlDoc As New XmlDocument()
                ' With no resolver, loading does not fetch external DTDs or entities named in the
                ' response.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(stream)

                Dim nsmgr As New XmlNamespaceManager(xmlDoc.NameTable)
                nsmgr.AddNamespace("d", "DAV:")

                ' Parse the XML and add file names to the list
                Dim nodes As XmlNodeList = xmlDoc.GetElementsByTagName("href", "DAV:")

                ' Every DAV href in the multistatus is matched, including the one for the folder
                ' itself.
                For Each Node As XmlNode In nodes
                    Dim filePath As String = Node.InnerText

                    ' Skip directories (they typically end with a '/')
                    If Not filePath.EndsWith("/") Then
                        ' Hrefs are stored as the server sent them, still URL-escaped and often as
                        ' absolute paths.
                        fileNames.Add(filePath)
                    End If
                Next
            End Using

            For Each name As String In fileNames
                result.ResultMessages.Add(name)
            Next
            result.Success = True
        Catch ex As Exception
            result.ResultMessage = "href"
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function
End Class
