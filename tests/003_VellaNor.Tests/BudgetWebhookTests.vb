''' <summary>Budget warnings at 60/75/90 % are posted once each per month (state kept in the webhooks file).</summary>
Public Class BudgetWebhookTests
    Public Sub New()
        Umgebung.Init()
    End Sub

    <Fact>
    Public Sub Warnungen_werden_je_Schwelle_einmal_gesendet()
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim url As String = "http://127.0.0.1:" & port & "/hook/"
        Dim empfangen As New List(Of String)
        Using listener = Umgebung.Empfaenger(url, 200, empfangen)
            File.Delete(GlobalSettings.BudgetWebhookNotifierJson)
            Dim notifier As New BudgetWebhookNotifier(url, 100D, "kunde@example.org", "owner@example.org", "12", "Kanzlei")

            notifier.CheckAndSendAsync(50D).Wait()
            Assert.Empty(empfangen)

            notifier.CheckAndSendAsync(80D).Wait()
            Assert.Equal(2, empfangen.Count)
            Assert.Contains("""Treshhold"":""75""", empfangen(1))
            Assert.Contains("""PagesUsedThisMonth"":""12""", empfangen(1))

            notifier.CheckAndSendAsync(80D).Wait()
            Assert.Equal(2, empfangen.Count)

            notifier.CheckAndSendAsync(95D).Wait()
            Assert.Equal(3, empfangen.Count)
            Assert.Contains("""Treshhold"":""90""", empfangen(2))

            ' a later day of the same month: the state reads as if the warnings went out on another day
            Dim heute As String = Date.Now.ToString("dd.MM.yyyy")
            Dim andererTag As String = If(Date.Now.Day = 1, "02", "01") & heute.Substring(2)
            File.WriteAllText(GlobalSettings.BudgetWebhookNotifierJson, File.ReadAllText(GlobalSettings.BudgetWebhookNotifierJson).Replace(heute, andererTag))
            notifier.CheckAndSendAsync(95D).Wait()
            Assert.Equal(3, empfangen.Count)
            listener.Stop()
        End Using
    End Sub
End Class
