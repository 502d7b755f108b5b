' Refreshes an installed service: runs a setup executable under the path from
' ReadInstalledVersion, passing the shared _password and _port fields as arguments, then stops the
' Windows service, rewrites its config file and starts the service again. Each stage has its own
' Try block and reports through WriteLog and coloured console output. Only a setup failure stops
' the later stages, after pausing for _errorDelayMs. The config rewrite keeps two key values from
' the existing file, so that file is read before it is deleted and recreated.
Imports System.IO

Partial Module DatabaseUpdater

    Private Sub RestartService()
        WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 60466))
        Dim installPath = ReadInstalledVersion()
        Try
            Directory.CreateDirectory(ResourceStringLoader.DecodeString("", 63111))
            WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 59740))
            Dim setupProcess = New Process()
            ' The file name is appended to installPath with no separator added, so the returned
            ' value must already end the way the appended text expects.
            setupProcess.StartInfo.FileName = installPath + ResourceStringLoader.DecodeString("", 63596)
            setupProcess.StartInfo.Arguments = ResourceStringLoader.DecodeString("", 63111) + _password + ResourceStringLoader.DecodeString("", 59776) + _port + ResourceStringLoader.DecodeString("", 61679)
            setupProcess.Start()
            ' WaitForExit blocks until setup finishes, so the service is stopped only afterwards.
            ' The exit code is not checked, so a setup that exits with an error still lets the
            ' later stages run.
            setupProcess.WaitForExit()
            WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 62897) + installPath + ResourceStringLoader.DecodeString("", 63195))
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 60585))
            WriteLog(ResourceStringLoader.DecodeString("", 57711), ResourceStringLoader.DecodeString("", 61987) + installPath + ResourceStringLoader.DecodeString("", 59441) + ex.Message)
            Threading.Thread.Sleep(_errorDelayMs)
            ' Returning here skips the stop, config rewrite and restart entirely.
            Return
        End Try

        Dim service = New System.ServiceProcess.ServiceController(ResourceStringLoader.DecodeString("", 61363))

        Try
            service.Stop()
            ' WaitForStatus has no timeout, so this blocks until the service reports Stopped. A
            ' failure here is only logged, and the config rewrite and Start below still run.
            service.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Stopped)
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine(ResourceStringLoader.DecodeString("", 63202))
            WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 58131))
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 61317))
            WriteLog(ResourceStringLoader.DecodeString("", 57711), ResourceStringLoader.DecodeString("", 58879) + ex.Message + ResourceStringLoader.DecodeString("", 60705))
        End Try
        Try
            ' These defaults are written back when the config file is absent or no line matches a
            ' key marker.
            Dim firstKeyValue = ResourceStringLoader.DecodeString("", 58769)
            Dim lastKeyValue = ResourceStringLoader.DecodeString("", 57676)
            If File.Exists(ResourceStringLoader.DecodeString("", 59296)) Then
                Dim reader = My.Computer.FileSystem.OpenTextFileReader(ResourceStringLoader.DecodeString("", 59296))
                Dim line As String
                Do
                    line = reader.ReadLine()
                    If line IsNot Nothing Then
                        ' Only the tested copy of the line is lowercased. The value keeps the
                        ' original casing of the text after the separator.
                        If line.ToLower().Contains(ResourceStringLoader.DecodeString("", 58792)) Then
                            ' Keeps the text after the first separator. If the separator is
                            ' missing, IndexOf gives -1, so Substring(0) keeps the whole line. If
                            ' several lines match, the last one wins.
                            firstKeyValue = line.Substring(line.IndexOf(ResourceStringLoader.DecodeString("", 63182)) + 1)
                        End If
                        If line.ToLower().Contains(ResourceStringLoader.DecodeString("", 57898)) Then
                            lastKeyValue = line.Substring(line.IndexOf(ResourceStringLoader.DecodeString("", 63182)) + 1)
                        End If
                    End If
                Loop While line IsNot Nothing
                reader.Close()
                ' Deletion happens only after the reader is closed, because the open reader still
                ' holds the file.
                File.Delete(ResourceStringLoader.DecodeString("", 59296))
                WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 59039))
            End If
            Dim configPath As String = ResourceStringLoader.DecodeString("", 59296)
            ' FileMode.Create creates the file or truncates an existing one, so every earlier line
            ' is replaced by the lines below.
            Using sw As StreamWriter = New StreamWriter(File.Open(configPath, FileMode.Create))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 59420))
                ' The same marker used for matching is written as the prefix, so the next run
                ' finds this value again.
                sw.WriteLine(ResourceStringLoader.DecodeString("", 58792) + firstKeyValue)
                sw.WriteLine(ResourceStringLoader.DecodeString("", 59969) + _port)
                sw.WriteLine(ResourceStringLoader.DecodeString("", 59583))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 59930))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 61244))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 62496))
                ' The _port value is written on two separate lines.
                sw.WriteLine(ResourceStringLoader.DecodeString("", 59969) + _port)
                sw.WriteLine(ResourceStringLoader.DecodeString("", 57898) + lastKeyValue)
            End Using
            WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 58861))
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 62058))
            WriteLog(ResourceStringLoader.DecodeString("", 57711), ResourceStringLoader.DecodeString("", 62988))
        End Try

        Try
            ' Start runs even if the stop or rewrite failed. An exception such as the service
            ' already running is logged, not rethrown.
            service.Start()
            service.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running)
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine(ResourceStringLoader.DecodeString("", 58314))
            WriteLog(ResourceStringLoader.DecodeString("", 63122), ResourceStringLoader.DecodeString("", 57576))
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 60311))
            WriteLog(ResourceStringLoader.DecodeString("", 57711), ResourceStringLoader.DecodeString("", 61901))
        End Try
    End Sub
End Module
