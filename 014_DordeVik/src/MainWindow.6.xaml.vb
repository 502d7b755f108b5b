' Administrative actions of the main window: deleting templates and documents, resetting document
' status, saving global account and SMTP settings, and starting backup or restore programs. Most
' actions that change data first point IpaApi at a database with the same IsCloud switch (0 calls
' SetLocalDB with DB_IP and DB_Port, 1 calls SetCloudDB, any other value keeps the current
' connection) and then authenticate with AdminUsername and adminPass. Destructive actions only run
' when a confirmation text box matches a string from StringDecryptor.Decrypt. Every handler
' swallows its exceptions, so any failure simply stops that action partway with no message.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ipa_api.sellenex.ipadbconnect.objects
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect
Imports pelvozo.logging
Imports pelvozo.encryption
Imports pelvozo.OAuth

Partial Public Class MainWindow
    Inherits Window

    Private Sub DeleteTemplate(sender As Object, e As RoutedEventArgs)
        Try
            Dim param As String = TryCast(sender, Button).CommandParameter.ToString
            param.Replace(StringDecryptor.Decrypt("|", 59943), StringDecryptor.Decrypt("|", 63359))
            ' The template ID is field index 1 after splitting the button's CommandParameter on
            ' '|', so "a|17" gives 17; a missing or non-numeric field throws and nothing is
            ' changed or deleted.
            Dim templateID As Integer = CInt(param.Split("|"c)(1))

            ' safe change status
            Dim tmpList As OperationalResult(Of String) = IpaApi.GetAllTemplateJoins
            ' Runs before the database switch and Authenticate below, so these joins and document
            ' edits use whatever connection IpaApi already had.
            For Each tmp As TemplateMatch_Object In tmpList.ResultObjectList
                If tmp.templateID = templateID Then
                    Dim docID As Integer = tmp.docID
                    Dim doc As DocObject = IpaApi.GetDocInfo(docID)
                    ' Every document joined to the template is rewritten with status 1222000,
                    ' keeping its current text, before the template itself is deleted.
                    doc.status = 1222000
                    Dim docText As DocTextObject = IpaApi.GetDocText(docID)
                    IpaApi.EditDoc(docID, doc, docText)
                End If
            Next

            ' delete template
            Select Case IsCloud
                Case 0
                    IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                Case 1
                    IpaApi.SetCloudDB(1)
            End Select
            IpaApi.Authenticate(AdminUsername, adminPass)
            IpaApi.DeleteTemplate(templateID)

            ' Rebuilds the list box from the current templates so the deleted one disappears.
            Dim templates As OperationalResult(Of String) = IpaApi.GetAllTemplates(True)
            Dim templateList As New List(Of String)
            Dim doctypes As List(Of DocTypeObject) = IpaApi.GetDocTypes

            For Each t As Template_Object In templates.ResultObjectList
                Dim doctypeName As String = ""
                ' Looks up the doctype name by ID; the last match wins, and a template with no
                ' matching doctype gets an empty name.
                For Each tmp As DocTypeObject In doctypes
                    If tmp.ID = t.doctypeID Then
                        doctypeName = tmp.Name
                    End If
                Next
                templateList.Add(doctypeName & StringDecryptor.Decrypt("|", 63076) & t.Name & StringDecryptor.Decrypt("|", 63076) & t.anker1 & StringDecryptor.Decrypt("|", 63076) & t.anker2 & StringDecryptor.Decrypt("|", 59943) & t.ID)
            Next
            ' Each entry starts with the doctype name, so the default string sort groups templates
            ' by doctype and then by template name.
            templateList.Sort()

            lstTemplates.ItemsSource = templateList

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Works in two calls: the first call only reveals the confirmation panel; a later call deletes
    ''' only when the typed text matches, otherwise it does nothing and leaves the panel open.
    ''' </summary>
    Private Sub ConfirmDeleteAllTemplates()
        Try
            If stpConfirmDeleteAllTemplates.Visibility = Visibility.Collapsed Then
                stpConfirmDeleteAllTemplates.Visibility = Visibility.Visible
                Return
            End If
            If stpConfirmDeleteAllTemplates.Visibility = Visibility.Visible Then
                If txbConfirmDeleteAllTemplates.Text = StringDecryptor.Decrypt("", 60311) Then

                    Select Case IsCloud
                        Case 0
                            IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                        Case 1
                            IpaApi.SetCloudDB(1)
                    End Select
                    IpaApi.Authenticate(AdminUsername, adminPass)

                    ' Fetched with the flag False, unlike the list refresh in DeleteTemplate, and
                    ' each returned template is deleted one by one; a failure midway leaves the
                    ' remaining templates in place.
                    Dim templ As OperationalResult(Of String) = IpaApi.GetAllTemplates(False)
                    For Each t In templ.ResultObjectList
                        IpaApi.DeleteTemplate(t.ID)
                    Next

                    ' Resets the confirmation state so the next opening starts again at the first
                    ' step.
                    txbConfirmDeleteAllTemplates.Text = ""
                    stpConfirmDeleteAllTemplates.Visibility = Visibility.Collapsed
                    diaHostTemplates.IsOpen = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Hides and clears the confirmation panel whenever the dialog closes, so a typed confirmation
    ''' never carries over to a later opening.
    ''' </summary>
    Private Sub diaHostTemplates_DialogClosing(sender As Object, e As MaterialDesignThemes.Wpf.DialogClosingEventArgs) Handles diaHostTemplates.DialogClosing
        Try
            txbConfirmDeleteAllTemplates.Text = ""
            stpConfirmDeleteAllTemplates.Visibility = Visibility.Collapsed
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnDeleteDocs_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteDocs.Click
        Try
            diaHostDeleteDocs.IsOpen = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub diaHostDeleteDocs_DialogClosing(sender As Object, e As MaterialDesignThemes.Wpf.DialogClosingEventArgs) Handles diaHostDeleteDocs.DialogClosing
        Try
            ' The confirmation text is kept only when the dialog closes with this specific
            ' parameter; any other close clears it.
            If Not e.Parameter = StringDecryptor.Decrypt("", 57370) Then
                txbConfirmDelete.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the account's documents dated before the date chosen in dtpDeleteDocs. With no date
    ''' selected, SelectedDate.Value throws and nothing is deleted.
    ''' </summary>
    Private Sub ConfirmDeleteDocsBefore()
        Try
            Select Case IsCloud
                Case 0
                    IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                Case 1
                    IpaApi.SetCloudDB(1)
            End Select
            IpaApi.Authenticate(AdminUsername, adminPass)
            If txbConfirmDelete.Text = StringDecryptor.Decrypt("", 57881) Then
                If IpaApi.DeleteDocsOfAccountBefore(dtpDeleteDocs.SelectedDate.Value).Success Then
                    MsgBox(StringDecryptor.Decrypt("", 63663))
                End If
                ' Cleared whether or not the deletion reported success, so each delete needs the
                ' confirmation typed again.
                txbConfirmDelete.Text = ""
            Else
                MsgBox(StringDecryptor.Decrypt("", 63578))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnGlobalSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnGlobalSettings.Click
        Try
            ' Loads the stored setting into the toggle before the dialog opens.
            ' SaveUserNotificationSetting writes later changes back into _accountSettings, and the
            ' dialog's closing handler saves them.
            tbtUserNotification.IsChecked = _accountSettings.DeactivateUserNotifications
            diaHostGlobaleEinstellungen.IsOpen = True
        Catch ex As Exception
        End Try
    End Sub

    Private Async Sub btnSmtpO365Connect_Click(sender As Object, e As RoutedEventArgs) Handles btnSmtpO365Connect.Click
        SMTPO365ConnectButton_Click(sender, e)
    End Sub

    Private Sub btnSmtpO365SignOut_Click(sender As Object, e As RoutedEventArgs) Handles btnSmtpO365SignOut.Click
        Try
            ' Result blocks the UI thread until the sign-out task finishes. The stored token,
            ' client ID and user name are cleared only if it reports success.
            If Office365.SignOut().Result.Success Then
                txbSmtpO365User.Text = String.Empty
                chbSmtpO365Token.IsChecked = False
                btnSmtpO365SignOut.Visibility = Visibility.Collapsed
                o365OAuth2Object.clientID = ""
                o365OAuth2Object.token = ""
                o365OAuth2Object.username = ""
                ' Builds the SMTP configuration the same way as the settings dialog does on save,
                ' so the server stays set up after signing out.
                Dim smtpConfig As New SMTPConfig_Object
                If chbSmtpO365Token.IsChecked Then
                    smtpConfig.AuthType = StringDecryptor.Decrypt("", 60922)
                    smtpConfig.Host = ""
                    smtpConfig.Port = 0
                    smtpConfig.SSL = False
                    smtpConfig.User = txbSmtpO365User.Text
                    smtpConfig.stdEmail = txbSmtpStdemail.Text
                    smtpConfig.Password = ""
                    smtpConfig.OAuth2 = JsonConvert.SerializeObject(o365OAuth2Object)
                Else
                    smtpConfig.AuthType = StringDecryptor.Decrypt("", 62570)
                    smtpConfig.Host = txbSmtpServer.Text
                    ' Assigns text to a numeric port by implicit conversion; a non-numeric value
                    ' throws here and SetSMTP is never called.
                    smtpConfig.Port = txbSmtpPort.Text
                    smtpConfig.SSL = chbSmtpSsl.IsChecked.Value
                    smtpConfig.User = txbSmtpUser.Text
                    smtpConfig.stdEmail = txbSmtpStdemail.Text

                    ' The password is passed through StringVerschluesseln before it is stored, so
                    ' SetSMTP never receives the plain text.
                    Dim encrypted As String = StringVerschlusseln.StringVerschluesseln(txbSmtpPass.Password, StringDecryptor.Decrypt("", 59664))

                    smtpConfig.Password = encrypted
                    smtpConfig.OAuth2 = ""
                End If
                IpaApi.SetSMTP(smtpConfig)
            Else
                MsgBox(StringDecryptor.Decrypt("", 62951))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub diaHostGlobaleEinstellungen_DialogClosing(sender As Object, e As DialogClosingEventArgs) Handles diaHostGlobaleEinstellungen.DialogClosing
        Try
            ' Only a close with this parameter saves anything; any other close discards the
            ' changes.
            If e.Parameter = StringDecryptor.Decrypt("", 61157) Then
                Select Case IsCloud
                    Case 0
                        IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                    Case 1
                        IpaApi.SetCloudDB(1)
                End Select
                IpaApi.Authenticate(AdminUsername, adminPass)
                ' Saves the account settings, including the notification toggle, before the SMTP
                ' configuration. If building the SMTP configuration fails, the account settings
                ' have already been written.
                IpaApi.EditGlobalAccountSettings(_accountSettings)
                Dim smtpConfig As New SMTPConfig_Object
                ' Checked, the configuration carries only the serialized OAuth2 object with an
                ' empty host, port 0 and no password. Unchecked, it carries server, port, SSL,
                ' user and encrypted password with empty OAuth2.
                If chbSmtpO365Token.IsChecked Then
                    smtpConfig.AuthType = StringDecryptor.Decrypt("", 58143)
                    smtpConfig.Host = ""
                    smtpConfig.Port = 0
                    smtpConfig.SSL = False
                    smtpConfig.User = txbSmtpO365User.Text
                    smtpConfig.stdEmail = txbSmtpStdemail.Text
                    smtpConfig.Password = ""
                    smtpConfig.OAuth2 = JsonConvert.SerializeObject(o365OAuth2Object)
                Else
                    smtpConfig.AuthType = StringDecryptor.Decrypt("", 61811)
                    smtpConfig.Host = txbSmtpServer.Text
                    smtpConfig.Port = txbSmtpPort.Text
                    smtpConfig.SSL = chbSmtpSsl.IsChecked.Value
                    smtpConfig.User = txbSmtpUser.Text
                    smtpConfig.stdEmail = txbSmtpStdemail.Text

                    Dim encrypted As String = StringVerschlusseln.StringVerschluesseln(txbSmtpPass.Password, StringDecryptor.Decrypt("", 62534))

                    smtpConfig.Password = encrypted
                    smtpConfig.OAuth2 = ""
                End If
                IpaApi.SetSMTP(smtpConfig)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SaveUserNotificationSetting(sender As Object, e As EventArgs) Handles tbtEncryptDocumentsInDB.Click, tbtUserNotification.Click
        Try
            ' Name is read late-bound from the sender to tell the two toggle buttons apart.
            Dim name As Object = sender.Name
            If name = StringDecryptor.Decrypt("", 60714) Then
                _accountSettings.DeactivateUserNotifications = tbtUserNotification.IsChecked.Value
            ElseIf name = StringDecryptor.Decrypt("", 59652) Then
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnBackup_Click(sender As Object, e As RoutedEventArgs) Handles btnBackup.Click
        Try
            lstBackups.Items.Clear()
            ' Creates the backup root folder if it is missing, so GetDirectories below does not
            ' throw on first use.
            If Not Directory.Exists(StringDecryptor.Decrypt("", 58128)) Then
                Directory.CreateDirectory(StringDecryptor.Decrypt("", 58128))
            End If
            Dim backupfolders() As String = Directory.GetDirectories(StringDecryptor.Decrypt("", 58128))
            For Each folder In backupfolders
                ' Subfolders whose full path contains this string are left out of the list.
                If Not folder.Contains(StringDecryptor.Decrypt("", 59874)) Then
                    lstBackups.Items.Add(folder)
                End If
            Next
            diaHostBackup.IsOpen = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HandleBackupDialogClosing(sender As Object, e As DialogClosingEventArgs) Handles diaHostBackup.DialogClosing
        Try
            Select Case e.Parameter
                ' Starts a program found under appPath. It does not wait for it, and the backup
                ' list is not refreshed afterwards.
                Case StringDecryptor.Decrypt("", 58622)
                    ' create backup
                    Dim myProc As New Process()
                    Dim myInfo As New ProcessStartInfo()
                    myInfo.FileName = GlobalVariables.appPath & StringDecryptor.Decrypt("", 63594)
                    myProc.StartInfo = myInfo
                    myProc.Start()
                Case StringDecryptor.Decrypt("", 61317)
                    ' restore backup
                    If IsNothing(lstBackups.SelectedItem) Then
                        Return
                    End If
                    Dim myProc As New Process()
                    myProc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    myProc.StartInfo.CreateNoWindow = False
                    ' The selected folder path is wrapped with the same string on both sides and
                    ' passed as the only argument to a program under appPath.
                    Process.Start(GlobalVariables.appPath & StringDecryptor.Decrypt("", 59214), StringDecryptor.Decrypt("", 61136) & lstBackups.SelectedItem.ToString & StringDecryptor.Decrypt("", 61136))
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DeleteDocID()
        Try
            Select Case IsCloud
                Case 0
                    IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                Case 1
                    IpaApi.SetCloudDB(1)
            End Select
            IpaApi.Authenticate(AdminUsername, adminPass)
            ' The check happens after authenticating, so the database is switched even when the
            ' confirmation text is wrong.
            If txbConfirmDelete.Text = StringDecryptor.Decrypt("", 59695) Then
                ' A non-numeric document ID makes CInt throw, so neither message is shown.
                If IpaApi.DeleteDocByID(CInt(txbDeleteDocID.Text)) Then
                    MsgBox(StringDecryptor.Decrypt("", 61977))
                End If
                txbConfirmDelete.Text = ""
            Else
                MsgBox(StringDecryptor.Decrypt("", 62063))
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub btnResetStatusOneDoc_Click(sender As Object, e As RoutedEventArgs) Handles btnResetStatusOneDoc.Click
        Try
            If Not String.IsNullOrEmpty(txbResetStatusOneDoc.Text) Then
                ' Makes no database switch or Authenticate call, so it relies on the connection
                ' left by an earlier action. An empty box is ignored, and a non-numeric one throws
                ' before any call.
                If IpaApi.SetDocStatusByDocId(CInt(txbResetStatusOneDoc.Text), StringDecryptor.Decrypt("", 57767)).Success Then
                    MsgBox(StringDecryptor.Decrypt("", 60266))
                Else
                    MsgBox(StringDecryptor.Decrypt("", 59369))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnResetStatus_Click(sender As Object, e As RoutedEventArgs) Handles btnResetStatus.Click
        Try
            If Not MsgBox(StringDecryptor.Decrypt("", 61393), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Return
            End If
            ' Removing before adding keeps exactly one subscription of each handler however often
            ' the button is clicked; removing a handler that is not attached does nothing.
            RemoveHandler bgwResetDocuments.DoWork, AddressOf ResetDocStatusWork
            RemoveHandler bgwResetDocuments.RunWorkerCompleted, AddressOf OnResetStatusCompleted
            AddHandler bgwResetDocuments.DoWork, AddressOf ResetDocStatusWork
            AddHandler bgwResetDocuments.RunWorkerCompleted, AddressOf OnResetStatusCompleted
            Cursor = Cursors.Wait
            ' If the worker is still busy, RunWorkerAsync throws. The exception is swallowed and
            ' the wait cursor set just above stays on.
            bgwResetDocuments.RunWorkerAsync()
        Catch ex As Exception
        End Try
    End Sub

End Class
