' Uploads one local file to a WebDAV folder with an HTTP PUT and reports the outcome in an
' OperationalResult(Of String). The optional port is inserted after the host, the file name is
' appended to the folder URL, and the file is streamed to the request in 1 KB reads. Success
' requires every byte to be written and a 201 Created reply; any exception is captured in the
' result instead of being rethrown.
Option Strict On
Imports pelvozo.logging
Imports System.IO
Imports System.Net
Imports System.Net.Security

Namespace Webdav
    Public Class Webdav
        Public Shared Function WriteToWebdav(FileToUpload As String, ByVal url As String, port As String, ByVal username As String, ByVal password As String) As OperationalResult(Of String)
            Dim results As New OperationalResult(Of String)

            Dim currentStep As String = "Détermination du Fichier.."
            Try
                ' The size is read first; a missing file throws here and lands in the Catch block.
                Dim FileSize As Long = My.Computer.FileSystem.GetFileInfo(FileToUpload).Length

                Dim request As HttpWebRequest
                Dim requestStream As Stream
                Dim fileStream As FileStream
                Dim buffer() As Byte
                Dim nBytesRead As Int32
                Dim totalBytesWritten As Int64
                Dim statusCode As HttpStatusCode

                If port <> "" Then
                    Dim uri As Uri = New Uri(url)
                    Dim host As String = uri.Host
                    url = url.Replace(host, host & ":" & port)
                End If
                ' Prepare Web request
                url = url.TrimEnd("/"c) & "/" & Path.GetFileName(FileToUpload)
                ' Trailing slashes were trimmed before appending, so "…/dav/" plus "a.txt" gives
                ' "…/dav/a.txt".
                request = CType(System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)
                request.Credentials = New NetworkCredential(username, password)
                request.Method = "PUT"
                request.ContentLength = FileSize
                request.SendChunked = True
                request.Headers.Add("Accept-Language: fr")
                request.AllowWriteStreamBuffering = True

                requestStream = request.GetRequestStream()

                fileStream = New FileStream(FileToUpload, FileMode.Open, FileAccess.Read)

                ReDim buffer(1023)
                nBytesRead = 0
                totalBytesWritten = 0

                Do
                    ' Fill the buffer until the end of it or the end of the file
                    nBytesRead = fileStream.Read(buffer, 0, buffer.Length)

                    ' If the end of the file was not reached
                    If nBytesRead > 0 Then
                        ' This counter is compared against FileSize after the reply, so a short
                        ' read shows up as a failure.
                        totalBytesWritten += nBytesRead
                        requestStream.Write(buffer, 0, nBytesRead)
                    End If

                Loop Until nBytesRead = 0

                ' The request body has to be closed before GetResponse is called.
                requestStream.Close()
                requestStream.Dispose()
                requestStream = Nothing

                fileStream.Close()
                fileStream.Dispose()
                fileStream = Nothing

                Dim response As HttpWebResponse
                ' A 4xx or 5xx status makes GetResponse throw a WebException, which is reported
                ' through the Catch block.
                response = CType(request.GetResponse(), HttpWebResponse)
                statusCode = response.StatusCode
                response.Close()

                ' Only 201 counts as success, so a 200 or 204 reply is reported as a failure.
                If totalBytesWritten = FileSize AndAlso statusCode = HttpStatusCode.Created Then
                    results.ResultMessage = "Ecriture de la dropbox WEBDAV avec succ" & ChrW(232) & "s"
                    results.Success = True
                    results.HasError = False
                Else
                    results.ResultMessage = "Ecriture de la dropbox WEBDAV sans succ" & ChrW(232) & "s"
                    results.Success = False
                    results.HasError = True
                End If
            Catch ex As Exception
                results.ResultMessage = "ERREUR à l'étape:" & vbCrLf & currentStep & vbCrLf & ex.Message
                results.HasException = True
                results.Exception = ex
                results.ExceptionMessage = ex.Message
            End Try
            Return results
        End Function

    End Class
End Namespace
