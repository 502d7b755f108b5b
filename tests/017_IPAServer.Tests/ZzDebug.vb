Imports System.Threading
Public Class ZzDebug
    <Fact>
    Public Sub Dbg()
        Dim root = "/tmp/ipa017run/"
        If Directory.Exists(root) Then Directory.Delete(root, True)
        Dim watched = root & "in"
        Dim temp = root & "temp/"
        Directory.CreateDirectory(watched) : Directory.CreateDirectory(temp)
        Dim original = watched & "/scan.pdf"
        PipelineTests.ScannedPdf(original, "DOCUMENT ONE|Lieferschein 1001", "QR:SEPARATOR", "INVOICE 4711|Sehr geehrte Damen")
        Dim account = PipelineTests.Configure(watched, New Dictionary(Of String, String) From {{"BarcodeSplitting", "1"}, {"BarcodeValue", "SEPARATOR"}, {"BarcodetypForSplitting", "QR"}, {"DPIConvert2TIF", "200"}, {"ocrActive", "1"}, {"ocrlanguage", "German"}})
        Try
            Dim svc As New Service1() With {.TempPath = temp, .sleeptime = 100, .loglevel = "debug", .Logfile = root & "service.log", .AppPath = root}
            Dim loopThread As New Thread(AddressOf svc.WatchTemp)
            loopThread.Start()
            ' INWORKDATA_v6's hand-over: the file and its pointer in TempPath
            File.Copy(original, temp & "scan.pdf") : File.WriteAllText(temp & "scan.tmp", original)
            Dim t = 0
            While Not File.Exists(watched & "/scan.tif") AndAlso t < 60 : Thread.Sleep(500) : t += 1 : End While
            Thread.Sleep(2000)
            Console.WriteLine("after PDF job: watched=" & String.Join(",", Directory.GetFiles(watched)) & " temp=" & String.Join(",", Directory.GetFiles(temp)))
            File.Copy(watched & "/scan.tif", temp & "scan.tif") : File.WriteAllText(temp & "scan.tmp", watched & "/scan.tif")
            t = 0
            While File.Exists(temp & "scan.tif") AndAlso t < 120 : Thread.Sleep(500) : t += 1 : End While
            Thread.Sleep(3000)
            svc.EndAllLoops = True
            loopThread.Join(10000)
            Console.WriteLine("after TIFF job: watched=" & String.Join(",", Directory.GetFiles(watched)) & " temp=" & String.Join(",", Directory.GetFiles(temp, "*", SearchOption.AllDirectories)))
        Finally
            PipelineTests.Unconfigure(account)
        End Try
    End Sub
End Class
