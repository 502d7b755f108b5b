' Uploads one local file, plus an optional sidecar file with the same base name and
' MetafileExtension, to a remote folder and returns an OperationalResult whose ResultMessages
' trace every step. The transport depends on ftp_ServerAddress. Addresses without a certain host
' fragment go first through the garnodex FTPsServer client. That client falls back to the plain
' FtpServer client when folder creation reports an exception, and to the SFTPServer client when
' anything in that block throws. Other addresses go straight to SFTPServer, and a failed last
' upload on any path triggers one more full SFTPServer pass. All clients are built from the
' class-level ftp_username, ftp_UserEncrypted and ftp_ServerAddress fields.
Imports System
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.XPath
Imports System.ServiceProcess
Imports Microsoft.VisualBasic
Imports pelvozo
Imports ipa_api.RestApi
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Microsoft.Identity.Client
Imports SautinSoft
Imports GdPicture14
Imports LicenseType = GdPicture14.LicenseType
Imports System.Management
Imports Azure.Core

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
#Region "FTP"
    ''' <summary>
    ''' source_file_path is the full local path, and file_name is the name the file gets on the
    ''' server; it also gives the base name of the sidecar's remote name. destination_file_path is
    ''' the remote folder, joined to names with a backslash. move_fileonly reaches only the
    ''' FTPs-client overwrite calls. overwrite_existing_files chooses between plain uploads and the
    ''' variants that rename to a timestamped name.
    ''' </summary>
    Private Function UploadFile(source_file_path As String, file_name As String, destination_file_path As String, move_fileonly As Boolean, overwrite_existing_files As Boolean) As logging.OperationalResult(Of String)
        ' Collects the trace messages and the final flags; its Success is set only from ftp_result
        ' at the end or cleared in the outer catch.
        Dim function_result As New logging.OperationalResult(Of String)
        Try
            ' Holds the outcome of the most recent UploadFile call. When a sidecar is uploaded,
            ' its outcome replaces the main file's, so the final status and the SFTP retry
            ' decision then depend on the sidecar upload.
            Dim ftp_result As New logging.OperationalResult(Of String)
            ' The address is tested with a substring match, so any address containing the fragment
            ' anywhere takes the SFTP-only branch below.
            If Not ftp_ServerAddress.Contains("ftp.dorvitix") Then 'laufwerk ist gemountet
                function_result.ResultMessages.Add("UploadFilesToFTP - laufwerk is gemountet")
                Try
                    ' Declared As Object so the calls are late bound and the variable can later
                    ' hold a garnodex.FtpServer.FtpServer instance with the same method names.
                    ' This needs Option Strict Off, and a missing or mismatched method shows up
                    ' only at run time as an exception.
                    Dim FTPs As Object = New garnodex.FTPsServer.FtpServer(ftp_username, ftp_UserEncrypted, ftp_ServerAddress)
                    ' Folder creation runs before any existence check or upload so the target
                    ' directory is there; its result is only logged and retried and never stops
                    ' the upload.
                    Dim sftp_result_folders As logging.OperationalResult(Of String) = FTPs.CreateFoldersWithChildren(destination_file_path)
                    function_result.ResultMessages.Add("UploadFile sftp_result_folders Success: " & sftp_result_folders.Success & " | HasError: " & sftp_result_folders.HasError & " | HasException: " & sftp_result_folders.HasException & " | ExceptionMessage : " & sftp_result_folders.ExceptionMessage)
                    Dim b_result_folders As New logging.OperationalResult(Of String)
                    ' A failed creation is retried once on the same client; only if that retry
                    ' reports HasException is the client replaced.
                    If Not sftp_result_folders.Success Then
                        b_result_folders = FTPs.CreateFoldersWithChildren(destination_file_path)
                        function_result.ResultMessages.Add("UploadFilesToFTP - sftp_result_folders: = " & b_result_folders.Success & " | HasError: " & b_result_folders.HasError & " | HasException: " & b_result_folders.HasException & " | ExceptionMessage : " & b_result_folders.ExceptionMessage)
                        If b_result_folders.HasException Then
                            ' Swaps to the plain FtpServer client and repeats the
                            ' create-then-retry pattern; every later call in this block uses this
                            ' client.
                            FTPs = New garnodex.FtpServer.FtpServer(ftp_username, ftp_UserEncrypted, ftp_ServerAddress)
                            sftp_result_folders = FTPs.CreateFoldersWithChildren(destination_file_path)
                            If Not sftp_result_folders.Success Then
                                b_result_folders = FTPs.CreateFoldersWithChildren(destination_file_path)
                                function_result.ResultMessages.Add("UploadFilesToFTP - sftp_result_folders = " & b_result_folders.Success & " | HasError: " & b_result_folders.HasError & " | HasException: " & b_result_folders.HasException & " | ExceptionMessage : " & b_result_folders.ExceptionMessage)
                            End If
                        End If
                    End If

                    ' The FTP-style clients use FileExist and CBool its Result, while the SFTP
                    ' client below uses FileExists and compares Result to the string "0". A Result
                    ' that CBool cannot convert throws and sends control to the SFTP fallback.
                    Dim b_result_file_exists As logging.OperationalResult(Of String) = FTPs.FileExist(file_name, destination_file_path)
                    function_result.ResultMessages.Add("UploadFilesToFTP - target file exists= " & b_result_file_exists.Success & " | HasError: " & b_result_file_exists.HasError & " | HasException: " & b_result_file_exists.HasException & " | ExceptionMessage : " & b_result_file_exists.ExceptionMessage)
                    ' Target absent: the file and its sidecar go up under their plain names with
                    ' the two-argument UploadFile, whatever overwrite_existing_files says.
                    If Not CBool(b_result_file_exists.Result) Then
                        ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        ' The sidecar is looked up next to the source. For example, source
                        ' C:\in\scan.tif gives C:\in\scan & MetafileExtension, which is uploaded
                        ' as destination\<base of file_name> & MetafileExtension, so it follows
                        ' the remote name, not the local one.
                        If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                            ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        End If
                    Else
                        ' The timestamp is taken once so the main file and the sidecar share the
                        ' same suffix. For example, report.pdf becomes
                        ' report_<dd-MM-yyyy_HH-mm-ss>.pdf and its sidecar
                        ' report_<dd-MM-yyyy_HH-mm-ss> & MetafileExtension.
                        Dim FTP_TimeNow As DateTime = Now
                        Dim FTPsTimeCompelet As String = Convert.ToString(FTP_TimeNow.ToString("dd-MM-yyyy_HH-mm-ss"))
                        If overwrite_existing_files Then
                            ' The four-argument overload receives the plain target path,
                            ' move_fileonly and the timestamped name as separate arguments, unlike
                            ' the SFTP branches, which put the timestamp into the target path
                            ' itself.
                            ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, move_fileonly, Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & Path.GetExtension(file_name))
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                                ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, move_fileonly, Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & MetafileExtension)
                                function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            End If
                        Else
                            ' Without overwrite_existing_files, an existing target gets the same
                            ' two-argument upload as an absent one.
                            ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                                ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension)
                                function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            End If
                        End If
                    End If

                    ' Releases the client reference; no dispose or close call is made on it.
                    FTPs = Nothing
                Catch ex As System.Exception
                    ' Any exception thrown in the FTPs or FtpServer block lands here, whether from
                    ' construction, a late-bound call, the CBool conversion or an upload. The
                    ' whole upload is then redone with the SFTPServer client, starting again with
                    ' folder creation.
                    function_result.ResultMessages.Add("UploadFilesToFTP - FTPsServer fehlgeschlagen, SFTPServer")
                    Dim FTPs As New garnodex.SFTPServer.FtpServer(ftp_username, ftp_UserEncrypted, ftp_ServerAddress)
                    Dim sftp_result_folders As logging.OperationalResult(Of String) = FTPs.CreateFoldersWithChildren(destination_file_path)
                    function_result.ResultMessages.Add("UploadFilesToFTP - sftp_result_folders: = " & sftp_result_folders.Success & " | HasError: " & sftp_result_folders.HasError & " | HasException: " & sftp_result_folders.HasException & " | ExceptionMessage : " & sftp_result_folders.ExceptionMessage)
                    ' With overwrite_existing_files the SFTP client checks for the target first;
                    ' without it, no check is made and the plain names are uploaded directly.
                    If overwrite_existing_files Then
                        ' A Result of "0" marks an absent target, so the file and sidecar go up
                        ' under their plain names with True as the third argument. Any other value
                        ' leads to the timestamped names with False.
                        If FTPs.FileExists(file_name, destination_file_path).Result = "0" Then
                            ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, True, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                                ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, True, Nothing)
                                function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            End If
                        Else
                            ' Here the timestamp is built into the destination path, and the
                            ' sidecar receives the same suffix so both stay paired on the server.
                            Dim FTP_TimeNow As DateTime = Now
                            Dim FTPsTimeCompelet As String = Convert.ToString(FTP_TimeNow.ToString("dd-MM-yyyy_HH-mm-ss"))
                            ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & Path.GetExtension(file_name), False, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                                ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & MetafileExtension, False, Nothing)
                                function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                            End If
                        End If
                    Else
                        ' No existence check: the plain names are uploaded with True as the third
                        ' argument.
                        ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, True, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                            ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, True, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        End If
                    End If
                    FTPs = Nothing
                End Try

            Else
                function_result.ResultMessages.Add("UploadFilesToFTP - laufwerk ist nicht gemountet")
                ' Same SFTP sequence as in the catch above, but it runs outside the inner Try, so
                ' an exception here goes straight to the outer handler.
                Dim FTPs As New garnodex.SFTPServer.FtpServer(ftp_username, ftp_UserEncrypted, ftp_ServerAddress)
                Dim sftp_result_folders As logging.OperationalResult(Of String) = FTPs.CreateFoldersWithChildren(destination_file_path)
                function_result.ResultMessages.Add("UploadFilesToFTP - sftp_result_folders: = " & sftp_result_folders.Success & " | HasError: " & sftp_result_folders.HasError & " | HasException: " & sftp_result_folders.HasException & " | ExceptionMessage : " & sftp_result_folders.ExceptionMessage)
                ' Same three-way choice as in the catch: an absent target keeps its name, an
                ' existing one gets a timestamped name, and without the flag nothing is checked.
                If overwrite_existing_files Then
                    If FTPs.FileExists(file_name, destination_file_path).Result = "0" Then
                        ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, True, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                            ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, True, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        End If
                    Else
                        Dim FTP_TimeNow As DateTime = Now
                        Dim FTPsTimeCompelet As String = Convert.ToString(FTP_TimeNow.ToString("dd-MM-yyyy_HH-mm-ss"))
                        ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & Path.GetExtension(file_name), False, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                            ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & MetafileExtension, False, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        End If
                    End If
                Else
                    ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, True, Nothing)
                    function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                    If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                        ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, True, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                    End If
                End If

                FTPs = Nothing

            End If


            ' Runs whenever the last recorded upload did not succeed, including right after an
            ' SFTP-only branch, so SFTP can be tried twice in one call. Exceptions from the SFTP
            ' code in the catch or the else branch skip this pass, because they go to the outer
            ' handler.
            If Not ftp_result.Success Then
                function_result.ResultMessages.Add("UploadFilesToFTP SFTPServer")
                Dim FTPs As New garnodex.SFTPServer.FtpServer(ftp_username, ftp_UserEncrypted, ftp_ServerAddress)
                Dim sftp_result_folders As logging.OperationalResult(Of String) = FTPs.CreateFoldersWithChildren(destination_file_path)
                function_result.ResultMessages.Add("UploadFilesToFTP - sftp_result_folders: = " & sftp_result_folders.Success & " | HasError: " & sftp_result_folders.HasError & " | HasException: " & sftp_result_folders.HasException & " | ExceptionMessage : " & sftp_result_folders.ExceptionMessage)
                ' The retry repeats the SFTP decisions from scratch. Folders are recreated,
                ' existence is checked again and any timestamp is taken anew, so its suffix can
                ' differ from one used in the first attempt.
                If overwrite_existing_files Then
                    If FTPs.FileExists(file_name, destination_file_path).Result = "0" Then
                        ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, True, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                            ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, True, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        End If
                    Else
                        Dim FTP_TimeNow As DateTime = Now
                        Dim FTPsTimeCompelet As String = Convert.ToString(FTP_TimeNow.ToString("dd-MM-yyyy_HH-mm-ss"))
                        ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & Path.GetExtension(file_name), False, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                            ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & "_" & FTPsTimeCompelet & MetafileExtension, False, Nothing)
                            function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                        End If
                    End If
                Else
                    ftp_result = FTPs.UploadFile(source_file_path, destination_file_path & "\" & file_name, True, Nothing)
                    function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                    If System.IO.File.Exists(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension) Then
                        ftp_result = FTPs.UploadFile(Path.GetDirectoryName(source_file_path) & "\" & Path.GetFileNameWithoutExtension(source_file_path) & MetafileExtension, destination_file_path & "\" & Path.GetFileNameWithoutExtension(file_name) & MetafileExtension, True, Nothing)
                        function_result.ResultMessages.Add("UploadFilesToFTP ftp_result = " & ftp_result.Success & " | HasError: " & ftp_result.HasError & " | HasException: " & ftp_result.HasException & " | ExceptionMessage : " & ftp_result.ExceptionMessage)
                    End If
                End If
                FTPs = Nothing
            End If

            ' The returned Success mirrors only the last upload outcome; folder-creation and
            ' existence-check failures only show up in ResultMessages.
            If ftp_result.Success Then
                function_result.Success = True
            Else
                function_result.Success = False
                function_result.HasError = True
            End If
        Catch ex As Exception
            ' The message is logged with the method name as source and copied into the result, so
            ' callers see the same text that was logged.
            Logging("UploadFilesToFTP - Fehler: " & ex.Message, "FunctionError", System.Reflection.MethodBase.GetCurrentMethod.Name)
            function_result.Success = False
            function_result.HasError = True
            function_result.HasException = True
            function_result.ExceptionMessage = ex.Message
        End Try

        ' Returned on every path, so callers read Success, HasError, HasException and the
        ' ResultMessages trace instead of catching exceptions.
        Return function_result
    End Function
#End Region

End Class
