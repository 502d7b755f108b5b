' Stops a fixed set of local database services, takes a backup with an external tool, then starts
' again only the services it managed to stop. RunBackup picks a server executable under
' serverFolder, connects through DBcfg.DBConnecter to read a name part into _emptyTextA, and uses
' it to name both the backup file and a companion file. The companion file gets an encrypted
' marker line followed by the encrypted output of a second run of the same executable. Connection,
' path and backup failures are written to _errorLogPath when _logErrors is set, and each of them
' still reaches the RestartServices label so the services come back.
Imports Devart.Data
Imports System.IO
Imports Devart.Data.MySql
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.ServiceProcess

Partial Module AppSettings

    ''' <summary>
    ''' Takes a server folder and a backup folder, and reports progress to the console in colour.
    ''' Paths are joined by plain string concatenation, not Path.Combine, so backupFolder needs its
    ''' trailing separator, as the default value has.
    ''' </summary>
    Private Sub RunBackup(ByVal serverFolder As String, Optional ByVal backupFolder As String = "c:\sellenex\backup\")

        ' Runs before the outer Try, so an exception here reaches the caller. When serverFolder
        ' matches the fixed value, it is replaced by the directory of the path that ReadWmiValue
        ' returns for sqlserver.exe. An empty result keeps the original value.
        If serverFolder = StringDecryptor.DecryptString("..\", 59980) Then
            Dim mssqlserverpath As String = Path.GetDirectoryName(ReadWmiValue("sqlserver.exe"))
            If mssqlserverpath <> "" Then
                serverFolder = mssqlserverpath
            End If
        End If
        Try

            ' These flags record which services this call itself stopped, so RestartServices
            ' starts only those. ServiceController.Stop throws for a service that is missing or
            ' already stopped, which leaves its flag False and the service untouched afterwards.
            Dim mariaDbStopped As Boolean
            Dim mySql57Stopped As Boolean
            Dim postgresStopped As Boolean
            Dim firebirdStopped As Boolean
            Dim sqlEngineStopped As Boolean
            Dim MariaDBService As ServiceController = New ServiceController("MariaDB")
            ' WaitForStatus is called without a timeout, so this blocks until the service actually
            ' reports Stopped.
            Try
                MariaDBService.Stop()
                MariaDBService.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.Green

                Console.WriteLine("MariaDB servisi Durdutuldu.")
                mariaDbStopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("MariaDB servisi Durdutulamadı.")
                mariaDbStopped = False
            End Try
            ' The colour is reset after every service block so a red or green state does not carry
            ' into the next message.
            Console.ResetColor()

            Dim MySql57Service As ServiceController = New ServiceController("MySQL57")
            Try
                MySql57Service.Stop()
                MySql57Service.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.Green

                Console.WriteLine("MySQL57 servisi Durdutuldu.")
                mySql57Stopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("MySQL57 servisi Durdutulamadı.")
                mySql57Stopped = False
            End Try
            Console.ResetColor()

            ' Unlike the two names above, this service name is produced by StringDecryptor at run
            ' time.
            Dim postgresService As ServiceController = New ServiceController(StringDecryptor.DecryptString("..\Yeaxş&şü$", 58057))


            Try

                postgresService.Stop()
                postgresService.WaitForStatus(ServiceControllerStatus.Stopped)

                Console.ForegroundColor = ConsoleColor.Green

                Console.WriteLine("postgres servisi Durdutuldu.")
                postgresStopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("postgres servisi Durdutulamadı.")
                postgresStopped = False
            End Try
            Console.ResetColor()

            Dim FirebirdServerService As ServiceController = New ServiceController("FirebirdServerDefaultInstance")
            Try

                FirebirdServerService.Stop()
                FirebirdServerService.WaitForStatus(ServiceControllerStatus.Stopped)

                Console.ForegroundColor = ConsoleColor.Green

                Console.WriteLine("Firebird servisi Durdutuldu.")
                firebirdStopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("Firebird servisi Durdutulamadı.")
                firebirdStopped = False
            End Try
            Console.ResetColor()
            ' This fifth service is handled the same way, with its name also taken from
            ' StringDecryptor.
            Dim SQL_enginee As ServiceController = New ServiceController(StringDecryptor.DecryptString("..\$$Z@", 62067))
            Try

                SQL_enginee.Stop()
                SQL_enginee.WaitForStatus(ServiceControllerStatus.Stopped)

                Console.ForegroundColor = ConsoleColor.Green

                Console.WriteLine("Firebird servisi Durdutuldu.")
                sqlEngineStopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("Firebird servisi Durdutulamadı.")
                sqlEngineStopped = False
            End Try
            Console.ResetColor()

            ' Connects with the module's ServerName, PortNumber, UserId and Password. The first
            ' entry returned by GetAllFields becomes _emptyTextA, which every backup file name
            ' below includes.
            Try
                Connection = New DBcfg.DBConnecter(ServerName, PortNumber, UserId, Password)
                _emptyTextA = Connection.GetAllFields(StringDecryptor.DecryptString("..\K.(Ť&", 63152))(0)

            Catch ex As Exception
                ' The log write has its own Try so that a failing log file is ignored rather than
                ' replacing the handling of the original error.
                If _logErrors Then
                    Try
                        File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("..\O7òöR v6~¶v6ö<ë¶Ö&\½b!.6cW¡6kv6ÒámRÂîc¶V¡ÒáCR", 61877) & ex.Message & Chr(13) & Chr(10))
                    Catch ex2 As Exception

                    End Try
                End If
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine(StringDecryptor.DecryptString("..\üş&wö8~¶Ş6ÖÎöçW&\a-ï!.6cW¡Ò×MRÒ[cöò·FR", 59044))

                ' Without a connection there is no name for the backup files, so the backup is
                ' skipped but the stopped services are still restarted.
                GoTo RestartServices
            End Try

            ' _logFolder is set to the backup folder before any file in it is written.
            _logFolder = backupFolder
            ' The directory is created only when missing; CreateDirectory would also build any
            ' missing parent folders.
            If Directory.Exists(StringDecryptor.DecryptString("
6wR", 58166)) = False Then

                Directory.CreateDirectory(StringDecryptor.DecryptString("
6wR", 58166))
            End If


            ' The first of the two candidate executables found under serverFolder wins. If neither
            ' exists, the folder is printed and control jumps straight to the restarts.
            Dim FilePathfindVersion As String
            Try


                If File.Exists(serverFolder & StringDecryptor.DecryptString("Ü.â~N
Éî"".6R", 58978)) Then

                    FilePathfindVersion = serverFolder & StringDecryptor.DecryptString("Ü.â~N
Éî"".6R", 58978)
                ElseIf File.Exists(serverFolder & StringDecryptor.DecryptString("Ü.â~N
ñâî"".6R", 60692)) Then

                    FilePathfindVersion = serverFolder & StringDecryptor.DecryptString("Ü.â~N
ñâî"".6R", 60692)
                Else
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(String.Format(StringDecryptor.DecryptString("..\ÝöW&òö(&ÇbÈ4öâG.N (ÉN/q8*VİÒ!.â~N (ÉN Ó&öRe%sâ~½W!6÷âÒ!.6~N$ÇÖ%s$", 63521), serverFolder))
                    GoTo RestartServices
                End If


                ' The path is built as backupFolder, then a fixed prefix, then _emptyTextA, then a
                ' fixed suffix. The file is created empty and closed at once, so it exists even if
                ' the tool writes nothing.
                Dim backupFilePath As String = backupFolder & StringDecryptor.DecryptString("’Ì©Šž", 63392) & _emptyTextA & StringDecryptor.DecryptString("…¤ÁœÂ", 58121)
                File.Create(backupFilePath).Dispose()
                ' The format arguments are the chosen executable, the port and the backup file
                ' path, in that order.
                Dim backupArguments As String = String.Format(StringDecryptor.DecryptString("!ìîÿ FC", 60799), FilePathfindVersion, PortNumber, backupFilePath)
                Dim mssqlbackupProcessStartInfo = New ProcessStartInfo With {
                   .FileName = StringDecryptor.DecryptString("", 60006),
                   .Arguments = backupArguments,
                   .UseShellExecute = False,
                   .CreateNoWindow = True
               }


                ' The call waits for the tool to exit, but its exit code is not read, so a failed
                ' backup still prints the completion message.
                Dim mssqlbackupProcess As Process = Process.Start(mssqlbackupProcessStartInfo)
                mssqlbackupProcess.WaitForExit()
                Console.WriteLine(StringDecryptor.DecryptString("..N %\br±.â.6cN ftcN cNk7ÖèÏ", 61321))

            Catch ex As Exception
                If _logErrors Then
                    Try
                        File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("(..\Şê!.6~Rb6ŞÄè8*V†âî4îŞÉÒ!.â~N """, 63342) & ex.Message & Chr(13) & Chr(10))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try

            ' WriteAllText overwrites any earlier companion file with one encrypted line: a fixed
            ' marker, _emptyTextA, and the marker again, then CRLF. The write sits outside the
            ' inner Try blocks, so an exception here goes to the outer Catch and the restart
            ' section below does not run.
            File.WriteAllText(backupFolder & StringDecryptor.DecryptString("’Ì©Šž", 63392) & _emptyTextA & StringDecryptor.DecryptString("švtéšœœš…¤ÁRÁÀP", 58471), _cryptography.EncryptData(StringDecryptor.DecryptString("’Ì©ŠžɨÜÁÅœëÜÁÅœèv¼vöv¶wFצG", 62722) & _emptyTextA & StringDecryptor.DecryptString("’Ì©ŠžɨÜÁÅœëÜÁÅœèv¼vöv¶wFצG", 62722)) & Chr(13) & Chr(10))
            Try

                ' Runs the same executable again with the port in its arguments, capturing both
                ' output streams instead of showing a window.
                Dim versionStartInfo As New ProcessStartInfo(FilePathfindVersion, String.Format(StringDecryptor.DecryptString("", 62636), PortNumber)) With {
                .RedirectStandardOutput = True,
                .RedirectStandardError = True,
                .UseShellExecute = False,
                .CreateNoWindow = True
            }

                Dim mysqlserverbackup As Process = Process.Start(versionStartInfo)
                mysqlserverbackup.Start()
                ' Standard output is read to the end before standard error, and both are read
                ' before WaitForExit returns.
                Dim versionOutput = mysqlserverbackup.StandardOutput.ReadToEnd()
                Dim versionError = mysqlserverbackup.StandardError.ReadToEnd()
                mysqlserverbackup.WaitForExit()

                ' The output is appended after the marker line written above, so the companion
                ' file holds the marker first and the tool output after it, each encrypted
                ' separately.
                File.AppendAllText(backupFolder & StringDecryptor.DecryptString("’Ì©Šž", 63392) & _emptyTextA & StringDecryptor.DecryptString("švtéšœœš…¤ÁRÁÀP", 58471), _cryptography.EncryptData(versionOutput))

            Catch ex As Exception
                If _logErrors Then
                    Try
                        File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("..\ö&N\a.âVÒwÄ&ş!.6cW¡Ó%N6Ò.Şê!.6~Rb6ŞĚ8*VąY˙đ", 61356) & ex.Message & Chr(13) & Chr(10))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try


            ' Reached by normal flow and by each GoTo above. Services are started in the order
            ' they were stopped, and each start is independent: a failure only prints a red
            ' message and the next flagged service is still tried.
            RestartServices:
            If mariaDbStopped Then
                Try
                    MariaDBService.Start()
                    ' WaitForStatus without a timeout again blocks until the service reports
                    ' Running.
                    MariaDBService.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.Green
                    Console.WriteLine(StringDecryptor.DecryptString("..\Ĺ›y¤¹)!ěÜ̸ŤÉÍ!ťáśŤ¼•¤ÔńôĐȁĄâ©ň͡«ĄĽ±Đ«ÖÍœá́č€˙Ȁ·ôĐ", 61037))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(StringDecryptor.DecryptString("..(MariaDB servisi BaşlatılamadıR", 60363))
                End Try
                System.Console.ResetColor()
            End If
            If mySql57Stopped Then
                Try
                    MySql57Service.Start()
                    MySql57Service.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.Green
                    Console.WriteLine(StringDecryptor.DecryptString("..(Ĺ›y¤¹)!ěÜ̸ŤÉÄôéĽĽ!ťáśŤ¼•¤ÔńôĐȁĄâ©ň͡«ĄĽ±Đ«ÖÍœá́č€˙Ȁ·ôĐR", 61927))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(StringDecryptor.DecryptString("..(MySQL57 servisi BaşlatılamadıR", 60423))
                End Try
                System.Console.ResetColor()
            End If

            If postgresStopped Then
                Try
                    postgresService.Start()
                    postgresService.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.Green
                    Console.WriteLine(StringDecryptor.DecryptString("..(Ĺ›y¤¹)!ěÜ̸ŤÉÄôéĽĽ!ťáśŤ¼•¤ÔńôĐȁĄâ©ň͡«ĄĽ±Đ«ÖÍœá́č€˙Ȁ·ôĐR", 57639))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(StringDecryptor.DecryptString("..(postgresTR servisi BaşlatılamadıR", 61974))
                End Try
                System.Console.ResetColor()
            End If
            If firebirdStopped Then
                Try
                    FirebirdServerService.Start()
                    FirebirdServerService.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.Green
                    Console.WriteLine(StringDecryptor.DecryptString("..(Ĺ›y¤¹)!ěÜ̸ŤÉÄôéĽĽ!ťáśŤ¼•¤ÔńôĐȁĄâ©ň͡«ĄĽ±Đ«ÖÍœá́č€˙Ȁ·ôĐR", 62637))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(StringDecryptor.DecryptString("..(FirebirdR servisi BaşlatılamadıR", 62105))
                End Try
                System.Console.ResetColor()
            End If
            If sqlEngineStopped Then
                Try
                    SQL_enginee.Start()
                    SQL_enginee.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.Green
                    Console.WriteLine(StringDecryptor.DecryptString("..(Ĺ›y¤¹)!ěÜ̸ŤÉÄôéĽĽ!ťáśŤ¼•¤ÔńôĐȁĄâ©ň͡«ĄĽ±Đ«ÖÍœá́č€˙Ȁ·ôĐR", 62708))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine(StringDecryptor.DecryptString("..(Microsoft SQL Engine servisi BaşlatılamadıR", 63332))
                End Try
                System.Console.ResetColor()
            End If


        Catch ex As Exception
            ' Catches anything not handled inside: the server-folder lookup, the service setup, or
            ' the companion-file write. Only the log entry is written here; no service is
            ' restarted from this path.
            If _logErrors Then
                Try
                    File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("(Şê!]È/i6\&wV::v6ÏÂáRÂîc¶V¡ÒáCR", 58148) & ex.Message & Chr(13) & Chr(10))
                Catch ex2 As Exception

                End Try
            End If

        End Try
    End Sub

End Module
