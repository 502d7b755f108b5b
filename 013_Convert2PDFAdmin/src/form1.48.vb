' Connects the controls of Form1 to their handlers for the AI tab, the mail-retrieval settings and
' SharePoint. Each handler runs inside its own Try block and shows any exception in a MsgBox, so a
' failure stays within that one event. The AI handlers turn the prompt box on or off with privacy
' consent, lock the model choice for OCR tasks, and fill the budget and monthly cost labels from
' _ipaApi whenever the KI tab is entered. When the form is first shown, the saved mail settings
' are read one key at a time through _ipaApi.ReadCustomerContacts into the IMAP, OAuth2 and POP3
' controls. The SharePoint handlers build a SharePointOnlineOAuth2 client from the form's
' credential boxes to test a connection or upload.
Imports System.IO
Imports System.Security.Cryptography
Imports garnodex.SelleNexSharepoint
Imports garnodex.SelleNexGoogle
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports pelvozo
Imports pelvozo.logging


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.


    '' AI
    Private Sub OnChatGptPrivacyChanged(c As Object, e As EventArgs) Handles chbChatGptAcceptPrivacy.Click
        Try

            ' This handles Click rather than CheckedChanged, and Checked already holds the new
            ' state when it fires: ticking the box enables the prompt, and clearing it empties and
            ' locks the prompt.
            If chbChatGptAcceptPrivacy.Checked = True Then

                txbChatGptPrompt.Enabled = True

                ' The default prompt is written only into an empty box, so text the user typed
                ' earlier survives a re-check; after an uncheck and re-check, the default comes
                ' back because unchecking cleared the box.
                If String.IsNullOrEmpty(txbChatGptPrompt.Text) Then
                    txbChatGptPrompt.Text = "Ich lade dir zur weiteren Anweisung ein Bild hoch und und bitte dich, absolut alles Gesehene in Textform wiederzugeben.  Falls du Texte erläutern sollst, gib zusätzlich deine eigene Zusammenfassung aus. Nun möchte ich das Bild von dir analysiert haben, um absolut alle Inhalte im Bild als Text wiederzugeben. Wenn das Bild bearbeitbar ist, dann wandle den Text inhaltlich so um, dass das Bild und der Text bewusst zusammen wirken und überzeugen. Die Textabschnitte sind inhaltlich zu markieren. Jeder Textabschnitt mit dem Text is inhaltlich zu beschreiben. Gib mir die Beschreibungen der Textinhalte und die Textinhalte selbst in einem Json-Array aus. Beciwordingtipp."
                End If
            ElseIf chbChatGptAcceptPrivacy.Checked = False Then
                ' The text is cleared before the box is disabled, so no prompt remains once
                ' consent is withdrawn.
                txbChatGptPrompt.Text = ""

                txbChatGptPrompt.Enabled = False
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub BrowseBatchStoreFolder(c As Object, e As EventArgs) Handles btnAiBatchStoreFolder.Click
        Try
            Dim opf As FolderBrowserDialog = New FolderBrowserDialog

            opf.ShowNewFolderButton = True
            ' The dialog result is not read; on cancel a new dialog's SelectedPath stays empty,
            ' which the next check catches.
            opf.ShowDialog()


            ' An empty or whitespace path means no folder was chosen, and the current text box
            ' value is kept.
            If String.IsNullOrWhiteSpace(opf.SelectedPath) Then Return

            txbAiBatchStoreFolder.Text = opf.SelectedPath


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub RefreshAiCostLabel(c As Object, e As EventArgs) Handles tbpKI.Enter
        ' This runs every time the KI tab page is entered, so the cost label reflects the cost log
        ' at that moment.
        Try


            Dim doppelpunkt As String = ""
            Dim cost As String = ""
            Dim result As OperationalResult(Of String)
            If Anzeigesprache = "de" Then
                doppelpunkt = ": "
                cost = "Budget für AI Analyse im Monat vorhanden: "
            Else
                doppelpunkt = ": "
                cost = "Available budget for the AI analysis in the month: "
            End If

            ' The budget label gets the separator, AiBudget and a dollar sign; for example, an
            ' AiBudget of 20 gives ": 20 $".
            lblAiBudget.Text = doppelpunkt & AiBudget & " $"

            result = _ipaApi.GetAllChatGptCOSTLogsOfActualMonth()
            ' Only the first entry of ResultObjectList supplies TotalCost; an empty list throws,
            ' and the catch reports it.
            lblAiCost.Text = cost & result.ResultObjectList.Item(0).TotalCost.ToString() & " $"
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub OnChatGptTaskChanged(c As Object, e As EventArgs) Handles ddlChatGptKIAufgabe.SelectedIndexChanged
        Try
            ' Any task whose text contains "OCR" (case-sensitive) pins the model and disables the
            ' list; other tasks re-enable it and write the same model name as editable text. If
            ' nothing is selected, SelectedItem is Nothing and ToString throws into the catch.
            If ddlChatGptKIAufgabe.SelectedItem.ToString().Contains("OCR") Then
                ddlChatGptKiModell.SelectedItem = "gpt-5.2"
                ddlChatGptKiModell.Enabled = False
            Else
                ddlChatGptKiModell.Enabled = True
                ddlChatGptKiModell.Text = "gpt-5.2"
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lädt bei E-Mail-Eingang die Emaileinstellungen
    ''' </summary>
    ''' <param name="c"></param>
    ''' <param name="e"></param>
    Private Async Sub ExecuteAsyncHandler(c As Object, e As EventArgs) Handles MyBase.Shown
        ' This runs once on Shown. Nothing is awaited, so every settings read runs in sequence on
        ' the UI thread before the handler returns.
        Try
            Dim response As String = ""
            Dim doppelpunkt As String = ""

            If Anzeigesprache = "de" Then
                doppelpunkt = ": "
            Else
                doppelpunkt = ": "
            End If

            ' Each value comes from the "Value" column of the first row that the "Setting" group
            ' returns for the key. If that row is missing, indexing throws, and every later
            ' assignment is skipped because all of them share one Try.
            ddlGetEmailsInProcessSelectedImapFolder.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessSelectedImapFolder").ResultObjectList(0)("Value")
            txbGetEmailsInProcessFrom.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessFrom").ResultObjectList(0)("Value")
            txbGetEmailsInProcessTo.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessTo").ResultObjectList(0)("Value")


            'EmailServer
            'IMAP
            Dim _IMAPServer = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPServer").ResultObjectList(0)("Value")
            Dim _IMAPPort = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPPort").ResultObjectList(0)("Value")
            Dim _IMAPLoginName = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPLoginName").ResultObjectList(0)("Value")
            Dim _IMAPPassword = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPPassword").ResultObjectList(0)("Value")
            ' The stored value is assigned straight to Checked through VB's implicit conversion to
            ' Boolean, so "True" or "False" works and a value that cannot convert throws.
            rdbGetEmailsInProcessNoEmailServerIMAP.Checked = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessNoEmailServerIMAP").ResultObjectList(0)("Value")



            rdbGetEmailsInProcessUseIMAP.Checked = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessUseIMAP").ResultObjectList(0)("Value")
            txbGetEmailsInProcessIMAPServer.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPServer").ResultObjectList(0)("Value")
            txbGetEmailsInProcessIMAPPort.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPPort").ResultObjectList(0)("Value")
            txbGetEmailsInProcessIMAPUsername.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPLoginName").ResultObjectList(0)("Value")
            txbGetEmailsInProcessIMAPPassword.Text = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessIMAPPassword").ResultObjectList(0)("Value")

            rdbGetEmailsInProcessUseOAUTH2.Checked = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessUseOAUTH2").ResultObjectList(0)("Value")

            ' The OAuth2 keys have no GetEmailsInProcess prefix, unlike the other mail keys.
            txbGetEmailsInProcessOAUTH2ClientID.Text = _ipaApi.ReadCustomerContacts("Setting", "OAUTH2ClientID").ResultObjectList(0)("Value")
            txbGetEmailsInProcessOAUTH2ClientSecret.Text = _ipaApi.ReadCustomerContacts("Setting", "OAUTH2ClientSecret").ResultObjectList(0)("Value")
            txbGetEmailsInProcessOAUTH2TenantID.Text = _ipaApi.ReadCustomerContacts("Setting", "OAUTH2TenantID").ResultObjectList(0)("Value")

            'POP3
            Dim _POP3Server = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessPOP3Server").ResultObjectList(0)("Value")
            Dim _POP3Port = _ipaApi.ReadCustomerContacts("Setting", "POP3Port").ResultObjectList(0)("Value")
            Dim _POP3LoginName = _ipaApi.ReadCustomerContacts("Setting", "POP3UserName").ResultObjectList(0)("Value")
            Dim _POP3Password = _ipaApi.ReadCustomerContacts("Setting", "POP3Password").ResultObjectList(0)("Value")
            rdbGetEmailsInProcessNoEmailServerPOP3.Checked = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessNoEmailServerPOP3").ResultObjectList(0)("Value")



            rdbGetEmailsInProcessUsePOP3.Checked = _ipaApi.ReadCustomerContacts("Setting", "GetEmailsInProcessUsePOP3").ResultObjectList(0)("Value")
            ' The POP3 text boxes read the keys POP3Server, POP3Port, POP3UserName and
            ' POP3Password.
            txbGetEmailsInProcessPOP3Server.Text = _ipaApi.ReadCustomerContacts("Setting", "POP3Server").ResultObjectList(0)("Value")
            txbGetEmailsInProcessPOP3Port.Text = _ipaApi.ReadCustomerContacts("Setting", "POP3Port").ResultObjectList(0)("Value")
            txbGetEmailsInProcessPOP3Username.Text = _ipaApi.ReadCustomerContacts("Setting", "POP3UserName").ResultObjectList(0)("Value")
            txbGetEmailsInProcessPOP3Password.Text = _ipaApi.ReadCustomerContacts("Setting", "POP3Password").ResultObjectList(0)("Value")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub TestSharepointConnection(c As Object, e As EventArgs) Handles btnCloudSharePointTestConnection.Click
        Try

            ' The client is built from the email, password, tenant ID and URI boxes, with an empty
            ' fifth argument; the Success flag of GetMyDriveFolder is the whole test.
            Dim SharePoint = New SharePointOnlineOAuth2(txbCloudSharepointUseremail.Text, txbCloudSharepointUserpassword.Text, txbCloudSharePointTenantID.Text, txbCloudSharepointURI.Text, "")

            If SharePoint.GetMyDriveFolder().Success = True Then
                ' Both result messages are German whatever Anzeigesprache is.
                MsgBox("Erfolgreich")
            Else
                MsgBox("Verbindung zu SharePoint fehlgeschlagen")
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub UploadFileToSharepoint(c As Object, e As EventArgs)
        Try
            Dim fileURI As String
            Dim data As String

            fileURI = "https://tenant.sharepoint.example/personal/user_example/Documents/Google/DE/DE/file (2).pdf"
            data = "1 2 3"
            ' Unlike the connection test, this client gets an empty tenant ID instead of
            ' txbCloudSharePointTenantID.
            Dim myAuth = New SharePointOnlineOAuth2(txbCloudSharepointUseremail.Text, txbCloudSharepointUserpassword.Text, "", txbCloudSharepointURI.Text, "")

            ' GetMyDriveFolder runs before the existence check, and its result is discarded.
            myAuth.GetMyDriveFolder()

            Dim folder As String = Path.GetDirectoryName(fileURI)


            If myAuth.FileInDriveExist(fileURI).Result = True Then
                ' UploadFileToFolder gets True as its third argument only when the file exists and
                ' rename-if-exists is unchecked; the rename case and the new-file case both pass
                ' False.
                If chbCloudSharepointRenameIfExists.Checked Then


                    myAuth.UploadFileToFolder(data, fileURI, False, Nothing)

                Else
                    myAuth.UploadFileToFolder(data, fileURI, True, Nothing)
                End If

            Else
                myAuth.UploadFileToFolder(data, fileURI, False, Nothing)
            End If
            ' Dropping the reference ends this handler's use of the client; no Dispose is called
            ' on it.
            myAuth = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components holds the designer-created components and is disposed only on the managed
            ' path; MyBase.Dispose sits in Finally so base cleanup runs even if that disposal
            ' throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


End Class
