Imports System.Net

' Budget warnings of the AI requests (ChatGPT.CheckKiBudget → BudgetWebhookNotifier): each milestone of
' 60/75/90 % of the monthly budget is posted once to the webhook; the state file keeps what was sent.
Public Class BudgetWebhookTests

    <Fact>
    Public Sub A_milestone_is_posted_once_also_when_a_later_check_runs_in_another_minute()
        Dim stateFile = GlobalSettings.BudgetWebhookNotifierJson
        GlobalSettings.BudgetWebhookNotifierJson = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"), "budget.json")
        Dim url = "http://127.0.0.1:" & New Random().Next(20000, 40000) & "/hook/"
        Dim posted As New List(Of String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Threading.Tasks.Task.Run(
            Sub()
                While listener.IsListening
                    Try
                        Dim ctx = listener.GetContext()
                        Using r As New StreamReader(ctx.Request.InputStream)
                            SyncLock posted
                                posted.Add(r.ReadToEnd())
                            End SyncLock
                        End Using
                        ctx.Response.Close()
                    Catch
                        Exit While
                    End Try
                End While
            End Sub)
        Try
            Dim notifier As New BudgetWebhookNotifier(url, 100D, "kunde@example.org", "owner@example.org", "12", "Kanzlei")
            notifier.CheckAndSendAsync(80D).Wait()
            Assert.Equal(2, posted.Count)

            ' the next check, minutes later: the state reads as if the warnings went out at another time of day
            Dim sentAt = Date.Now
            File.WriteAllText(GlobalSettings.BudgetWebhookNotifierJson, File.ReadAllText(GlobalSettings.BudgetWebhookNotifierJson).Replace(sentAt.ToString("hh:mmtt"), sentAt.AddMinutes(-7).ToString("hh:mmtt")))
            notifier.CheckAndSendAsync(80D).Wait()

            Assert.Equal(2, posted.Count)
        Finally
            listener.Stop()
            GlobalSettings.BudgetWebhookNotifierJson = stateFile
        End Try
    End Sub
End Class
