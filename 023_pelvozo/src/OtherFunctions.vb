' Shared helper functions with no shared state, so they can be called independently and in any
' order. Three functions send one HTML email each and report the outcome through
' logging.OperationalResult flags instead of throwing. One reads the OS version into a dictionary,
' and one turns date text into a period start and a period end that is a given number of days
' later. Two functions probe reachability: one by opening a URL, one by opening a TCP connection
' with a timeout. Most failures are caught and turned into flags, False or default values rather
' than exceptions.
Imports System.Net.Sockets
Imports Limilabs.Mail.Headers
Imports Limilabs.Mail
Imports Limilabs.Client.SMTP
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Net.Mime.MediaTypeNames

Public Class OtherFunctions

    ''' <summary>
    ''' Send an HTML email through an SMTP server
    ''' </summary>
    ''' <param name="_From">The email used as FROM</param>
    ''' <param name="_FromName">The name of the email sender</param>
    ''' <param name="_To">The email of the receiver</param>
    ''' <param name="_Subject">The subject of the email</param>
    ''' <param name="_BodyAsHtml">The email body as HTML</param>
    ''' <param name="_User">The Username of the SMTP server</param>
    ''' <param name="_Pass">The password of the SMTP user</param>
    ''' <param name="_Server">The name or IP of the SMTP server</param>
    ''' <param name="_Port">The port of the SMTP server</param>
    ''' <param name="_SSL">The flag if the SMTP server requires SSL or not</param>
    Public Shared Function SendEmail(_From As String, _FromName As String, _To As String, _Subject As String, _BodyAsHtml As String, _User As String, _Pass As String, _Server As String, _Port As String, Optional _SSL As Boolean = True) As logging.OperationalResult(Of String)
        ' The result starts with default flags, and only the success path sets Success. Any
        ' exception is stored in HasException and ExceptionMessage and is never rethrown, so
        ' callers must check the flags.
        Dim x_result As New logging.OperationalResult(Of String)
        Try
            Dim builder As New MailBuilder()
            ' The sender gets a display name. The recipient below is a single mailbox built from
            ' the whole _To text.
            builder.From.Add(New MailBox(_From, _FromName))
            builder.To.Add(New MailBox(_To))
            builder.Subject = _Subject
            builder.Html = _BodyAsHtml
            Dim email As IMail = builder.Create()

            ' The Using block disposes the connection even when connecting, login or sending
            ' throws. Close below is only reached on success.
            Using smtp As New Smtp

                If _SSL Then
                    ' _Port is a String and is converted implicitly to the numeric port. A
                    ' non-numeric value throws here and ends up in the Catch as HasException.
                    smtp.ConnectSSL(_Server, _Port)
                Else
                    smtp.Connect(_Server, _Port)
                End If

                ' Lets the library pick a login method from those the server offers, using the
                ' plain user name and password.
                smtp.UseBestLogin(_User, _Pass)

                ' Success is set once SendMessage returns without throwing. The returned send
                ' status is not inspected in this function.
                smtp.SendMessage(email)
                smtp.Close()
            End Using

            x_result.Success = True
        Catch ex As Exception
            x_result.HasException = True
            x_result.ExceptionMessage = ex.Message
        End Try
        Return x_result
    End Function

    ''' <summary>
    ''' Takes the same inputs and follows the same OperationalResult contract as SendEmail, but uses
    ''' System.Net.Mail's SmtpClient instead of the Limilabs client.
    ''' </summary>
    Public Shared Function SendEmail2(_From As String, _FromName As String, _To As String, _Subject As String, _BodyAsHtml As String, _User As String, _Pass As String, _Server As String, _Port As String, Optional _SSL As Boolean = True) As logging.OperationalResult(Of String)
        Dim x_result As New logging.OperationalResult(Of String)
        Try

            Dim tosend As String = _To

            Dim msg As New System.Net.Mail.MailMessage
            msg.From = New System.Net.Mail.MailAddress(_From)
            ' MailAddressCollection.Add(String) accepts a comma-separated list, so here _To can
            ' name several recipients. A malformed address throws FormatException, which the Catch
            ' records.
            msg.To.Add(tosend)
            msg.Subject = _Subject
            msg.IsBodyHtml = True
            msg.Body = _BodyAsHtml

            Dim mysmtp As New System.Net.Mail.SmtpClient(_Server)
            ' Implicit String-to-Integer conversion. Invalid text throws and is recorded as
            ' HasException.
            mysmtp.Port = _Port

            ' With SmtpClient, EnableSsl upgrades a plain connection through STARTTLS. It does not
            ' open an SSL connection from the start the way ConnectSSL does in SendEmail.
            If _SSL Then
                mysmtp.EnableSsl = True
            Else
                mysmtp.EnableSsl = False
            End If

            ' Send blocks until the server accepts or rejects the message. A rejection surfaces as
            ' an exception and is stored in ExceptionMessage.
            mysmtp.Credentials = New System.Net.NetworkCredential(_User, _Pass)
            mysmtp.Send(msg)

            x_result.Success = True
        Catch ex As Exception
            x_result.HasException = True
            x_result.ExceptionMessage = ex.Message
        End Try
        Return x_result
    End Function

    ''' <summary>
    ''' Authenticates with an OAuth2 access token instead of a password. The defaults connect in
    ''' plain mode to smtp.office365.com on port 587 and rely on the STARTTLS step below.
    ''' </summary>
    Public Shared Function SendEmailO365OAuth2(_From As String, _FromName As String, _To As String, _Subject As String, _BodyAsHtml As String, _User As String, _token As String, Optional _Server As String = "smtp.office365.com", Optional _Port As Integer = 587, Optional _SSL As Boolean = False) As logging.OperationalResult(Of String)
        Dim x_result As New logging.OperationalResult(Of String)
        Try
            Dim builder As New MailBuilder()
            builder.From.Add(New MailBox(_From, _FromName))
            builder.To.Add(New MailBox(_To, ""))
            builder.Subject = _Subject
            builder.Html = _BodyAsHtml
            Dim email As IMail = builder.Create()

            Using smtp As New Smtp

                If Not _SSL Then
                    smtp.Connect(_Server, _Port)
                Else
                    smtp.ConnectSSL(_Server, _Port)
                End If
                ' StartTLS is called after every connect. With the default _SSL = False, it
                ' upgrades the plain port-587 connection before the token is sent in LoginOAUTH2.
                smtp.StartTLS()
                ' Sends the user name and bearer token with the XOAUTH2 mechanism. A rejected or
                ' expired token throws and is recorded as HasException.
                smtp.LoginOAUTH2(_User, _token)

                Dim msg_sent As ISendMessageResult = smtp.SendMessage(email)
                ' Unlike SendEmail, this function checks the send status. A non-success status
                ' collects every server response, one per line, into ResultMessage and sets
                ' HasError rather than HasException, so callers can tell a server refusal apart
                ' from a thrown failure.
                If Not (msg_sent.Status = SendMessageStatus.Success) Then
                    Dim exceptionmessage As String = ""
                    For Each item In msg_sent.AllResponses
                        exceptionmessage += item.ToString() + vbNewLine
                    Next
                    x_result.Success = False
                    x_result.HasError = True
                    x_result.ResultMessage = exceptionmessage

                Else
                    x_result.Success = True
                    ' The success message text comes from StringResolver.
                    x_result.ResultMessage = StringResolver.ResolveString("", 63622)
                End If
                smtp.Close()
            End Using

            ' Returning inside the Using block still disposes the SMTP client.
            Return x_result
        Catch ex As Exception
            x_result.HasException = True
            x_result.ExceptionMessage = ex.Message
        End Try
        Return x_result
    End Function

    ''' <summary>
    ''' Get the windows version
    ''' </summary>
    Public Shared Function GetWindowsVersion() As Dictionary(Of String, String)
        ' Keys are fixed lower-case names. If a step throws, the keys added before it are still
        ' returned.
        Dim result As New Dictionary(Of String, String)
        Try
            Dim os As OperatingSystem = Environment.OSVersion()
            result.Add("majorversion", os.Version.Major.ToString())
            result.Add("minorversion", os.Version.Minor.ToString())
            result.Add("majorrevision", os.Version.MajorRevision.ToString())
            result.Add("minorrevision", os.Version.MinorRevision.ToString())
            result.Add("platform", os.Platform.ToString())
            ' Environment.OSVersion.ServicePack is an empty string when no service pack is
            ' installed, so this entry is usually empty.
            result.Add("servicepackversion", os.ServicePack.ToString())
            Return result
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Parse a date string into a period start and a period end shifted by the due days
    ''' </summary>
    ''' <param name="str">The date as text</param>
    ''' <param name="duedays">The days added to the period start to get the period end</param>
    Public Shared Function NormalizeDateFunction(str As String, vartype As String, Optional duedays As Integer = 0) As Dictionary(Of String, DateTime)
        ' ym holds the current gate regex. Three regex gates are checked in order, and the first
        ' that matches decides which list of exact formats is tried. Inside a list, the first
        ' format that parses wins.
        Dim ym As String = ""
        Dim result As New Dictionary(Of String, DateTime)
        ' Both values start at the DateTime default (MinValue). Comparing periodstart = Nothing
        ' therefore means "not parsed yet" and is the test each later format uses to decide
        ' whether to run.
        Dim periodstart As DateTime : Dim periodend As DateTime
        Dim boolNormalized = False
        Try
            ' The condition is always true, and each path through the body ends in Return or Exit
            ' While, so the body runs at most once and only serves as a block to leave early.
            While 15 < 114
                ' First gate: two digits, slash, one digit, slash, four digits. For "12/5/2021",
                ' "M/d/yyyy" gives 5 December 2021. For "25/3/2021", M=25 fails and the next
                ' format, "d/M/yyyy", gives 25 March 2021. "5/12/2021" does not match this gate.
                ym = "^\d{2}\/\d{1}\/\d{4}$"
                If Regex.Match(str, ym).Success Then
                    boolNormalized = True
                End If
                If boolNormalized Then
                    ' Midnight is appended so the text fits every format below, each of which ends
                    ' in "HH:mm:ss".
                    Dim strdate = str.Trim() + " 00:00:00"
                    If periodstart = Nothing Then
                        Try
                            ' ParseExact with InvariantCulture throws on a mismatch. The empty
                            ' Catch leaves periodstart at MinValue so the next format gets its
                            ' turn.
                            periodstart = DateTime.ParseExact(strdate, "M/d/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                            ' periodend is only assigned together with a successful periodstart,
                            ' so duedays shifts from the parsed date. For example, 5 December 2021
                            ' plus 30 days gives 4 January 2022.
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "d/M/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "d-M-yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "M-d-yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "MMM d yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "dd.M.yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "yyyy.M.d HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If
                    If periodstart = Nothing Then
                        Try
                            periodstart = DateTime.ParseExact(strdate, "yyyy-M-d HH:mm:ss", CultureInfo.InvariantCulture)
                            periodend = periodstart.AddDays(duedays)
                        Catch ex As Exception

                        End Try
                    End If

                    ' If this gate matched but no format parsed, both entries hold
                    ' DateTime.MinValue and the later fallbacks are never reached.
                    result.Add("periodstart", periodstart)
                    result.Add("periodend", periodend)
                    Return result
                End If

                ' PATTERN d-M-yyyy / dd-MM-yyyy
                If Not boolNormalized Then
                    ' Second gate: day-month-year joined by hyphens, with day 0–31 and month 0–12
                    ' and optional leading zeros. For example, "26-12-2020" passes, and "d-M-yyyy"
                    ' below gives 26 December 2020. "5-13-2021" fails the month range and moves
                    ' on.
                    ym = "^(?:[0-9]|0[1-9]|[12][0-9]|3[01])-(?:[0-9]|0[1-9]|1[012])-(\d{4})$"
                    If Regex.Match(str, ym).Success Then
                        boolNormalized = True
                    End If
                    If boolNormalized Then
                        Dim strdate = str.Trim() + " 00:00:00"
                        If periodstart = Nothing Then
                            Try
                                ' The formats in this list are tried in this order, and the first
                                ' success stops the others through the MinValue test.
                                periodstart = DateTime.ParseExact(strdate, "d-M-yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "d/M/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "d.M.yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "M.d.yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "M/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "dd.M.yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "dd-M-yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                ' This format string comes from StringResolver and is tried last
                                ' in this list.
                                periodstart = DateTime.ParseExact(strdate, StringResolver.ResolveString("", 59278), CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If

                        ' As with the first gate, a match with no successful format still returns
                        ' two MinValue entries.
                        result.Add("periodstart", periodstart)
                        result.Add("periodend", periodend)
                        Return result
                    End If
                End If

                ' Hot fix for 26.12.2020
                If boolNormalized
                    Exit While
                End If

                ' PATTER MMMM d (—) yyyy (— are not needed the empty space)
                If Not boolNormalized Then
                    ' Third gate: day, month and year separated by spaces, slashes or dots. It
                    ' accepts numeric or English month names, an optional leading zero and ordinal
                    ' suffixes such as st or th.
                    ym = "^(?:(?:31(?![ \/.]0?[2469]|11)(?= *|[ \/.]0?(?:[13578]|1[02]))(([ \/.])0?[13578]\2|(\x20))|(?:29|30)(?= *|[ \/.]0?(?:[13-9]|1[0-2])\3)(([ \/.])0?(?:[13-9]|1[0-2])\4|\x20)|(?:0?[1-9]|1\d|2[0-8])(?= *|([ \/.])0?(?:[1-9]|1[0-2])\5)(([ \/.])0?(?:[1-9]|1[0-2])\6|\x20))(?:\d{1,4})[ \/.]?( |th|nd|st|rd|)|(?:(?:31(?![ \/.]0?[2469]|11)(?=[ \/.]0?(?:[13578]|1[02]))(([ \/.])0?[13578]\7|(\x20))|(?:29|30)(?=[ \/.]0?(?:[13-9]|1[0-2])\8)(([ \/.])0?(?:[13-9]|1[0-2])\9|\x20)|(?:0?[1-9]|1\d|2[0-8])(?=[ \/.]0?(?:[1-9]|1[0-2])\10)((\x20(Jan|January)|[ \/.]0?(1|01))\10|(\x20(Feb|February)|[ \/.]0?(2|02))\10|(\x20(Mar|March)|[ \/.]0?(3|03))\10|(\x20(Apr|April)|[ \/.]0?(4|04))\10|(\x20(May)|[ \/.]0?(5|05))\10|(\x20(Jun|June)|[ \/.]0?(6|06))\10|(\x20(Jul|July)|[ \/.]0?(7|07))\10|(\x20(Aug|August)|[ \/.]0?(8|08))\10|(\x20(Sep|September)|[ \/.]0?(9|09))\10|(\x20(Oct|October)|[ \/.]0?(10))\10|(\x20(Nov|November)|[ \/.]0?(11))\10|(\x20(Dec|December)|[ \/.]0?(12))\10)|([1-9]\d?) ?(?:st|nd|rd|th)?))[ \/.]?(\d{1,4}))( |th|nd|st|rd|)$"
                    If Regex.Match(str, ym).Success Then
                        boolNormalized = True
                    End If
                    If boolNormalized Then
                        Dim strdate = str.Trim() + " 00:00:00"
                        If periodstart = Nothing Then
                            Try
                                ' With InvariantCulture, MMMM and MMM accept only English month
                                ' names. Text such as "5 March 2021" fails this first format and
                                ' parses on "d MMMM yyyy" below.
                                periodstart = DateTime.ParseExact(strdate, "MMMM d yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "d MMMM yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "MMM d yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "d MMM yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "yyyy MMM d HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "d MMMM yyyy HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                periodstart = DateTime.ParseExact(strdate, "yyyy MMMM d HH:mm:ss", CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If
                        If periodstart = Nothing Then
                            Try
                                ' This format string comes from StringResolver and is tried last
                                ' in this list.
                                periodstart = DateTime.ParseExact(strdate, StringResolver.ResolveString("", 61345), CultureInfo.InvariantCulture)
                                periodend = periodstart.AddDays(duedays)
                            Catch ex As Exception

                            End Try
                        End If

                        ' A match with no successful format returns two MinValue entries here too.
                        result.Add("periodstart", periodstart)
                        result.Add("periodend", periodend)
                        Return result
                    End If
                End If
                ' Reached only when no gate matched, so control passes to the culture-sensitive
                ' fallback.
                Exit While
            End While

            Try
                ' Date.Parse uses the current thread culture. For example, "03/04/2021" becomes
                ' March 4 or 3 April depending on the machine settings.
                periodstart = Date.Parse(str)
                ' A parse that yields MinValue is treated as no result and falls through.
                If periodstart <> Nothing Then
                    periodend = periodstart.AddDays(duedays)
                    result.Add("periodstart", periodstart)
                    result.Add("periodend", periodend)
                    Return result
                End If
            Catch ex2 As Exception

            End Try

        Catch ex As Exception

        End Try

        ' Last resort, outside every Try. CDate also uses the current culture and throws to the
        ' caller if the text cannot be read as a date. Both entries hold the same date, and
        ' duedays is not applied.
        result.Add("periodstart", CDate(str))
        result.Add("periodend", CDate(str))
        Return result
    End Function


    Public Shared Function CheckUrlIfReachable(ByVal URI As String) As Boolean
        Try
            ' Opening the response stream is enough to count as reachable; nothing is read. Any
            ' exception, such as a bad URI, a name that fails to resolve or an HTTP error status,
            ' returns False.
            Using webclient As New System.Net.WebClient
                Using stream As IO.Stream = webclient.OpenRead(URI)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns boolean answer about the check status
    ''' </summary>
    ''' <param name="sIPAdress">IP Adress or name</param>
    ''' <param name="iPort">The port of the service</param>
    ''' <param name="iTimeout">The timeout for the expected port response</param>
    Public Shared Function CheckTCPPort(ByVal sIPAdress As String, ByVal iPort As Integer, Optional ByVal iTimeout As Integer = 5000)
        ' The function has no declared return type, so callers receive a Boolean boxed as Object.
        ' The socket is IPv4 TCP only. Exceptions thrown by BeginConnect itself, such as an
        ' unresolvable name, are not caught and reach the caller.
        Dim aSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim aResult As IAsyncResult = aSocket.BeginConnect(sIPAdress, iPort, Nothing, Nothing)
        ' Waits up to iTimeout milliseconds (5000 by default). If the wait times out, the socket
        ' is closed and the result is False.
        If aResult.AsyncWaitHandle.WaitOne(iTimeout, True) = False Then
            aSocket.Close()
            Return False
        Else
            ' The handle is also signalled when the connection is refused, so this returns
            ' Connected rather than True: True only if the handshake succeeded.
            Return aSocket.Connected
        End If
    End Function

End Class
