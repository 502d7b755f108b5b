' Sends exported files to two remote endpoints and reports failures by email. SendFileToTocco
' picks an upload call by the file content, parks failed files in a retry folder and can delete
' the source and its metafile on success. VitecProcessFile uploads through SendFileToVitec, mails
' a report on failure and deletes the source on success. Both are Async Sub, so callers cannot
' await them or see their errors; each catches and logs its own exceptions. Both read the shared
' smtpConfig, AppPath, MetafileExtension and SmtpO365OAuth2Object.
Imports System.ServiceProcess
Imports System.IO
Imports System.IO.File
Imports System.IO.Path
Imports System.Reflection
Imports pelvozo
Imports pelvozo.encryption


Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' Callers cannot await this method, so the retry folder and the log are the only record of a
    ''' failed upload.
    ''' </summary>
    Private Async Sub SendFileToTocco(FileContent As String, FilePath As String, DeleteSource2 As Boolean)

        Try
            Dim Items As String()
            Dim Flag As Boolean
            Dim EmailResult As Object

            ' Content that starts with either decoded prefix is sent as text. Empty content sends
            ' the file path to the pool call with ToccoResourcePk instead.
            If FileContent.StartsWith(StringDecoder.DecodeString("", 63175)) Or FileContent.StartsWith(StringDecoder.DecodeString("", 57767)) Then
                Items = Await SendFileToTocco(ToccoUrl, ToccoUser, ToccoApiKey, FilePath, ToccoXBusinessHeader, FileContent)
            Else
                If String.IsNullOrEmpty(FileContent) Then

                    Items = Await SendFilesToToccoPool(ToccoUrl, ToccoUser, ToccoApiKey, New String() {FilePath}, ToccoXBusinessHeader, ToccoResourcePk)


                End If
            End If


            Flag = True
            ' Each upload call returns a string array whose first element is parsed as a Boolean
            ' success flag, for example "True" or "False".
            If Not CBool(Items(0)) Then
                ' Clearing Flag stops the delete step below, so a failed file is kept only in the
                ' retry folder.
                Flag = False
                'send Email if something went wrong for TOCCO
                If Not Directory.Exists(AppPath & StringDecoder.DecodeString("", 63685)) Then
                    Directory.CreateDirectory(AppPath & StringDecoder.DecodeString("", 63685))
                End If
                ' File.Move moves the file into the retry folder under its own name and throws if
                ' a file of that name is already there. The throw is handled by the Catch block,
                ' which moves with overwrite.
                Move(FilePath, AppPath & StringDecoder.DecodeString("", 62908) & GetFileName(FilePath)) 'Move XML to directory to send again later
                ' The content is saved next to the parked file under its base name with a fixed
                ' extension, so it can be sent again later.
                WriteAllText(AppPath & StringDecoder.DecodeString("", 63336) & GetFileNameWithoutExtension(FilePath) & StringDecoder.DecodeString("", 60130), FileContent)

                ' For this auth type, ProcessPendingAsync is awaited before the OAuth2 branch
                ' below reads SmtpO365OAuth2Object.
                If smtpConfig.AuthType = StringDecoder.DecodeString("", 58499) Then
                    Await ProcessPendingAsync()
                End If

                Dim smtpServer As String = smtpConfig.Host
                Dim smtpUser As String = smtpConfig.User
                ' The stored SMTP password is decrypted with a fixed key before use.
                Dim smtpPwd As String = StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, StringDecoder.DecodeString("", 58149))
                Dim smtpTLS As String = smtpConfig.SSL
                Dim smtpPort As String = smtpConfig.Port

                ' A report is mailed only if an SMTP host is set and the mail template file exists
                ' in AppPath.
                If Not String.IsNullOrEmpty(smtpServer) AndAlso Exists(AppPath & StringDecoder.DecodeString("", 58846)) Then
                    Dim EmailText As String = ReadAllText(AppPath & StringDecoder.DecodeString("", 58846))
                    Dim replace As String = FilePath & StringDecoder.DecodeString("", 58218) & FileContent & StringDecoder.DecodeString("", 59288)
                    ' The template's placeholder is replaced by the file path followed by the file
                    ' content.
                    EmailText = EmailText.Replace(StringDecoder.DecodeString("", 63376), replace)
                    If smtpConfig.AuthType = StringDecoder.DecodeString("", 60522) Then
                        EmailResult = OtherFunctions.SendEmail2(smtpUser, "", ToccoInfoMail, StringDecoder.DecodeString("", 62096), EmailText, smtpUser, smtpPwd, smtpServer, smtpPort, smtpTLS)
                    ElseIf smtpConfig.AuthType = StringDecoder.DecodeString("", 58499) Then
                        ' This branch passes a fixed host, port 587 and False for the last
                        ' argument, and it uses the OAuth2 user name and token instead of the
                        ' configured password.
                        EmailResult = OtherFunctions.SendEmailO365OAuth2(smtpUser, "", ToccoInfoMail, StringDecoder.DecodeString("", 62096), EmailText, SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token, StringDecoder.DecodeString("", 58146), 587, False)
                    End If
                    ' EmailResult is late-bound, and its Mail member tells whether the send
                    ' worked. A failed send is only logged, and the upload is not retried.
                    If Not EmailResult.Mail Then
                        Logging(StringDecoder.DecodeString("", 59366) & EmailResult.Text & StringDecoder.DecodeString("", 58344) & EmailResult.Mail & StringDecoder.DecodeString("", 62895) & EmailResult.Error & StringDecoder.DecodeString("", 59288), StringDecoder.DecodeString("", 61204), MethodBase.GetCurrentMethod.Name)
                    End If
                End If
            End If

            ' The source is removed only if the upload worked and the caller asked for deletion.
            If Flag And DeleteSource2 Then
                If Exists(FilePath) Then
                    Delete(FilePath)
                End If
                ' The metafile sits in the same folder as the source and is named by the source's
                ' base name plus MetafileExtension.
                If Exists(GetDirectoryName(FilePath) & StringDecoder.DecodeString("", 62423) & GetFileNameWithoutExtension(FilePath) & MetafileExtension) Then
                    Delete(GetDirectoryName(FilePath) & StringDecoder.DecodeString("", 62423) & GetFileNameWithoutExtension(FilePath) & MetafileExtension)
                End If
            End If

        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 57573) & ex.Message, StringDecoder.DecodeString("", 61204), MethodBase.GetCurrentMethod.Name)

            'Directory erzeugen falls noch nicht vorhanden
            If Not Directory.Exists(AppPath & StringDecoder.DecodeString("", 63685)) Then
                Directory.CreateDirectory(AppPath & StringDecoder.DecodeString("", 63685))
            End If
            ' MoveFile with overwrite True replaces any copy already parked, so a repeated failure
            ' keeps only the newest file.
            If Exists(FilePath) Then My.Computer.FileSystem.MoveFile(FilePath, AppPath & StringDecoder.DecodeString("", 62908) & GetFileName(FilePath), True) 'XML wieder ins Verzeichnis schieben um es spaeter zu senden
            WriteAllText(AppPath & StringDecoder.DecodeString("", 63336) & GetFileNameWithoutExtension(FilePath) & StringDecoder.DecodeString("", 60130), FileContent)
        End Try

    End Sub

    ''' <summary>
    ''' FilePath and FileContent are passed to SendFileToVitec and quoted in the report, while
    ''' SourcePath names the file that is deleted on success.
    ''' </summary>
    Private Async Sub VitecProcessFile(VitecUrl2 As String, VitecUser2 As String, VitecApiKey As String, FilePath As String, XBusinessHeader As String, FileContent As String, DeleteSource3 As Boolean, SourcePath As String, UseBatch As Boolean)

        Try
            Dim Success As Boolean
            Dim EmailResult As Object

            ' UseBatch is passed through to SendFileToVitec, and the first element of the returned
            ' array holds its success flag.
            Dim response As String() = Await SendFileToVitec(VitecUrl2, VitecUser2, VitecApiKey, FilePath, XBusinessHeader, FileContent, UseBatch)

            Success = True
            If Not CBool(response(0)) Then
                Success = False

                ' As in SendFileToTocco, ProcessPendingAsync is awaited before the OAuth2 branch
                ' reads SmtpO365OAuth2Object.
                If smtpConfig.AuthType = StringDecoder.DecodeString("", 60113) Then
                    Await ProcessPendingAsync()
                End If

                Dim smtpServer As String = smtpConfig.Host
                Dim smtpUser As String = smtpConfig.User
                Dim smtpPwd As String = StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, StringDecoder.DecodeString("", 57538))
                Dim smtpTLS As String = smtpConfig.SSL
                Dim smtpPort As String = smtpConfig.Port

                If Not String.IsNullOrEmpty(smtpServer) AndAlso Exists(AppPath & StringDecoder.DecodeString("", 61768)) Then
                    Dim EmailText As String = ReadAllText(AppPath & StringDecoder.DecodeString("", 61768))
                    ' The report text is built from the content, the file path and the
                    ' XBusinessHeader value, joined by decoded separators.
                    Dim replace As String = FileContent & StringDecoder.DecodeString("", 61723) & FilePath & StringDecoder.DecodeString("", 58575) & XBusinessHeader & StringDecoder.DecodeString("", 58076)
                    EmailText = EmailText.Replace(StringDecoder.DecodeString("", 61682), replace)
                    If smtpConfig.AuthType = StringDecoder.DecodeString("", 59598) Then
                        EmailResult = OtherFunctions.SendEmail2(smtpUser, "", VitecInfoMail, StringDecoder.DecodeString("", 62404), EmailText, smtpUser, smtpPwd, smtpServer, smtpPort, smtpTLS)
                    ElseIf smtpConfig.AuthType = StringDecoder.DecodeString("", 60113) Then
                        EmailResult = OtherFunctions.SendEmailO365OAuth2(smtpUser, "", VitecInfoMail, StringDecoder.DecodeString("", 62404), EmailText, SmtpO365OAuth2Object.username, SmtpO365OAuth2Object.token, StringDecoder.DecodeString("", 59316), 587, False)
                    End If
                    If Not EmailResult.Mail Then
                        Logging(StringDecoder.DecodeString("", 62219) & EmailResult.Text & StringDecoder.DecodeString("", 58507) & EmailResult.Mail & StringDecoder.DecodeString("", 59746) & EmailResult.Error & StringDecoder.DecodeString("", 58076), StringDecoder.DecodeString("", 58087), MethodBase.GetCurrentMethod.Name)
                    End If
                End If
            End If

            ' Unlike SendFileToTocco, a failed upload here is not moved to a retry folder, so the
            ' source stays where it is.
            If Success And DeleteSource3 Then
                If Exists(SourcePath) Then
                    Delete(SourcePath)
                End If
                If Exists(GetDirectoryName(SourcePath) & StringDecoder.DecodeString("", 59570) & GetFileNameWithoutExtension(SourcePath) & MetafileExtension) Then
                    Delete(GetDirectoryName(SourcePath) & StringDecoder.DecodeString("", 59570) & GetFileNameWithoutExtension(SourcePath) & MetafileExtension)
                End If
            End If
            ' Here FileContent is used as a path, and the file it names is deleted whether or not
            ' the upload worked.
            If Exists(FileContent) Then
                Delete(FileContent)
            End If

        Catch ex As Exception
            ' Exceptions are only logged here, with no retry copy made.
            Logging(StringDecoder.DecodeString("", 61519) & ex.Message, StringDecoder.DecodeString("", 58087), MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

End Class
