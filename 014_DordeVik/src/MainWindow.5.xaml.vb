' Drives the admin settings part of the main window: switching between the room and box user
' lists, choosing whether documents are stored in a folder or in the database, editing and testing
' the database host and port, restarting the tool when the window closes, exporting every document
' of the account, showing a user's admin token and listing templates. Several handlers begin the
' same way, selecting the local or cloud database from IsCloud and then authenticating with the
' admin credentials before calling IpaApi. The document store choice lives in
' _accountSettings.DocStoreInDB: btnDocStore_Click fills and opens the dialog,
' tbtDocStoreInDB_Click flips the flag while it is open, and diaHostSetDocStore_DialogClosing
' persists it. Host and port are kept in DB_IP and DB_Port and reach the registry only after a
' successful TCP check.
Imports System.Dynamic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Devart.Data.MySql
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports pelvozo.main
Imports pelvozo.IPA
Imports pelvozo.hashing
Imports pelvozo.itsappconfig
Imports System.Windows.Interop
Imports System.ComponentModel
Imports System.Reflection
Imports System.ServiceProcess
Imports System.Windows.Media.Animation
Imports Devart.Common
Imports System.Windows.Documents
Imports LicenseSpring
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports SendGrid
Imports SendGrid.Helpers.Mail
Imports System.Runtime
Imports ipa_api.sellenex.ipadbconnect.objects.[module]

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Database Einstellungen

    Private Sub ShowBoxView(sender As Object, e As RoutedEventArgs) Handles tabBox.GotFocus
        Try
            ' boxmode records which list is showing, and the two listviews are switched so only
            ' one of them is visible at a time.
            Me.boxmode = True
            Me.usersInRoomListview.Visibility = Visibility.Collapsed
            Me.usersInBoxListview.Visibility = Visibility.Visible
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ShowRoomView(sender As Object, e As RoutedEventArgs) Handles tabRaum.GotFocus
        Try
            ' Mirror of ShowBoxView: clears boxmode and shows the room list instead of the box
            ' list.
            Me.boxmode = False
            Me.usersInRoomListview.Visibility = Visibility.Visible
            Me.usersInBoxListview.Visibility = Visibility.Collapsed
        Catch ex As Exception

        End Try
    End Sub

    Private Sub diaHostSetDocStore_DialogClosing(sender As Object, e As DialogClosingEventArgs) Handles diaHostSetDocStore.DialogClosing
        Try
            ' In database mode the folder text is ignored and only the account settings are saved
            ' below.
            If (Me._accountSettings.DocStoreInDB = True) Then
                Me._accountSettings.DocStoreInDB = True
            Else
                If String.IsNullOrEmpty(txbDocStoreFolder.Text) Then
                    ' An empty folder path returns before the settings are sent, so a flag changed
                    ' by the toggle stays only in memory.
                    Return
                Else
                    If Not IO.Directory.Exists(txbDocStoreFolder.Text) Then
                        IO.Directory.CreateDirectory(txbDocStoreFolder.Text)
                    End If
                    ' Backslashes and single quotes are doubled so the path survives as a MySQL
                    ' string literal; for example C:\Docs\O'Neil is written as C:\\Docs\\O''Neil.
                    DatabaseConnection.execute("UPDATE docs SET locdocpath='" & txbDocStoreFolder.Text.Replace("\", "\\").Replace("'", "''") & "' WHERE globalAccountID=" & globalAccountID)
                    DocStorePath = txbDocStoreFolder.Text
                    Me._accountSettings.DocStoreInDB = False
                End If
            End If
            ' Both the database branch and the folder branch reach this call, so the flag and the
            ' folder are saved together.
            IpaApi.EditGlobalAccountSettings(_accountSettings)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnDocStore_Click(sender As Object, e As RoutedEventArgs) Handles btnDocStore.Click
        Try
            ' The stored folder is read for this account; the marker value "DocsinDB" means the
            ' documents are in the database, and then DocStorePath keeps its current value.
            Dim qanswer = DatabaseConnection.getDocStoreFolder("SELECT locdocpath FROM docs WHERE globalAccountID=" & globalAccountID & " LIMIT 1")
            If Not qanswer.Count <= 0 Then
                If qanswer(0) <> "DocsinDB" Then
                    Me.DocStorePath = qanswer(0)
                End If
            End If

            ' The dialog mirrors the current setting, and the path panel is hidden while database
            ' storage is selected.
            txbDocStoreFolder.Text = DocStorePath
            tbtDocStoreInDB.IsChecked = _accountSettings.DocStoreInDB

            If _accountSettings.DocStoreInDB = True Then
                stpDocStorePath.Visibility = Visibility.Collapsed
            Else
                stpDocStorePath.Visibility = Visibility.Visible
            End If

            Me.diaHostSetDocStore.IsOpen = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub RestartOnClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' Detaching the dashboard worker handlers means any later run of the worker no longer
            ' calls LoadDashboardValues or ApplyDashboardValues during shutdown.
            RemoveHandler bgwWerteAktualisieren.DoWork, AddressOf Me.LoadDashboardValues
            RemoveHandler Me.bgwWerteAktualisieren.RunWorkerCompleted, AddressOf Me.ApplyDashboardValues

            ' A new instance of the admin tool is started from appPath before the application
            ' shuts down, so every close of this window acts as a restart.
            Dim newp As Process = New Process() With {
                .StartInfo = New ProcessStartInfo() With {
                    .FileName = GlobalVariables.appPath & "\IPA-Suite-Admin-Tool.exe",
                    .WindowStyle = ProcessWindowStyle.Hidden,
                    .CreateNoWindow = True
                }
            }
            newp.Start()
            Application.Current.Shutdown()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnIpDb_Click(sender As Object, e As RoutedEventArgs) Handles btnIpDb.Click
        Try
            ' The dialog is prefilled with the values currently in use.
            txbIpDb.Text = DB_IP
            txbPortDb.Text = DB_Port
            diaHostSetIpDb.IsOpen = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SaveDbSettings_DialogClosing(sender As Object, e As DialogClosingEventArgs) Handles diaHostSetIpDb.DialogClosing
        Try
            ' Only when the TCP check with 3000 as its limit succeeds are the host and port
            ' written to the registry and to DB_IP and DB_Port; otherwise nothing changes. A port
            ' that is not numeric makes CInt throw, which also leaves everything unchanged.
            If pelvozo.OtherFunctions.CheckTCPPort(txbIpDb.Text, CInt(txbPortDb.Text), 3000) = True Then
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DravoVik", "DB_ip", txbIpDb.Text)
                My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\DravoVik", "DB_port", txbPortDb.Text)

                DB_IP = txbIpDb.Text
                DB_Port = txbPortDb.Text
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub tbtDocStoreInDB_Click(sender As Object, e As RoutedEventArgs) Handles tbtDocStoreInDB.Click
        Try
            ' Only the in-memory flag and the panel visibility change here; persisting happens
            ' when the dialog closes.
            If sender.IsChecked Then
                stpDocStorePath.Visibility = Visibility.Collapsed
                _accountSettings.DocStoreInDB = True
            Else
                stpDocStorePath.Visibility = Visibility.Visible
                _accountSettings.DocStoreInDB = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnTestDbConnection_Click(sender As Object, e As RoutedEventArgs) Handles btnTestDbConnection.Click
        Try
            ' Runs the same check as the save handler, so the user can see the result as a green
            ' or red button before closing the dialog.
            If pelvozo.OtherFunctions.CheckTCPPort(txbIpDb.Text, CInt(txbPortDb.Text), 3000) = True Then
                btnTestDbConnection.Background = Brushes.Green
                btnTestDbConnection.ToolTip = "Connection successful"
            Else
                btnTestDbConnection.Background = Brushes.Red
                btnTestDbConnection.ToolTip = "Connection failed"
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnExportAll_Click(sender As Object, e As RoutedEventArgs) Handles btnExportAll.Click
        Try
            Dim setDB As Boolean
            ' IsCloud 0 selects the local database and 1 the cloud; any other value leaves setDB
            ' False, and the export is then skipped.
            Select Case IsCloud
                Case 0
                    setDB = IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                Case 1
                    setDB = IpaApi.SetCloudDB(1)
            End Select
            Dim auth = IpaApi.Authenticate(AdminUsername, adminPass)
            ' InputBox returns an empty string on cancel, which ends the handler without doing
            ' anything.
            Dim Folder = InputBox("Full path of folder.")
            If Not String.IsNullOrEmpty(Folder) Then
                If IO.Directory.Exists(Folder) Then
                    ' The trailing backslash lets dobject.subfolder be appended directly to the
                    ' folder.
                    If Not Folder.EndsWith("\") Then Folder = Folder & "\"
                    If setDB And auth Then
                        If Not IO.Directory.Exists(appPath & "\DocTransfer\") Then IO.Directory.CreateDirectory(appPath & "\DocTransfer\")

                        Dim AllDocs As OperationalResult(Of String) = IpaApi.GetAllDocsOfAccount()
                        For Each doc In AllDocs.ResultList
                            Dim dobject = IpaApi.GetDocInfo(doc)

                            ' The document ID prefix keeps names distinct; ID 42 with original
                            ' name invoice.pdf becomes 42_invoice.pdf.
                            Dim Filename As String = dobject.ID & "_" & dobject.originalname
                            ' Documents marked "DocsinDB" are fetched from the cloud store into
                            ' the chosen folder itself; the rest go from the document store into
                            ' their own subfolder below it.
                            If dobject.path = "DocsinDB" Then
                                If Not IO.Directory.Exists(Folder) Then
                                    IO.Directory.CreateDirectory(Folder)
                                End If
                                ' When the name already exists a GUID is prefixed, so an earlier
                                ' file is not overwritten.
                                If IO.File.Exists(Folder & "\" & Filename) = True Then
                                    Dim UniqueFilename As String = Guid.NewGuid().ToString() & "_" & Filename
                                    IpaApi.GetFileFromCloudDocStore(doc, Folder & "\" & UniqueFilename)
                                    ' Each written path is appended with a trailing semicolon, so
                                    ' DocTransfer.txt builds up one semicolon-separated list
                                    ' across all exports.
                                    My.Computer.FileSystem.WriteAllText(appPath & "\DocTransfer.txt", Folder & "\" & UniqueFilename & ";", True)
                                Else
                                    IpaApi.GetFileFromCloudDocStore(doc, Folder & "\" & Filename)
                                    My.Computer.FileSystem.WriteAllText(appPath & "\DocTransfer.txt", Folder & "\" & Filename & ";", True)
                                End If
                            Else
                                If Not IO.Directory.Exists(Folder & dobject.subfolder) Then
                                    IO.Directory.CreateDirectory(Folder & dobject.subfolder)
                                End If
                                If IO.File.Exists(Folder & dobject.subfolder & "\" & Filename) = True Then
                                    Dim UniqueFilename As String = Guid.NewGuid().ToString() & "_" & Filename
                                    IpaApi.GetFileFromDocStore(doc, Folder & dobject.subfolder & "\" & UniqueFilename)
                                    My.Computer.FileSystem.WriteAllText(appPath & "\DocTransfer.txt", Folder & dobject.subfolder & "\" & UniqueFilename & ";", True)
                                Else
                                    IpaApi.GetFileFromDocStore(doc, Folder & dobject.subfolder & "\" & Filename)
                                    My.Computer.FileSystem.WriteAllText(appPath & "\DocTransfer.txt", Folder & dobject.subfolder & "\" & Filename & ";", True)
                                End If
                            End If
                        Next

                        ' This message appears only when both the database selection and the
                        ' authentication succeeded.
                        MsgBox("All Docs exported.", MsgBoxStyle.OkOnly)
                    End If
                Else
                    MsgBox("Path specified does not exist.")
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnShowToken_Click(sender As Object, e As RoutedEventArgs) Handles btnShowToken.Click
        Try
            Dim sel As UserInformation = Me.userListview.SelectedItem
            ' The selection is read before this check, but it is used only once a user is known to
            ' be selected.
            If Me.userListview.SelectedItem IsNot Nothing Then
                Select Case IsCloud
                    Case 0
                        IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                    Case 1
                        IpaApi.SetCloudDB(1)
                End Select
                IpaApi.Authenticate(AdminUsername, adminPass)
                ' Tokens with userID -1 are skipped; each remaining token's user is looked up and
                ' compared by email with the selected user, and if several match, the last one is
                ' the text shown.
                Dim atoken = IpaApi.GetAdminTokensOfAccount().ResultObjectList
                For Each m In atoken
                    If Not m.userID = -1 Then
                        If IpaApi.GetUserInfo(m.userID).email = sel.Email Then
                            diaHostTokenText.Text = m.token
                            diaHostToken.IsOpen = True
                        End If
                    End If
                Next
            Else
                diaHostMessageText.Text = "Select an user."
                diaHostMessage.IsOpen = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnDiaHostTokenCopy_Click(sender As Object, e As RoutedEventArgs) Handles btnDiaHostTokenCopy.Click
        Try
            ' Copies the token shown in the dialog as plain text.
            Clipboard.SetText(Me.diaHostTokenText.Text, TextDataFormat.Text)
        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnTemplates.Click
        Try
            Select Case IsCloud
                Case 0
                    IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                Case 1
                    IpaApi.SetCloudDB(1)
            End Select
            IpaApi.Authenticate(AdminUsername, adminPass)

            Dim rsp = IpaApi.GetAllTemplates(True)

            Dim names As List(Of String) = New List(Of String)
            Dim doctypes = IpaApi.GetDocTypes()

            For Each temp As Template_Object In CType(rsp.ResultObjectList, List(Of Object))
                Dim doctypename As String = ""
                ' The doc type name is found by a linear search; a template whose doctypeID
                ' matches no doc type gets an empty name.
                For Each doct In doctypes
                    If doct.ID = temp.doctypeID Then
                        doctypename = doct.Name
                    End If
                Next
                ' Entries look like "Invoice: Default: Total: Date|7", with the template ID after
                ' the pipe at the end of the string.
                names.Add(doctypename & ": " & temp.Name & ": " & temp.anker1 & ": " & temp.anker2 & "|" & temp.ID)
            Next

            ' Because the doc type name leads each string, sorting groups the templates by doc
            ' type and then by template name.
            names.Sort()

            Me.lstTemplates.ItemsSource = names

            diaHostTemplates.IsOpen = True
        Catch ex As Exception

        End Try
    End Sub

End Class
