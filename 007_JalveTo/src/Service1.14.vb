' Sends each user a daily mail at 07:00. The mail lists that user's appointments due today and the
' item count of every non-empty box the user can access. While notifications are enabled, the
' timer handler does not return: it sleeps one minute per pass, and in the 07:00 minute it loads
' all appointments and walks the full user list, building an appointment string and a box summary
' for each user. Those strings fill an HTML template that is sent through basic SMTP or Microsoft
' OAuth2 SMTP, depending on the stored SMTP settings, and SendNotificationMail is used when
' neither is usable. OAuth2 credentials live in the shared SmtpO365OAuth2Object, whose fields are
' overwritten from the stored settings for each recipient.
Imports System.ServiceProcess

Imports System.Timers
Imports System.IO

Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.sellenex.ipadbconnect.enums
Imports pelvozo.OtherFunctions
Imports pelvozo.encryption
Imports ipa_api.sellenex.ipadbconnect.sellenex.lib
Imports GdPicture14
Imports SendGrid
Imports SendGrid.Helpers.Mail
Imports SendGrid.Helpers
Imports SendGrid.Helpers.Mail.Model
Imports System.Net.Mail
Imports Microsoft.Identity.Client
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json


Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' As an Async Sub, this blocks the timer's Elapsed call until the first Await that does not
    ''' complete at once. After that, the loop continues on whichever thread resumes the awaited
    ''' task, and the timer cannot observe when or whether the handler ends.
    ''' </summary>
    Private Async Sub gus_Elapsed(sender As Object, e As ElapsedEventArgs)

        ' One minute in milliseconds. Each pass sleeps this long before checking the clock, so the
        ' 07:00 test is sampled about once a minute plus the time the previous pass took.
        Dim i_sleep As Integer = 60000

        ' TXT holds the box summary of the user currently being mailed and is reassigned before
        ' each use.
        Dim TXT As String = ""
        Dim user_notif_text As String = ""

        Try

            ' The setting is read only once, when the handler starts, so changing it later does
            ' not stop a loop that is already running.
            If _globalAccountSettings.DeactivateUserNotifications = True Then
                Exit Sub
            End If
            Logger.Debug("User Notifications aktiviert")

            Do

                Threading.Thread.Sleep(i_sleep)

                ' Errors inside one pass are caught by the inner Catch so the loop keeps running.
                ' The daily block runs only when a pass wakes during minute 0 of hour 7.
                Try

                    'User Notifications
                    If Date.Now.Hour = 7 And Date.Now.Minute = 0 Then
                        Logger.Trace("Daily User-Notifications")

                        ' All appointments of all users are loaded once per daily run and reused
                        ' for every user below.
                        Dim AppointmentList As List(Of Object) = _ipaApi.GetAllAppointments.ResultObjectList
                        Logger.Trace("AppointmentList: " & AppointmentList.Count)

                        ' Distinct IDs of users who own at least one appointment. A user not in
                        ' this list skips the appointment scan but still gets the box check.
                        Dim user_to_check_list As New List(Of Integer)
                        For Each foo As Appointments_Object In AppointmentList
                            Logger.Trace("NotificationID: " & foo.AppointmentID & " docid: " & foo.docID)
                            If Not user_to_check_list.Contains(foo.UserID) Then
                                user_to_check_list.Add(foo.UserID)
                                Logger.Trace("added User: " & foo.UserID)
                            End If
                        Next

                        Logger.Trace("get all users")

                        ' Every user is visited, not only those with appointments, because the box
                        ' summary alone can trigger a mail.
                        For Each user As UserObject In _ipaApi.GetUserList.ResultObjectList

                            user_notif_text = ""

                            ' Created fresh for each user: parameter collects the template values
                            ' for SendNotificationMail, and appointments collects the matched
                            ' entries.
                            Dim bodyParams As New List(Of Object)
                            Dim parameter As New Dictionary(Of String, String)

                            Dim appointments As New List(Of String)
                            If user_to_check_list.Contains(user.ID) Then

                                ' This extra lookup is used here only for the email address in the
                                ' trace message.
                                Dim user_notification As UserObject = _ipaApi.GetUserInfo(user.ID)
                                Logger.Trace("get Appointments for User: " & user_notification.email)

                                For Each foo As Appointments_Object In AppointmentList

                                    Logger.Trace("Check Appointment: " & foo.AppointmentID & " docid: " & foo.docID)

                                    If user.ID = foo.UserID Then


                                        Dim check_notification As Boolean = False

                                        ' Appointments dated in the future never match. For today
                                        ' or earlier, the Wiederkehr value decides, and every case
                                        ' also requires Grund greater than zero.
                                        If foo.Timestamp.Date <= Today Then
                                            Select Case foo.Wiederkehr
                                                Case Wiederkehr.nur_einmal
                                                    ' A one-time appointment matches only on its own
                                                    ' date.
                                                    If foo.Timestamp.Date = Today Then
                                                        If foo.Grund > 0 Then
                                                            check_notification = True
                                                        End If
                                                    End If

                                                Case Wiederkehr.jeden_tag
                                                    If foo.Grund > 0 Then
                                                        check_notification = True
                                                    End If

                                                Case Wiederkehr.jede_Woche

                                                    ' Weekly matching compares weekdays, so an
                                                    ' appointment first dated on a Monday matches every
                                                    ' Monday from then on.
                                                    If foo.Timestamp.DayOfWeek = Now.DayOfWeek Then
                                                        If foo.Grund > 0 Then
                                                            check_notification = True
                                                        End If
                                                    End If

                                                Case Wiederkehr.jeden_monat


                                                    ' Monthly matching compares day numbers, so a start
                                                    ' on day 31 matches only in months that have a day
                                                    ' 31.
                                                    If foo.Timestamp.Day = Now.Day Then
                                                        If foo.Grund > 0 Then
                                                            check_notification = True
                                                        End If
                                                    End If

                                                    ' A start on 29 February is moved to the 28th in
                                                    ' non-leap years. With Timestamp month 2 and day 29,
                                                    ' this test needs Now in February with Now.Day + 1 =
                                                    ' 29, i.e. the 28th. In a leap year this test fails,
                                                    ' and the ordinary day check above matches on the
                                                    ' 29th instead.
                                                    If foo.Timestamp.Month = 2 Then
                                                        If foo.Timestamp.Day = 29 Then
                                                            If foo.Timestamp.Month = Now.Month Then
                                                                If foo.Timestamp.Day = Now.Day + 1 AndAlso Not Date.IsLeapYear(Now.Year) Then
                                                                    If foo.Grund > 0 Then
                                                                        check_notification = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                Case Wiederkehr.jedes_Jahr
                                                    ' Yearly matching needs both month and day to equal
                                                    ' today's. The block below treats 29 February the
                                                    ' same way as the monthly case.
                                                    If foo.Timestamp.Month = Now.Month Then
                                                        If foo.Timestamp.Day = Now.Day Then
                                                            If foo.Grund > 0 Then
                                                                check_notification = True
                                                            End If
                                                        End If
                                                    End If

                                                    If foo.Timestamp.Month = 2 Then
                                                        If foo.Timestamp.Day = 29 Then
                                                            If foo.Timestamp.Month = Now.Month Then
                                                                If foo.Timestamp.Day = Now.Day + 1 AndAlso Not Date.IsLeapYear(Now.Year) Then
                                                                    If foo.Grund > 0 Then
                                                                        check_notification = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                        If check_notification = True Then
                                            ' Each match becomes the document's original name in
                                            ' upper case followed by " Kommentar: ", the comment
                                            ' and ")". GetDocInfo is called once per matching
                                            ' appointment.
                                            Dim tt As String = _ipaApi.GetDocInfo(foo.docID).originalname.ToUpper & " Kommentar: " & foo.Kommentar & ")"
                                            appointments.Add(tt)

                                        End If

                                        Logger.Trace("added appointment: " & foo.AppointmentID & " docid: " & foo.docID)

                                    End If
                                Next

                                ' Matches are joined with ";", so two matches A and B give "A;B".
                                ' The joined string becomes both the Appointments template value
                                ' and the ##TXT## text.
                                If appointments.Count > 0 Then
                                    Dim appos As String = ""
                                    Dim first_app As Boolean = True
                                    For Each lu As String In appointments
                                        If first_app Then

                                            appos = appos & lu
                                            first_app = False
                                        Else
                                            appos = appos & ";" & lu
                                        End If
                                    Next
                                    parameter.Add("Appointments", appos)


                                    bodyParams.Add(parameter)
                                    user_notif_text = appos

                                End If


                            End If

                            ' Maps box name to item count, only for non-empty boxes the user can
                            ' access. A repeated box name makes Add throw; the inner Catch then
                            ' ends the current daily run for all remaining users.
                            Dim access_notification As New Dictionary(Of String, String)
                            Dim allboxesofaccount = _ipaApi.GetAllBoxesOfAccount
                            For Each box As Integer In allboxesofaccount
                                ' The access result is converted with CBool, so its value must be
                                ' convertible to Boolean.
                                If CBool(_ipaApi.GetUserAccessToBox(user.ID, box).Result) = True Then
                                    Dim l_boxcontent = _ipaApi.GetBoxContent(box, False)
                                    If l_boxcontent.Count > 0 Then
                                        Dim boxinfo = _ipaApi.GetBoxInfo(box)
                                        access_notification.Add(boxinfo.boxname, l_boxcontent.Count.ToString)
                                    End If

                                End If
                            Next

                            ' A mail is sent only when there is something to report: at least one
                            ' non-empty accessible box or at least one matched appointment.
                            If access_notification.Count > 0 Or appointments.Count > 0 Then

                                Dim content As String = ""
                                Dim first As Boolean = True
                                ' Builds name=count pairs joined by ";", so boxes Inbox with 3
                                ' items and Archive with 1 item give "Inbox=3;Archive=1".
                                For Each entry In access_notification
                                    Dim key As String = entry.Key
                                    Dim value As String = entry.Value
                                    If first = True Then

                                        content = content & key & "=" & value
                                        first = False
                                    Else
                                        content = content & ";" & key & "=" & value

                                    End If

                                Next

                                TXT = content

                                parameter.Add("User", user.loginname)
                                parameter.Add("Content", content)

                                bodyParams.Add(parameter)

                                Dim tos As List(Of String) = New List(Of String)
                                tos.Add(user.email)

                                Dim mConfig As SMTPConfig_Object = New SMTPConfig_Object()
                                ' SMTP settings are fetched again for every recipient, so each
                                ' mail uses the configuration stored at the time it is sent.
                                mConfig = _ipaApi.GetSMTP()

                                Dim OAuth2 As Object
                                ' When OAuth2 JSON is stored, its client_id, username and token
                                ' overwrite the shared SmtpO365OAuth2Object fields. When it is
                                ' empty, whatever values were set earlier remain and are used by
                                ' the checks below.
                                If String.IsNullOrEmpty(mConfig.OAuth2) = False Then
                                    OAuth2 = JsonConvert.DeserializeObject(mConfig.OAuth2)
                                    SmtpO365OAuth2Object.clientID = OAuth2("client_id")
                                    SmtpO365OAuth2Object.username = OAuth2("username")
                                    SmtpO365OAuth2Object.token = OAuth2("token")
                                End If

                                Dim mSmtpHost As String = mConfig.Host
                                Dim mSmtpUser As String = mConfig.User
                                ' The stored SMTP password is decrypted with StringEntschluesseln,
                                ' using the fixed key string passed here.
                                Dim mSmtpPWD As String = StringVerschlusseln.StringEntschluesseln(mConfig.Password, "YOUR_ENCRYPTION_KEY")
                                Dim mSmtpSSL As String = mConfig.SSL
                                Dim mSmtpPort As String = mConfig.Port

                                ' Basic auth needs only a host, while OAuth2_Microsoft needs both
                                ' a client ID and a token in the shared object. Any other
                                ' AuthType, or missing values, falls through to
                                ' SendNotificationMail.
                                If (mConfig.AuthType = "basic" AndAlso Not String.IsNullOrEmpty(mSmtpHost)) Or (mConfig.AuthType = "OAuth2_Microsoft" AndAlso Not String.IsNullOrEmpty(SmtpO365OAuth2Object.clientID) AndAlso Not String.IsNullOrEmpty(SmtpO365OAuth2Object.token)) Then
                                    Dim text As String = ""
                                    ' The HTML template is read from disk for every recipient. A
                                    ' missing file throws and is caught by the inner Catch, which
                                    ' stops the run for the remaining users.
                                    text = File.ReadAllText(AppPath & "\System\E-Mail Templates\IPA_OFFLINE_EMAIL_USERNOTIFICATION.html")
                                    Dim Betreff As String = "IPA User Notifications"

                                    ' Values are HTML-encoded so that characters such as < and &
                                    ' in user names, box names or comments appear as text in the
                                    ' mail body.
                                    text = text.Replace("##USER##", System.Net.WebUtility.HtmlEncode(user.loginname))
                                    text = text.Replace("##CONTENT##", System.Net.WebUtility.HtmlEncode(TXT))
                                    text = text.Replace("##TXT##", System.Net.WebUtility.HtmlEncode(user_notif_text))

                                    If mConfig.AuthType = "basic" Then
                                        SendEmail2(mSmtpUser, "", user.email, Betreff, text, mSmtpUser, mSmtpPWD, mSmtpHost, mSmtpPort, mSmtpSSL)
                                    ElseIf mConfig.AuthType = "OAuth2_Microsoft" Then
                                        ' AuthorizeO365SMTP is awaited before sending, and the
                                        ' token argument on the next call is read from
                                        ' SmtpO365OAuth2Object only after that await finishes.
                                        If mConfig.AuthType = "OAuth2_Microsoft" Then
                                            Await AuthorizeO365SMTP()
                                        End If
                                        ' OAuth2 mail always uses port 587 and the OAuth2 username
                                        ' as login, regardless of the port stored in the SMTP
                                        ' settings.
                                        SendEmailO365OAuth2(mSmtpUser, "", user.email, Betreff, text, SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token, "587", 587, False)
                                    End If

                                Else

                                    ' Without usable SMTP settings, the mail goes through
                                    ' SendNotificationMail with the named template and bodyParams
                                    ' instead of the local HTML file.
                                    SendNotificationMail(tos, "ipa_user_notification", "", "IPA User Notifications", bodyParams)

                                End If

                            End If


                        Next
                        Logger.Trace("daily user notification process done")
                    End If

                Catch ex As Exception
                    ' Logged only at trace level. The next pass wakes at least a minute later,
                    ' past 07:00, so a failed daily run is not repeated until the next day.
                    Logger.Trace(ex, "fail: " & ex.Message)
                End Try

            Loop

        Catch ex As Exception
            ' Reached only for errors outside the loop, such as reading the settings. The handler
            ' then ends and sends no further notifications.
            Logger.Error(ex, "Service timer error")
            Logger.Trace(ex, "Error: " & ex.Message)
        End Try

    End Sub

End Class
