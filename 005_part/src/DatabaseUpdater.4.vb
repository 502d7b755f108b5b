' Creates the database from the console: it shows the target host and port, checks that the port
' parses as an integer, and tests a connection. If that fails it tries the default port 3306. It
' then decrypts the definition file at _database and runs the result through the same connector as
' one SQL text. The connector is kept in the shared _activeConnector field, and each step is
' logged through WriteLog.
Option Strict On
Option Explicit On
Option Infer Off

Imports DBUpdate

Partial Module DatabaseUpdater

    Private Sub Run()
        Console.ResetColor()

        Console.WriteLine("")
        Console.WriteLine("データベース作成")
        Console.WriteLine("")

        Console.ForegroundColor = ConsoleColor.White
        Console.WriteLine("ホスト名: " & _server)
        Console.WriteLine("ポート番号: " & _port)

        Console.ResetColor()

        Console.WriteLine("")

        Dim sqlText As String = ""

        ' The converted value is thrown away; the call only rejects ports that are not numeric or
        ' overflow Int32, such as "abc" or "99999999999", before CInt is used below.
        Try
            Convert.ToInt32(_port)
        Catch ex As Exception
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("ポート番号は数以外受け付けません")
            WriteLog("エラー", "ポート番号は数以外受け付けません: " & _port & vbCrLf)
            Threading.Thread.Sleep(_errorDelayMs)
            Return
        End Try

        _activeConnector = New DBConnecter(_server, CInt(_port), _user, _password)
        If _activeConnector.testConnection() = True Then
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine("データベース接続成功")
            Console.ResetColor()
            Console.WriteLine("データベース作成の前に各端末のプロセスを停止してください")
            Console.WriteLine("")
            WriteLog("確認", "データベースへの接続に成功 " & _server & ":" & _port & vbCrLf)
        Else
            ' The fallback replaces _activeConnector, so a later execute goes to port 3306 even
            ' though _port still holds the rejected value.
            _activeConnector = New DBConnecter(_server, 3306, _user, _password)
            If _activeConnector.testConnection() = True Then
                Console.ForegroundColor = ConsoleColor.Green
                Console.WriteLine("デフォルトポート(3306)でデータベース接続成功")
                Console.ResetColor()
                Console.WriteLine("データベース作成の前に各端末のプロセスを停止してください")
                Console.WriteLine("")
                WriteLog("確認", "データベースへの接続に成功 " & _server & ":" & "3306" & vbCrLf)
            Else
                Console.ForegroundColor = ConsoleColor.Red
                Console.WriteLine("データベース接続失敗")
                Console.WriteLine("ホスト名及びポート番号を確認してください")
                ' The log records the configured port, not 3306, although both were tried.
                WriteLog("エラー", "データベースへの接続に失敗 " & _server & ":" & _port & vbCrLf)
                Threading.Thread.Sleep(_errorDelayMs)
                Return
            End If
        End If

        ' The whole file is read as text and decrypted in one step, so a read or decryption error
        ' ends the run with only a log entry and no console message.
        If IO.File.Exists(_database) Then
            Try
                sqlText = _cryptography.DecryptData(My.Computer.FileSystem.ReadAllText(_database))
                WriteLog("確認", "ファイルを読み込み " & _database & " ")
            Catch ex As Exception
                WriteLog("エラー", "ファイルを読み込み " & _database & " " & vbCrLf & ex.Message & vbCrLf)
                Return
            End Try
        Else
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("テーブル作成用の定義ファイルを見つけられませんでした")
            Console.WriteLine("ホスト名及びポート番号を確認してください")
            WriteLog("エラー", "テーブル作成用の定義ファイルを見つけられませんでした " & _database & vbCrLf)
            Threading.Thread.Sleep(_errorDelayMs)
            Return
        End If

        ' The Boolean from execute alone chooses the outcome, and both branches pause for
        ' _errorDelayMs before returning.
        If _activeConnector.execute(sqlText) = True Then
            Console.ForegroundColor = ConsoleColor.Green
            Console.WriteLine("データベース作成完了")
            WriteLog("確認", "データベース作成完了 " & vbCrLf)
            Threading.Thread.Sleep(_errorDelayMs)
            Return
        Else
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine("データベース作成失敗")
            WriteLog("エラー", "データベース作成失敗 " & vbCrLf)
            Threading.Thread.Sleep(_errorDelayMs)
            Return
        End If
    End Sub
End Module
