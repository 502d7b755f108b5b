' Stand-in for Chilkat.SFtp, Chilkat.SFtpDir and Chilkat.SFtpFile (not served): SFTP handed on
' to SSH.NET. Connect only reaches the server; AuthenticatePw logs in; handles are strings.
Imports System.Net.Sockets
Imports Renci.SshNet

Namespace Chilkat
    Public Class SFtpFile
        ''' <summary>"dir", "regular", "symLink" or "other".</summary>
        Public Property FileType As String = String.Empty
        Public Property Filename As String = String.Empty
    End Class

    Public Class SFtpDir
        Friend ReadOnly Files As New List(Of SFtpFile)

        Public ReadOnly Property NumFilesAndDirs As Integer
            Get
                Return Files.Count
            End Get
        End Property

        Public Function GetFileObject(index As Integer) As SFtpFile
            Return Files(index)
        End Function
    End Class

    Public Class SFtp
        Private _host As String
        Private _port As Integer
        Private _client As SftpClient
        Private ReadOnly _files As New Dictionary(Of String, Stream)
        Private ReadOnly _dirs As New Dictionary(Of String, String)
        Private _nextHandle As Integer

        Public Property ConnectTimeoutMs As Integer = 30000
        Public Property IdleTimeoutMs As Integer = 30000
        Public Property LastErrorText As String = String.Empty
        Public Property LastStatusMessage As String = String.Empty
        Public Property LastMethodSuccess As Boolean

        Private Function Succeeded(message As String) As Boolean
            LastErrorText = String.Empty
            LastStatusMessage = message
            LastMethodSuccess = True
            Return True
        End Function

        Private Function Failed(message As String) As Boolean
            LastErrorText = message
            LastStatusMessage = message
            LastMethodSuccess = False
            Return False
        End Function

        ''' <summary>
        ''' Unlike Chilkat's Connect, which opens the SSH session and runs the key exchange, this
        ''' one only checks that a TCP connection to the host can be made within ConnectTimeoutMs,
        ''' then closes it; the SSH session is first opened in AuthenticatePw, so SSH-level errors
        ''' surface there.
        ''' </summary>
        Public Function Connect(hostname As String, port As Integer) As Boolean
            Try
                Using probe As New TcpClient()
                    If Not probe.ConnectAsync(hostname, port).Wait(ConnectTimeoutMs) Then Return Failed("Timed out connecting to " & hostname & ":" & port)
                End Using
                _host = hostname
                _port = port
                Return Succeeded("Connected to " & hostname & ":" & port)
            Catch ex As Exception
                Return Failed(If(ex.InnerException, ex).Message)
            End Try
        End Function

        Public Function AuthenticatePw(login As String, password As String) As Boolean
            If _host Is Nothing Then Return Failed("Not connected.")
            Try
                Dim client As New SftpClient(_host, _port, login, password)
                client.ConnectionInfo.Timeout = TimeSpan.FromMilliseconds(ConnectTimeoutMs)
                client.OperationTimeout = TimeSpan.FromMilliseconds(IdleTimeoutMs)
                client.Connect()
                _client = client
                Return Succeeded("Authenticated as " & login)
            Catch ex As Exception
                Return Failed(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Chilkat starts the SFTP subsystem here; this stub does no protocol work and only reports
        ''' whether AuthenticatePw left a connected client.
        ''' </summary>
        Public Function InitializeSftp() As Boolean
            If _client Is Nothing OrElse Not _client.IsConnected Then Return Failed("Not authenticated.")
            Return Succeeded("SFTP initialized")
        End Function

        Public Function CreateDir(path As String) As Boolean
            Try
                _client.CreateDirectory(path)
                Return Succeeded("Created " & path)
            Catch ex As Exception
                Return Failed(ex.Message)
            End Try
        End Function

        ''' <summary>-1 on error, 0 when missing, 1 regular file, 2 directory, 3 symbolic link, 4 other.</summary>
        Public Function FileExists(remotePath As String, followLinks As Boolean) As Integer
            ' followLinks is ignored in this stub, whereas Chilkat follows symbolic links when it
            ' is True and reports 3 only when it is False.
            Try
                If Not _client.Exists(remotePath) Then
                    Succeeded("Does not exist: " & remotePath)
                    Return 0
                End If
                Dim info = _client.Get(remotePath)
                Succeeded("Exists: " & remotePath)
                If info.IsRegularFile Then Return 1
                If info.IsDirectory Then Return 2
                If info.IsSymbolicLink Then Return 3
                Return 4
            Catch ex As Exception
                Failed(ex.Message)
                Return -1
            End Try
        End Function

        ''' <summary>access: readOnly, writeOnly, readWrite; createDisposition: createTruncate,
        ''' createNew, openOrCreate, openExisting, appendOrCreate. Returns a handle, or Nothing.</summary>
        Public Function OpenFile(remotePath As String, access As String, createDisposition As String) As String
            Try
                Dim mode As FileMode
                Select Case createDisposition
                    Case "createTruncate" : mode = FileMode.Create
                    Case "createNew" : mode = FileMode.CreateNew
                    Case "openOrCreate" : mode = FileMode.OpenOrCreate
                    Case "appendOrCreate" : mode = FileMode.Append
                    Case Else : mode = FileMode.Open
                End Select
                Dim fileAccess As IO.FileAccess
                Select Case access
                    Case "writeOnly" : fileAccess = IO.FileAccess.Write
                    Case "readWrite" : fileAccess = IO.FileAccess.ReadWrite
                    Case Else : fileAccess = IO.FileAccess.Read
                End Select
                Dim stream As Stream = _client.Open(remotePath, mode, fileAccess)
                Dim handle As String = NewHandle()
                _files(handle) = stream
                Succeeded("Opened " & remotePath)
                Return handle
            Catch ex As Exception
                Failed(ex.Message)
                Return Nothing
            End Try
        End Function

        Public Function OpenDir(remotePath As String) As String
            Try
                If Not _client.Exists(remotePath) OrElse Not _client.Get(remotePath).IsDirectory Then
                    Failed("No such directory: " & remotePath)
                    Return Nothing
                End If
                Dim handle As String = NewHandle()
                _dirs(handle) = remotePath
                Succeeded("Opened " & remotePath)
                Return handle
            Catch ex As Exception
                Failed(ex.Message)
                Return Nothing
            End Try
        End Function

        Public Function ReadDir(handle As String) As SFtpDir
            Try
                Dim listing As New SFtpDir()
                For Each entry In _client.ListDirectory(_dirs(handle))
                    If entry.Name = "." OrElse entry.Name = ".." Then Continue For
                    Dim kind As String = If(entry.IsDirectory, "dir", If(entry.IsRegularFile, "regular", If(entry.IsSymbolicLink, "symLink", "other")))
                    listing.Files.Add(New SFtpFile With {.Filename = entry.Name, .FileType = kind})
                Next
                Succeeded("Read " & listing.Files.Count & " entries")
                Return listing
            Catch ex As Exception
                Failed(ex.Message)
                Return Nothing
            End Try
        End Function

        Public Function WriteFileBd(handle As String, bd As BinData) As Boolean
            Try
                Dim data As Byte() = bd.GetBytes()
                _files(handle).Write(data, 0, data.Length)
                Return Succeeded("Wrote " & data.Length & " bytes")
            Catch ex As Exception
                Return Failed(ex.Message)
            End Try
        End Function

        Public Function CloseHandle(handle As String) As Boolean
            If handle IsNot Nothing AndAlso _files.ContainsKey(handle) Then
                Try
                    _files(handle).Dispose()
                Catch ex As Exception
                    _files.Remove(handle)
                    Return Failed(ex.Message)
                End Try
                _files.Remove(handle)
                Return Succeeded("Closed")
            End If
            If handle IsNot Nothing AndAlso _dirs.Remove(handle) Then Return Succeeded("Closed")
            Return Failed("Invalid handle.")
        End Function

        Private Function NewHandle() As String
            _nextHandle += 1
            Return _nextHandle.ToString("X8")
        End Function
    End Class
End Namespace
