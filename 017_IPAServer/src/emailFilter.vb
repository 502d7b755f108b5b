' Screens attachments by file extension against configured lists and forwards a refused message,
' with its attachments, to configured recipients over SMTP. The constructor copies every filter
' setting from the config object into fields once. AllowedFormat and WhitelistedFormat read the
' two format lists, and rejectEmail reads the rest. rejectEmail first gets an OAuth2 token when
' the SMTP auth type calls for it, then builds the forward, collects recipients, connects, logs in
' and sends. Results come back as OperationalResult values rather than thrown exceptions.
Imports System.IO
Imports Limilabs.Client.IMAP
Imports Limilabs.Client.POP3
Imports Limilabs.Client.SMTP
Imports Limilabs.Mail
Imports Limilabs.Mail.Headers
Imports System.Net.Http

Public Class emailFilter

    ''' <summary>
    ''' Message under test; its Sender and content feed rejectEmail.
    ''' </summary>
    Dim email As Limilabs.Mail.IMail
    Dim config
    Dim ExtendedEmailFilter_Activate As Boolean = False
    Dim ExtendedEmailFilter_AllowedFormats As String = ""
    Dim ExtendedEmailFilter_WhitelistFormats As String = ""
    Dim ExtendedEmailFilter_SendRefusedEmailBackToSender As Boolean = False
    Dim ExtendedEmailFilter_ListOfProblematicSenders As String = ""
    Dim ExtendedEmailFilter_SendBackInCaseProblematicSender As String = ""

    Dim ExtendedEmailFilter_AddEmailsForRefused As String = ""
    Dim ExtendedEmailFilter_RefusedSubject As String = ""
    Dim ExtendedEmailFilter_RefusedBody As String = ""

    ''' <summary>
    ''' Holds client id, username and access token between ObtainOfficeO365OAuth2AccessToken and the
    ''' SMTP login in rejectEmail. It lives as long as this instance, so a token from an earlier
    ''' call stays in place.
    ''' </summary>
    Dim o365OAuth2Object As New ObjectContainer.SmtpOffice365_OAuth2
    Public Sub New(_email As IMail, _config As Object)
        email = _email
        config = _config

        ' With no config every setting keeps its default: empty lists and both switches False.
        ' Values are assigned through late binding and implicit conversion, so a value that cannot
        ' convert to Boolean or String throws here to the caller.
        If Not IsNothing(_config) Then
            ExtendedEmailFilter_Activate = _config(StringDecoder.DecodeString("", 63626))
            ExtendedEmailFilter_AllowedFormats = _config(StringDecoder.DecodeString("", 60187))
            ExtendedEmailFilter_WhitelistFormats = _config(StringDecoder.DecodeString("", 63621))
            ExtendedEmailFilter_SendRefusedEmailBackToSender = _config(StringDecoder.DecodeString("", 61671))
            ExtendedEmailFilter_ListOfProblematicSenders = _config(StringDecoder.DecodeString("", 61451))
            ExtendedEmailFilter_SendBackInCaseProblematicSender = _config(StringDecoder.DecodeString("", 63504))
            ExtendedEmailFilter_AddEmailsForRefused = _config(StringDecoder.DecodeString("", 61273))
            ExtendedEmailFilter_RefusedSubject = _config(StringDecoder.DecodeString("", 63106))
            ExtendedEmailFilter_RefusedBody = _config(StringDecoder.DecodeString("", 59340))
        End If
    End Sub
    Public Function AllowedFormat(fileToProcess As String) As pelvozo.logging.OperationalResult(Of String)
        Dim callResult As New pelvozo.logging.OperationalResult(Of String)

        Try
            ' Plain substring test on the lowercased setting. With ".pdf,.docx" a file "a.doc"
            ' yields ".doc", which is contained, so Success is True. A file without extension
            ' yields "", which every string contains. A Nothing setting throws and is reported
            ' through HasException.
            If ExtendedEmailFilter_AllowedFormats.ToLower.Contains(Path.GetExtension(fileToProcess).ToLower) Then
                callResult.Success = True
                callResult.HasError = False
            Else
                ' A non-match is not an error: Success False with HasError False tells the caller
                ' the format is simply not listed.
                callResult.Success = False
                callResult.HasError = False
            End If

        Catch ex As Exception
            callResult.HasException = True
            callResult.ExceptionMessage = ex.Message
        End Try

        Return callResult
    End Function

    ''' <summary>
    ''' Same substring check as AllowedFormat, against the whitelist setting instead.
    ''' </summary>
    Public Function WhitelistedFormat(fileToProcess As String) As pelvozo.logging.OperationalResult(Of String)
        Dim callResult As New pelvozo.logging.OperationalResult(Of String)

        Try
            If ExtendedEmailFilter_WhitelistFormats.ToLower.Contains(Path.GetExtension(fileToProcess).ToLower) Then
                callResult.Success = True
                callResult.HasError = False
            Else
                callResult.Success = False
                callResult.HasError = False
            End If

        Catch ex As Exception
            callResult.HasException = True
            callResult.ExceptionMessage = ex.Message
        End Try

        Return callResult
    End Function

    Public Async Function rejectEmail(smtpConfig As ipa_api.sellenex.ipadbconnect.objects.SMTPConfig_Object) As Task(Of pelvozo.logging.OperationalResult(Of String))
        Dim callResult As New pelvozo.logging.OperationalResult(Of String)

        Try
            ' OAuth2 path: the JSON in smtpConfig.OAuth2 supplies client id and username, and the
            ' token must be fetched before the SMTP login further down reads
            ' o365OAuth2Object.token. This local config shadows the class field.
            If smtpConfig.AuthType = StringDecoder.DecodeString("", 61648) Then
                Dim config = Newtonsoft.Json.JsonConvert.DeserializeObject(smtpConfig.OAuth2)
                o365OAuth2Object.clientID = config(StringDecoder.DecodeString("", 60563))
                o365OAuth2Object.username = config(StringDecoder.DecodeString("", 58529))
                Await ObtainOfficeO365OAuth2AccessToken()
            End If

            Dim host As String = smtpConfig.Host
            Dim user As String = smtpConfig.User
            ' The stored password is decrypted with a fixed key; the result is only used in the
            ' basic login branch.
            Dim pass As String = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, StringDecoder.DecodeString("", 59921))
            Dim ssl As String = smtpConfig.SSL
            Dim port As String = smtpConfig.Port

            Dim rejection As ForwardBuilder = email.Forward()
            With rejection
                .IncludeAttachments = True

                If String.IsNullOrEmpty(ExtendedEmailFilter_RefusedSubject) Then
                    .SubjectReplyTemplate = StringDecoder.DecodeString("", 61124)
                Else
                    .SubjectReplyTemplate = ExtendedEmailFilter_RefusedSubject
                End If

                .Html = ExtendedEmailFilter_RefusedBody

            End With

            ' Forward returns the message builder with the SMTP user as sender. Recipients are
            ' added to mb.To below, and Create is called only after all of them are in.
            Dim mb = rejection.Forward(New MailBox(user))

            If ExtendedEmailFilter_SendRefusedEmailBackToSender = True Then
                ' The sender check compares the address exactly against each trimmed list entry,
                ' so case differences do not match. A problematic sender's message goes to the
                ' substitute addresses instead, while an ordinary sender gets the forward back.
                Dim senderList() As String = ExtendedEmailFilter_ListOfProblematicSenders.Split(New Char() {","c})
                Dim senderFound As Boolean = False

                For Each item As String In senderList
                    If email.Sender.Address = item.Trim Then
                        senderFound = True
                        Exit For
                    End If
                Next

                If senderFound = False Then
                    mb.To.Add(email.Sender)
                Else
                    Dim senderSendBackList() As String = ExtendedEmailFilter_SendBackInCaseProblematicSender.Split(New Char() {","c})
                    For Each item As String In senderSendBackList
                        mb.To.Add(New MailBox(item.Trim))
                    Next
                End If
            End If

            ' A bad address in the extra-recipient setting stops the whole rejection with HasError
            ' and no message.
            Try
                'Ermitteln der Zielempfänger über die Settings
                If Not String.IsNullOrEmpty(ExtendedEmailFilter_AddEmailsForRefused) Then
                    Dim recipeintList() As String = ExtendedEmailFilter_AddEmailsForRefused.Split(New Char() {","c})
                    For Each item As String In recipeintList
                        mb.To.Add(New MailBox(item.Trim))
                    Next
                End If
            Catch ex As Exception
                callResult.HasError = True

                Return callResult
            End Try

            ' Nothing is sent when no rule added a recipient. This counts as success, so callers
            ' need not treat it as a failure.
            If mb.To.Count < 1 Then
                callResult.Success = True
                callResult.ResultMessage = StringDecoder.DecodeString("", 59732)
                Return callResult
            End If

            Dim sendMail = mb.Create

            Using smtp As New Smtp
                If smtpConfig.AuthType = StringDecoder.DecodeString("", 59251) Then
                    If ssl = StringDecoder.DecodeString("", 60188) Then
                        smtp.Connect(host, CInt(port))

                        smtp.StartTLS()
                    Else
                        smtp.Connect(host, CInt(port))
                    End If

                    ' In VB a string compared with Nothing also matches "", so login is skipped
                    ' for an empty or missing password and the session stays unauthenticated.
                    If pass <> Nothing Then
                        smtp.UseBestLogin(user, pass)
                    End If
                ElseIf smtpConfig.AuthType = StringDecoder.DecodeString("", 61648) Then
                    ' An empty token means the earlier fetch failed silently; this is reported as
                    ' an error before any connection is made.
                    If Not String.IsNullOrEmpty(o365OAuth2Object.token) Then
                        Try
                            ' Port 587 with STARTTLS upgrades the plain connection before the
                            ' OAUTH2 credentials are sent.
                            smtp.Connect(StringDecoder.DecodeString("", 61480), 587)
                            smtp.StartTLS()
                            smtp.LoginOAUTH2(o365OAuth2Object.username, o365OAuth2Object.token)
                        Catch ex As Exception
                            callResult.HasException = True
                            callResult.ExceptionMessage = ex.Message

                            Return callResult
                        End Try
                    Else
                        callResult.HasError = True
                        callResult.ResultMessage = StringDecoder.DecodeString("", 57548)
                        Return callResult
                    End If
                End If

                smtp.SendMessage(sendMail)
                smtp.Close()
            End Using

            callResult.Success = True

        Catch ex As Exception
            callResult.HasException = True
            ' Exceptions from decryption, JSON parsing, a missing sender or sending land here,
            ' with a fixed prefix on the message.
            callResult.ExceptionMessage = StringDecoder.DecodeString("", 62704) & ex.Message
        End Try

        Return callResult
    End Function

    ''' <summary>
    ''' Fetches an access token for the client id and stores it in o365OAuth2Object.token. On
    ''' failure the token is left unchanged and the caller sees no exception.
    ''' </summary>
    Private Async Function ObtainOfficeO365OAuth2AccessToken() As Task
        Try
            Dim ar As Microsoft.Identity.Client.AuthenticationResult = Nothing
            ar = Await pelvozo.OAuth.Office365.Connect(o365OAuth2Object.clientID, StringDecoder.DecodeString("", 59154))
            If (IsNothing(ar) = False) AndAlso (String.IsNullOrEmpty(ar.AccessToken.ToString) = False) Then
                o365OAuth2Object.token = ar.AccessToken.ToString
            End If
        Catch ex As Exception
            ' Failures are appended to a text file under the application directory, named from the
            ' product name, with a timestamp and the message.
            My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & StringDecoder.DecodeString("", 59797) & My.Application.Info.ProductName & StringDecoder.DecodeString("", 58153), My.Application.Info.ProductName & StringDecoder.DecodeString("", 63637) & Now & StringDecoder.DecodeString("", 58833) & ex.Message & StringDecoder.DecodeString("", 57425), True)
        End Try
    End Function
End Class
