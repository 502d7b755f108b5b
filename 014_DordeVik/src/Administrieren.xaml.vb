' Drives the main window's administration dashboard with two background workers that restart
' themselves on completion. One reads cloud storage usage about every twenty seconds. The other
' counts users, rooms, boxes and document types for globalAccountID, resolves the document store
' path and colours labels red or black against the license. The user-administration buttons open
' modal dialogs or run DELETE or UPDATE statements on benutzer, then reload the list. A helper
' decrypts Base64 Rijndael ciphertext with a key built from an MD5 hash of a passphrase.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.ComponentModel
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports LicenseSpring
Imports System.Windows.Media.Effects
Imports ipa_api.sellenex.mailing
Imports SendGrid
Imports SendGrid.Helpers.Mail
Imports System.Security.Cryptography
Imports System.Text
Imports System.ServiceProcess
Imports System.Windows.Threading


Partial Public Class MainWindow
    Inherits Window



    ''' <summary>
    ''' Returns the decrypted ASCII text, or the initial empty string if decoding, decryption or
    ''' padding fails, because every exception is swallowed.
    ''' </summary>
    Private Function DecryptString(CipherText As String, Pass As String) As String
        Dim RijndaelCipher As New RijndaelManaged()
        Dim PassPhraseMD5 As New MD5CryptoServiceProvider()
        Dim Result As String = ""

        Try
            Dim RijndaelKey(31) As Byte
            Dim Hash As Byte() = PassPhraseMD5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(Pass))

            ' The 16-byte MD5 hash is copied to offsets 0 and 15 of the 32-byte key. The copies
            ' overlap at byte 15, which ends up holding hash byte 0, and byte 31 stays zero.
            Array.Copy(Hash, 0, RijndaelKey, 0, 16)
            Array.Copy(Hash, 0, RijndaelKey, 15, 16)
            RijndaelCipher.Key = RijndaelKey
            ' ECB mode uses no IV, so the key is the only input besides the ciphertext.
            RijndaelCipher.Mode = CipherMode.ECB

            Dim Decryptor As ICryptoTransform = RijndaelCipher.CreateDecryptor()
            Dim CipherBytes As [Byte]() = Convert.FromBase64String(CipherText)


            Result = ASCIIEncoding.ASCII.GetString(Decryptor.TransformFinalBlock(CipherBytes, 0, CipherBytes.Length))

        Catch ex As Exception

        End Try
        Return Result
    End Function

    Private Sub StartStorageUsageWorker()
        ' Handlers are attached before the IsBusy check. ShowUsedStorage detaches them before
        ' calling back here, which keeps one pair attached per cycle.
        AddHandler bgwGenutzterSpeicherplatzErmitteln.DoWork, AddressOf CalculateUsedStorage
        AddHandler bgwGenutzterSpeicherplatzErmitteln.RunWorkerCompleted, AddressOf ShowUsedStorage

        If Not (bgwGenutzterSpeicherplatzErmitteln.IsBusy) Then
            bgwGenutzterSpeicherplatzErmitteln.RunWorkerAsync()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub CalculateUsedStorage(sender As Object, e As DoWorkEventArgs)
        Try
            ' The twenty-second wait also sets the polling interval, because each completion
            ' starts a new run.
            System.Threading.Thread.Sleep(20000) 'waiting 20 seconds before start to make sure that there wont be any blocking issues when the main background worker has not ended yet

            ' Megabytes are divided by 1000, not 1024. For example, 2500 MB shows as 2.5.
            Dim genutztGB As Single = IpaApi.GetUsedFilesizeInCloudstoreInMegabytes / 1000

            e.Result = genutztGB.ToString

        Catch ex As Exception
            ' On failure e.Result stays Nothing, so the label is cleared while polling continues.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ShowUsedStorage(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            lblGenutzterDocStoreSpeicher.Content = e.Result
            ' Detaching before the restart stops StartStorageUsageWorker from stacking a second
            ' pair of handlers.
            RemoveHandler bgwGenutzterSpeicherplatzErmitteln.DoWork, AddressOf CalculateUsedStorage
            RemoveHandler bgwGenutzterSpeicherplatzErmitteln.RunWorkerCompleted, AddressOf ShowUsedStorage
            StartStorageUsageWorker()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub StartValueRefresh()
        Try

            AddHandler bgwWerteAktualisieren.DoWork, AddressOf LoadDashboardValues
            AddHandler bgwWerteAktualisieren.RunWorkerCompleted, AddressOf ApplyDashboardValues

            ' This call has no IsBusy guard. If the worker is still running, RunWorkerAsync throws
            ' InvalidOperationException, which the catch below shows.
            bgwWerteAktualisieren.RunWorkerAsync()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub LoadDashboardValues(sender As Object, e As DoWorkEventArgs)
        Dim result As List(Of Object)
        Try
            System.Threading.Thread.Sleep(1000)

            ' The list order is a contract with ApplyDashboardValues: 0 users, 1 rooms, 2 boxes, 3
            ' document types, 4 document store path.
            result = New List(Of Object)
            Dim benutzerCount As List(Of String) = DatabaseConnection.getAllFields("SELECT * FROM benutzer WHERE accountID = " & globalAccountID)
            result.Add(benutzerCount.Count)

            Dim raeumeCount As List(Of String) = DatabaseConnection.getAllFields("SELECT * FROM raeume WHERE accountID = " & globalAccountID)
            result.Add(raeumeCount.Count)

            Dim boxenCount As List(Of String) = DatabaseConnection.getAllFields("SELECT * FROM boxen WHERE accountID = " & globalAccountID)
            result.Add(boxenCount.Count)

            Dim dokumententypenCount As List(Of String) = DatabaseConnection.getAllFields("SELECT * FROM dokumententypen WHERE accountID = " & globalAccountID)
            result.Add(dokumententypenCount.Count)

            ' Only the first returned row is used, and the literal "NULL" leaves the previous
            ' DocStorePath in place.
            Dim docStoreFolders As List(Of String) = DatabaseConnection.getDocStoreFolder("SELECT * FROM docStorePath WHERE accountID = " & globalAccountID) 'Anpassung für Cloud
            If docStoreFolders.Count > 0 Then
                If Not docStoreFolders.Item(0) = "NULL" Then
                    Me.DocStorePath = docStoreFolders.Item(0)
                End If
            End If

            'Anpassung für Cloud
            If _accountSettings.DocStoreInDB = True Then
                Me.DocStorePath = "cloudDocStore" 'Anpassung für Cloud
            End If

            result.Add(Me.DocStorePath)

            e.Result = result

        Catch ex As Exception
            ' If a query throws, e.Result stays Nothing. Indexing it in ApplyDashboardValues then
            ' throws, and that skips the restart, so refreshing stops.
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub ApplyDashboardValues(sender As Object, e As RunWorkerCompletedEventArgs)
        Try

            ' Shows the user count, the literal ReadOnly and the licensed client count. For
            ' example, 3 users and 5 licenses give "3ReadOnly5".
            lblBenutzer.Content = e.Result.Item(0) & "ReadOnly" & myLicense.AnzahlLizenzierteClients.ToString
            lblRaueme.Content = e.Result.Item(1)
            lblBoxen.Content = e.Result.Item(2)
            ' The box count has no threshold and is always black.
            lblBoxen.Foreground = Brushes.Black
            lblDokumententypen.Content = e.Result.Item(3)
            lblDocStorePfad.Content = e.Result.Item(4)

            RemoveHandler bgwWerteAktualisieren.DoWork, AddressOf LoadDashboardValues
            RemoveHandler bgwWerteAktualisieren.RunWorkerCompleted, AddressOf ApplyDashboardValues

            ' With zero licensed clients and zero users both stay black. With 5 licenses, 0 or 6
            ' users turn red and 1 to 5 stay black. With 0 licenses, any user count above 0 is
            ' red.
            If myLicense.AnzahlLizenzierteClients = 0 AndAlso e.Result.Item(0) = 0 Then

                lblBenutzer.Foreground = Brushes.Black
                txbCheck2.Foreground = Brushes.Black
            ElseIf e.Result.Item(0) = 0 Or
                    e.Result.Item(0) > myLicense.AnzahlLizenzierteClients Then
                lblBenutzer.Foreground = Brushes.Red
                txbCheck2.Foreground = Brushes.Red
            Else
                lblBenutzer.Foreground = Brushes.Black
                txbCheck2.Foreground = Brushes.Black
            End If

            ' Rooms and, below, document types turn red only when their count is 0. The exception
            ' is a zero license count, where 0 stays black.
            If myLicense.AnzahlLizenzierteClients = 0 AndAlso e.Result.Item(1) = 0 Then
                lblRaueme.Foreground = Brushes.Black
                txbCheck3.Foreground = Brushes.Black
            ElseIf e.Result.Item(1) = 0 Then
                lblRaueme.Foreground = Brushes.Red
                txbCheck3.Foreground = Brushes.Red
            Else
                lblRaueme.Foreground = Brushes.Black
                txbCheck3.Foreground = Brushes.Black
            End If

            If myLicense.AnzahlLizenzierteClients = 0 AndAlso e.Result.Item(3) = 0 Then
                lblDokumententypen.Foreground = Brushes.Black
                txbCheck1.Foreground = Brushes.Black
            ElseIf e.Result.Item(3) = 0 Then
                lblDokumententypen.Foreground = Brushes.Red
                txbCheck1.Foreground = Brushes.Red
            Else
                lblDokumententypen.Foreground = Brushes.Black
                txbCheck1.Foreground = Brushes.Black
            End If

            ' An empty string or the literal "NULL" marks the path as missing.
            If e.Result.Item(4) = "" Or e.Result.Item(4) = "NULL" Then
                lblDocStorePfad.Foreground = Brushes.Red
                txbCheck6.Foreground = Brushes.Red
            Else
                lblDocStorePfad.Foreground = Brushes.Black
                txbCheck6.Foreground = Brushes.Black
            End If


            ' A valid license with zero licensed clients gives the success text whatever the
            ' counts. Otherwise users, rooms and document types must all be above zero, the path
            ' non-empty and users no more than the licensed count.
            If myLicense.AnzahlLizenzierteClients = 0 AndAlso
                myLicense.IstGueltig Then
                txbCheckResult.Foreground = Brushes.Black
                txbCheckResult.Text = dict("Lizenz_national_wurde_aktualisiert")
            ElseIf e.Result.Item(0) > 0 AndAlso
                    e.Result.Item(1) > 0 AndAlso
                    e.Result.Item(3) > 0 AndAlso
                    e.Result.Item(4) <> "" AndAlso
                    e.Result.Item(0) <= myLicense.AnzahlLizenzierteClients Then
                txbCheckResult.Foreground = Brushes.Black
                txbCheckResult.Text = dict("Lizenz_national_wurde_aktualisiert")
            Else
                txbCheckResult.Foreground = Brushes.Red
                txbCheckResult.Text = dict("Lizenz_entspricht_deinen_Kaufangaben_nicht")
            End If


            ' The handlers were removed above, so this restart attaches exactly one fresh pair and
            ' starts the next refresh after its one-second wait.
            StartValueRefresh()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '-----USER ADMINISTRATION---

    Private Sub OnChangePasswordClick(sender As Object, e As RoutedEventArgs) Handles btnChangeAdmin.Click
        Dim pwChanger As New pw_changer(DatabaseConnection, globalAccountID)
        pwChanger.ShowDialog()
    End Sub

    Private Sub OnCreateUserClick(sender As Object, e As RoutedEventArgs) Handles btnUserAdd.Click
        ' The dialog receives the admin credentials and database host and port. The list is
        ' reloaded after the modal dialog closes.
        Dim new_user As New CreateNewUser(DatabaseConnection, globalAccountID, AdminUsername, adminPass, DB_IP, DB_Port)
        new_user.ShowDialog()
        LoadUsers()
    End Sub

    Private Sub OnDeleteUserClick(sender As Object, e As RoutedEventArgs) Handles btnUserRemove.Click
        ' Casting Nothing gives Nothing, so taking the item before the selection check does not
        ' throw.
        Dim user As UserInformation = userListview.SelectedItem
        If userListview.SelectedItem Is Nothing Then
            diaHostMessageText.Text = dict("Kein_Benutzer_selektiert")
            diaHostMessage.IsOpen = True
        Else
            If MessageBox.Show(dict("Moechtest_du_den_Benutzer") & user.Username & dict("wirklich_loeschen"), dict("Warnung"), MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                ' The row is matched on account, username, and the passwort column compared with
                ' the item's Email value. Both strings pass through replaceCharacters before being
                ' put into the SQL literals.
                DatabaseConnection.execute("DELETE FROM benutzer WHERE accountID = " & globalAccountID & " AND username = '" & DatabaseConnection.replaceCharacters(user.Username) & "' AND passwort = '" & DatabaseConnection.replaceCharacters(user.Email) & "'")
                LoadUsers()
            End If
        End If

    End Sub


    Private Sub OnDeactivateUserClick(sender As Object, e As RoutedEventArgs) Handles btnUserPwReset.Click
        Dim user As UserInformation = userListview.SelectedItem
        If userListview.SelectedItem Is Nothing Then
            diaHostMessageText.Text = dict("Kein_Benutzer_selektiert")
            diaHostMessage.IsOpen = True
        Else
            If MessageBox.Show(dict("Der_Benutzer") & user.Username & dict("wird_Benutzer"), dict("Warnung"), MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                ' Sets angemeldet to '0' for the row matched the same way as in the delete
                ' handler, then reloads the list.
                DatabaseConnection.execute("UPDATE benutzer SET angemeldet = '0' WHERE accountID = " & globalAccountID & " AND username = '" & DatabaseConnection.replaceCharacters(user.Username) & "' AND passwort = '" & DatabaseConnection.replaceCharacters(user.Email) & "'")
                LoadUsers()
            End If
        End If
    End Sub

    Private Sub OnUserSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles boxes_cbx.SelectionChanged
        ' Changing the box combo box selection reloads the users shown for that box.
        LoadBoxUsers()
    End Sub

End Class
