' Restores a database from a dump by stopping five Windows services, checking a decrypted header
' in a companion file against a value read from the database, running that file's decrypted script
' over the connection, then running an external program with the port and dump path. Afterwards it
' restarts only the services it managed to stop. It reads the module's ServerName, PortNumber,
' UserId, Password, _cryptography, _logErrors and _errorLogPath, and replaces the shared
' Connection. A failed connection, a header mismatch or a missing executable jumps straight to the
' restart step, so services are not left stopped.
Imports System.IO
Imports System.ServiceProcess

Friend Partial Module AppSettings
    Private Sub RestoreDatabase(dumpPath As String, Optional binPath As String = "c:\sellenex\mariadb\bin")
        ' binPath is replaced only when it equals a decoded constant and the WMI lookup yields a
        ' directory. In VB a Nothing from GetDirectoryName compares equal to "", so a failed
        ' lookup keeps binPath as passed.
        If binPath = StringDecryptor.DecryptString("", 63660) Then
            Dim detectedPath As String = Path.GetDirectoryName(ReadWmiValue(StringDecryptor.DecryptString("", 57393)))
            If detectedPath <> "" Then
                binPath = detectedPath
            End If
        End If
        ' Exceptions that escape the inner handlers reach the outer catch and skip
        ' RestartServices. Examples are a ServiceController constructor failing or dumpPath being
        ' Nothing at the Replace call.
        Try
            ' Each flag records whether its service was stopped here. Only flagged services are
            ' started again, so one that failed to stop is never started by this method.
            Dim service1Stopped As Boolean
            Dim service2Stopped As Boolean
            Dim service3Stopped As Boolean
            Dim service4Stopped As Boolean
            Dim service5Stopped As Boolean
            Dim service1 As New ServiceController(StringDecryptor.DecryptString("", 63053))
            Try
                ' WaitForStatus has no timeout, so this blocks until the service reports Stopped.
                ' If Stop or the wait throws, the flag stays False and the next service is still
                ' attempted.
                service1.Stop()
                service1.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.DarkGreen
                Console.WriteLine(StringDecryptor.DecryptString("", 59689))
                service1Stopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.DarkRed
                Console.WriteLine(StringDecryptor.DecryptString("", 60984))
                service1Stopped = False
            End Try
            Console.ResetColor()
            Dim service2 As New ServiceController(StringDecryptor.DecryptString("", 61555))
            Try
                service2.Stop()
                service2.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.DarkGreen
                Console.WriteLine(StringDecryptor.DecryptString("", 63378))
                service2Stopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.DarkRed
                Console.WriteLine(StringDecryptor.DecryptString("", 58604))
                service2Stopped = False
            End Try
            Console.ResetColor()
            Dim service3 As New ServiceController(StringDecryptor.DecryptString("", 62101))
            Try
                service3.Stop()
                service3.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.DarkGreen
                Console.WriteLine(StringDecryptor.DecryptString("", 59384))
                service3Stopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.DarkRed
                Console.WriteLine(StringDecryptor.DecryptString("", 62826))
                service3Stopped = False
            End Try
            Console.ResetColor()
            Dim service4 As New ServiceController(StringDecryptor.DecryptString("", 58368))
            Try
                service4.Stop()
                service4.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.DarkGreen
                Console.WriteLine(StringDecryptor.DecryptString("", 61899))
                service4Stopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.DarkRed
                Console.WriteLine(StringDecryptor.DecryptString("", 62908))
                service4Stopped = False
            End Try
            Console.ResetColor()
            Dim service5 As New ServiceController(StringDecryptor.DecryptString("", 58538))
            Try
                service5.Stop()
                service5.WaitForStatus(ServiceControllerStatus.Stopped)
                Console.ForegroundColor = ConsoleColor.DarkGreen
                Console.WriteLine(StringDecryptor.DecryptString("", 62804))
                service5Stopped = True
            Catch ex As Exception
                Console.ForegroundColor = ConsoleColor.DarkRed
                Console.WriteLine(StringDecryptor.DecryptString("", 58223))
                service5Stopped = False
            End Try
            Console.ResetColor()
            Dim storedFields As Object
            Try
                ' The connection is rebuilt from the module's credentials on every call.
                ' GetAllFields must succeed before the header check, because element 0 of its
                ' result is the value compared against.
                Connection = New DBConnecter(ServerName, PortNumber, UserId, Password)
                storedFields = Connection.GetAllFields(StringDecryptor.DecryptString("", 61880))
                Connection.SetDB()
            Catch ex As Exception
                If _logErrors = True Then
                    Try
                        File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("", 63163) & ex.Message & StringDecryptor.DecryptString("", 60113))
                    Catch ex2 As Exception
                    End Try
                End If
                Console.ForegroundColor = ConsoleColor.DarkRed
                Console.WriteLine(StringDecryptor.DecryptString("", 61423))
                ' No dump work has been done at this point, so the method goes straight to
                ' restarting the stopped services.
                GoTo RestartServices
            End Try
            Dim fileHeader = ""
            ' The companion data file's path is derived from dumpPath by a string replacement. If
            ' the decoded search text is absent, the dump path itself is read.
            Dim dataFile = dumpPath.Replace(StringDecryptor.DecryptString("", 59413), StringDecryptor.DecryptString("", 62269))
            Try
                Using reader As StreamReader = New StreamReader(dataFile)
                    Dim firstLine = reader.ReadLine()
                    ' Only the first line is decrypted as the header. ChrW(37) is '%', and those
                    ' characters are trimmed from both ends before the comparison.
                    fileHeader += _cryptography.DecryptData(firstLine)
                End Using
                ' storedFields is an Object, so this comparison is late-bound.
                If fileHeader.Trim(ChrW(37)) = storedFields(0) Then
                    ' The body starts four characters past the first occurrence of the same
                    ' decoded constant used as the log-line suffix. For example, a marker at index
                    ' 10 makes the body start at index 14. If the marker is absent, IndexOf gives
                    ' -1 and the body starts at index 3.
                    Dim encryptedBody = File.ReadAllText(dataFile).Substring(File.ReadAllText(dataFile).IndexOf(StringDecryptor.DecryptString("", 60113)) + 4)
                    Console.WriteLine(StringDecryptor.DecryptString("", 62915))
                    Console.WriteLine(StringDecryptor.DecryptString("", 58929))
                    Dim script = _cryptography.DecryptData(encryptedBody)
                    ' The whole decrypted body is sent as one call to execute.
                    Connection.execute(script)
                Else
                    Console.WriteLine(StringDecryptor.DecryptString("", 59224))
                    Console.WriteLine(StringDecryptor.DecryptString("", 60998) & fileHeader.Trim(ChrW(37)) & StringDecryptor.DecryptString("", 57430) & storedFields(0) & StringDecryptor.DecryptString("", 62295))
                    ' On a mismatch both trimmed values are printed and the external program step
                    ' is skipped.
                    GoTo RestartServices
                End If
            Catch ex As Exception
                ' Errors here are only logged. Execution still falls through to the external
                ' program step.
                If _logErrors = True Then
                    Try
                        File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("", 61188) & ex.Message & StringDecryptor.DecryptString("", 60113))
                    Catch ex2 As Exception
                    End Try
                End If
            End Try
            Try
                Dim executablePath As String
                ' Two candidate file names are appended to binPath as-is, and the first that
                ' exists wins. binPath therefore has to be in the form those names expect.
                If File.Exists(binPath & StringDecryptor.DecryptString("", 59102)) = True Then
                    executablePath = binPath & StringDecryptor.DecryptString("", 59102)
                ElseIf File.Exists(binPath & StringDecryptor.DecryptString("", 60887)) = True Then
                    executablePath = binPath & StringDecryptor.DecryptString("", 60887)
                Else
                    Console.ForegroundColor = ConsoleColor.DarkRed
                    Console.WriteLine(String.Format(StringDecryptor.DecryptString("", 63508), binPath))
                    GoTo RestartServices
                End If
                ' The arguments are built from a decoded format string, with placeholder 0 as the
                ' executable, 1 as the port and 2 as the dump path.
                Dim arguments As String = String.Format(StringDecryptor.DecryptString("", 59905), executablePath, PortNumber, dumpPath)
                Dim startInfo As ProcessStartInfo = New ProcessStartInfo With {.FileName = StringDecryptor.DecryptString("", 59235), .Arguments = arguments, .UseShellExecute = False, .CreateNoWindow = True}
                ' The program runs without a shell or window, and the method blocks until it
                ' exits. Its exit code is not checked.
                Process.Start(startInfo).WaitForExit()
            Catch ex As Exception
                If _logErrors = True Then
                    Try
                        File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("", 60401) & ex.Message & StringDecryptor.DecryptString("", 60113))
                    Catch ex2 As Exception
                    End Try
                End If
            End Try
            ' Every path through the steps above reaches this label unless the outer catch fires.
            ' The services are restarted in the same order they were stopped.
            RestartServices:
            If service1Stopped = True Then
                Try
                    ' A service that fails to start is reported but does not stop the remaining
                    ' restarts. The wait for Running has no timeout.
                    service1.Start()
                    service1.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.DarkGreen
                    Console.WriteLine(StringDecryptor.DecryptString("", 61040))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.DarkRed
                    Console.WriteLine(StringDecryptor.DecryptString("", 57499))
                End Try
                Console.ResetColor()
            End If
            If service2Stopped = True Then
                Try
                    service2.Start()
                    service2.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.DarkGreen
                    Console.WriteLine(StringDecryptor.DecryptString("", 58664))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.DarkRed
                    Console.WriteLine(StringDecryptor.DecryptString("", 58533))
                End Try
                Console.ResetColor()
            End If
            If service3Stopped = True Then
                Try
                    service3.Start()
                    service3.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.DarkGreen
                    Console.WriteLine(StringDecryptor.DecryptString("", 58730))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.DarkRed
                    Console.WriteLine(StringDecryptor.DecryptString("", 59352))
                End Try
                Console.ResetColor()
            End If
            If service4Stopped = True Then
                Try
                    service4.Start()
                    service4.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.DarkGreen
                    Console.WriteLine(StringDecryptor.DecryptString("", 61150))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.DarkRed
                    Console.WriteLine(StringDecryptor.DecryptString("", 59200))
                End Try
                Console.ResetColor()
            End If
            If service5Stopped = True Then
                Try
                    service5.Start()
                    service5.WaitForStatus(ServiceControllerStatus.Running)
                    Console.ForegroundColor = ConsoleColor.DarkGreen
                    Console.WriteLine(StringDecryptor.DecryptString("", 60434))
                Catch ex As Exception
                    Console.ForegroundColor = ConsoleColor.DarkRed
                    Console.WriteLine(StringDecryptor.DecryptString("", 61299))
                End Try
                Console.ResetColor()
            End If
        Catch ex As Exception
            ' Logging is opt-in through _logErrors. Any failure to write the log is swallowed so
            ' it cannot mask the original error.
            If _logErrors = True Then
                Try
                    File.AppendAllText(_errorLogPath, StringDecryptor.DecryptString("", 62050) & ex.Message & StringDecryptor.DecryptString("", 60113))
                Catch ex2 As Exception
                End Try
            End If
        End Try
    End Sub

End Module
