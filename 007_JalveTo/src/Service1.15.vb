' These are background routines of the Windows service that share the _ipaApi connection and the
' SmtpAuthResult and SmtpO365OAuth2Object state. MonitorApiUsage and RestartServiceWatchdog are
' endless loops that wake once a minute and act only in fixed clock minutes. The first sends the
' day's ChatGPT token usage with the license key. The second restarts the monitored service twice
' a day and posts a JSON webhook when the restart fails. The remaining helpers send a templated
' mail, refresh the O365 SMTP token, and post JSON to a URL.
Imports System.Net.Http
Imports System.Text
Imports System.Threading
Imports pelvozo.logging
Imports pelvozo.OAuth
Imports Newtonsoft.Json

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Private Async Sub MonitorApiUsage()
        ' The value is used as milliseconds: 60000 ms is one minute per pass, so the
        ' minute-granular time check below is evaluated about once per minute.
        Dim secondsFor100Prozent As Integer = 60000
        Dim oIpa As New ZohoApiService()
        Try
            While True
                Thread.Sleep(secondsFor100Prozent)
                ' Überprüfen, ob es 0:01 Uhr ist
                If DateTime.Now.Hour = 0 And DateTime.Now.Minute = 1 Then

                    ' Only the first entry of each list is read. If either list is empty, Item(0)
                    ' throws, and because the Try wraps the whole While, that ends the loop after
                    ' logging.
                    Dim result As OperationalResult(Of String) = _ipaApi.GetLicenseKeyFromAccount()
                    Dim res = _ipaApi.GetAllChatGptLogsOfActualDay()
                    Dim lic As String = result.ResultList.Item(0).ToString
                    Dim chatgptModelName As String = res.ResultObjectList.Item(0).Model.ToString
                    Dim chatgptModelPromptToken As Integer = res.ResultObjectList.Item(0).PromptTokens
                    Dim chatgptModelCompletionToken As Integer = res.ResultObjectList.Item(0).CompletionTokens
                    Dim chatgptModelTotalToken As Integer = res.ResultObjectList.Item(0).TotalTokens
                    ' The token counts are passed in the order total, completion, prompt, after
                    ' the fixed source name "ipasrvc".
                    Await oIpa.SendUsageDataAsync(lic, "ipasrvc", chatgptModelName, chatgptModelTotalToken, chatgptModelCompletionToken, chatgptModelPromptToken)
                End If
            End While
        Catch ex As Exception
            ' Fehlerbehandlung und Protokollierung
            Logger.Error(ex, "Fehler beim Überwachen der API-Nutzung")
            Logger.Trace(ex, "Fehler beim Überwachen der API-Nutzung" & ex.Message)
        End Try
    End Sub

#Region "WEBHOOKS"

    Private Async Sub RestartServiceWatchdog()
        Dim checkIntervalMs As Integer = 60000
        Dim licenseManager As New LicenseSpring.LicenseManager()
        Try
            Logger.Debug("WATCHDOG_START_MESSAGE")
            While True
                ' This inner Try lies inside the loop, so an error in one pass is logged and the
                ' next minute's check still runs.
                Try
                    Thread.Sleep(checkIntervalMs)
                    ' AndAlso short-circuits, so the service is checked only at 6:00 or 20:00.
                    ' RestartService(…, 120) is called only if the service is running, and the
                    ' webhook is sent only when that restart returns False. For example, at 20:00
                    ' with the service running and a successful restart, nothing is sent.
                    If ((DateTime.Now.Hour = 6 And DateTime.Now.Minute = 0) Or (DateTime.Now.Hour = 20 And DateTime.Now.Minute = 0)) AndAlso IsServiceRunning("MONITORED_SERVICE_NAME") AndAlso Not RestartService("MONITORED_SERVICE_NAME", 120) Then
                        Dim result As OperationalResult(Of String) = _ipaApi.GetLicenseKeyFromAccount()
                        Dim hostName As String = Environment.MachineName
                        Dim version As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
                        Dim webhookUrl As String = "https://webhook.example/"
                        ' WebhookData is serialized into a JSON body with LicenseKey, Hostname and
                        ' Version, which SendWebhook then posts.
                        Dim jsonContent As String = JsonConvert.SerializeObject(New WebhookData() With {
                            .LicenseKey = result.ResultList(0),
                            .Hostname = hostName,
                            .Version = version
                        })
                        Await SendWebhook(webhookUrl, jsonContent)
                    End If
                Catch ex As Exception
                    Logger.Error(ex, "WATCHDOG_LOOP_ERROR")
                    Logger.Trace(ex, "WATCHDOG_LOOP_TRACE" & ex.Message)
                End Try
            End While
        Catch ex As Exception
            Logger.Error(ex, "WATCHDOG_ERROR")
            Logger.Trace(ex, "WATCHDOG_TRACE" & ex.Message)
        End Try
    End Sub

