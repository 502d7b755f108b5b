Public Class ZzDebug
    <Fact>
    Public Sub Dbg()
        Dim temp = "/tmp/ipa017dbg/t" & Guid.NewGuid().ToString("N") & "/"
        Directory.CreateDirectory(temp)
        Dim svc As New Service1()
        svc.TempPath = temp
        svc.loglevel = "debug"
        svc.Logfile = "/tmp/ipa017dbg/log.txt"
        File.WriteAllText(temp & "job1.pdf", "%PDF-1.4")
        File.WriteAllText(temp & "job1.tmp", "/nowhere/configured/job1.pdf")
        svc.StartProcess()
        Console.WriteLine(String.Join(",", Directory.GetFiles(temp)))
    End Sub
End Class
