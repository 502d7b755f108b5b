' Wraps FTP operations against one server whose base URI and credentials are fixed by the
' constructor: checking whether a folder or file exists, creating a folder, uploading a local file
' (optionally after a delete and a rename), and listing directories at the root. Each method
' builds a fresh FtpWebRequest from the base URI plus a relative path and attaches a new
' NetworkCredential built from the stored user name and password. Results come back as
' OperationalResult objects with success, error and exception fields set. Which exception types
' become results differs per method. No connection is kept between calls, and FoderFtpUri is the
' only state that changes after construction.
Imports pelvozo.logging
Imports System.IO
Imports System.Net

Namespace FtpServer
Public Class FtpServer

    ''' <summary>
    ''' Read by every method to build the NetworkCredential for each request.
    ''' </summary>
    Private _ftpUserName As String
    Private _ftpPass As String
    Private _ftpUri As String

    ''' <summary>
    ''' Set only by CreateFoldersWithChildren, to the relative path it was given, not to the full
    ''' URL.
    ''' </summary>
    Public Property FoderFtpUri As String

    Public Sub New(ByVal userName As String, ByVal passWord As String, ByVal uri As String)
        _ftpUserName = userName
        _ftpPass = passWord
        _ftpUri = uri
    End Sub

    ''' <summary>
    ''' Probes a folder by asking the server for its timestamp. Success means the command returned a
    ''' response. Any failure, including an unreachable server, yields Result False, so False does
    ''' not by itself mean the folder is missing.
    ''' </summary>
    Public Function FolderExist(ByVal path As String) As OperationalResult(Of Boolean)


        Try
            Dim request As FtpWebRequest

            path = String.Format("{0}/{1}", _ftpUri, path)

            request = DirectCast(System.Net.WebRequest.Create(path), FtpWebRequest)
            request.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)
            ' Closes the control connection after this single command instead of leaving it open
            ' for reuse.
            request.KeepAlive = False
            request.UseBinary = True
            request.UsePassive = True
            request.Method = WebRequestMethods.Ftp.GetDateTimestamp

            ' Errors from sending the command are handled here as any Exception; the outer
            ' WebException handler only sees failures raised while setting up the request.
            Try
                Using response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)
                    response.Close()
                    request = Nothing

                    Return New OperationalResult(Of Boolean) With {
                        .HasError = False,
                        .ResultMessage = String.Format("Folder exists {0}", path),
                        .Success = True,
                        .Result = True
                        }
                End Using

            Catch ex As Exception

                Return New OperationalResult(Of Boolean) With {
                    .HasException = True,
                    .Exception = ex,
                    .HasError = True,
                    .ResultMessage = ex.ToString(),
                    .Success = False,
                    .Result = False
                    }

            End Try


        Catch ex As Net.WebException


            Return New OperationalResult(Of Boolean) With {
                .HasException = True,
                .Exception = ex,
                .HasError = True,
                .ResultMessage = ex.ToString(),
                .Success = False,
                .Result = False
                }

        End Try

    End Function

    ''' <summary>
    ''' Sends one MakeDirectory command for the whole path and returns the full folder URL in
    ''' Result.
    ''' </summary>
    Public Function CreateFoldersWithChildren(ByVal path As String) As OperationalResult(Of String)
        Try

            Dim folderUrl As String = String.Format("{0}/{1}", _ftpUri, path)

            ' Assigned before the request, so the property changes even when creation then fails.
            FoderFtpUri = path

            Dim request As FtpWebRequest = DirectCast(WebRequest.Create(folderUrl), FtpWebRequest)
            request.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)
            request.Method = WebRequestMethods.Ftp.MakeDirectory
            Dim responseone As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

            Return New OperationalResult(Of String) With {.HasError = False, .ResultMessage = String.Format("folder created {0}", path), .Success = True, .Result = folderUrl}

        Catch ex As Net.WebException

            Return New OperationalResult(Of String) With {
                .HasError = True,
                .ResultMessage = ex.ToString(),
                .Success = False,
                .Result = String.Empty,
                .Exception = ex,
                .HasException = True,
                .ExceptionMessage = ex.Message
                }
        End Try


    End Function

    ''' <summary>
    ''' Tests existence by requesting the file size at base/folder/file. Any WebException is
    ''' reported as "does NOT exist".
    ''' </summary>
    Public Function FileExist(ByVal fileName As String, ByVal ftpFolder As String) As OperationalResult(Of Boolean)
        ' Built outside the Try, so an exception from creating the request is not caught here.
        Dim request As FtpWebRequest = DirectCast(System.Net.WebRequest.Create(String.Format("{0}/{1}/{2}", _ftpUri, ftpFolder, fileName)), FtpWebRequest)
        request.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)
        request.KeepAlive = True
        request.UseBinary = True
        request.Method = WebRequestMethods.Ftp.GetFileSize
        Try

            Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

            Return New OperationalResult(Of Boolean) With {.Result = True, .HasError = False, .Success = True, .ResultMessage = String.Format("File does exists {0}", fileName)}

        Catch ex As WebException

            Return New OperationalResult(Of Boolean) With {.Result = False, .HasError = True, .Success = False, .ResultMessage = String.Format("File does NOT exists {0}", fileName), .Exception = ex, .HasException = True, .ExceptionMessage = ex.ToString()}

        End Try

    End Function
    ''' <summary>
    ''' upload file , if the delete is true, the inputed file name will be deleted
    ''' </summary>
    Public Function UploadFile(ByVal filePath As String, ByVal ftpFolder As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As OperationalResult(Of Boolean)


        Try
            Dim folderPath As String = String.Format("{0}/{1}", _ftpUri, ftpFolder)


            ' Runs in this order: optional delete, optional rename to newName, then the upload,
            ' all against the same folderPath URL. A failure in the delete or the rename skips the
            ' upload.
            If delete Then

                Dim newrequest As FtpWebRequest = DirectCast(WebRequest.Create(folderPath), FtpWebRequest)

                newrequest.Method = WebRequestMethods.Ftp.DeleteFile

                newrequest.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)

                ' The Using block only sends the command and disposes the response; its status is
                ' not checked.
                Using responsep As FtpWebResponse = DirectCast(newrequest.GetResponse(), FtpWebResponse)

                End Using
            End If

            If Not String.IsNullOrEmpty(newName) Then

                'rename
                Dim newrequest As FtpWebRequest = DirectCast(WebRequest.Create(folderPath), FtpWebRequest)

                newrequest.Method = WebRequestMethods.Ftp.Rename

                newrequest.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)

                newrequest.RenameTo = newName

                Using responseoo As FtpWebResponse = DirectCast(newrequest.GetResponse(), FtpWebResponse)

                End Using

            End If

            ' The inner handler covers WebException from the upload. The outer handler catches
            ' everything else, including delete or rename failures and errors reading the local
            ' file.
            Try

                Dim request As FtpWebRequest = DirectCast(WebRequest.Create(folderPath), FtpWebRequest)

                request.Method = WebRequestMethods.Ftp.UploadFile

                request.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)

                ' The whole local file is read into memory before the request stream is opened, so
                ' a missing file fails before anything is sent.
                Dim fileBytes As Byte() = File.ReadAllBytes(filePath)
                Dim newstream As Stream = request.GetRequestStream()
                newstream.Write(fileBytes, 0, fileBytes.Length)
                newstream.Close()
                newstream.Dispose()

                Return New OperationalResult(Of Boolean) With {
                    .Result = True,
                    .HasError = False,
                    .Success = True,
                    .ResultMessage = String.Format("File uploaded {0}", filePath)
                    }

            Catch ex As WebException
                Return New OperationalResult(Of Boolean) With {
                    .Result = False,
                    .HasError = True,
                    .Success = False,
                    .ResultMessage = ex.Message,
                    .Exception = ex,
                    .HasException = True,
                    .ExceptionMessage = ex.ToString()
                    }
            End Try


        Catch ex As Exception
            Return New OperationalResult(Of Boolean) With {
                .Result = False,
                .HasError = True,
                .Success = False,
                .ResultMessage = ex.Message,
                .Exception = ex,
                .HasException = True,
                .ExceptionMessage = ex.ToString()
                }
        End Try


    End Function


    ''' <summary>
    ''' reads the root folder listing and returns the names of the directories
    ''' </summary>
    Public Function GetRootFolders() As OperationalResult(Of String)

        Dim rootFolders As New OperationalResult(Of String)

        Try

            Dim request As FtpWebRequest = DirectCast(WebRequest.Create(String.Format("{0}/", _ftpUri)), FtpWebRequest)

            request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            request.Credentials = New NetworkCredential(_ftpUserName, _ftpPass)

            Dim response As FtpWebResponse = DirectCast(request.GetResponse(), FtpWebResponse)

            Dim responseStream As Stream = response.GetResponseStream()

            Dim readerweb As New StreamReader(responseStream)

            ' The full listing is read as one string before the reader and response are closed.
            Dim RootElement As String = readerweb.ReadToEnd()


            readerweb.Close()
            response.Close()

            If Not String.IsNullOrEmpty(RootElement) Then
                ' Splitting on both CRLF and LF handles either line ending, and empty entries are
                ' dropped.
                Dim RootElementarray As List(Of String) = RootElement.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()


                For Each parameterstring As String In RootElementarray
                    ' Each line is split on single spaces. Runs of spaces therefore produce empty
                    ' tokens, but the first and last tokens are still the permission field and the
                    ' name.
                    Dim directories = parameterstring.Split(" "c)

                    ' Treats a line as a directory when its first token contains "d"; for
                    ' "drwxr-xr-x 2 u g 4096 docs" the name "docs" is taken from the last token.
                    If directories(0).Contains("d") Then

                        rootFolders.ResultList.Add(directories(directories.Length - 1))
                    End If
                Next
            End If


            rootFolders.Success = True

        Catch ex As Exception
            rootFolders.HasException = True
            rootFolders.ExceptionMessage = ex.Message
            rootFolders.Exception = ex
        End Try


        Return rootFolders
    End Function


End Class

End Namespace
