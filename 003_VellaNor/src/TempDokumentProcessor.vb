' Moves documents from numbered temp subfolders into the matching inbox subfolders, after
' analysing each one and its attachments and writing the results to XML files. A thread-pool timer
' fires every two seconds, and each tick handles at most one document, the oldest in the temp
' folders. A shared flag stops ticks from overlapping. For each document the code waits until the
' file can be opened, skips content that ProcessedStateStore already knows, extracts text, fills
' placeholders through the Azure OpenAI service, writes the XML and then moves the main file to a
' free name in the inbox. Sidecar files next to the temp file (".nok" and ".markiertNOK") steer
' skipping and a 30-minute wait limit, and a monthly AI cost check can end the process.
Imports System.IO
Imports System.Threading
Imports Newtonsoft.Json

Public Class TempDokumentProcessor
    Implements IDisposable

    ''' <summary>
    ''' Inbox root taken from GlobalSettings in the constructor. The two-digit subfolder names under
    ''' it mirror those under the temp root.
    ''' </summary>
    Private ReadOnly _basisOrdner As String
    ''' <summary>
    ''' Read once when the instance is created, so a later change in GlobalSettings does not reach a
    ''' running instance.
    ''' </summary>
    Private ReadOnly _tempBasisOrdner As String = GlobalSettings.TempBasisOrdner
    Private _timer As Timer
    ''' <summary>
    ''' Set to 1 while a tick is working and to 0 when it ends, and only changed through
    ''' Interlocked, because timer callbacks can run at the same time on pool threads.
    ''' </summary>
    Private _laeuft As Integer = 0
    Private _disposed As Boolean = False

    ''' <summary>
    ''' Timer period. A tick that takes longer does not queue up work, because the guard in
    ''' RunVerarbeitung_AntisperreV1 makes the next ticks return at once.
    ''' </summary>
    Private Const SchleifenIntervallMs As Integer = 2000
    ''' <summary>
    ''' Caps the numbered names that ErzeugeZielpfad tries. Start also passes it to the timer as the
    ''' first delay in milliseconds.
    ''' </summary>
    Private Const MaxZielnamenVersuche As Integer = 1000

    ''' <summary>
    ''' Candidate filter used while scanning the temp folders. The set ignores case, so ".PDF"
    ''' matches ".pdf".
    ''' </summary>
    Private ReadOnly _erlaubteEndungen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {".eml", ".msg", ".pdf", ".doc", ".docx", ".txt"}
    ''' <summary>
    ''' Filter used inside analysis, so files in a ".Files" folder with other extensions, such as
    ''' the generated ".ipa.xml" files, are listed but not read.
    ''' </summary>
    Private ReadOnly _unterstuetzteAnalyseEndungen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {".eml", ".msg", ".pdf", ".doc", ".docx", ".txt"}

    Public Sub New()
        Me._basisOrdner = GlobalSettings.RA_Folder_Posteingang
    End Sub

    ''' <summary>
    ''' Checks that both roots are configured and exist before any timer runs, so a wrong setting
    ''' fails here with an exception instead of on every tick.
    ''' </summary>
    Public Sub Start()
        WorkingLogger.LogDebug("Temp-Dokument-Prozess wird gestartet ...")
        WorkingLogger.LogDebug("Überwachter Ordner: " + Me._basisOrdner)
        WorkingLogger.LogDebug("Überwachter Temp-Ordner: " + Me._tempBasisOrdner)

        If String.IsNullOrWhiteSpace(Me._basisOrdner) Then
            Throw New Exception("Der Ordner RA_Folder_Posteingang ist nicht konfiguriert.")
        End If

        If Not Directory.Exists(Me._basisOrdner) Then
            Throw New DirectoryNotFoundException("Der Ordner RA_Folder_Posteingang existiert nicht: " + Me._basisOrdner)
        End If

        If String.IsNullOrWhiteSpace(Me._tempBasisOrdner) Then
            Throw New Exception("Der Ordner TempBasisOrdner ist nicht konfiguriert.")
        End If

        If Not Directory.Exists(Me._tempBasisOrdner) Then
            Throw New DirectoryNotFoundException("Der Ordner TempBasisOrdner existiert nicht: " + Me._tempBasisOrdner)
        End If

        ' The first tick fires after 1000 ms (the value of MaxZielnamenVersuche), then every 2000
        ' ms. The timer is kept in a field so that Stop can dispose it.
        Me._timer = New Timer(AddressOf Me.RunVerarbeitung_AntisperreV1, Nothing, MaxZielnamenVersuche, SchleifenIntervallMs)
        WorkingLogger.LogDebug("Temp-Dokument-Prozess wurde gestartet.")
    End Sub

    ''' <summary>
    ''' Disposing the timer stops further ticks. A tick that is already running is not waited for
    ''' and may finish after Stop returns.
    ''' </summary>
    Public Sub [Stop]()
        WorkingLogger.LogDebug("Temp-Dokument-Prozess wird gestoppt ...")
        If Me._timer IsNot Nothing Then
            Me._timer.Dispose()
            Me._timer = Nothing
        End If
        WorkingLogger.LogDebug("Temp-Dokument-Prozess wurde gestoppt.")
    End Sub

    ''' <summary>
    ''' Timer callback. Exchange writes 1 and returns the old value, so only the caller that saw 0
    ''' goes on, and the Finally block sets the flag back to 0 even after an exception. Exceptions
    ''' are logged here, so none escapes to the pool thread.
    ''' </summary>
    Private Sub RunVerarbeitung_AntisperreV1(state As Object)
        If Interlocked.Exchange(Me._laeuft, 1) = 1 Then
            Return
        End If

        Try
            Me.VerarbeiteEinenTempOrdner_MailV2()
        Catch ex As Exception
            WorkingLogger.LogError("Fehler beim Verarbeiten eines Temp-Dokuments: " + ex.ToString())
        Finally
            Interlocked.Exchange(Me._laeuft, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Handles one document from start to end. A ".nok" sidecar means the file is moved without
    ''' analysis. A file that is not yet readable is left for a later tick until it has waited 30
    ''' minutes. Content whose hash is already marked processed, failed analyses and successful ones
    ''' are all moved by SetMarkierungProcessedFinished in the Finally block, and only a success
    ''' carries the XML path.
    ''' </summary>
    Private Sub VerarbeiteEinenTempOrdner_MailV2()
        Dim tempDokument As DocumentEntry = Me.FindeNaechstesTempDokumentMail1()

        If tempDokument Is Nothing Then Return

        ' A sidecar named like "Brief.pdf.nok" sends the document straight to the inbox, flagged
        ' as not successful, with no XML. SetMarkierungProcessedFinished then deletes the sidecar.
        If File.Exists(tempDokument.TempHauptdateiPfad + ".nok") Then
            WorkingLogger.LogDebug("Temp-Hauptdatei enthält Nok Datei. Wird ignorier: " + tempDokument.TempHauptdateiPfad + ".")
            Dim ret = SetMarkierungProcessedFinished(tempDokument, Nothing, False)
            If Not ret Then
                WorkingLogger.LogError("Fehler beim Markieren der Temp-Hauptdatei als finished (nok found) : " + tempDokument.TempHauptdateiPfad + ".")
            End If
            Return
        End If

        WorkingLogger.LogDebug("VerarbeiteEinenTempOrdner_Mail:  Verarbeitung starten: Ordner: " + tempDokument.BasisordnerName + ". Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ". In original final: " + tempDokument.OriginalHauptdateiPfad + ". Files-Ordner: " + tempDokument.FilesOrdnerPfad + ".")

        Dim ergebnisSerialisierungsDateipfad As String = Nothing
        Dim verarbeitungErfolgreich As Boolean = False
        Dim feedbackSerialisierungVersuchErfolgt As Boolean = False
        Dim spaeterErneutVersuchen As Boolean = False

        Try
            'Test auf Lesbarkeit
            If Not Me.WirdDateiStabilLesbarAnalyse(tempDokument, 20, 250) Then
                If Me.IstTempHauptdateiUeberLimiteMins(tempDokument.TempHauptdateiPfad) Then
                    verarbeitungErfolgreich = False
                    ergebnisSerialisierungsDateipfad = Nothing
                    WorkingLogger.LogError("Temp-Hauptdatei ist nach Wartezeit nicht vollständig vorhanden oder lesbar (Wartezeit überschritten): " + tempDokument.TempHauptdateiPfad + ".")
                Else
                    WorkingLogger.LogDebug("Temp-Hauptdatei ist noch nicht stabil lesbar. Verarbeitung wird später erneut versucht: " + tempDokument.TempHauptdateiPfad + ".")
                    ' This flag is what makes the Finally block leave the file in the temp folder.
                    ' The Return still runs that Finally block.
                    spaeterErneutVersuchen = True
                    Return
                End If
                'sonst gehts weiter
                'und kommt über processedstate wieder zum Check, wenn was geändert wurde.
            End If

            Try
                'neue Dateisignatur – und ist diese Temp-Datei schon final verarbeitet?
                Dim aktuellerHash As String = ProcessedStateStore.BerechneHash(tempDokument.TempHauptdateiPfad)
                ' An empty hash skips this check, so analysis goes ahead. A known hash leads to
                ' Return, but the Finally block still moves the file, flagged as not successful.
                If Not String.IsNullOrEmpty(aktuellerHash) AndAlso ProcessedStateStore.IstVerarbeitet(tempDokument.OriginalHauptdateiPfad, aktuellerHash) Then
                    verarbeitungErfolgreich = False
                    ergebnisSerialisierungsDateipfad = Nothing
                    WorkingLogger.LogDebug("VerarbeiteEinenTempOrdner_Mail: Temp-Hauptdatei ist schon original finalisiert. Wird übersprungen: " + tempDokument.TempHauptdateiPfad + ".")
                    Return
                End If


                ' Set before the call, so the cost check at the end runs even when analysis
                ' throws. The Returns above leave the method before that check.
                feedbackSerialisierungVersuchErfolgt = True
                ergebnisSerialisierungsDateipfad = Me.FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox(tempDokument)
                ' The returned path counts only if the file really exists. An analysis that
                ' returns a path without writing the file is treated as a failure.
                If Not String.IsNullOrWhiteSpace(ergebnisSerialisierungsDateipfad) AndAlso File.Exists(ergebnisSerialisierungsDateipfad) Then

                    verarbeitungErfolgreich = True
                    WorkingLogger.LogDebug("Analyse und Serialisierung erfolgreich für Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ". Erzeugte Datei: " + ergebnisSerialisierungsDateipfad + ".")
                Else
                    verarbeitungErfolgreich = False
                    ergebnisSerialisierungsDateipfad = Nothing
                    WorkingLogger.LogError("Analyse und Serialisierung fehlgeschlagen für Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ".")
                End If

            Catch ex As Exception
                verarbeitungErfolgreich = False
                ergebnisSerialisierungsDateipfad = Nothing
                WorkingLogger.LogError("Fehler beim Markieren der Dateisignatur als processed für Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ". Fehler: " + ex.ToString() + ".")
            End Try

        Catch ex As Exception
            verarbeitungErfolgreich = False
            ergebnisSerialisierungsDateipfad = Nothing
            WorkingLogger.LogError("Analyse und Serialisierung fehlgeschlagen für Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ". In original final: " + tempDokument.OriginalHauptdateiPfad + ". Fehler: " + ex.ToString() + ".")
        Finally
            ' Runs on every way out except the ones where the file should stay in the temp folder.
            ' Its own Try keeps an error in the move from hiding the first error or from escaping
            ' the tick.
            Try
                If spaeterErneutVersuchen Then
                    'bleibt im Temp-Ordner für den nächsten Durchlauf
                ElseIf File.Exists(tempDokument.TempHauptdateiPfad) Then
                    If verarbeitungErfolgreich Then
                        ' Checks the XML file again just before the move, so a file that vanished
                        ' in the meantime is moved as a failure and no missing path is recorded.
                        If String.IsNullOrWhiteSpace(ergebnisSerialisierungsDateipfad) OrElse Not File.Exists(ergebnisSerialisierungsDateipfad) Then
                            verarbeitungErfolgreich = False
                            ergebnisSerialisierungsDateipfad = Nothing
                            WorkingLogger.LogError("Serialisierungsdatei fehlt, Hauptdatei wird NICHT kopiert: " + tempDokument.TempHauptdateiPfad + ".")
                        End If
                    End If

                    If Me.SetMarkierungProcessedFinished(tempDokument, ergebnisSerialisierungsDateipfad, verarbeitungErfolgreich) Then
                        WorkingLogger.LogDebug("Temp-Hauptdatei erfolgreich markiert (success=" + verarbeitungErfolgreich.ToString() + "). In original final: " + tempDokument.FinalerOriginalHauptdateiPfad + ".")
                    Else
                        WorkingLogger.LogError("Fehler beim Markieren der Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ".")
                    End If
                Else
                    WorkingLogger.LogError("Temp-Hauptdatei verschwunden, Markierung nicht möglich: " + tempDokument.TempHauptdateiPfad + ".")
                End If
            Catch ex As Exception
                WorkingLogger.LogError("Fehler beim Markieren der Temp-Hauptdatei: " + tempDokument.TempHauptdateiPfad + ". Fehler: " + ex.ToString() + ".")
            End Try
        End Try

        ' Reached only after analysis was attempted and the method did not Return early, so the
        ' cost check runs at most once per analysed document.
        If feedbackSerialisierungVersuchErfolgt Then
            Me.LogMonthlyCostsToEmailUsersAtTheEndOfMonth()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the waiting time on disk. The first call writes the current time in round-trip format
    ''' ("o") into a ".markiertNOK" sidecar and returns False. Later calls return True once 30
    ''' minutes have passed since that time. For example, a marker written at 10:00 gives False at
    ''' 10:29 and True at 10:30. Content that cannot be read as a date is overwritten, which starts
    ''' the clock again. Any I/O error returns False, so the file keeps waiting.
    ''' </summary>
    Private Function IstTempHauptdateiUeberLimiteMins(tempHauptdateiPfad As String) As Boolean
        Dim markerDateiPfad As String = tempHauptdateiPfad + ".markiertNOK"
        Try
            If Not File.Exists(markerDateiPfad) Then
                File.WriteAllText(markerDateiPfad, DateTime.Now.ToString("o"), System.Text.Encoding.UTF8)
                Return False
            End If

            Dim ersterStart As DateTime
            If Not DateTime.TryParse(File.ReadAllText(markerDateiPfad), ersterStart) Then
                File.WriteAllText(markerDateiPfad, DateTime.Now.ToString("o"), System.Text.Encoding.UTF8)
                Return False
            End If

            Dim laufzeit As TimeSpan = DateTime.Now - ersterStart
            ' The clock is the local DateTime.Now, both here and when the marker is written.
            Return laufzeit.TotalMinutes >= 30
        Catch ex As Exception
            WorkingLogger.LogError("Fehler beim Prüfen der Wartezeit für Temp-Hauptdatei: " + tempHauptdateiPfad + ". Fehler: " + ex.ToString() + ".")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The result object is late-bound (declared As Object), so TotalCost, TotalPages and
    ''' AccountName are looked up at run time. A missing member throws, and the Catch only logs it.
    ''' Environment.Exit is not caught and ends the whole process with exit code 0.
    ''' </summary>
    Private Sub LogMonthlyCostsToEmailUsersAtTheEndOfMonth()
        Try
            Dim res = VellaNor.IpaClient.GetAllChatGptCOSTLogsOfActualMonth()

            ' With no cost entries for the month, the process ends here and does no more AI work
            ' until it is started again.
            If res.ResultObjectList.Count = 0 Then
                WorkingLogger.LogError("Es können nicht die Gesamtkosten der Monats berechnet werden, da es keine Kosten-Einträge in cht_cost gibt.")
                Environment.Exit(0)
            End If

            Dim res_total As Object = res.ResultObjectList(0)

            ' If the month's cost is over budget, the warning webhook is sent synchronously
            ' through Wait before the process ends, so the request is not cut off by the exit.
            If res_total.TotalCost > GlobalSettings.AiBudget Then
                Hilfsfunktionen.SendJsonToWebhook(JsonConvert.SerializeObject(New Dictionary(Of String, String) From {
                                                {"AI_Budget", GlobalSettings.AiBudget},
                                                {"AI_Costs", res_total.TotalCost},
                                                {"AI_MonthDate", "Relevant month is the current month"},
                                                {"EmailTo", GlobalSettings.EmailFuerKundenNachrichten},
                                                {"licensekey", GlobalSettings.LicensekeyString},
                                                {"Email", GlobalSettings.LicenseLicensedUserEmail}
                                            }), GlobalSettings.WebhookUrl_WarningAiOverlimit).Wait

                WorkingLogger.LogError("Es werden keine AI Abfragen an OpenAI gemacht, da für den aktuellen Monat die Kosten größer als das Budget sind!")
                Environment.Exit(0)
            End If

            ' Below budget, any further alerting is left to BudgetWebhookNotifier. It gets the
            ' budget, the recipient addresses and the page and account data, and CheckAndSendAsync
            ' is also awaited synchronously.
            Dim webhookNotifier As New BudgetWebhookNotifier(GlobalSettings.WebhookUrl_WarningAiOverlimit, GlobalSettings.AiBudget, GlobalSettings.EmailFuerKundenNachrichten, GlobalSettings.LicenseLicensedUserEmail, res_total.TotalPages, res_total.AccountName)
            webhookNotifier.CheckAndSendAsync(res_total.TotalCost).Wait
        Catch ex As Exception
            WorkingLogger.LogError("Fehler beim berechnen und feedbacken der Kosten in der Funktion LogMonthlyCostsToEmailUsersAtTheEndOfMonth: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Scans only the subfolders "00" to "99" of the temp root, one level deep. Files that fail the
    ''' filter or throw while being described are skipped and logged at normal level, because they
    ''' may pass on a later tick. Of all candidates, the one with the earliest creation time (UTC)
    ''' is returned, and ties go to the path compared without case. Returns Nothing when none is
    ''' found.
    ''' </summary>
    Private Function FindeNaechstesTempDokumentMail1() As DocumentEntry
        ' Called before every scan, so it runs on every timer tick, whether or not a document is
        ' waiting.
        Hilfsfunktionen.Lizenzsperre()

        If Not Directory.Exists(Me._tempBasisOrdner) Then
            Return Nothing
        End If

        Dim temptreffer As New List(Of DocumentEntry)

        For i As Integer = 0 To 99
            ' The "00" format gives names such as "07", which match the check in
            ' IstGueltigeUnterordnerNummer.
            Dim tempUnterordnerName As String = i.ToString("00")
            Dim tempUnterordnerPfad As String = Path.Combine(Me._tempBasisOrdner, tempUnterordnerName)

            If Not Directory.Exists(tempUnterordnerPfad) Then Continue For

            For Each tempHauptdateiPfad As String In Directory.GetFiles(tempUnterordnerPfad, "*", SearchOption.TopDirectoryOnly)
                Try
                    If Not Me.IstGueltigeKandidatenTempHauptdateiPfad_Mail(tempHauptdateiPfad, tempUnterordnerName, tempUnterordnerPfad) Then Continue For
                    Dim treffer As DocumentEntry = Me.ErzeugeTempDokumentInfo_Mail(tempUnterordnerName, tempUnterordnerPfad, tempHauptdateiPfad)
                    temptreffer.Add(treffer)

                Catch ex As Exception
                    'nicht relevant - entspricht erst später dem Filter
                    WorkingLogger.LogNormal("Fehler beim Analysieren eines Temp-Dokuments, der vom Posteingang gepickt wurde und nicht konform mit den Filtern war (wird nicht als Error gewertet): " + tempHauptdateiPfad + ". Fehler: " + ex.Message + "")
                End Try
            Next
        Next

        If temptreffer.Count = 0 Then Return Nothing
        ' Each FileInfo reads the creation time while sorting. A file deleted in the meantime does
        ' not throw and sorts as an early date.
        Dim chronoliste As IOrderedEnumerable(Of DocumentEntry) = temptreffer.OrderBy(Function(p) New FileInfo(p.TempHauptdateiPfad).CreationTimeUtc).ThenBy(Function(p) p.TempHauptdateiPfad, StringComparer.OrdinalIgnoreCase)
        Return chronoliste.FirstOrDefault
    End Function

    ''' <summary>
    ''' Maps a temp path to its inbox counterpart by keeping the subfolder name and the file name.
    ''' For example, TempRoot\07\Brief.pdf gives Inbox\07\Brief.pdf, attachments in
    ''' Inbox\07\Brief.pdf.Files, XML output under
    ''' Inbox\07\#Archiv_Temppfad_Zusammenfassungen_und_Notizen and the name Brief_pdf.ipa.xml. The
    ''' final target stays empty until a move succeeds.
    ''' </summary>
    Private Function ErzeugeTempDokumentInfo_Mail(tempUnterordnerName As String, tempUnterordnerPfad As String, tempHauptdateiPfad As String) As DocumentEntry
        If String.IsNullOrWhiteSpace(tempUnterordnerName) Then Throw New ArgumentException("Der Name des Temp-Unterordners ist leer.", NameOf(tempUnterordnerName))
        If String.IsNullOrWhiteSpace(tempUnterordnerPfad) Then Throw New ArgumentException("Der Pfad des Basisordners ist leer.", NameOf(tempUnterordnerPfad))
        If String.IsNullOrWhiteSpace(tempHauptdateiPfad) Then Throw New ArgumentException("Der Pfad der Temp-Hauptdatei ist leer.", NameOf(tempHauptdateiPfad))

        Dim sauberTempUnterordnerPfad As String = Me.NormalisierePfad(tempUnterordnerPfad)
        Dim sauberTempHauptdateiPfad As String = Me.NormalisierePfad(tempHauptdateiPfad)
        Dim originalDateiname As String = Path.GetFileName(sauberTempHauptdateiPfad)
        If String.IsNullOrWhiteSpace(originalDateiname) Then Throw New Exception("Aus der Temp-Hauptdatei konnte kein Originaldateiname ermittelt werden: " + tempHauptdateiPfad)

        Dim basisordnerPfad As String = Path.Combine(Me._basisOrdner, tempUnterordnerName)
        Dim originalHauptdateiPfad As String = Path.Combine(basisordnerPfad, originalDateiname)

        Return New DocumentEntry() With {
            .BasisordnerName = tempUnterordnerName,
            .BasisordnerPfad = Me.NormalisierePfad(basisordnerPfad),
            .TempUnterordnerPfad = sauberTempUnterordnerPfad,
            .TempHauptdateiPfad = sauberTempHauptdateiPfad,
            .OriginalDateiname = originalDateiname,
            .OriginalHauptdateiPfad = Me.NormalisierePfad(originalHauptdateiPfad),
            .FinalerOriginalHauptdateiPfad = String.Empty,
            .FilesOrdnerPfad = Me.NormalisierePfad(originalHauptdateiPfad + ".Files"),
            .HatFilesOrdner = Directory.Exists(originalHauptdateiPfad + ".Files"),
            .SerializedOrdnerPfad = Path.Combine(Me.NormalisierePfad(basisordnerPfad), "#Archiv_Temppfad_Zusammenfassungen_und_Notizen"),
            .DatDateiname = Me.BaueDatDateiname(originalDateiname)
        }
    End Function

    ''' <summary>
    ''' Returns True only for an existing file with an allowed extension whose parent folder, after
    ''' normalising, is the scanned two-digit subfolder. Sidecar files such as ".nok" and
    ''' ".markiertNOK" never pass, because their extensions are not in the allowed set.
    ''' </summary>
    Private Function IstGueltigeKandidatenTempHauptdateiPfad_Mail(tempHauptdateiPfad As String, tempUnterordnerName As String, tempUnterordnerPfad As String) As Boolean
        If String.IsNullOrWhiteSpace(tempHauptdateiPfad) Then Return False
        If String.IsNullOrWhiteSpace(tempUnterordnerName) Then Return False
        If Not File.Exists(tempHauptdateiPfad) Then Return False
        If Not Me.IstGueltigeUnterordnerNummer(tempUnterordnerName) Then Return False

        Dim extdata = Path.GetExtension(tempHauptdateiPfad)
        If Not Me._erlaubteEndungen.Contains(extdata) Then Return False

        Dim dateiname As String = Path.GetFileName(tempHauptdateiPfad)
        If dateiname.Equals(".ipafilemarker", StringComparison.OrdinalIgnoreCase) Then Return False
        If dateiname.EndsWith(".nok", StringComparison.OrdinalIgnoreCase) Then Return False

        Dim parentPath As String = Path.GetDirectoryName(tempHauptdateiPfad)
        If String.IsNullOrWhiteSpace(parentPath) Then Return False

        ' Both sides go through NormalisierePfad and are compared without case, so differences in
        ' how the paths are written do not reject a file.
        Return String.Equals(Me.NormalisierePfad(parentPath), Me.NormalisierePfad(tempUnterordnerPfad), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds a FileInfo from the temp path and hands over the subfolder name as the process folder
    ''' of the main document.
    ''' </summary>
    Private Function FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox(tempDokument As DocumentEntry) As String
        Dim fileinfo As New FileInfo(tempDokument.TempHauptdateiPfad)

        Return Me.FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox(fileinfo, tempDokument.FilesOrdnerPfad, tempDokument.BasisordnerName)
    End Function

    ''' <summary>
    ''' Returns the XML path of the main document, or Nothing if the main document failed or was
    ''' never written. A failed attachment is only logged and the loop goes on. A failed main
    ''' document ends the loop, so items sorted after it are not handled. Items sorted before it
    ''' have already been written.
    ''' </summary>
    Private Function FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox(hauptdatei As FileInfo, filesOrdnerPfad As String, basisordnerName As String) As String
        If hauptdatei Is Nothing Then Throw New ArgumentNullException(NameOf(hauptdatei))
        If String.IsNullOrWhiteSpace(basisordnerName) Then Throw New ArgumentException("Der Name des Temp-Unterordners ist leer.", NameOf(basisordnerName))

        Dim dokumentenListe As List(Of FileInfo) = Me.ErzeugeDokumentenListe_MailUndInbox(hauptdatei, filesOrdnerPfad)

        WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox von " & hauptdatei.FullName & " auf " & filesOrdnerPfad & ". Erzeugte Liste mit " & dokumentenListe.Count.ToString() & " Posten. ")
        Dim ordnerdateiname As String = Nothing
        Dim aktuellerNormalisierterPfad As String = Me.NormalisierePfad(hauptdatei.FullName)

        For Each d As FileInfo In dokumentenListe
            If d Is Nothing Then Continue For
            If Not d.Exists Then
                WorkingLogger.LogNormal("Das Dokument wird ignoriert, da es nicht (mehr) existiert: " & d.FullName)
                Continue For
            End If
            If Not Me.IstDokumentenTypAnalysierbar(d.FullName) Then
                WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox Das Dokument wird ignoriert, da es nicht analysierbar ist: " & d.FullName)
                Continue For
            End If

            WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox Das Dokument wird analysiert: " & d.FullName & " - Name: " & d.Name & " - Länge: " & d.Length.ToString())

            ' The main document is the temp file itself. Attachments come from the ".Files" folder
            ' in the inbox, so this path check is how the two are told apart.
            Dim istHauptdokument As Boolean = String.Equals(Me.NormalisierePfad(d.FullName), aktuellerNormalisierterPfad, StringComparison.OrdinalIgnoreCase)

            Try
                ' A new reader and a new AI service are created for each document, so nothing is
                ' shared between documents.
                Dim lesedienst As New DocumentTextReader()
                Dim leseergebnis As DocumentTextReadResult = lesedienst.ReadText(d.FullName)

                If leseergebnis Is Nothing Then Throw New Exception("Der Dokument-Textreader hat kein Ergebnis geliefert.")
                If Not leseergebnis.Success Then Throw New Exception("Der Dateiinhalt konnte nicht gelesen werden: " + leseergebnis.ErrorMessage)

                Dim dateiinhalt As String = If(leseergebnis.ExtractedText, String.Empty)

                WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox Dateiinhalt wird Analysiert: " & d.FullName & " - Dateityp: " & leseergebnis.FileType & " - Inhaltsgröße (bytes): " & dateiinhalt.Length.ToString())

                Dim processFolder As String
                If istHauptdokument Then
                    processFolder = basisordnerName
                Else
                    processFolder = Hilfsfunktionen.GetProcessFolder(d.FullName)
                End If

                Dim ergebnis As SerializedDocumentData = (New SerializedDocumentBuilder(processFolder)).Build(d, dateiinhalt)

                '######## AI
                Dim aiSettings As New AzureAiDocumentSettings() With {
                        .BaseUri = GlobalSettings.AzureOpenAiBaseUri,
                        .ApiKey = GlobalSettings.AzureOpenAiApiKey,
                        .Model = GlobalSettings.AzureOpenAiModel,
                        .TimeoutMinutes = GlobalSettings.AzureOpenAiTimeoutMinutes,
                        .MaxOutputTokens = GlobalSettings.AzureOpenAiMaxOutputTokens,
                        .MaxExtractedTextChars = GlobalSettings.AzureOpenAiMaxExtractedTextChars,
                        .SendExtractedTextAlways = GlobalSettings.AzureOpenAiSendExtractedTextAlways
                    }
                Dim aiservice As New AzureOpenAiDocumentService(aiSettings)
                Dim aiResolver As New AiTemplateBatchResolver(aiservice)
                ' Fills the placeholders in the built data in place. That data is what gets
                ' serialised next.
                aiResolver.ResolveAllPlaceholders(ergebnis, d, dateiinhalt)

                'Serialisierung
                Dim ordnerzielSerialisierung As String
                If istHauptdokument Then
                    ' Must give the same folder that ErzeugeTempDokumentInfo_Mail stores as
                    ' SerializedOrdnerPfad: inbox root, subfolder name and the archive folder
                    ' name.
                    ordnerzielSerialisierung = Path.Combine(Path.Combine(Me._basisOrdner, basisordnerName), "#Archiv_Temppfad_Zusammenfassungen_und_Notizen") 'hier exakt matchen!
                Else
                    ordnerzielSerialisierung = Me.ZieheSerialisierungsOrdnerAusFilesOrdner(d)
                End If

                ' CreateDirectory does nothing if the folder exists, so running it for every
                ' document is harmless.
                Directory.CreateDirectory(ordnerzielSerialisierung)
                Dim serialisierungsdateiname As String = Me.BaueDatDateiname(d.Name)
                Dim serialisierungspfad As String = Path.Combine(ordnerzielSerialisierung, serialisierungsdateiname)
                Dim serializer As New SerializedXmlService()
                Dim serpfad As String = serializer.CreateSerializedFile(ergebnis, serialisierungspfad)

                ' The path returned by the serializer is kept, not the one that was asked for.
                If istHauptdokument Then ordnerdateiname = serpfad

                WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox Dokument serialisiert: " & d.FullName & " - Serialisierung: " & serpfad & "")

            Catch ex As Exception
                WorkingLogger.LogError("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox Fehler beim Analysieren und Serialisieren des Dokuments: " & d.FullName & " - Hauptdokument: " & istHauptdokument.ToString() & " - Fehler: " + ex.ToString() + "")
                If istHauptdokument Then
                    ordnerdateiname = Nothing
                    Exit For
                End If
            End Try
        Next

        WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox " & hauptdatei.FullName & " auf " & filesOrdnerPfad & " - Final: " & If(ordnerdateiname, String.Empty) & "")
        Return ordnerdateiname
    End Function

    ''' <summary>
    ''' The main file comes first, then every file below the ".Files" folder, recursively. A HashSet
    ''' of normalised paths, compared without case, stops a path from being listed twice. The result
    ''' is sorted by full path, so the main file is not always first.
    ''' </summary>
    Private Function ErzeugeDokumentenListe_MailUndInbox(hauptdatei As FileInfo, filesOrdnerPfad As String) As List(Of FileInfo)
        Dim fileInfoList As New List(Of FileInfo)
        Dim fileInfoSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If hauptdatei IsNot Nothing Then
            If hauptdatei.Exists Then
                Dim hauptdateiPfad As String = Me.NormalisierePfad(hauptdatei.FullName)
                If fileInfoSet.Add(hauptdateiPfad) Then fileInfoList.Add(New FileInfo(hauptdateiPfad))
            End If
        End If

        ' For a mail (.eml or .msg) whose attachments must not be processed, the ".Files" folder
        ' is not read at all. The file extension is lowered before it is compared.
        If hauptdatei IsNot Nothing AndAlso New String() {".eml", ".msg"}.Contains(Path.GetExtension(hauptdatei.FullName).ToLowerInvariant()) AndAlso Not GlobalSettings.ProcessEMsgAttachments Then
            WorkingLogger.LogDebug("FuehreDokumentAnalyseUndSerialisierungDurch_MailUndInbox Hauptdatei ist eine Mail, Mail Attachments dürfen aber nicht explizit verarbeitet werden: " & hauptdatei.FullName & " Attachments werden ignoriert.")
            Return fileInfoList.OrderBy(Function(x) x.FullName, StringComparer.OrdinalIgnoreCase).ToList()
        End If

        If Not String.IsNullOrWhiteSpace(filesOrdnerPfad) AndAlso Directory.Exists(filesOrdnerPfad) Then
            For Each dateiPfad As String In Directory.GetFiles(filesOrdnerPfad, "*", SearchOption.AllDirectories)
                Try
                    If String.IsNullOrWhiteSpace(dateiPfad) Then Continue For
                    Dim sauberDateiPfad As String = Me.NormalisierePfad(dateiPfad)
                    ' Add runs first, so a path that does not exist is still marked as seen. The
                    ' file is listed only if it exists at that moment.
                    If fileInfoSet.Add(sauberDateiPfad) AndAlso File.Exists(sauberDateiPfad) Then fileInfoList.Add(New FileInfo(sauberDateiPfad))
                Catch ex As Exception
                    WorkingLogger.LogNormal("Fehler beim Laden eines Dokuments (Hauptdokument oder Unterdokuments) unterhalb von " & filesOrdnerPfad & ": " & dateiPfad & ". Fehler: " & ex.Message & " wird ignoriert.")
                End Try
            Next
        End If

        Return fileInfoList.OrderBy(Function(x) x.FullName, StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    ''' <summary>
    ''' Attachment XML goes next to the attachment. For example, Brief.pdf.Files\a.docx gives
    ''' Brief.pdf.Files\#Archiv_Dateianhang_Zusammenfassungen_und_Notizen. This folder lies inside
    ''' the scanned tree, so its XML files show up in later listings and are dropped by the
    ''' extension filter.
    ''' </summary>
    Private Function ZieheSerialisierungsOrdnerAusFilesOrdner(datei As FileInfo) As String
        If datei Is Nothing Then Throw New ArgumentNullException(NameOf(datei))
        If String.IsNullOrWhiteSpace(datei.DirectoryName) Then Throw New Exception("Der Serialisierungsordner konnte nicht bestimmt werden: " + datei.FullName)

        Return Path.Combine(datei.DirectoryName, "#Archiv_Dateianhang_Zusammenfassungen_und_Notizen")
    End Function

    ''' <summary>
    ''' The ".markiertNOK" check runs before the extension lookup. A file without an extension is
    ''' never analysed.
    ''' </summary>
    Private Function IstDokumentenTypAnalysierbar(dateiPfad As String) As Boolean
        If String.IsNullOrWhiteSpace(dateiPfad) Then Return False
        If dateiPfad.EndsWith(".markiertNOK", StringComparison.OrdinalIgnoreCase) Then Return False

        Dim endung As String = Path.GetExtension(dateiPfad)
        If String.IsNullOrWhiteSpace(endung) Then Return False

        Return Me._unterstuetzteAnalyseEndungen.Contains(endung)
    End Function

    ''' <summary>
    ''' Returns True as soon as the main file and every file below the ".Files" folder can be opened
    ''' exclusively in one pass. A failed pass, or an exception while listing, waits wartezeitMs and
    ''' tries again, up to versuche passes. Returns False at once if the main file is gone.
    ''' </summary>
    Private Function WirdDateiStabilLesbarAnalyse(tempDokument As DocumentEntry, versuche As Integer, wartezeitMs As Integer) As Boolean
        For i As Integer = 1 To versuche
            Try
                If Not File.Exists(tempDokument.TempHauptdateiPfad) Then Return False
                If Not Me.IstDateiLesbar(tempDokument.TempHauptdateiPfad) Then
                    Thread.Sleep(wartezeitMs)
                    Continue For
                End If

                If Directory.Exists(tempDokument.FilesOrdnerPfad) Then
                    Dim allefiles As String() = Directory.GetFiles(tempDokument.FilesOrdnerPfad, "*", SearchOption.AllDirectories)
                    If Not allefiles.All(Function(p) Me.IstDateiLesbar(p)) Then
                        Thread.Sleep(wartezeitMs)
                        Continue For
                    End If
                End If

                Return True
            Catch
                Thread.Sleep(wartezeitMs)
            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Exclusive read/write access with FileShare.None fails while any other process has the file
    ''' open. A read-only file also fails, because write access is requested. The stream is closed
    ''' at once.
    ''' </summary>
    Private Function IstDateiLesbar(dateiPfad As String) As Boolean
        Try
            Using fs As FileStream = File.Open(dateiPfad, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Order matters here. First the target folder and a ".markiertNOK" marker are created, then a
    ''' free target name is chosen, then ProcessedStateStore records the result, and only then is
    ''' the file moved. The state is recorded even if the move later fails. After a successful move
    ''' the marker and any ".nok" sidecar are deleted and the final path is stored on the entry.
    ''' Returns False only when the file is missing or the move fails.
    ''' </summary>
    Private Function SetMarkierungProcessedFinished(tempDokument As DocumentEntry, ByVal serializedXmlPath As String, ByVal erfolgreich As Boolean) As Boolean
        If tempDokument Is Nothing Then Throw New ArgumentNullException(NameOf(tempDokument))
        If Not File.Exists(tempDokument.TempHauptdateiPfad) Then
            WorkingLogger.LogError("Der TempHauptdateiPfad existiert nicht: " + tempDokument.TempHauptdateiPfad + ". Die Kopie kann nicht erfolgen! ")
            Return False
        End If

        'Markieren in Temp-Ordner, dass es der Post-Check-Prozess bearbeitet hat
        Dim markerDateiPfad As String = tempDokument.TempHauptdateiPfad + ".markiertNOK"
        Dim zielOriginalHauptdateiPfad As String = Path.GetDirectoryName(tempDokument.OriginalHauptdateiPfad)

        If String.IsNullOrWhiteSpace(zielOriginalHauptdateiPfad) Then Throw New Exception("Der Zielordner der Originalhauptdatei konnte nicht bestimmt werden: " + tempDokument.OriginalHauptdateiPfad)
        ' Creates the inbox subfolder in case it was never made, so the move does not fail on a
        ' missing folder.
        Directory.CreateDirectory(zielOriginalHauptdateiPfad)

        Try
            ' A marker that already exists keeps its time, so the 30-minute clock in
            ' IstTempHauptdateiUeberLimiteMins is not reset.
            If Not File.Exists(markerDateiPfad) Then
                File.WriteAllText(markerDateiPfad, DateTime.Now.ToString("o"), System.Text.Encoding.UTF8)
                WorkingLogger.LogDebug("Markierungsdatei wurde angelegt: " + markerDateiPfad + ".")
            End If
        Catch ex As Exception
            WorkingLogger.LogError("Die Markierungsdatei konnte nicht angelegt werden: " + markerDateiPfad + ". Fehler: " + ex.ToString() + ".")
        End Try


        'final ZielPfad
        Dim zielOriginalHauptdateiPfadFinal As String = Me.ErzeugeZielpfad(tempDokument.OriginalHauptdateiPfad)
        'state merken
        ProcessedStateStore.Markiere(tempDokument.TempHauptdateiPfad, zielOriginalHauptdateiPfadFinal, serializedXmlPath, erfolgreich)

        Try
            Dim tempDateiInfo As New FileInfo(tempDokument.TempHauptdateiPfad)
            ' Records length and last-write ticks under the final target path. Any error here is
            ' ignored, so a failure in this step does not stop the move.
            ProcessedStateStore.MerkeVerarbeitet(zielOriginalHauptdateiPfadFinal, tempDateiInfo.Length, tempDateiInfo.LastWriteTimeUtc.Ticks)
        Catch
        End Try

        'Datei umziehen
        Try
            If Not Me.VerschiebeDateiRobust(tempDokument.TempHauptdateiPfad, zielOriginalHauptdateiPfadFinal) Then
                Throw New IOException("Die Hauptdatei konnte nicht verschoben werden: " + zielOriginalHauptdateiPfadFinal)
            End If

            tempDokument.FinalerOriginalHauptdateiPfad = zielOriginalHauptdateiPfadFinal

            Try
                If File.Exists(markerDateiPfad) Then File.Delete(markerDateiPfad)
            Catch
            End Try

            Try
                Dim nokDateiPfad As String = tempDokument.TempHauptdateiPfad + ".nok"
                If File.Exists(nokDateiPfad) Then File.Delete(nokDateiPfad)
            Catch
            End Try

            WorkingLogger.LogDebug("SetMarkierungProcessedFinished success = " & erfolgreich.ToString() & ": Temp-Hauptdatei wurde als kopiert markiert: " + tempDokument.TempHauptdateiPfad + ". Alter Original Pfad: " & zielOriginalHauptdateiPfadFinal & ".")

            Return True

        Catch ex As Exception
            WorkingLogger.LogError("Die Hauptdatei konnte nicht als kopiert markiert werden: " + tempDokument.TempHauptdateiPfad + ". Alter Original Pfad: " & zielOriginalHauptdateiPfadFinal & ". Fehler: " + ex.ToString() + ".")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Up to 10 tries, with 500 ms between failed ones. A missing source or an existing target
    ''' returns False at once without retrying, because waiting would not change either.
    ''' </summary>
    Private Function VerschiebeDateiRobust(quellPfad As String, zielPfad As String) As Boolean
        For i As Integer = 1 To 10
            Try
                If Not File.Exists(quellPfad) Then
                    WorkingLogger.LogError("Die Quelldatei existiert nicht: " + quellPfad + ". Der Betrag wird verworfen! ")
                    Return False
                End If
                If File.Exists(zielPfad) Then
                    WorkingLogger.LogError("Die Zieldatei existiert bereits: " + zielPfad + ". Der Betrag wird verworfen! ")
                    Return False
                End If

                ' Clears only the Hidden attribute before the move. Any other attributes are left
                ' as they are.
                Me.MachedateiSichtbarOhneReadOnly(quellPfad)
                File.Move(quellPfad, zielPfad)

                Return True
            Catch ex As Exception
                WorkingLogger.LogError("Fehler beim VerschiebeDateiRobust (Versuch " & i.ToString() & ") von Datei: " & quellPfad & " -> " & zielPfad & ": " + ex.Message + ".")
                Thread.Sleep(500)
            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Keeps the name if no file exists at that path, otherwise adds a counter. For example,
    ''' Inbox\07\Brief.pdf that is taken gives Brief_1-MovedMailDuplikat-.pdf, then _2 and so on up
    ''' to _1000, after which an IOException is thrown.
    ''' </summary>
    Private Function ErzeugeZielpfad(basisPfad As String) As String
        If String.IsNullOrWhiteSpace(basisPfad) Then Throw New ArgumentException("Der Ziel-Basis-Pfad ist leer.", NameOf(basisPfad))
        Dim zielOrdner As String = Path.GetDirectoryName(basisPfad)
        Dim dateinameOhneEndung As String = Path.GetFileNameWithoutExtension(basisPfad)
        Dim dateiendung As String = Path.GetExtension(basisPfad)

        If String.IsNullOrWhiteSpace(zielOrdner) Then
            Throw New Exception("Der Ordner des Ziel-Basis-Pfad kann nicht ermittelt werden: " + basisPfad)
        End If


        Dim zielPfad As String = basisPfad

        If Me.IstZielpfadFrei(zielPfad) Then
            Return zielPfad
        End If

        For i As Integer = 1 To MaxZielnamenVersuche
            zielPfad = Path.Combine(zielOrdner, dateinameOhneEndung + "_" + i.ToString() + "-MovedMailDuplikat-" + dateiendung)

            If Me.IstZielpfadFrei(zielPfad) Then
                Return zielPfad
            End If
        Next

        Throw New IOException("Es konnte kein freier Zielname erzeugt werden. Maximale Versuche: " + MaxZielnamenVersuche.ToString() + ". Quelle: " + basisPfad)
    End Function

    ''' <summary>
    ''' Only a file counts as taken here. A folder with the same name is not checked.
    ''' </summary>
    Private Function IstZielpfadFrei(pfad As String) As Boolean
        If String.IsNullOrWhiteSpace(pfad) Then Return False

        If File.Exists(pfad) Then
            Return False

        End If

        Return True
    End Function

    ''' <summary>
    ''' Turns the extension into part of the name, so files that share a base name stay apart. For
    ''' example, Brief.pdf gives Brief_pdf.ipa.xml and Brief.docx gives Brief_docx.ipa.xml. A name
    ''' without an extension throws.
    ''' </summary>
    Private Function BaueDatDateiname(dateiname As String) As String
        If String.IsNullOrWhiteSpace(dateiname) Then Throw New ArgumentException("Der Dateiname ist leer.", NameOf(dateiname))
        Dim endung As String = Path.GetExtension(dateiname)

        If String.IsNullOrWhiteSpace(endung) Then
            Throw New Exception("Der Dateiname hat keine Endung: " + dateiname)

        End If

        Dim basisname As String = dateiname.Substring(0, dateiname.Length - endung.Length)
        Dim endungOhnePunkt As String = endung.TrimStart("."c)

        Return basisname + "_" + endungOhnePunkt + ".ipa.xml"

    End Function

    ''' <summary>
    ''' Accepts exactly two characters that parse as an integer from 0 to 99. For example, "07"
    ''' passes, while "7" and "100" fail the length check and "-1" fails the range check.
    ''' </summary>
    Private Function IstGueltigeUnterordnerNummer(ordnerName As String) As Boolean
        If String.IsNullOrWhiteSpace(ordnerName) Then Return False
        If ordnerName.Length <> 2 Then Return False
        Dim nummer As Integer
        If Not Integer.TryParse(ordnerName, nummer) Then Return False

        Return nummer >= 0 AndAlso nummer <= 99
    End Function

    ''' <summary>
    ''' A relative path is resolved against the current directory. A path that GetFullPath rejects
    ''' is returned trimmed, and an empty input gives String.Empty, so callers can compare the
    ''' result without further checks.
    ''' </summary>
    Private Function NormalisierePfad(pfad As String) As String
        If String.IsNullOrWhiteSpace(pfad) Then Return String.Empty

        Try
            Return Path.GetFullPath(pfad).Trim()
        Catch
            Return pfad.Trim()
        End Try
    End Function

    ''' <summary>
    ''' Throws on an empty or missing path. VerschiebeDateiRobust catches this and counts it as a
    ''' failed try.
    ''' </summary>
    Private Sub MachedateiSichtbarOhneReadOnly(dateiPfad As String)
        If String.IsNullOrWhiteSpace(dateiPfad) Then
            Throw New ArgumentException("Der Pfad der Hauptdatei ist leer.", NameOf(dateiPfad))
        End If

        If Not File.Exists(dateiPfad) Then
            Throw New FileNotFoundException("Die Hauptdatei existiert nicht.", dateiPfad)

        End If

        Dim attributes As FileAttributes = File.GetAttributes(dateiPfad)


        ' Hidden entfernen
        If (attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
            File.SetAttributes(dateiPfad, attributes And Not FileAttributes.Hidden)
        End If


    End Sub

    ''' <summary>
    ''' The flag makes a second call do nothing. Disposing only stops the timer, through Stop.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me._disposed Then Return

        Me.Stop()
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Holds the paths for one document. It is created by ErzeugeTempDokumentInfo_Mail and passed
    ''' through the processing steps of a single tick. SetMarkierungProcessedFinished writes
    ''' FinalerOriginalHauptdateiPfad after a successful move.
    ''' </summary>
    Private Class DocumentEntry
        Public Property BasisordnerName As String
        Public Property BasisordnerPfad As String
        Public Property TempUnterordnerPfad As String
        Public Property TempHauptdateiPfad As String
        Public Property OriginalDateiname As String
        Public Property OriginalHauptdateiPfad As String
        Public Property FinalerOriginalHauptdateiPfad As String
        Public Property FilesOrdnerPfad As String
        ''' <summary>
        ''' Set when the entry is created, so a ".Files" folder that appears later is not reflected
        ''' here, even though the listing reads the folder again.
        ''' </summary>
        Public Property HatFilesOrdner As Boolean
        Public Property SerializedOrdnerPfad As String
        Public Property DatDateiname As String

    End Class

End Class
