' Fills the folder drop-down with the Office 365 mailbox's Inbox and its direct subfolders, read
' over IMAP with an OAuth2 access token. Tokens are stored per configuration id in the shared list
' ListOfO365OAuth2TokensToGetEmailsInProcess. A later click reuses the stored result and calls
' Office365.Connect again only when none is stored or it expires within five minutes. Connect
' receives a per-configuration cache file path under appPath\cache.
Imports Limilabs.Client.IMAP
Imports Microsoft.Identity.Client
Imports ObjectContainer

Partial Public Class Form1
    Inherits Form

    Private Async Sub btnGetEmailsInProcessSelectImapFolder_Click(sender As Object, e As EventArgs)

        Try
            ' Clearing first means repeated clicks do not pile up duplicates, and a failed attempt
            ' leaves the list empty.
            ddlGetEmailsInProcessSelectedImapFolder.Items.Clear()

            Try
                Dim ConfigID = selectedConfiguration.id

                ' A selected configuration is required, because its id keys both the token list
                ' entry and the cache file name.
                If String.IsNullOrEmpty(ConfigID) Then
                    Dim message = "0_TOGGLE_CONFIGURATION_SELECTION_CAPTION"
                    MsgBox(message)
                    Exit Sub
                End If

                Dim strO365OAuth2ClientId = txbGetEmailsInProcessO365OAuthClientId.Text

                Dim existing = ListOfO365OAuth2TokensToGetEmailsInProcess.Find(Function(x) x.configID = ConfigID)

                Dim o365AuthResult As AuthenticationResult

                If Not IsNothing(existing) Then
                    o365AuthResult = existing.authresult

                    Dim reference As DateTime = Now
                    reference = reference.ToUniversalTime()
                    ' For example, at 12:00 UTC the threshold is 12:05. A token expiring at 12:04
                    ' is fetched again, while one expiring at 12:06 is reused.
                    Dim afterTenMinutes = reference.AddMinutes(5)

                    If IsNothing(o365AuthResult) OrElse o365AuthResult.ExpiresOn <= afterTenMinutes Then

                        ' The stale entry is removed before the new one is added, so Find, which
                        ' returns the first match, cannot pick up the old token later.
                        ListOfO365OAuth2TokensToGetEmailsInProcess.RemoveAll(Function(x) x.configID = ConfigID)

                        o365AuthResult = Await pelvozo.OAuth.Office365.Connect(strO365OAuth2ClientId, appPath & "\cache\" & ConfigID & ".txt")

                        ' A null result is not stored, so the next click tries Connect again, and
                        ' no folders are listed this time.
                        If Not IsNothing(o365AuthResult) Then
                            Dim O365OAuth2TokenToGetEmailsForProcessess As New O365OAuth2TokenToGetEmailsForProcess With {
                                .configID = ConfigID,
                                .authresult = o365AuthResult
                                }
                            ListOfO365OAuth2TokensToGetEmailsInProcess.Add(O365OAuth2TokenToGetEmailsForProcessess)
                        End If

                    End If

                Else
                    ' No stored entry exists for this configuration, so a token is always
                    ' requested here.
                    o365AuthResult = Await pelvozo.OAuth.Office365.Connect(strO365OAuth2ClientId, appPath & "\cache\" & ConfigID & ".txt")

                    If Not IsNothing(o365AuthResult) Then
                        Dim O365OAuth2TokenToGetEmailsForProcessess As New O365OAuth2TokenToGetEmailsForProcess With {
                                .configID = ConfigID,
                                .authresult = o365AuthResult
                                }
                        ListOfO365OAuth2TokensToGetEmailsInProcess.Add(O365OAuth2TokenToGetEmailsForProcessess)
                    End If

                End If

                If Not IsNothing(o365AuthResult) Then
                    Using imap As New Imap
                        Logging(ClassName, "1_AUTHENTICATION_SUCCEED", Reflection.MethodBase.GetCurrentMethod().Name)
                        imap.ConnectSSL("outlook.office365.com")
                        ' If the OAuth2 login over the SSL connection throws, the fallback
                        ' reconnects to the same host and upgrades the connection with StartTLS
                        ' before logging in again.
                        Try
                            ' First try with SSL
                            imap.LoginOAUTH2(o365AuthResult.Account.Username, o365AuthResult.AccessToken)
                        Catch ex As Exception

                            Try
                                ' if connecting with SSL does not succeed, try with TLS
                                imap.Connect("outlook.office365.com")
                                imap.StartTLS()
                                imap.LoginOAUTH2(o365AuthResult.Account.Username, o365AuthResult.AccessToken)

                            Catch exInner As Exception
                                MsgBox("1_FAILED_TO_CONNECT_WITH_IMAP_SERVER" & exInner.Message)

                            End Try
                        End Try

                        Dim InboxFolders = imap.GetFolders

                        ' Only folders flagged as Inbox are used, and subfolders are taken one
                        ' level deep. A subfolder named Orders under Inbox is added as
                        ' "Inbox/Orders".
                        For Each folder As FolderInfo In InboxFolders
                            If folder.IsInbox Then
                                ddlGetEmailsInProcessSelectedImapFolder.Items.Add(folder.ShortName)
                                If folder.SubFolders.Count > 0 Then
                                    For Each subfolder As FolderInfo In folder.SubFolders
                                        ddlGetEmailsInProcessSelectedImapFolder.Items.Add(folder.ShortName & "/" & subfolder.ShortName)
                                    Next
                                End If
                            End If
                        Next

                    End Using
                End If
            Catch ex As Exception
                ' Any failure in token handling, IMAP login or folder listing lands here, and the
                ' message is shown with the client id text appended.
                MsgBox("1_FAILED_TO_GET_CACHED_AUTHRESULT" & txbGetEmailsInProcessO365OAuthClientId.Text)
            End Try
        Catch ex As Exception
            ' This catches errors outside the inner block, such as clearing the drop-down items.
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
