Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports Newtonsoft
Imports System.IO.IsolatedStorage
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Net.Http
Imports Newtonsoft.Json

Public Class BudgetWebhookNotifier
    Private ReadOnly _webhookUrl As String     ' Adresse, an die POST gesendet wird
    Private ReadOnly _monthlyBudget As Decimal ' Budget pro Monat
    Private ReadOnly _emailKundenNachrichten As String
    Private ReadOnly _LicenseOwnerEmail As String
    Private ReadOnly _PagesThisMonth As String
    Private ReadOnly _AccountName As String

    Public Sub New(webhookUrl As String, monthlyBudget As Decimal, emailKundenNachrichten As String, LicenseOwnerEmail As String, PagesThisMonth As String, AccountName As String)
        _webhookUrl = webhookUrl
        _monthlyBudget = monthlyBudget
        _emailKundenNachrichten = emailKundenNachrichten 'E-Mail-Adresse des Kunden für Benachrichtigungen
        _LicenseOwnerEmail = LicenseOwnerEmail
        _PagesThisMonth = PagesThisMonth
        _AccountName = AccountName
    End Sub

    ''' <summary>
    ''' Prüft, ob ein Meilenstein erreicht ist, und sendet ggf. den POST-Request.
    ''' </summary>
    ''' <param name="actualUsedCosts">Aktuell genutzte Kosten in dieser Abrechnungsperiode.</param>

    Public Async Function CheckAndSendAsync(actualUsedCosts As Decimal) As Task
        If _monthlyBudget <= 0 Then Exit Function

        'Prozentwert analysieren
        Dim percentUsed As Decimal = (actualUsedCosts / _monthlyBudget) * 100

        Dim state = LoadState() 'JSON-Statusdatei laden, die bereits gesendete Meilensteine enthält, um Doppeltversand zu vermeiden

        'Monat aufzeichnen, in dem der Budgetlimit erreicht wurde (je Meilenstein eine Meldung pro Monat)
        Dim dateTimeBudgetReached As String
        Dim localTime As DateTime = DateTime.Now
        dateTimeBudgetReached = localTime.ToString("MMM yyyy")

        ' Prüfen, ob der erste Meilenstein erreicht ist Meilensteine prüfen/senden
        Await CheckThresholdAsync(60, percentUsed, actualUsedCosts, dateTimeBudgetReached, state)

        'Prüfen, ob der zweite Meilenstein erreicht ist
        Await CheckThresholdAsync(75, percentUsed, actualUsedCosts, dateTimeBudgetReached, state)

        'Prüfen, ob der dritte Meilenstein erreicht ist
        Await CheckThresholdAsync(90, percentUsed, actualUsedCosts, dateTimeBudgetReached, state)
    End Function

    ''' <summary>
    ''' Prüft, ob ein bestimmter Meilenstein erreicht wurde, und sendet den Webhook-POST-Request, falls ja und noch nicht gesendet.
    ''' </summary>
    ''' <param name="threshold">Meilenstein-Wert als Integer in %</param>
    ''' <param name="percentUsed">Prozentsatz der aktuell verwendeten Kosten</param>
    ''' <param name="actualUsedCosts">Aktuell genutzte Kosten in dieser Abrechnungsperiode.</param>
    ''' <param name="state">JSON-Liste zur Speicherung gesendeter Meilensteine</param>
    Private Async Function CheckThresholdAsync(threshold As Integer, percentUsed As Decimal, actualUsedCosts As Decimal, dateTimeBudgetReached As String, state As NotificationState) As Task
        If percentUsed < threshold Then
            Exit Function 'Meilenstein nicht erreicht
        End If

        Dim key As String = $"{dateTimeBudgetReached}- {threshold}"
        If state.SentThresholds.Contains(key) Then
            Exit Function ' Schwellwert wurde bereits gesendet
        End If

        'POST-Request absenden
        Await SendWebhookAsync(actualUsedCosts, threshold)

        ' Meilenstein als erreicht markieren und aufzeichnen
        state.SentThresholds.Add(key)

        'Kopie als gesendet aufzeichnen, um Doppeltversand zu vermeiden
        SaveState(state)
    End Function


    'Methode zum Laden der JSON-Datei
    Private Function LoadState() As NotificationState
        Try
            Dim json As String
            If File.Exists(GlobalSettings.BudgetWebhookNotifierJson) Then
                json = File.ReadAllText(GlobalSettings.BudgetWebhookNotifierJson)
            Else
                Return New NotificationState()
            End If
            If Not String.IsNullOrWhiteSpace(json) Then
                Dim result = JsonConvert.DeserializeObject(Of NotificationState)(json)
                Return result
            Else
                Return New NotificationState()
            End If
        Catch
            Return New NotificationState()
        End Try
    End Function

    Private Class NotificationState
        ' Liste der bereits gesendeten Meilensteine
        Public Property SentThresholds As New List(Of String)
    End Class

    ''' <summary>
    ''' Aufzeichnen, dass der Meilenstein schon gesendet wurde.
    ''' </summary>
    Private Sub SaveState(state As NotificationState)


        Dim folder = Path.GetDirectoryName(GlobalSettings.BudgetWebhookNotifierJson)
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If

        Dim json As String = JsonConvert.SerializeObject(state, Formatting.Indented)
        File.WriteAllText(GlobalSettings.BudgetWebhookNotifierJson, json)

    End Sub

    ''' <summary>
    ''' Versendet den JSON-POST-Request an den Webhook.
    ''' </summary>
    ''' <param name="actualUsedCosts">Aktuell genutzte Kosten.</param>
    ''' <param name="threshold">Erreichter Meilenstein als Integer.</param>
    Private Async Function SendWebhookAsync(actualUsedCosts As Decimal, threshold As Integer) As Task
        ' Payload zusammenbauen
        Dim payloadDict As New Dictionary(Of String, String)()

        'String-Werte von decimal (oder int)-Werte zum Headerwert konvertieren
        payloadDict.Add("MonthlyBudget", _monthlyBudget.ToString())
        payloadDict.Add("ActualUsage", actualUsedCosts.ToString())
        payloadDict.Add("Milestone", threshold.ToString())
        payloadDict.Add("CustomerEmail", _emailKundenNachrichten)
        payloadDict.Add("LicenseKey", GlobalSettings.LicensekeyString)
        payloadDict.Add("LicenseOwnerEmail", _LicenseOwnerEmail)
        payloadDict.Add("PagesThisMonth", _PagesThisMonth)
        payloadDict.Add("AccountName", _AccountName)
        Dim payloadJson = JsonConvert.SerializeObject(payloadDict)

        Using httpClient As New HttpClient()
            Using content = New StringContent(payloadJson, Encoding.UTF8, "application/json")
                Dim response = Await httpClient.PostAsync(_webhookUrl, content)
                ' Auf Fehler prüfen
                response.EnsureSuccessStatusCode()
            End Using
        End Using
    End Function
End Class
