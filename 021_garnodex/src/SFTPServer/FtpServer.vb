' Performs the same kinds of operations over SFTP through the Chilkat library: creating a
' directory, checking whether a file exists, uploading a local file in blocks, and listing
' directories at the server root. The constructor stores the credentials and a host string and
' unlocks the Chilkat bundle. Each method opens its own SFtp session and runs Connect,
' AuthenticatePw and InitializeSftp in that order before any file call. The first step that fails
' copies LastErrorText into ResultMessage and ResultMessages, sets HasError and returns early.
' Sessions are never shared, so every call pays the full connect and login cost.
Imports pelvozo.logging
Namespace SFTPServer
    Public Class FtpServer
        ''' <summary>
        ''' _uri holds a host name, optionally followed by a colon and a port, rather than a URL.
        ''' Each method parses it the same way before connecting.
        ''' </summary>
        Private _userName As String
        Private _passWord As String
        Private _uri As String
        Public Sub New(userName As String, passWord As String, uri As String)
            _userName = userName
            _passWord = passWord
            _uri = uri
            ' Construction does not depend on the unlock result. Later Chilkat calls report
            ' through their own success flags and LastErrorText.
            Dim glob As New Chilkat.Global
            Dim success As Boolean = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
            If (success = True) Then
                Dim status As Integer = glob.UnlockStatus
            End If
        End Sub
        ''' <summary>
        ''' Creates a single remote directory with CreateDir after normalising the path. On success
        ''' it adds LastStatusMessage to ResultMessages.
        ''' </summary>
        Public Function CreateFoldersWithChildren(_path As String) As OperationalResult(Of String)
            Dim opr As New OperationalResult(Of String)

            ' One leading "/" is removed and backslashes become forward slashes, so "/in\out"
            ' becomes "in/out".
            If _path.StartsWith("/") Then
                _path = _path.Substring(1)
            End If

            If _path.Contains("\") Then
                _path = _path.Replace("\", "/")
            End If

            Dim sftp As Chilkat.SFtp = New Chilkat.SFtp
            Dim connected As Boolean
            ' Both timeouts are 15 seconds here, longer than the values used in UploadFile and
            ' GetRootFolders.
            sftp.ConnectTimeoutMs = 15000
            sftp.IdleTimeoutMs = 15000
            Dim hostname As String = _uri            '  Connect to an SSH server:
            Dim port As Integer = 22
            ' An _uri of "myhost:2222" gives host "myhost" and port 2222; without a colon, port 22
            ' is used. Only the first two colon-separated parts are read, and a non-numeric port
            ' makes CInt throw an exception that is not caught here.
            If hostname.Contains(":") Then
                Dim vals As String() = hostname.Split(":")
                hostname = vals(0).Trim()
                port = CInt(vals(1).Trim())
            End If

            connected = sftp.Connect(hostname, port)
            ' Every failure branch puts the same LastErrorText into both ResultMessage and
            ' ResultMessages and leaves Success False.
            If (connected <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            '  Authenticate with the SSH server.  Chilkat SFTP supports
            '  both password-based authenication as well as public-key
            '  authentication.  This example uses password authentication.
            Dim success As Boolean = sftp.AuthenticatePw(_userName, _passWord)
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If
            ' InitializeSftp starts the SFTP subsystem on the authenticated SSH connection, and
            ' the later directory and file calls depend on it having succeeded.
            success = sftp.InitializeSftp()
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If


            ' CreateDir receives the normalised path unchanged, and any failure returns through
            ' the same error branch.
            success = sftp.CreateDir(_path)

            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If
            opr.Success = True
            ' After a success, ResultMessages holds the status text rather than error text.
            opr.ResultMessages.Add(sftp.LastStatusMessage)
            Return opr
        End Function

        ''' <summary>
        ''' Joins ftpFolder and fileName into a remote path and asks Chilkat for its status with
        ''' details. No timeouts are set here, so the library defaults apply.
        ''' </summary>
        Public Function FileExists(fileName As String, ftpFolder As String) As OperationalResult(Of String)
            Dim opr As New OperationalResult(Of String)
            ' Separators are first turned into backslashes so the join below tests one character,
            ' then all turned back to "/". For example, "/in/out" and "a.txt" become "\in\out",
            ' then "\in\out\a.txt", then "/in/out/a.txt". A leading "/" survives, but a leading
            ' "\" is stripped, so "\in" with "a.txt" ends as "in/a.txt".
            If ftpFolder.StartsWith("\") Then
                ftpFolder = ftpFolder.Substring(1)
            End If

            If ftpFolder.Contains("/") Then
                ftpFolder = ftpFolder.Replace("/", "\")
            End If


            Dim sftp As Chilkat.SFtp = New Chilkat.SFtp
            Dim connected As Boolean

            Dim hostname As String = _uri            '  Connect to an SSH server:
            Dim port As Integer = 22
            If hostname.Contains(":") Then
                Dim vals As String() = hostname.Split(":")
                hostname = vals(0).Trim()
                port = CInt(vals(1).Trim())
            End If

            connected = sftp.Connect(hostname, port)
            If (connected <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            '  Authenticate with the SSH server.  Chilkat SFTP supports
            '  both password-based authenication as well as public-key
            '  authentication.  This example uses password authentication.
            Dim success As Boolean = sftp.AuthenticatePw(_userName, _passWord)
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            success = sftp.InitializeSftp()
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            Dim bIncludeDetails As Boolean = True
            Dim existingRemoteDir As String = ""
            ' A trailing separator is not doubled: "in\" and "in" both give "in\a.txt" with
            ' "a.txt".
            If ftpFolder.EndsWith("\") Then
                existingRemoteDir = ftpFolder & fileName
            Else
                existingRemoteDir = ftpFolder & "\" & fileName
            End If


            existingRemoteDir = existingRemoteDir.Replace("\", "/")
            Dim status As Integer = sftp.FileExists(existingRemoteDir, bIncludeDetails)
            ' Only a negative status counts as failure. Every other value reaches the success
            ' branch, so callers must read Result, not Success, to tell the non-negative cases
            ' apart.
            If (status < 0) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If
            opr.ResultMessages.Add("File exist:  " & CStr(status))
            opr.Success = True
            opr.Result = status
            opr.ResultMessages.Add(sftp.LastStatusMessage)
            Return opr
        End Function
        ''' <summary>
        ''' Writes the local file _filepath to the remote path given in ftpFolder, which names the
        ''' file itself. OpenFile uses writeOnly with createTruncate, and the data is sent in
        ''' blocks. The final CloseHandle result decides Success.
        ''' </summary>
        Public Function UploadFile(_filepath As String, ftpFolder As String, Optional delete As Boolean = False, Optional newName As String = Nothing) As OperationalResult(Of String)
            Dim opr As New OperationalResult(Of String)
            ' Normalised like CreateFoldersWithChildren: one leading "/" is removed and
            ' backslashes are turned into "/".
            If ftpFolder.StartsWith("/") Then
                ftpFolder = ftpFolder.Substring(1)
            End If

            If ftpFolder.Contains("\") Then
                ftpFolder = ftpFolder.Replace("\", "/")
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' First connect to an SSH server.
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim sftp As New Chilkat.SFtp
            Dim connected As Boolean

            '  Set some timeouts, in milliseconds:
            sftp.ConnectTimeoutMs = 5000
            ' Connecting may take up to 5 seconds and an idle transfer up to 10 seconds before
            ' Chilkat gives up.
            sftp.IdleTimeoutMs = 10000

            Dim hostname As String = _uri            '  Connect to an SSH server:
            Dim port As Integer = 22
            If hostname.Contains(":") Then
                Dim vals As String() = hostname.Split(":")
                hostname = vals(0).Trim()
                port = CInt(vals(1).Trim())
            End If

            connected = sftp.Connect(hostname, port)
            If (connected <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            '  Authenticate with the SSH server.  Chilkat SFTP supports
            '  both password-based authenication as well as public-key
            '  authentication.  This example uses password authentication.
            Dim success As Boolean = sftp.AuthenticatePw(_userName, _passWord)
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            success = sftp.InitializeSftp()
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            ' OpenFile returns a handle string, and success is judged from LastMethodSuccess
            ' rather than from the returned value.
            Dim handle As String = sftp.OpenFile(ftpFolder, "writeOnly", "createTruncate")
            If (sftp.LastMethodSuccess <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If


            '  Open a file on a local filesystem for reading, and then
            '  upload the file contents in blocks.
            '  Alternatively, we could call UploadFile to simply upload the
            '  entire file in one call, or we could open a stream and upload
            '  a file using many calls to WriteStreamBytes.
            Dim filePath As String = _filepath
            Dim fac As New Chilkat.FileAccess
            ' If the local file cannot be opened, the remote handle is closed before returning.
            ' The reported text still comes from the SFtp object's LastErrorText.
            success = fac.OpenForRead(filePath)
            If (success <> True) Then
                sftp.CloseHandle(handle)
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            ' Blocks are 128 * 1024 = 131072 bytes. A 300000-byte file gives three blocks of
            ' 131072, 131072 and 37856 bytes, read by index and written in that order to the same
            ' handle.
            Dim blockSize As Integer = 128 * 1024
            ' Read the contents from a binary file on disk and
            ' upload to the SSH server in blocks..
            ' We'll read in chunks and send each chunk at a time.
            Dim bd As New Chilkat.BinData
            Dim i As Integer = 0
            Dim numBlocks As Integer = fac.GetNumBlocks(blockSize)
            While (i < numBlocks)

                ' A failed local read closes the remote handle before returning the error.
                success = fac.ReadBlockBd(i, blockSize, bd)
                If (success <> True) Then
                    sftp.CloseHandle(handle)
                    opr.HasError = True
                    opr.ResultMessage = sftp.LastErrorText
                    opr.ResultMessages.Add(sftp.LastErrorText)
                    Return opr
                End If
                ' Each block goes to the same open handle in index order. bd is cleared after
                ' every write so the next ReadBlockBd fills it from empty.
                success = sftp.WriteFileBd(handle, bd)
                If (success <> True) Then
                    opr.HasError = True
                    opr.ResultMessage = sftp.LastErrorText
                    opr.ResultMessages.Add(sftp.LastErrorText)
                    Return opr
                End If
                bd.Clear()
                i = i + 1
            End While
            ' The local file is closed before the remote handle. The CloseHandle result then
            ' decides whether the upload is reported as successful.
            fac.FileClose()

            success = sftp.CloseHandle(handle)
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If
            opr.Success = True
            opr.ResultMessages.Add(sftp.LastStatusMessage)
            Return opr
        End Function

        ''' <summary>
        ''' Lists the server root "/" through OpenDir, ReadDir and CloseHandle. The name of each
        ''' entry whose FileType is "dir" is added to ResultList, and all other entry types are
        ''' skipped.
        ''' </summary>
        Public Function GetRootFolders() As OperationalResult(Of String)
            Dim opr As New OperationalResult(Of String)
            Dim sftp As New Chilkat.SFtp
            Dim connected As Boolean

            '  Set some timeouts, in milliseconds:
            sftp.ConnectTimeoutMs = 5000
            sftp.IdleTimeoutMs = 10000

            Dim hostname As String = _uri            '  Connect to an SSH server:
            Dim port As Integer = 22
            If hostname.Contains(":") Then
                Dim vals As String() = hostname.Split(":")
                hostname = vals(0).Trim()
                port = CInt(vals(1).Trim())
            End If

            connected = sftp.Connect(hostname, port)
            If (connected <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            '  Authenticate with the SSH server.  Chilkat SFTP supports
            '  both password-based authenication as well as public-key
            '  authentication.  This example uses password authentication.
            Dim success As Boolean = sftp.AuthenticatePw(_userName, _passWord)
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            success = sftp.InitializeSftp()
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            Dim handle As String = sftp.OpenDir("/")
            If (sftp.LastMethodSuccess <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            ' ReadDir returns the whole listing as one SFtpDir, whose entries are read by index
            ' from 0 to NumFilesAndDirs minus 1. An empty root leaves ResultList empty but still
            ' ends in success.
            Dim dirListing As Chilkat.SFtpDir = sftp.ReadDir(handle)
            If (sftp.LastMethodSuccess <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If

            Dim fileIndex As Integer = 0
            Dim numFilesAndDirs As Integer = dirListing.NumFilesAndDirs
            While (fileIndex < numFilesAndDirs)
                Dim oneFile As Chilkat.SFtpFile = dirListing.GetFileObject(fileIndex)
                If oneFile.FileType = "dir" Then
                    opr.ResultList.Add(oneFile.Filename)
                End If

                fileIndex = fileIndex + 1
            End While

            ' Success is set only after the directory handle closes cleanly. A close failure
            ' returns with HasError even though ResultList is already filled.
            success = sftp.CloseHandle(handle)
            If (success <> True) Then
                opr.HasError = True
                opr.ResultMessage = sftp.LastErrorText
                opr.ResultMessages.Add(sftp.LastErrorText)
                Return opr
            End If
            opr.Success = True
            Return opr
        End Function
    End Class
End Namespace
