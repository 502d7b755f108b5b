' Sends budget warnings to a webhook when spending reaches 60, 75 and 90 percent of a monthly
' budget, once per threshold and month as recorded in a JSON state file. CheckAndSendAsync
' computes the percentage, loads the state once, and passes it through the three threshold steps
' in ascending order. SendAndTrackAsync posts through SendWarningAsync and then records and saves
' a marker.
Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json


Public Class BudgetWebhookNotifier
    Private ReadOnly _webhookUrl As String
    Private ReadOnly _monthlyBudget As Decimal

    Private ReadOnly _emailKundenNachrichten As String

    Private ReadOnly _LicenseOwnerEmail As String

    Private ReadOnly _PagesThisMonth As String

    Private ReadOnly _AccountName As String

    Public Sub New(webhookUrl As String,
               monthlyBudget As Decimal,
               emailKundenNachrichten As String,
               LicenseOwnerEmail As String,
               PagesThisMonth As String,
               AccountName As String)
        _webhookUrl = webhookUrl
        _monthlyBudget = monthlyBudget
        _emailKundenNachrichten = emailKundenNachrichten
        _LicenseOwnerEmail = LicenseOwnerEmail
        _PagesThisMonth = PagesThisMonth
        _AccountName = AccountName
    End Sub


    Public Async Function CheckAndSendAsync(actualUsedCosts As Decimal) As Task
        ' A zero or negative budget disables all warnings and also prevents a division by zero
        ' below.
        If _monthlyBudget <= 0 Then Return

        ' For example, costs of 80 against a budget of 100 give 80, which reaches the 60 and 75
        ' thresholds but not 90.
        Dim percentUsed As Decimal = (actualUsedCosts / _monthlyBudget) * 100D
        Dim state As SentThresholdState = LoadState()
        ' The month and year form part of each marker, so every threshold can fire again once this
        ' string changes.
        Dim datum As String = DateTime.Now.ToString("MM.yyyy")

        ' 60 %
        Await SendAndTrackAsync(60, percentUsed, actualUsedCosts, datum, state)

        ' 75 %
        Await SendAndTrackAsync(75, percentUsed, actualUsedCosts, datum, state)

        ' 90 %
        Await SendAndTrackAsync(90, percentUsed, actualUsedCosts, datum, state)

    End Function

    ''' <summary>
    ''' Hier Versand und Tracking bzw. Persistenz kombiniert
    ''' </summary>
    Private Async Function SendAndTrackAsync(
        threshold As Integer,
        percentUsed As Decimal,
        actualUsedCosts As Decimal,
        datum As String,
        state As SentThresholdState
        ) As Task
        ' If SendWarningAsync throws, no marker is added, the exception leaves this method, and
        ' CheckAndSendAsync skips the remaining thresholds, so the next call retries.
        If percentUsed >= threshold Then
            ' With threshold 75 the key is "60_75Prozent_gesendet_" followed by the month string,
            ' so keys differ per threshold and month.
            Dim markerKey As String = String.Format("60_{1}Prozent_gesendet_{0}", datum, threshold)
            If Not state.SentThresholds.Contains(markerKey) Then

                Await SendWarningAsync(actualUsedCosts, threshold)
                state.SentThresholds.Add(markerKey)
                ' Saving after each send keeps earlier markers on disk even if the post for a
                ' later threshold fails.
                SaveState(state)

                WorkingLogger.LogError(String.Format("Budgetwarnung fuer {0} Prozent wurde gesendet", threshold))
            End If
        End If
    End Function

    ''' <summary>
    ''' Any read or parse error yields an empty state, so warnings already sent this month would be
    ''' sent again.
    ''' </summary>
    Private Function LoadState() As SentThresholdState
        Try
            If Not File.Exists(GlobalSettings.BudgetWebhookNotifierJson) Then
                Return New SentThresholdState()
            End If

            Dim json = File.ReadAllText(GlobalSettings.BudgetWebhookNotifierJson)
            If String.IsNullOrWhiteSpace(json) Then
                Return New SentThresholdState()
            End If

            Return JsonConvert.DeserializeObject(Of SentThresholdState)(json)
        Catch
            Return New SentThresholdState()
        End Try
    End Function

    Private Sub SaveState(state As SentThresholdState)
        Dim Verzeichnis As String = Path.GetDirectoryName(GlobalSettings.BudgetWebhookNotifierJson)
        If Not Directory.Exists(Verzeichnis) Then
            Directory.CreateDirectory(Verzeichnis)
        End If

        ' The whole list is rewritten, and nothing here removes entries, so markers from earlier
        ' months stay in the file.
        Dim json = JsonConvert.SerializeObject(state, Formatting.Indented)
        File.WriteAllText(GlobalSettings.BudgetWebhookNotifierJson, json)

    End Sub


    Private Async Function SendWarningAsync(
        actualUsedCosts As Decimal,
        threshold As Integer
    ) As Task


        Dim payload As String = JsonConvert.SerializeObject(New Dictionary(Of String, String) From {
            {"Budget", _monthlyBudget.ToString()},
            {"OutputCosts", actualUsedCosts.ToString()},
            {"Treshhold", threshold.ToString()},
            {"Email", _emailKundenNachrichten},
            {"LicenseKey", GlobalSettings.LicensekeyString},
            {"LicenseOwnerEmail", _LicenseOwnerEmail},
                {"PagesUsedThisMonth", _PagesThisMonth},
                {"AccountName", _AccountName}
        })

        Using httpClient As New HttpClient()
            Using content As New StringContent(payload, Encoding.UTF8, "application/json")
                ' EnsureSuccessStatusCode throws on a non-success status, which keeps the caller
                ' from recording the marker.
                Dim response As HttpResponseMessage = Await httpClient.PostAsync(_webhookUrl, content)
                ' Wichtig: Nur weiter, wenn der Webhook-Aufruf erfolgreich war
                response.EnsureSuccessStatusCode()
            End Using
        End Using
    End Function

    Private Class SentThresholdState
        Public Property SentThresholds As List(Of String) = New List(Of String)()
    End Class

End Class
