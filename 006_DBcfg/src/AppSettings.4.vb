' Runs database batch scripts and a guided full install against a MySQL server, sharing the
' module-level Connection, ServerName, PortNumber, UserId and Password. Each routine that
' completes ends the same way. It opens a new DBConnecter, reads the first value returned for
' "show tables", and writes it into the global lc_time_names setting. RunFullInstall alone checks
' disk space first, waits for the Y key, and may switch PortNumber to 3306 before it uses the
' connection.
Imports System.IO
Imports System.Threading

Partial Module AppSettings

    ''' <summary>
    ''' Runs db_transfer.bat from dir_path and blocks until it exits, passing the current PortNumber
    ''' in the arguments, then reconnects with the module credentials.
    ''' </summary>
    Private Sub StartSetupLocal(dir_path As String)
        Process.Start(New ProcessStartInfo(dir_path & "\db_transfer.bat") With {
            .CreateNoWindow = False,
            .WorkingDirectory = dir_path,
            .WindowStyle = ProcessWindowStyle.Hidden,
            .UseShellExecute = False,
            .Arguments = "-u" & CStr(PortNumber) & " -h localhost",
            .Verb = "runas"
        }).WaitForExit()

        Console.WriteLine("数据库迁移完成")

        Connection = New DBConnecter(ServerName, PortNumber, UserId, Password)
        Dim fieldNames As List(Of String) = Connection.GetAllFields("show tables")

        ' Uses the first value GetAllFields returns as the lc_time_names value; if the list is
        ' empty, fieldNames(0) throws.
        Connection.execute(String.Format("set global lc_time_names = '{0}'", fieldNames(0)))

    End Sub

    ''' <summary>
    ''' Same sequence as StartSetupLocal, but runs db_fix.bat and is publicly callable.
    ''' </summary>
    Public Sub StartSetup(dir_path As String)
        Process.Start(New ProcessStartInfo(dir_path & "\db_fix.bat") With {
            .CreateNoWindow = False,
            .WorkingDirectory = dir_path,
            .WindowStyle = ProcessWindowStyle.Hidden,
            .UseShellExecute = False,
            .Arguments = "-u" & CStr(PortNumber) & " -h localhost",
            .Verb = "runas"
        }).WaitForExit()

        Console.WriteLine("数据库修复完成")

        Connection = New DBConnecter(ServerName, PortNumber, UserId, Password)
        Dim fieldNames As List(Of String) = Connection.GetAllFields("show tables")

        Connection.execute(String.Format("set global lc_time_names = '{0}'", fieldNames(0)))

    End Sub


    Public Sub RunFullInstall()
        Dim dumpLine As String
        Dim dumpPath As String = "my.sql"
        Dim dumpFile As StreamReader = My.Computer.FileSystem.OpenTextFileReader(InstallDirectory & "\db.ini")
        ' Reads every line, so a later dump_path line overrides an earlier one; if no line
        ' matches, dumpPath stays "my.sql".
        Do
            dumpLine = dumpFile.ReadLine()
            If dumpLine IsNot Nothing AndAlso dumpLine.ToLower().Contains("dump_path") Then
                ' Takes the text after the first '=' without trimming: "dump_path=D:\bak" gives
                ' "D:\bak", but "dump_path = D:\bak" gives " D:\bak". A matching line with no '='
                ' makes index 1 throw.
                dumpPath = dumpLine.Split("="c)(1)
            End If
        Loop While dumpLine IsNot Nothing
        dumpFile.Close()

        Dim bakSize As Long = GetDirectorySize(New DirectoryInfo(dumpPath))
        Dim fieldNames As List(Of String)
        For Each item As DriveInfo In DriveInfo.GetDrives()
            ' Builds a root such as "D:\" from dumpPath's first character and aborts only if that
            ' drive is ready and has less than four times the backup size free, e.g. a 10 GB
            ' backup needs 40 GB. If no drive matches, the check passes.
            If item.Name = dumpPath.Substring(0, 1).ToUpper() & ":\" AndAlso item.IsReady AndAlso (item.TotalFreeSpace - bakSize * 4) < 0 Then
                Console.WriteLine("Error:无足够空间")
                Return
            End If
        Next

        Console.WriteLine()
        Console.WriteLine("以管理员模式运行以进行数据库迁移")
        Console.WriteLine("按【Y】退出程序...")
        Console.WriteLine()
        Console.WriteLine("!!!!!!!!!!!!!!!!!!!!!!!!!!!!!入口1【android_dbx】 登录==war 改为替换掉 war")
        Dim ck As ConsoleKeyInfo
        Do
            ' Blocks until Y is pressed; other keys are echoed and ignored.
            ck = Console.ReadKey()
        Loop Until ck.Key = ConsoleKey.Y

        Connection = New DBConnecter(ServerName, PortNumber, UserId, Password)

        If Connection.testConnection() Then
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine("当前账号密码可用")
            Console.ResetColor()
        Else
            ' Falls back to port 3306 and, on success, stores it in PortNumber so the later
            ' reconnect in this method uses it.
            Connection = New DBConnecter(ServerName, 3306, UserId, Password)
            If Connection.testConnection() Then
                PortNumber = 3306
                Console.ForegroundColor = ConsoleColor.Green
                Console.WriteLine("当前账号密码可用：root6610")
                Console.ResetColor()
            Else
                Console.ForegroundColor = ConsoleColor.Magenta
                Console.WriteLine("当前账号密码不可用")
                Console.WriteLine("除1【android_dbx】 登录==war 改为替换掉 war 其他地方的替换都会出错，按任意键退出...")
                ' Pauses for ExitDelay, then returns without changing anything on the server.
                Thread.Sleep(ExitDelay)
                Return
            End If
        End If

        Console.ResetColor()

        ' The statements run in order; the first failure skips the rest, including flush
        ' privileges, and the method still continues.
        Try
            Connection.execute("alter user root@localhost identified with mysql_native_password by 'PASSWORD_PLACEHOLDER';")
            Connection.execute("alter user user_master@localhost identified with mysql_native_password by 'PASSWORD_PLACEHOLDER';")
            Connection.execute("alter user team_tour@localhost identified with mysql_native_password by 'PASSWORD_PLACEHOLDER';")
            Connection.execute("alter user game_admin@localhost identified with mysql_native_password by 'PASSWORD_PLACEHOLDER';")
            Connection.execute("alter user vip_monthly@localhost identified with mysql_native_password by 'PASSWORD_PLACEHOLDER';")
            Connection.execute("flush privileges;")
            Console.WriteLine("修改成功！")
        Catch ex As Exception
            Console.WriteLine("修改失败,跳过")
        End Try

        ' Opens a fresh connection after the account changes before setting lc_time_names.
        Connection = New DBConnecter(ServerName, PortNumber, UserId, Password)
        fieldNames = Connection.GetAllFields("show tables")

        Connection.execute(String.Format("set global lc_time_names = '{0}'", fieldNames(0)))


    End Sub

    ''' <summary>
    ''' Recursively adds the file lengths in d and all its subdirectories, e.g. a 3 MB file plus a
    ''' subfolder holding 2 MB gives 5 MB.
    ''' </summary>
    Private Function GetDirectorySize(d As DirectoryInfo) As Long
        Dim size As Long = 0

        ' 添加文件大小.
        For Each fi As FileInfo In d.GetFiles()
            size += fi.Length
        Next

        ' 添加作为子目录的文件大小.
        For Each di As DirectoryInfo In d.GetDirectories()
            size += GetDirectorySize(di)
        Next
        Return size
    End Function

End Module
