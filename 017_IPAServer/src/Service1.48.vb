' Builds one HTML email around a document and sends it over SMTP with the Limilabs Mail library,
' returning an OperationalResult that carries a step-by-step trace. Connection settings come from
' the shared smtpConfig object, and the password is decrypted with MY_AES_Passphraseh. Either
' plain user/password login or an Office 365 OAuth2 token held in SmtpO365OAuth2Object is used.
' Whether the document is attached depends on EmailAttachment, ForceAttachment,
' EmailCheckAttachmentSize and EmailMaxAttachmentSize, and that choice also picks which half of a
' "|"-split body is sent. Any exception is caught and reported through the result instead of being
' thrown.
Imports System.IO
Imports System.Reflection
Imports Limilabs.Mail
Imports Limilabs.Mail.Headers
Imports Limilabs.Client.SMTP
Imports pelvozo.logging
Imports pelvozo.encryption

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "Classes & Functions"
    ''' <summary>
    ''' Email
    ''' </summary>
    Private Function SendEmail2(ByVal Documentname As String, Optional ByVal FileContentAsHTML As String = "", Optional ByVal EmailFrom_String As String = "", Optional ByVal EmailTo_String As String = "", Optional ByVal EmailCC_String As String = "", Optional ByVal EmailBCC_String As String = "", Optional ByVal EmailSubject_String As String = "", Optional ByVal ForceAttachment As Boolean = False, Optional ByVal AttachMergedResult As Boolean = False) As OperationalResult(Of String)
        ' Collects every trace line in ResultMessages alongside the log, so the caller gets the
        ' same record the log file holds. Failures are reported through Success, HasError and
        ' HasException.
        Dim tmpExecutionResult As New OperationalResult(Of String)
        Dim msg As MailBuilder
        Dim MailMESSAGE As IMail
        Try
            Logging(MY_LeftText & "SendEmail_old" & " : E-Mail preparing..." & Documentname, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
            ' The full sender and recipient lists are written to the debug log and to the result
            ' before anything is validated.
            Logging("EmailFrom_String: " & EmailFrom_String & " : EmailTo_String: " & EmailTo_String & " : EmailCC_String: " & EmailCC_String & " : EmailBCC_String: " & EmailBCC_String & " : EmailSubject_String: " & EmailSubject_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : E-Mail preparing..." & Documentname)
            tmpExecutionResult.ResultMessages.Add("EmailFrom_String: " & EmailFrom_String & " : EmailTo_String: " & EmailTo_String & " : EmailCC_String: " & EmailCC_String & " : EmailBCC_String: " & EmailBCC_String & " : EmailSubject_String: " & EmailSubject_String)
            Dim SMTP_Host As String = smtpConfig.Host
            Dim SMTP_User As String = smtpConfig.User
            ' The stored password is encrypted; a decryption failure throws and lands in the outer
            ' Catch.
            Dim SMTP_Pwd As String = StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, MY_AES_Passphraseh)
            Dim SMTP_SSL As String = CStr(smtpConfig.SSL)
            ' A missing port is written back into the shared smtpConfig as 587, so later reads of
            ' smtpConfig.Port see that value too.
            If String.IsNullOrEmpty(smtpConfig.Port) Then
                smtpConfig.Port = CStr(587)
            End If
            ' CInt throws on a non-numeric port string, which ends the method through the outer
            ' Catch.
            Dim SMTP_Port As Integer = CInt(smtpConfig.Port)

            ' Mail is built only for AuthType "0" with a host, or AuthType "1" with both clientID
            ' and token. In any other case the method returns with just the two preparing messages
            ' and Success untouched. Or evaluates both sides, so SmtpO365OAuth2Object is read even
            ' for AuthType "0".
            If (smtpConfig.AuthType = "0" AndAlso Not String.IsNullOrEmpty(SMTP_Host)) Or (smtpConfig.AuthType = "1" AndAlso Not String.IsNullOrEmpty(SmtpO365OAuth2Object.clientID) AndAlso Not String.IsNullOrEmpty(SmtpO365OAuth2Object.token)) Then
                ' Create an email message
                msg = New MailBuilder()

                ' Add the From email address
                msg.From.Add(New MailBox(EmailFrom_String))
                Logging(MY_LeftText & "SendEmail_old : From..." & EmailFrom_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : From..." & EmailFrom_String)

                Dim emailTo As String() = EmailTo_String.Replace(" ", "").Split(";"c)
                '' Add the To email addresses
                For Each tmp As String In emailTo
                    If Not String.IsNullOrEmpty(tmp) Then
                        msg.To.Add(New MailBox(tmp.Trim, ""))
                    End If
                Next

                Logging(MY_LeftText & "SendEmail_old : To..." & EmailTo_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : To..." & EmailTo_String)

                ' CC and BCC are parsed the same way as To, but only when non-empty, so an empty
                ' list adds no entries and no trace lines.
                If EmailCC_String <> "" Then
                    Dim emailCC As String() = EmailCC_String.Replace(" ", "").Split(";"c)
                    '' Add the CC email addresses
                    For Each tmp As String In emailCC
                        If Not String.IsNullOrEmpty(tmp) Then
                            msg.Cc.Add(New MailBox(tmp.Trim, ""))
                        End If
                    Next

                    Logging(MY_LeftText & "SendEmail_old : CC..." & EmailCC_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                    tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : CC..." & EmailCC_String)
                End If
                If EmailBCC_String <> "" Then
                    Dim emailBCC As String() = EmailBCC_String.Replace(" ", "").Split(";"c)
                    '' Add the BCc email addresses
                    For Each tmp As String In emailBCC
                        If Not String.IsNullOrEmpty(tmp) Then
                            msg.Bcc.Add(New MailBox(tmp.Trim, ""))
                        End If
                    Next

                    Logging(MY_LeftText & "SendEmail_old : BCC..." & EmailBCC_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                    tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : BCC..." & EmailBCC_String)
                End If
                ' Set the email subject
                If EmailSubject_String <> "" Then
                    msg.Subject = EmailSubject_String
                    Logging(MY_LeftText & "SendEmail_old : Subject..." & EmailSubject_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                    tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : Subject..." & EmailSubject_String)
                Else
                    ' An empty subject is replaced by a single space, so the message always
                    ' carries a non-empty Subject header.
                    msg.Subject = " "
                    Logging(MY_LeftText & "SendEmail_old : Subject..." & EmailSubject_String, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                    tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : Subject..." & EmailSubject_String)
                End If

                ' Add the attachment
                If EmailAttachment Or ForceAttachment Then
                    ' Without the size check the document is attached unconditionally;
                    ' AddAttachment reads the file from Documentname.
                    If Not EmailCheckAttachmentSize Then
                        Dim tmp As String() = FileContentAsHTML.Split("|"c)

                        If tmp.Count = 2 Then
                            FileContentAsHTML = tmp(0)
                        End If

                        msg.AddAttachment(Documentname)
                        Logging(MY_LeftText & "SendEmail_old : sends  Attachment added..." & Documentname, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                        tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : sends  Attachment added..." & Documentname)
                    Else
                        ' File length is converted to kilobytes. Dividing by 1024 gives a Double,
                        ' which CInt rounds to the nearest integer. A missing file throws here and
                        ' ends the method through the outer Catch.
                        Dim checkAttachment As Integer = CInt(My.Computer.FileSystem.GetFileInfo(Documentname).Length / 1024)
                        Logging(MY_LeftText & "SendEmail_old : checkAttachment..." & CStr(checkAttachment), "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                        tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : checkAttachment..." & CStr(checkAttachment))
                        ' EmailMaxAttachmentSize is multiplied by 1024 to compare in kilobytes.
                        ' With a limit of 2, a file of 2,560,000 bytes is 2500 KB, which exceeds
                        ' 2048 KB, so it is not attached.
                        If checkAttachment > EmailMaxAttachmentSize * 1024 Then
                            Dim tmp As String() = FileContentAsHTML.Split("|"c)

                            If tmp.Count = 2 Then
                                FileContentAsHTML = tmp(1)
                            Else
                                ' Without a "|"-split alternative, the notice texts are appended
                                ' around the file's full path, which appears twice, so the
                                ' recipient learns where the file lies.
                                FileContentAsHTML = FileContentAsHTML & EmailAlternativeTextAttachmentTooLarge1 & Path.GetFullPath(Documentname) & EmailAlternativeTextAttachmentTooLarge2 & Path.GetFullPath(Documentname) & EmailAlternativeTextAttachmentTooLarge3
                            End If

                            Logging(MY_LeftText & "SendEmail_old : sends attachment too..." & Documentname, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : sends attachment too..." & Documentname)
                        Else
                            ' Files within the limit take the same path as the unchecked branch:
                            ' first body half, then attach.
                            Dim tmp As String() = FileContentAsHTML.Split("|"c)

                            If tmp.Count = 2 Then
                                FileContentAsHTML = tmp(0)
                            End If

                            msg.AddAttachment(Documentname)
                            Logging(MY_LeftText & "SendEmail_old : sends  Attachment added..." & Documentname, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : sends  Attachment added..." & Documentname)
                        End If
                    End If

                    ' The merged-result file name comes from FilepathToStoreBack plus the base
                    ' name of FilenameToStoreBack plus MetafileExtension. It is attached only when
                    ' AttachMergedResult is set, the file exists, and the attachment branch above
                    ' was entered.
                    If AttachMergedResult AndAlso File.Exists(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & MetafileExtension) Then
                        msg.AddAttachment(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & MetafileExtension)
                        Logging(MY_LeftText & "SendEmail_old : sends  Attachment added..." & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & MetafileExtension, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                        tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : sends  Attachment added..." & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & MetafileExtension)
                    End If
                End If

                ' The body is assigned only after the attachment logic, because that logic may
                ' have replaced FileContentAsHTML with one half of the split or with the too-large
                ' notice.
                msg.Html = FileContentAsHTML

                ' Create freezes the builder into the IMail that is sent; changes to msg after
                ' this point would not reach MailMESSAGE.
                MailMESSAGE = msg.Create()

                ' Using disposes the SMTP client even when Connect, login or send throws.
                Using smtp As New Limilabs.Client.SMTP.Smtp()
                    Dim status As ISendMessageResult

                    If smtpConfig.AuthType = "0" Then
                        ' SMTP_SSL comes from CStr on smtpConfig.SSL, so a True Boolean gives
                        ' "True". In that case the connection starts plain on SMTP_Port and is
                        ' then upgraded with STARTTLS.
                        If SMTP_SSL = "True" Then
                            Logging(MY_LeftText & "SendEmail_old : connect with SSL " & SMTP_SSL, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : connect with SSL " & SMTP_SSL)
                            smtp.Connect(SMTP_Host, SMTP_Port)
                            smtp.StartTLS()
                        Else
                            Logging(MY_LeftText & "SendEmail_old : connect with SSL " & SMTP_SSL, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : connect with SSL " & SMTP_SSL)
                            smtp.Connect(SMTP_Host, SMTP_Port)
                        End If


                        Logging(MY_LeftText & "SendEmail_old : login to smtp with user " & SMTP_User, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                        tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : login to smtp with user " & SMTP_User)
                        ' VB compares a string with Nothing as if it were "", so login is skipped
                        ' both for an empty and for a Nothing password. The message is then sent
                        ' on the unauthenticated connection.
                        If SMTP_Pwd <> Nothing Then
                            Logging(MY_LeftText & "SendEmail_old : Login to smtp server", "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : Login to smtp server")
                            smtp.UseBestLogin(SMTP_User, SMTP_Pwd)
                        Else
                            Logging(MY_LeftText & "SendEmail_old : SMTP Password empty ", "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : SMTP Password empty ")
                        End If

                    ElseIf smtpConfig.AuthType = "1" Then
                        If Not String.IsNullOrEmpty(SmtpO365OAuth2Object.token) Then
                            Logging(MY_LeftText & "SendEmail_old : O365  Login to smtp server: " & SmtpO365OAuth2Object.username, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            Try
                                ' The OAuth2 path always uses the fixed Office 365 host and port
                                ' 587 with STARTTLS, ignoring smtpConfig.Host and Port.
                                smtp.Connect("smtp.office365.com", 587)
                                smtp.StartTLS()
                                smtp.LoginOAUTH2(SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token)
                            Catch ex As Exception
                                Logging(MY_LeftText & "SendEmail_old : O365  Error on Login to smtp server: " & ex.Message, "Error", MethodInfo.GetCurrentMethod.Name)
                                tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : O365  Error on Login to smtp server: " & ex.Message)
                            End Try
                        Else
                            ' This branch is reached only if the token is empty here even though
                            ' the entry condition required it.
                            Logging(MY_LeftText & "SendEmail_old : O365 Login error no authentication token available", "Error", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : O365 Login error no authentication token available")
                        End If

                    End If


                    ' Send the mail message
                    status = smtp.SendMessage(MailMESSAGE)

                    ' On failure, every server response is logged and returned, and both Success =
                    ' False and HasError = True are set.
                    If status.Status = SendMessageStatus.Failure Then
                        Logging(MY_LeftText & "SendEmail_old : Sending the mail message failed.", "Error", MethodInfo.GetCurrentMethod.Name)
                        tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : Sending the mail message failed.")
                        For Each temp As SmtpResponse In status.AllResponses
                            Logging(MY_LeftText & "SendEmail_old : SMTP: " & temp.Message, "Error", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : SMTP: " & temp.Message)
                        Next
                        tmpExecutionResult.Success = False
                        tmpExecutionResult.HasError = True
                    Else
                        ' Server responses for a successful send are recorded only when loglevel
                        ' is "DEBUG"; otherwise just Success is set.
                        If loglevel = "DEBUG" Then
                            Logging(MY_LeftText & "SendEmail_old : Sending mail message Status : " & status.Status.ToString, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                            tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : Sending mail message Status : ")
                            For Each temp As SmtpResponse In status.AllResponses
                                Logging(MY_LeftText & "SendEmail_old : SMTP: " & temp.Message, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                                tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : SMTP: " & temp.Message)
                            Next
                        End If

                        tmpExecutionResult.Success = True

                    End If

                    ' The session is closed explicitly inside the Using block; disposal still
                    ' follows at End Using.
                    smtp.Close()

                End Using

                ' The finished message is added only after a send attempt, whether that send
                ' succeeded or failed.
                Logging(MY_LeftText & "SendEmail_old : E-Mail finished..." & Documentname, "DEBUG-Output", MethodInfo.GetCurrentMethod.Name)
                tmpExecutionResult.ResultMessages.Add(MY_LeftText & "SendEmail_old : E-Mail finished..." & Documentname)
            End If
        Catch ex As Exception
            ' Any exception, such as a Nothing address string, a missing file, a bad port, a
            ' decryption error or a connect failure, ends here. HasException and ExceptionMessage
            ' are set, but nothing is added to ResultMessages and Success is not changed.
            Logging(MY_LeftText & "Error on MAILING " & ex.Message, "Error", MethodInfo.GetCurrentMethod.Name)
            tmpExecutionResult.HasException = True
            tmpExecutionResult.ExceptionMessage = ex.Message
        End Try

        ' The same result object is returned on every path, including the one where no mail was
        ' attempted.
        Return tmpExecutionResult

    End Function

#End Region
End Class
