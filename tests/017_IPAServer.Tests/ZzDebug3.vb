Public Class ZzDebug3
    <Fact>
    Public Sub Dbg3()
        Dim s As New garnodex.SFTPServer.FtpServer("garnodex", "garnodex_test", "127.0.0.1")
        Dim r = s.CreateFoldersWithChildren("ipa017_dbg")
        Console.WriteLine("SFTP " & r.Success & " | " & r.HasError & " | " & r.ResultMessage & " | " & String.Join(";", r.ResultMessages) & " | " & r.ExceptionMessage & " | " & r.Result)
        Dim f As New garnodex.FTPsServer.FtpServer("garnodex", "garnodex_test", "127.0.0.1")
        Dim r2 = f.CreateFoldersWithChildren("ipa017_dbg2")
        Console.WriteLine("FTPS " & r2.Success & " | " & r2.HasError & " | " & r2.ResultMessage & " | " & r2.ExceptionMessage & " | " & r2.Result)
    End Sub
End Class
