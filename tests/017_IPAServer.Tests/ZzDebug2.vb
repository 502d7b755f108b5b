Public Class ZzDebug2
    <Fact>
    Public Sub Dbg2()
        Dim account = PipelineTests.Configure("/tmp/x017", New Dictionary(Of String, String) From {{"ocrActive", "1"}})
        Try
            Dim c = Service1.IpaApi.GetAllConfigs_alt().First(Function(k) k.FolderToWatch = "/tmp/x017")
            Dim svc As New Service1()
            Dim r = CType(GetType(Service1).GetMethod("ApplyConfiguration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(svc, {c}), pelvozo.logging.OperationalResult(Of String))
            Console.WriteLine("RESULT " & r.Success & " / " & r.ExceptionMessage & " / " & If(r.Exception IsNot Nothing, r.Exception.ToString(), ""))
        Finally
            PipelineTests.Unconfigure(account)
        End Try
    End Sub
End Class
