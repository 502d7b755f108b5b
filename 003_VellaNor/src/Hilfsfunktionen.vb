' Shared helpers for three separate tasks: reading a two-digit folder number out of a path, asking
' a remote lock endpoint whether the configured license key is blocked and ending the process if
' so, and posting JSON to a webhook. They share no state except values read from GlobalSettings.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Public Class Hilfsfunktionen
    Public Shared Function GetProcessFolder(givenPath As String) As String
        If String.IsNullOrEmpty(givenPath) Then Return String.Empty
        ' RightToLeft returns the last two-digit segment framed by \, / or %, so
        ' "C:\in\12\x\07\a.pdf" gives "07"; "123" never matches.
        Dim Match As Match = Regex.Match(givenPath, "[\\/%](?<folderNo>\d{2})[\\/%]", RegexOptions.RightToLeft)
        If Match.Success Then Return Match.Groups("folderNo").Value
        Return String.Empty
    End Function
    Public Shared Function Lizenzsperre() As Boolean
            Try
                ' Sets TLS 1.2 for the whole process, so later connections use it too.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                ' Abfrage-URL aus LizenzsperrUrl und Lizenzschluessel zusammensetzen
                Dim URI As String = GlobalSettings.LizenzsperrUrl.TrimEnd("/"c) & "/" & GlobalSettings.LicensekeyString
                Dim client As New HttpClient()
                Using client
                    client.Timeout = TimeSpan.FromSeconds(5)
                    ' Blocks on .Result; a timeout after 5 seconds throws and lands in the Catch.
                    Dim response = client.GetAsync(URI).Result
                    Dim body = response.Content.ReadAsStringAsync().Result
                    Dim mediaType = response.Content.Headers.ContentType?.MediaType
                    ' An HTML body such as an error page never counts as locked, even with status
                    ' 200.
                    If response.IsSuccessStatusCode AndAlso
                       Not body.TrimStart().StartsWith("<html", StringComparison.OrdinalIgnoreCase) AndAlso
                       Not body.TrimStart().StartsWith("<!doctype", StringComparison.OrdinalIgnoreCase) AndAlso
                       body.Contains(GlobalSettings.LicensekeyString) Then
                        ' Gesperrt, falls die Antwort den Lizenzschluessel enthaelt.
                        WorkingLogger.LogError("Lizenzsperre configuriert und aktiv. Schutzeinrichtung aktiv. Bitte mit IPA_install entfernen.")
                        ' Exit code 0 ends the process here.
                        Environment.Exit(0)
                        Return False
                    End If
                        ' True means not locked, so the caller keeps running.
                        Return True
                    End Using
            Catch ex As Exception
                WorkingLogger.LogDebug(String.Format("Lizenzsperre aktiv, aber Uri nicht erreichbar: {0}. Dienst läuft weiter.", ex.Message))
                ' An unreachable endpoint or any other exception counts as not locked.
                Return True
            End Try
    End Function
    Public Shared Async Function SendJsonToWebhook(jsonData As String, webhookUrl As String) As Task
        Using client As New HttpClient()
            Dim content As New StringContent(jsonData, Encoding.UTF8, "application/json")
            ' A failing status is only written to the console, while exceptions from PostAsync
            ' reach the awaiting caller.
            Dim response As HttpResponseMessage = Await client.PostAsync(webhookUrl, content)
            If response.IsSuccessStatusCode Then
                Console.WriteLine("JSON data sent successfully.")
            Else
                Console.WriteLine("Failed to send JSON data: " & response.StatusCode.ToString())
            End If
        End Using
    End Function
End Class
