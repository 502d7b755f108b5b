' Sets up the shared test environment: one scratch folder per run under the temp path, global
' settings redirected into it, a file-writing helper and a small HTTP receiver. Parallel test runs
' are switched off for the whole assembly because all tests share GlobalSettings and this folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Points the service's settings at a scratch folder of this test run.</summary>
Friend Module Umgebung
    ''' <summary>
    ''' The GUID in "N" format (32 hex digits, no hyphens) gives each run a fresh folder.
    ''' </summary>
    Friend ReadOnly Wurzel As String = Path.Combine(Path.GetTempPath(), "vellanor_tests_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The module's shared constructor runs once, before the first use of any member, and redirects
    ''' every path setting so no test touches real folders.
    ''' </summary>
    Sub New()
        Directory.CreateDirectory(Wurzel)
        GlobalSettings.IPA_Logdatei_Ordner = Path.Combine(Wurzel, "log")
        GlobalSettings.IPA_RA_LogLevel = "ERROR"
        GlobalSettings.IPA_RA_StateOrdner = Path.Combine(Wurzel, "state")
        ' Only this setting carries a trailing separator; VerarbeitungsstatusTests sets it the
        ' same way when it swaps folders.
        GlobalSettings.TempBasisOrdner = Path.Combine(Wurzel, "temp") & Path.DirectorySeparatorChar
        GlobalSettings.BudgetWebhookNotifierJson = Path.Combine(Wurzel, "webhooks.json")
        GlobalSettings.ProzessordnerKonfigurationFile = Path.Combine(Wurzel, "KonfigIPA_RA.ini")
        GlobalSettings.DbConfigurationFile = Path.Combine(Wurzel, "Credentials_slk.json")
        GlobalSettings.RA_Folder_Posteingang = Path.Combine(Wurzel, "efach")
        GlobalSettings.BenutzerIniPfad = Path.Combine(Wurzel, "UserConfiguration.ini")
    End Sub

    ''' <summary>
    ''' Empty on purpose: calling it is enough to run the constructor.
    ''' </summary>
    Friend Sub Init()
    End Sub

    Friend Function Datei(name As String, inhalt As String) As String
        Dim pfad As String = Path.Combine(Wurzel, name)
        ' Names may contain subfolders, such as "temp/07/rechnung.pdf", which are created first.
        Directory.CreateDirectory(Path.GetDirectoryName(pfad))
        File.WriteAllText(pfad, inhalt)
        Return pfad
    End Function

    ''' <summary>A local HTTP receiver on url: each request is kept as "&lt;api-key header&gt; &lt;body&gt;" and answered with the status given.</summary>
    Friend Function Empfaenger(url As String, status As Integer, empfangen As List(Of String)) As Net.HttpListener
        Dim listener As New Net.HttpListener()
        ' HttpListener prefixes must end with "/". The caller owns the returned listener and stops
        ' it, which makes GetContext throw and ends the loop through the Catch.
        listener.Prefixes.Add(url)
        listener.Start()
        Threading.Tasks.Task.Run(
            Sub()
                While listener.IsListening
                    Try
                        Dim ctx = listener.GetContext()
                        Using r As New StreamReader(ctx.Request.InputStream)
                            ' The list is locked because the test thread may read it while the
                            ' receiver thread adds to it.
                            SyncLock empfangen
                                empfangen.Add(ctx.Request.Headers("api-key") & " " & r.ReadToEnd())
                            End SyncLock
                        End Using
                        ctx.Response.StatusCode = status
                        ' Close sends the response with the given status and an empty body.
                        ctx.Response.Close()
                    Catch
                        Exit While
                    End Try
                End While
            End Sub)
        Return listener
    End Function
End Module
