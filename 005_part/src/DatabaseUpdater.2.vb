' Runs a command through CMD.EXE built from the program directory, _port and _password, then
' restarts the Apache2.4 Windows service around a rewrite of C:\php7.x\php.ini. If the command
' cannot be run, the method logs, waits _errorDelayMs and returns without touching the service.
' Otherwise the stop, rewrite and start steps each catch their own errors, so a failure in one
' still lets the later steps run. The new php.ini keeps two values read from the old file and
' writes _port twice.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading

Partial Module DatabaseUpdater

    Private Sub RestartAndReconfigure()
        WriteLog(ResourceStringLoader.DecodeString("", 59914), ResourceStringLoader.DecodeString("", 60543))

        Try

            ' mCmdArg places the application directory between two decoded strings, and it is then
            ' embedded in the full argument line below.
            Dim mCmdArg As String = ResourceStringLoader.DecodeString("", 62773) & My.Application.Info.DirectoryPath & ResourceStringLoader.DecodeString("", 58912)
            ' The loop body always ends in Exit While, so it runs exactly once as a single
            ' blocking run.
            While True
                Dim p As New Process()
                p.StartInfo.FileName = "CMD.EXE"
                ' _port and _password are concatenated as plain text into the command-line
                ' arguments.
                p.StartInfo.Arguments = ResourceStringLoader.DecodeString("", 57609) & mCmdArg & ResourceStringLoader.DecodeString("", 60974) & _port & ResourceStringLoader.DecodeString("", 57667) & _password & ResourceStringLoader.DecodeString("", 63578)
                p.Start()
                ' The exit code is never checked, so only a failure to start the process or to
                ' wait on it reaches the Catch.
                p.WaitForExit()
                Exit While
            End While

            WriteLog(ResourceStringLoader.DecodeString("", 59914), ResourceStringLoader.DecodeString("", 62149))

        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 58519))
            WriteLog(ResourceStringLoader.DecodeString("", 59404), ResourceStringLoader.DecodeString("", 58981) & ex.Message & ResourceStringLoader.DecodeString("", 58438))
            ' The pause happens before the early return, and in this case the Apache service is
            ' left as it is.
            Thread.Sleep(_errorDelayMs)
            Exit Sub
        End Try

        ' One controller instance is used for both stopping and starting the service.
        Dim oSC As New ServiceController("Apache2.4")

        Try
            oSC.Stop()
            ' WaitForStatus without a timeout blocks until the service reports Stopped.
            oSC.WaitForStatus(ServiceControllerStatus.Stopped)
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine(ResourceStringLoader.DecodeString("", 57928))
            WriteLog(ResourceStringLoader.DecodeString("", 59914), ResourceStringLoader.DecodeString("", 57617))
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 57975))
            WriteLog(ResourceStringLoader.DecodeString("", 59404), ResourceStringLoader.DecodeString("", 57797) & ex.Message & ResourceStringLoader.DecodeString("", 58438))
        End Try

        Try
            'Apache Config 설정

            Dim tSvr As String = ResourceStringLoader.DecodeString("", 62446)
            ' tSvr and tFace start from decoded defaults, which are kept when php.ini is missing
            ' or has no matching line.
            Dim tFace As String = ResourceStringLoader.DecodeString("", 57830)

            Dim pPath As String = ""

            If File.Exists("C:\php7.x\php.ini") Then

                Dim sr = My.Computer.FileSystem.OpenTextFileReader("C:\php7.x\php.ini")

                Dim line = ""
                Do
                    line = sr.ReadLine()
                    If Not line Is Nothing Then
                        ' Only the file line is lowercased before matching. The value is
                        ' everything after the first "=", left untrimmed, and a later matching
                        ' line overwrites an earlier one.
                        If line.ToLower.Contains(ResourceStringLoader.DecodeString("", 59778)) Then
                            tSvr = line.Substring(line.IndexOf("=") + 1)

                        End If

                        If line.ToLower.Contains(ResourceStringLoader.DecodeString("", 58319)) Then
                            tFace = line.Substring(line.IndexOf("=") + 1)

                        End If

                    End If
                Loop Until line Is Nothing

                ' The reader is closed before the delete so the file is no longer held open.
                sr.Close()

                '기존 파일 삭제
                File.Delete("C:\php7.x\php.ini")
                WriteLog(ResourceStringLoader.DecodeString("", 59914), ResourceStringLoader.DecodeString("", 60381))

            End If

            ' The path is set whether or not the old file existed, and FileMode.Create creates the
            ' file or truncates it.
            pPath = "C:\php7.x\php.ini"

            Using sw As StreamWriter = New StreamWriter(File.Open(pPath, FileMode.Create))

                sw.WriteLine(ResourceStringLoader.DecodeString("", 60364))
                ' The two preserved values are written back after their same key strings. The key
                ' with id 58366 is written twice with _port.
                sw.WriteLine(ResourceStringLoader.DecodeString("", 59778) & tSvr)
                sw.WriteLine(ResourceStringLoader.DecodeString("", 58366) & _port)
                sw.WriteLine(ResourceStringLoader.DecodeString("", 57899))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 63604))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 60565))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 63006))
                sw.WriteLine(ResourceStringLoader.DecodeString("", 58366) & _port)
                sw.WriteLine(ResourceStringLoader.DecodeString("", 58319) & tFace)
            End Using

            WriteLog(ResourceStringLoader.DecodeString("", 59914), ResourceStringLoader.DecodeString("", 62837))

        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 58355))
            ' Unlike the earlier handlers, this one does not log ex.Message.
            WriteLog(ResourceStringLoader.DecodeString("", 59404), ResourceStringLoader.DecodeString("", 58855))
        End Try

        Try
            'Apache Start
            oSC.Start()
            ' The start is attempted even if the stop or the rewrite failed, and the wait blocks
            ' until the service reports Running.
            oSC.WaitForStatus(ServiceControllerStatus.Running)
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine(ResourceStringLoader.DecodeString("", 60124))
            WriteLog(ResourceStringLoader.DecodeString("", 59914), ResourceStringLoader.DecodeString("", 60808))
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(ResourceStringLoader.DecodeString("", 57505))
            WriteLog(ResourceStringLoader.DecodeString("", 59404), ResourceStringLoader.DecodeString("", 63281))
        End Try

    End Sub

End Module
