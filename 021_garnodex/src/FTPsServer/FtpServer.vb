' Wraps FTP-over-SSL operations on one server: checking that a folder or file exists, creating a
' folder, uploading a local file with an optional delete and rename beforehand, and listing
' top-level directories. The constructor stores a user name, password and base URI. Every method
' builds its own FtpWebRequest by appending a caller path to that URI. Apart from those values and
' FoderFtpUri, nothing is shared between calls. Most failures are reported through the returned
' OperationalResult rather than thrown, with Success, HasError and the exception fields filled in.
Imports System.Net
Imports System.IO
Imports pelvozo.logging

Namespace FTPsServer
Public Class FtpServer
    ''' <summary>
    ''' The credentials are wrapped in a new NetworkCredential for each request. _uri is joined to
    ''' caller paths with no separator, so it must end in "/" unless the paths passed in begin with
    ''' one.
    ''' </summary>
    Private _userName As String
    Private _passWord As String
    Private _uri As String
    ''' <summary>
    ''' Holds the unprefixed path given to the latest CreateFoldersWithChildren call. It is set
    ''' before the request is sent, so it changes even when creation fails.
    ''' </summary>
    Public Property FoderFtpUri As String
    Public Sub New(userName As String, passWord As String, uri As String)
        _userName = userName
        _passWord = passWord
        _uri = uri
    End Sub

    ''' <summary>
    ''' A folder counts as present when a PWD request aimed at _uri plus path gets any response. Any
    ''' exception from that request is taken as absence, and its full text goes into ResultMessage.
    ''' </summary>
    Public Function FolderExist(path As String) As OperationalResult(Of String)
        Dim opr As New OperationalResult(Of String)
        Try
            ' path is rebound to the full URI here, so the success message names the prefixed form
            ' rather than the argument as passed.
            path = String.Format("{0}{1}", _uri, path)
            Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(path), FtpWebRequest)
            ftpRequest.EnableSsl = True
            ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)
            ' KeepAlive False closes the control connection after this single check instead of
            ' leaving it open for reuse.
            ftpRequest.KeepAlive = False
            ftpRequest.UseBinary = True
            ftpRequest.UsePassive = True
            ftpRequest.Method = WebRequestMethods.Ftp.PrintWorkingDirectory
            Try
                Using response As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse)
                    response.Close()
                    ftpRequest = Nothing
                    opr.HasError = False
                    opr.ResultMessage = String.Format("Folder {0} exists", path)
                    opr.Success = True
                    opr.Result = True
                End Using
            Catch ex As Exception
                opr.HasException = True
                opr.Exception = ex
                opr.HasError = True
                opr.ResultMessage = ex.ToString
                opr.Success = False
                opr.Result = False
            End Try
        Catch ex As WebException
            opr.HasException = True
            opr.Exception = ex
            opr.HasError = True
            opr.ResultMessage = ex.ToString
            opr.Success = False
            opr.Result = False
        End Try
        Return opr
    End Function

    ''' <summary>
    ''' Sends one MKD request for _uri plus _path, and the While loop exits after its first pass. On
    ''' success Result carries the full URI; on a WebException it carries an empty string.
    ''' Exceptions of any other type propagate to the caller.
    ''' </summary>
    Public Function CreateFoldersWithChildren(_path As String) As OperationalResult(Of String)
        Dim repath As String
        Try
            repath = String.Format("{0}{1}", _uri, _path)
            While True
                FoderFtpUri = _path
                Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(repath), FtpWebRequest)
                ftpRequest.EnableSsl = True
                ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)
                ftpRequest.Method = WebRequestMethods.Ftp.MakeDirectory
                Dim response As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse)
                Exit While
            End While

            Return New OperationalResult(Of String) With {
                .HasError = False,
                .ResultMessage = String.Format("Folder {0} created successfully", _path),
                .Success = True,
                .Result = repath
            }
        Catch ex As WebException
            Return New OperationalResult(Of String) With {
                .HasError = True,
                .ResultMessage = ex.ToString,
                .Success = False,
                .Result = String.Empty,
                .Exception = ex,
                .HasException = True,
                .ExceptionMessage = ex.Message
            }
        End Try

    End Function

    ''' <summary>
    ''' Uses SIZE on _uri, ftpFolder, "/" and fileName, so folder "in" and file "a.txt" query the
    ''' base plus "in/a.txt". Any WebException, including a refused login or a network failure,
    ''' yields Result False with the "doesn't exist" message.
    ''' </summary>
    Public Function FileExist(fileName As String, ftpFolder As String) As OperationalResult(Of String)
        Dim opr As New OperationalResult(Of String)

        ' The request is built outside the Try, so a malformed URI throws to the caller instead of
        ' being reported in the result.
        Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(String.Format("{0}{1}/{2}", _uri, ftpFolder, fileName)), FtpWebRequest)
        ftpRequest.EnableSsl = True
        ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)
        ftpRequest.KeepAlive = True
        ftpRequest.UseBinary = True
        ftpRequest.Method = WebRequestMethods.Ftp.GetFileSize
        Try
            Dim ftpResponse As FtpWebResponse = CType(ftpRequest.GetResponse, FtpWebResponse)
            opr.Result = True
            opr.HasError = False
            opr.Success = True
            opr.ResultMessage = String.Format("File: {0} exists!", fileName)
        Catch ex As WebException
            opr.Result = False
            opr.HasError = True
            opr.Success = False
            opr.ResultMessage = String.Format("File name: {0} doesn't exist", fileName)
            opr.Exception = ex
            opr.HasException = True
            opr.ExceptionMessage = ex.ToString
        End Try
        Return opr
    End Function
    ''' <summary>
    ''' ftpFolder must name the complete remote file, since every step targets _uri plus ftpFolder.
    ''' The steps run in a fixed order: optional DELETE, then optional RENAME to newName, then STOR
    ''' of the local file. A failure in delete or rename reaches the outer catch and skips the
    ''' upload.
    ''' </summary>
    Public Function UploadFile(filePath As String, ftpFolder As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As OperationalResult(Of String)
        Dim opr As New OperationalResult(Of String)
        Try
            Dim ftpUploadFolder As String = String.Format("{0}{1}", _uri, ftpFolder)

            If delete Then
                Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(ftpUploadFolder), FtpWebRequest)
                ftpRequest.EnableSsl = True
                ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile
                ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)
                Using objFtpWebResponse As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse)
                End Using
            End If
            ''rename file
            If Not String.IsNullOrEmpty(newName) Then
                Dim currentFileLocation As String = String.Format("{0}{1}", _uri, ftpFolder)
                Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(ftpUploadFolder), FtpWebRequest)
                ftpRequest.EnableSsl = True
                ftpRequest.Method = WebRequestMethods.Ftp.Rename
                ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)

                ftpRequest.RenameTo = newName

                Using objFtpWebResponse As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse)
                End Using
            End If

            ''upload file to ftp folder
            Try
                Dim newFileLocation As String = String.Format("{0}{1}", _uri, ftpFolder)
                Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(ftpUploadFolder), FtpWebRequest)
                ftpRequest.EnableSsl = True
                ftpRequest.Method = WebRequestMethods.Ftp.UploadFile
                ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)
                ' The whole local file is read into memory and written in a single Write call. An
                ' IOException here is not a WebException, so it falls through to the outer
                ' handler.
                Dim fileData As Byte() = File.ReadAllBytes(filePath)
                Dim ftpRequestStream As Stream = ftpRequest.GetRequestStream
                ftpRequestStream.Write(fileData, 0, fileData.Length)
                ftpRequestStream.Close()
                ftpRequestStream.Dispose()
                ' On success only Success is set; Result and ResultMessage keep their defaults.
                opr.Success = True
            Catch ex As WebException
                opr.Result = False
                opr.HasError = True
                opr.Success = False
                opr.ResultMessage = ex.Message
                opr.Exception = ex
                opr.HasException = True
                opr.ExceptionMessage = ex.ToString
                Return opr
            End Try

        Catch ex As Exception
            opr.Result = False
            opr.HasError = True
            opr.Success = False
            opr.ResultMessage = ex.Message
            opr.Exception = ex
            opr.HasException = True
            opr.ExceptionMessage = ex.ToString
            Return opr
        End Try
        Return opr


    End Function
    ''' <summary>
    ''' Lists the base URI with LIST, which returns detail lines. It keeps the last space-separated
    ''' token of each line whose first token contains "d".
    ''' </summary>
    Public Function GetRootFolders() As OperationalResult(Of String)
        Dim opr As New OperationalResult(Of String)
        Try
            Dim folders As String
            Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(String.Format("{0}", _uri)), FtpWebRequest)
            ftpRequest.EnableSsl = True
            ftpRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            ftpRequest.Credentials = New NetworkCredential(_userName, _passWord)

            Dim ftpResponse As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse)
            Dim dataStream As Stream = ftpResponse.GetResponseStream()
            Dim sr As StreamReader = New StreamReader(dataStream)

            folders = sr.ReadToEnd()
            sr.Close()
            ftpResponse.Close()

            Dim directories As List(Of String)

            If Not String.IsNullOrEmpty(folders) Then
                ' Lines are split on CRLF with empty ones dropped. A line starting "drwxr-xr-x"
                ' and ending "reports" adds "reports", while a line starting "-rw-r--r--" is
                ' skipped. A name containing spaces contributes only its last word.
                directories = folders.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
                For Each dir As String In directories
                    Dim line As String() = dir.Split(New Char() {" "c})
                    If line(0).Contains("d") Then
                        opr.ResultList.Add(line(line.Length - 1))
                    End If

                Next
            End If
            ' On failure Success stays at its default and HasError is not set; only the exception
            ' fields record the problem.
            opr.Success = True
        Catch ex As Exception
            opr.HasException = True
            opr.ExceptionMessage = ex.Message
            opr.Exception = ex
        End Try
        Return opr
    End Function
End Class
End Namespace
