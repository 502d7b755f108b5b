' Moves every file in a WebDAV folder to a local folder, logging each step as a message on an
' OperationalResult. CopyAndDeleteWebDavFiles builds the folder URL and asks GetDavListing for the
' folder's contents, which come back as the listing result's ResultMessages. It then downloads
' each entry and, once that download succeeds, sends a second request through UploadString that
' the code logs as removing the file from the server.
Imports System.Net
Imports System.Xml
Imports pelvozo.logging

Public Class WebdavFileHandler

    Public Function CopyAndDeleteWebDavFiles(webdavBasisUrl As String, WebdavClientFolderUrl As String, destinationFolder As String, webDavUser As String, webDavPassword As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            result.ResultMessages.Add("Copy And Delete WebDav Files starting (Tocco)")
            ' The condition is always true; the body leaves through Exit While or Return, so it
            ' runs exactly once.
            While 100 > -39
                Dim webdavUrl As String = webdavBasisUrl & My.ObfuscatedStrings.WpCzadfum_gQjCyotEdffWB35YD & WebdavClientFolderUrl

                Dim myClient As New Net.WebClient()

                Dim webDavCredentials As New Net.NetworkCredential(webDavUser, webDavPassword)

                myClient.Credentials = webDavCredentials
                result.ResultMessages.Add("Read files in folder: " & webdavUrl)
                ' GetDavListing returns Nothing when its request fails, and the ?. turns that into
                ' a Nothing array instead of an exception.
                Dim files = GetDavListing(webdavUrl, webDavUser, webDavPassword)?.ResultMessages.ToArray()

                ' A failed listing and an empty folder give the same outcome: Success is False,
                ' with no exception fields set.
                If files Is Nothing OrElse files.Length = 0 Then
                    result.ResultMessages.Add("No files in folder: " & webdavUrl)
                    result.Success = False
                    Return result
                Else
                    result.ResultMessages.Add("Found Files: " & files.Count)

                    For Each filePath As String In files
                        ' Proceed with usage of 'files'
                        Dim fileName As String = IO.Path.GetFileName(filePath)

                        ' Define the local destination path for the file

                        Dim localFileName As String = IO.Path.GetFileName(Uri.UnescapeDataString(fileName))
                        ' The href is unescaped and then cut to its last segment again, so an
                        ' encoded separator cannot add a directory part. Rejecting empty, "." and
                        ' ".." keeps the combined path a file directly inside destinationFolder.
                        If String.IsNullOrEmpty(localFileName) OrElse localFileName = "." OrElse localFileName = ".." Then
                            ' The Catch below ends the whole run. Files handled before this one
                            ' stay downloaded and removed, and later files are not touched.
                            Throw New Exception("Invalid file name: " & fileName)
                        End If

                        ' The local name is unescaped, but the download and removal URLs below
                        ' reuse the still-escaped fileName taken from the href.
                        Dim localDestinationPath As String = IO.Path.Combine(destinationFolder, localFileName)

                        ' Download the file from the WebDAV server

                        myClient.DownloadFile(webdavUrl & My.ObfuscatedStrings.WpCzadfum_gQjCyotEdffWB35YD & fileName, localDestinationPath)

                        ' DownloadFile throws on failure, so the removal request below is only
                        ' sent for a file that has already been saved locally.
                        result.ResultMessages.Add("File Downloaded: " & fileName)

                        'Delete 
                        myClient.UploadString(webdavUrl & My.ObfuscatedStrings.WpCzadfum_gQjCyotEdffWB35YD & fileName, My.ObfuscatedStrings.HQqHV8gCQzheUyQ0c9yOcAo1kF1N, "")
                        result.ResultMessages.Add("File Removed from Webdav: " & fileName)


                    Next

                    result.ResultMessages.Add("Delete complete.")

                End If

                Exit While
            End While
            result.Success = True


        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
            result.ResultMessages.Add("Exception: " & ex.Message)
        End Try
        Return result
    End Function

    Private Function GetDavListing(url As String, username As String, password As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            Dim req As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            req.Method = "PROPFIND"
            ' A Depth of 1 lists the folder and its direct children only, so files in subfolders
            ' are not returned.
            req.Headers.Add("Depth", "1")

            ' Add credentials

            req.Credentials = New NetworkCredential(username, password)

            ' Get the response

            Using res As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)

                ' Parse the response

                Dim ret As New List(Of String)()


                Using st As IO.Stream = res.GetResponseStream()

                    If st Is Nothing Then Throw New Exception("No response stream.")


                    ' Parse the response as XML

                    Dim xd As New XmlDocument()


                    xd.Load(st)


                    ' Set a namespace manager

                    Dim xn As New XmlNamespaceManager(xd.NameTable)

                    xn.AddNamespace("D", "DAV:")

                    ' Each response in the multistatus body carries one DAV: href, and this
                    ' collects them at any depth of the document.
                    Dim nl As XmlNodeList = xd.GetElementsByTagName("href", "DAV:")


                    For Each n As XmlNode In nl

                        ' Collection hrefs end in "/", which also drops the requested folder's own
                        ' entry from the list.
                        Dim fn As String = n.InnerText
                        'Ignore Folder
                        If fn.EndsWith("/") Then Continue For
                        ret.Add(fn)

                    Next

                End Using

                For Each item In ret
                    result.ResultMessages.Add(item)

                Next
                result.Success = True

            End Using
        Catch ex As Exception
            result.ResultMessage = "Error"
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
            ' Callers get Nothing instead of this result, and CopyAndDeleteWebDavFiles reports
            ' that as an empty folder.
            Return Nothing
        End Try
        Return result
    End Function

End Class
