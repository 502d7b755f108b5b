' Three endless polling loops of the Service1 Windows service. Once a minute they move documents
' into target boxes according to appointments, and they release documents held by offline users.
' Each loop sleeps 60 seconds and then works through the shared _ipaApi object, logging to Logger.
' None of them returns normally, so each must run on its own thread. The one-time loop acts on
' Wiederkehr 0 appointments whose Timestamp falls in the current minute. The recurring loop
' handles Wiederkehr 1 to 4; because it runs every minute, it writes an editID 315 report after
' each move and looks for such a report before moving again.
Imports System.ServiceProcess
Imports System.Threading

Imports pelvozo
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.ipadb_licensing
Imports Microsoft.Win32
Imports NLog

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Polls every 60 seconds for Wiederkehr 0 appointments whose Timestamp falls in the current
    ''' minute and moves the appointment's document into box Grund. Nothing is recorded after the
    ''' move, so the minute match alone decides: a Timestamp of 14:30 fires only in a pass that runs
    ''' between 14:30:00 and 14:30:59.
    ''' </summary>
    Private Sub RunOneTimeAppointmentLoop()
        Dim interval = 60000
        ' docID holds the document of the appointment visited last, so the outer error log can
        ' name it; it is not reset between passes.
        Dim docID As Integer = 0
        While True
            Try
                ' The sleep comes first, so the first check happens one minute after the loop
                ' starts.
                System.Threading.Thread.Sleep(interval)
                Try
                    Logger.Debug("checkBoxesOfAppointment")

                    Logger.Trace("checkBoxesOfAppointment ---------enter")
                    ' The full list is fetched on every pass, and the loop filters it by
                    ' Wiederkehr and time itself, so changed appointments are seen within about a
                    ' minute.
                    Dim TerminList = _ipaApi.GetAllAppointments.ResultObjectList
                    Logger.Trace("checkBoxesOfAppointment Anzahl an Terminen: " & TerminList.Count)

                    For Each Termin As Appointments_Object In TerminList
                        docID = Termin.docID
                        Logger.Trace("checkBoxesOfAppointment Termin: " & Termin.AppointmentID & " / Dokument: " & Termin.docID & " / Zielbox: " & Termin.Grund)
                        ' Only Wiederkehr 0 is handled here; other values fall through the Select
                        ' with no action, and values 1 to 4 are handled by
                        ' RunRecurringAppointmentLoop.
                        Select Case Termin.Wiederkehr
                            Case 0
                                ' Date, hour and minute are compared with the local clock and
                                ' seconds are ignored, e.g. a Timestamp of 14:30:45 matches a pass
                                ' at 14:30:05.
                                If Termin.Timestamp.Date = Today Then
                                    If Termin.Timestamp.Hour = Now.Hour Then
                                        If Termin.Timestamp.Minute = Now.Minute Then
                                            ' Grund must be positive to be used as the target box;
                                            ' otherwise the appointment is passed over.
                                            If Termin.Grund > 0 Then
                                                _ipaApi.SetBoxForDocumentDoc(Termin.docID, Termin.Grund)
                                                Logger.Trace("checkBoxesOfAppointment Box-Wechsel von Dokument: " & Termin.docID & " durchgeführt nach Box: " & Termin.Grund)
                                            End If
                                        End If
                                    End If
                                End If

                        End Select
                    Next
                Catch ex As Exception
                    ' The Try wraps the whole For Each, so an exception on one appointment ends
                    ' the rest of this pass; it is logged only at Trace level, and the next pass
                    ' retries every appointment.
                    Logger.Trace(ex, "checkBoxesOfAppointment check for Boxchange exception: " & ex.Message)
                End Try
            Catch ex As Exception
                ' Reached only for exceptions outside the inner Try, such as from the Sleep; docID
                ' then names the document visited last, possibly from an earlier pass, and the
                ' loop goes on.
                Logger.Error(ex, "checkBoxesOfAppointment while loop error with dOCID " & docID & " ...")
                Logger.Trace(ex, "checkBoxesOfAppointment while loop error with dOCID " & docID & " ..." & ex.Message)
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Polls every 60 seconds for recurring appointments: Wiederkehr 1 daily, 2 weekly, and 3 and 4
    ''' per the month-end and month-start comments. Each due document is moved into box Grund. An
    ''' appointment's Timestamp stays in the past once it is first due, so the due tests alone would
    ''' fire every minute. Each branch therefore scans the document's reports for an editID 315
    ''' entry whose additionalinfo contains both "Termin - &lt;boxname&gt;" and "Wiederkehr:
    ''' &lt;n&gt; -" within a time window. After a move it writes such a report, so later passes
    ''' skip the document.
    ''' </summary>
    Private Sub RunRecurringAppointmentLoop()
        Dim interval = 60000
        Dim docID As Integer = 0
        While True
            Try
                System.Threading.Thread.Sleep(interval)
                Try
                    Logger.Debug("checkBoxesOfAppointmentWithReminder")

                    Logger.Trace("checkBoxesOfAppointmentWithReminder ---------enter")

                    ' Called on every pass before the appointments are read; its return value is
                    ' not kept here.
                    _ipaApi.GetAllBoxesOfAccount()

                    Logger.Trace("checkBoxesOfAppointmentWithReminder GetAllBoxesOfAccount ---------done")

                    Dim TerminList = _ipaApi.GetAllAppointments.ResultObjectList
                    Logger.Trace("checkBoxesOfAppointmentWithReminder Anzahl an Terminen: " & TerminList.Count)

                    For Each Termin As Appointments_Object In TerminList
                        docID = Termin.docID
                        Logger.Trace("checkBoxesOfAppointmentWithReminder Termin: " & Termin.AppointmentID & " / Dokument: " & Termin.docID & " / Zielbox: " & Termin.Grund)
                        ' reminder starts True for each appointment and is cleared when a matching
                        ' report is found; only a True value leads to a move.
                        Dim reminder As Boolean = True
                        Select Case Termin.Wiederkehr
                            Case 1
                                ' Daily case: once Timestamp is in the past this test stays true,
                                ' so the once-a-day limit comes only from the report check below.
                                If Termin.Timestamp <= Now Then
                                    If Termin.Grund > 0 Then
                                        ' Reports and the box name are fetched only for
                                        ' appointments that are due and have a positive Grund.
                                        Dim repps = _ipaApi.GetReportsForDocID(Termin.docID)
                                        Dim boxname = _ipaApi.GetBoxInfo(Termin.Grund).boxname

                                        For Each report As DocReport_Object In repps.ResultObjectList
                                            ' Only reports with editID 315, the same id written by
                                            ' AddReportForDocID after a move, take part in the
                                            ' duplicate check.
                                            If report.editID = 315 Then
                                                ' A report counts only if written since midnight
                                                ' today. Example: moved at 08:01, the 08:02 pass
                                                ' finds today's report and skips; in the first pass
                                                ' after midnight the report is from yesterday, so
                                                ' the document is moved again.
                                                If report.timestamp >= Now.Date() Then
                                                    ' Both substrings must match, and they are exactly
                                                    ' what the report text written below contains, so
                                                    ' changing either text breaks the duplicate check;
                                                    ' the box name is read from GetBoxInfo at check
                                                    ' time, so after a box rename older reports no
                                                    ' longer match.
                                                    If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                        If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                            reminder = False
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                        If reminder = True Then
                                            _ipaApi.SetBoxForDocumentDoc(Termin.docID, Termin.Grund)
                                            ' The text contains "Termin - <boxname>" and
                                            ' "Wiederkehr: 1 -", which is what the check above
                                            ' searches for.
                                            _ipaApi.AddReportForDocID(Termin.docID, 315, False, "Termin - " & boxname & " (Wiederkehr: " & Termin.Wiederkehr & " - schon erledigt.)")
                                            Logger.Trace("checkBoxesOfAppointmentWithReminder - Doc " & Termin.docID & " - Doc Box " & Termin.Grund)

                                        End If
                                    End If
                                End If

                            Case 2
                                ' Weekly case: due only on the weekday of Timestamp and once
                                ' Timestamp itself has passed, so the first week fires at the
                                ' scheduled time and later weeks from the first pass of that
                                ' weekday.
                                If Termin.Timestamp.DayOfWeek = Now.DayOfWeek Then
                                    If Termin.Timestamp <= Now Then
                                        If Termin.Grund > 0 Then
                                            Dim repps = _ipaApi.GetReportsForDocID(Termin.docID)
                                            Dim boxname = _ipaApi.GetBoxInfo(Termin.Grund).boxname

                                            For Each report As DocReport_Object In repps.ResultObjectList
                                                If report.editID = 315 Then
                                                    ' A report blocks the move when its date plus seven
                                                    ' days is today or later. Example: a report on the
                                                    ' 3rd gives the 10th, so it blocks on every day from
                                                    ' the 3rd through the 10th.
                                                    If report.timestamp.AddDays(+7).Date >= Today Then
                                                        If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                            If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                reminder = False
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            If reminder = True Then
                                                _ipaApi.SetBoxForDocumentDoc(Termin.docID, Termin.Grund)
                                                ' The text carries "Wiederkehr: 2 -", so it is
                                                ' matched by the weekly check and not by the daily
                                                ' one.
                                                _ipaApi.AddReportForDocID(Termin.docID, 315, False, "Termin - " & boxname & " (Wiederkehr: " & Termin.Wiederkehr & " - in 1 Woche.)")
                                                Logger.Trace("checkBoxesOfAppointmentWithReminder - Doc " & Termin.docID & " - Doc Box " & Termin.Grund)

                                            End If
                                        End If
                                    End If
                                End If

                            ' Three branches are tried in order: a 29 February Timestamp during
                            ' February, a day-31 Timestamp in a 30-day month, then the general
                            ' case; the first two end with Exit Select, so the general case does
                            ' not also run for them.
                            Case 3, 4 ' monatsletzte und monatsersten
                                ' Leap-day branch: the inner Day - 1 = Now.Day test needs Now.Day
                                ' to be 28 (29 - 1), so a 29 February Timestamp is handled on the
                                ' 28th of February, in leap years too.
                                If Termin.Timestamp.Month = 2 Then
                                    If Termin.Timestamp.Day = 29 Then
                                        If Now.Month = 2 Then
                                            If Termin.Timestamp.Year <= Now.Year Then
                                                If Termin.Timestamp.Month = 2 Then
                                                    If Termin.Timestamp.Day - 1 = Now.Day Then
                                                        If Termin.Grund > 0 Then
                                                            Dim repps = _ipaApi.GetReportsForDocID(Termin.docID)
                                                            Dim boxname = _ipaApi.GetBoxInfo(Termin.Grund).boxname

                                                            For Each report As DocReport_Object In repps.ResultObjectList
                                                                If report.editID = 315 Then
                                                                    ' Wiederkehr 3 check: only a report from the current
                                                                    ' year and month blocks, so the move runs at most
                                                                    ' once per calendar month.
                                                                    If Termin.Wiederkehr = 3 Then 'monatsletzter tag

                                                                        If report.timestamp.Year = Today.Year Then
                                                                            If report.timestamp.Month = Today.Month Then
                                                                                If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                                                    If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                                        reminder = False
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    ElseIf Termin.Wiederkehr = 4 Then 'monatsersten termin
                                                                        ' Wiederkehr 4 check compares only the year, so any
                                                                        ' matching report from this calendar year blocks the
                                                                        ' move.
                                                                        If report.timestamp.Year = Today.Year Then
                                                                            If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                                                If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                                    reminder = False
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If

                                                                End If
                                                            Next
                                                            If reminder = True Then
                                                                _ipaApi.SetBoxForDocumentDoc(Termin.docID, Termin.Grund)
                                                                ' The report text carries both substrings that the
                                                                ' Wiederkehr 3 and 4 checks search for.
                                                                _ipaApi.AddReportForDocID(Termin.docID, 315, False, "Termin - " & boxname & " (Wiederkehr: " & Termin.Wiederkehr & " -")
                                                                Logger.Trace("checkBoxesOfAppointmentWithReminder - Doc " & Termin.docID & " - Doc Box " & Termin.Grund)

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Reached whenever Timestamp is 29 February and the
                                            ' current month is February, even if nothing was
                                            ' moved, so the later branches never run for such an
                                            ' appointment in February.
                                            Exit Select
                                        End If
                                    End If
                                End If

                                ' Day-31 branch: a Timestamp on the 31st is checked here when the
                                ' current month has 30 days; Timestamp.AddDays(-1) <= Now lets the
                                ' first move happen up to one day before the original Timestamp.
                                If Termin.Timestamp.Day = 31 Then
                                    If Date.DaysInMonth(Now.Year, Now.Month) = 30 Then
                                        If Termin.Timestamp.Year <= Now.Year Then
                                            If Termin.Timestamp.Month <= Now.Month Then
                                                If Termin.Timestamp.AddDays(-1) <= Now Then
                                                    If Termin.Grund > 0 Then
                                                        Dim repps = _ipaApi.GetReportsForDocID(Termin.docID)
                                                        Dim boxname = _ipaApi.GetBoxInfo(Termin.Grund).boxname

                                                        For Each report As DocReport_Object In repps.ResultObjectList
                                                            If report.editID = 315 Then
                                                                If Termin.Wiederkehr = 3 Then 'monatsletzter tag

                                                                    If report.timestamp.Year = Today.Year Then
                                                                        If report.timestamp.Month = Today.Month Then
                                                                            If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                                                If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                                    reminder = False
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                ElseIf Termin.Wiederkehr = 4 Then 'monatsersten termin
                                                                    If report.timestamp.Year = Today.Year Then
                                                                        If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                                            If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                                reminder = False
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If

                                                            End If
                                                        Next
                                                        If reminder = True Then
                                                            _ipaApi.SetBoxForDocumentDoc(Termin.docID, Termin.Grund)
                                                            _ipaApi.AddReportForDocID(Termin.docID, 315, False, "Termin - " & boxname & " (Wiederkehr: " & Termin.Wiederkehr & " -")
                                                            Logger.Trace("checkBoxesOfAppointmentWithReminder - Doc " & Termin.docID & " - Doc Box " & Termin.Grund)

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If


                                        ' Exits for every day-31 Timestamp in a 30-day month,
                                        ' whether or not the inner tests passed, so the general
                                        ' case below is skipped for it.
                                        Exit Select
                                    End If
                                End If


                                ' General case for the remaining Wiederkehr 3 and 4 appointments.
                                ' No day-of-month test is made, so once Timestamp has passed and
                                ' the year and month tests hold, the report check alone decides.
                                ' That gives one move per calendar month for 3 and one per
                                ' calendar year for 4, each on the first pass of that period.
                                If Termin.Timestamp.Year <= Now.Year Then
                                    If Termin.Timestamp.Month <= Now.Month Then
                                        If Termin.Timestamp <= Now Then
                                            If Termin.Grund > 0 Then
                                                Dim repps = _ipaApi.GetReportsForDocID(Termin.docID)
                                                Dim boxname = _ipaApi.GetBoxInfo(Termin.Grund).boxname

                                                For Each report As DocReport_Object In repps.ResultObjectList
                                                    If report.editID = 315 Then
                                                        If Termin.Wiederkehr = 3 Then 'monatsletzter tag

                                                            If report.timestamp.Year = Today.Year Then
                                                                If report.timestamp.Month = Today.Month Then
                                                                    If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                                        If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                            reminder = False
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                        ElseIf Termin.Wiederkehr = 4 Then 'monatsersten termin
                                                            If report.timestamp.Year = Today.Year Then
                                                                If report.additionalinfo.Contains("Termin - " & boxname) Then
                                                                    If report.additionalinfo.Contains("Wiederkehr: " & Termin.Wiederkehr & " -") Then
                                                                        reminder = False
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If

                                                        End If

                                                    End If
                                                Next
                                                If reminder = True Then
                                                    _ipaApi.SetBoxForDocumentDoc(Termin.docID, Termin.Grund)
                                                    _ipaApi.AddReportForDocID(Termin.docID, 315, False, "Termin - " & boxname & " (Wiederkehr: " & Termin.Wiederkehr & " -")
                                                    Logger.Trace("checkBoxesOfAppointmentWithReminder - Doc " & Termin.docID & " - Doc Box " & Termin.Grund)

                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                        End Select
                    Next
                Catch ex As Exception
                    ' Logged only at Trace level; an exception on one appointment stops the rest
                    ' of the list for this pass, and docID in the message names that appointment's
                    ' document.
                    Logger.Trace(ex, "checkBoxesOfAppointmentWithReminder check for Boxchange with doc " & docID & " -" & ex.Message)
                End Try
            Catch ex As Exception
                ' Catches exceptions outside the inner Try, such as from Thread.Sleep; the While
                ' then starts the next pass with another sleep.
                Logger.Error(ex, "checkBoxesOfAppointmentWithReminder while loop error with docID " & docID & " -")
                Logger.Trace(ex, "checkBoxesOfAppointmentWithReminder while loop error with docID " & docID & " -" & ex.Message)
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Calls FixDocsInUseByOfflineUsers once a minute, forever. Unlike the appointment loops, the
    ''' Sleep sits outside the Try, so only the API call's exceptions are caught and logged, and the
    ''' loop goes on after them.
    ''' </summary>
    Private Sub RunOfflineUserCleanupLoop()
        While True
            System.Threading.Thread.Sleep(60000)
            Try
                _ipaApi.FixDocsInUseByOfflineUsers()
                Logger.Trace("doFixDocsInUseByOffline - IPA.FixDocsInUseByOfflineUsers - executed")
            Catch ex As Exception
                ' Logged at Error and again at Trace with the message appended, the same pattern
                ' the appointment loops use.
                Logger.Error(ex, "doFixDocsInUseByOffline ------------------  ERROR")
                Logger.Trace(ex, "doFixDocsInUseByOffline ------------------" & " Error: " & ex.Message)
            End Try

        End While
    End Sub


End Class
