
' Reuses _activeConnector while it still answers testConnection; otherwise it builds a new one
' from the module's _server, _port, _user and _password and falls back to port 3306. Progress goes
' to the console in color and to WriteLog. Nothing records which files already ran, so each call
' runs every file in the folder. On any failure the method waits _errorDelayMs and returns.
Partial Module DatabaseUpdater

    ' Applies the update scripts: the files of the folder "update" beside the program, in name order,
    ' each encrypted like the definition file (_database) and run as one SQL text; stops at the first failure.
    Private Sub RunDatabaseUpdate()
        Dim updateDir As String = Path.Combine(My.Application.Info.DirectoryPath, "update")
        If Not Directory.Exists(updateDir) Then
            WriteLog("確認", "更新ファイルなし " & updateDir & vbCrLf)
            Return
        End If

        If _activeConnector Is Nothing OrElse _activeConnector.testConnection() = False Then
            Dim port As Integer
            ' A non-numeric _port such as "" or "abc" becomes 3306.
            If Not Integer.TryParse(_port, port) Then port = 3306
            _activeConnector = New DBConnecter(_server, port, _user, _password)
            If _activeConnector.testConnection() = False Then
                ' The second try always uses 3306, so a wrong numeric port such as 3307 can still
                ' reach a server on the default port.
                _activeConnector = New DBConnecter(_server, 3306, _user, _password)
                If _activeConnector.testConnection() = False Then
                    Console.ForegroundColor = ConsoleColor.Red
                    Console.WriteLine("データベース接続失敗")
                    WriteLog("エラー", "データベースへの接続に失敗 " & _server & ":" & _port & vbCrLf)
                    Console.ResetColor()
                    Threading.Thread.Sleep(_errorDelayMs)
                    Return
                End If
            End If
        End If

        Console.ResetColor()
        Console.WriteLine("データベース更新")
        ' Ordinal order compares character codes, so "10.sql" runs before "2.sql" and "B" before
        ' "a"; numbers in names need a fixed width, such as 002 and 010.
        For Each updateFile As String In Directory.GetFiles(updateDir).OrderBy(Function(f) f, StringComparer.Ordinal)
            Dim done As Boolean = False
            Try
                ' A read or decrypt exception leaves done False, so it counts as a failed update
                ' like a False from execute.
                done = _activeConnector.execute(_cryptography.DecryptData(File.ReadAllText(updateFile)))
            Catch ex As Exception
                WriteLog("エラー", "ファイルを読み込み " & updateFile & vbCrLf & ex.Message & vbCrLf)
            End Try
            If done Then
                Console.ForegroundColor = ConsoleColor.Green
                Console.WriteLine("更新完了: " & Path.GetFileName(updateFile))
                WriteLog("確認", "更新完了 " & updateFile & vbCrLf)
            Else
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("更新失敗: " & Path.GetFileName(updateFile))
                WriteLog("エラー", "更新失敗 " & updateFile & vbCrLf)
                Console.ResetColor()
                Threading.Thread.Sleep(_errorDelayMs)
                ' Files before this one stay applied, and the files after it are not run.
                Return
            End If
        Next
        Console.ResetColor()
    End Sub

End Module