#End Region

    Private Async Function SendNotificationMail(sTo As List(Of String), sSubject As String, sPlainText As String, sTemplateId As String, ListOfPlaceholder As List(Of Object)) As Task
        Try

            Dim client As New SendGrid.SendGridClient("SENDGRID_API_KEY")
            Dim from As New SendGrid.Helpers.Mail.EmailAddress("no-reply@mailer.example")

            ' Initialisierung der SendGridMessage
            Dim msg As New SendGrid.Helpers.Mail.SendGridMessage()

            ' EmailAddress-Liste für die Empfänger erstellen
            Dim toEmailAddresses As New List(Of SendGrid.Helpers.Mail.EmailAddress)

            For Each el In sTo
                Dim needToEmail As String = el
                needToEmail = needToEmail.Replace("MailTo:", "")
                If Not String.IsNullOrWhiteSpace(needToEmail) Then
                    toEmailAddresses.Add(New SendGrid.Helpers.Mail.EmailAddress(needToEmail))
                End If
            Next
            ' Erstellung der E-Mail mit einem Absender, mehreren Empfängern und einem Template
            msg = SendGrid.Helpers.Mail.MailHelper.CreateMultipleTemplateEmailsToMultipleRecipients(
                from, toEmailAddresses, sTemplateId, ListOfPlaceholder)

            ' Senden der E-Mail und abrufen der SendGrid-Response
            Dim response = Await client.SendEmailAsync(msg)


        Catch ex As Exception

            ' Errors are logged without the exception and are not rethrown, so the awaiting caller
            ' completes normally.
            Logger.Error("Problems on sending mail.")

        End Try
    End Function

#Region "authentication"
    Private Async Function AuthorizeO365SMTP() As Task
        Try
            'Get New Token
            Dim LastEpiresOn As DateTime = Now.ToUniversalTime.AddMinutes(5)
            If Not IsNothing(SmtpAuthResult) AndAlso SmtpAuthResult.ExpiresOn > LastEpiresOn Then

            Else
                ' A new token is requested only when a client ID is configured. Otherwise
                ' SmtpAuthResult is left unchanged.
                If Not String.IsNullOrEmpty(SmtpO365OAuth2Object.clientID) Then
                    SmtpAuthResult = Await Office365.Connect(SmtpO365OAuth2Object.clientID, "O365_CONNECT_PARAMETER")
                End If
            End If
            If Not IsNothing(SmtpAuthResult) AndAlso Not String.IsNullOrEmpty(SmtpAuthResult.AccessToken.ToString) Then
                SmtpO365OAuth2Object.token = SmtpAuthResult.AccessToken.ToString
            End If
        Catch ex As Exception
            ' On any failure the stored token is cleared to an empty string.
            SmtpO365OAuth2Object.token = ""
        End Try
    End Function
#End Region

    Private Async Function SendPostRequestAsync(url As String, jsonContent As String) As Task
        ' A new HttpClient is created and disposed on each call. A non-success status does not
        ' throw and is only written to the console, while exceptions from PostAsync reach the
        ' caller.
        Using client As New HttpClient()
            Dim content As New StringContent(jsonContent, Encoding.UTF8, "application/json")

            Dim response As HttpResponseMessage = Await client.PostAsync(url, content)

            If response.IsSuccessStatusCode Then
                Console.WriteLine("API update executed successfully.")
            Else
                Console.WriteLine("API update failed with status code " & response.StatusCode)
            End If
        End Using
    End Function

End Class
