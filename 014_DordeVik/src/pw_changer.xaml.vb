' Changes the admin password for one account. The typed old password is hashed with SHA-512 and
' compared with the stored hash read by account id. If the new and retyped passwords match, the
' new hash is written back and encrypted values are saved under a current-user registry key. The
' shared in-memory admin passwords are then updated and the window closes. Any mismatch shows a
' message in the dialog host instead.
Imports System.Windows
Imports MaterialDesignThemes.Wpf

Public Class pw_changer
    ''' <summary>
    ''' The caller supplies the connection and account id, and every query uses both.
    ''' </summary>
    Dim dbc As DBConnecter
    Dim accountID As Integer
    Sub New(ByVal dbconnect As DBConnecter, ByVal accID As Integer)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        dbc = dbconnect
        accountID = accID
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Private Sub changepw_btn_Click(ByVal sender As Object, e As RoutedEventArgs) Handles changepw_btn.Click
        Dim hashedOldPw As String
        hashedOldPw = SHA.GenerateSHA512String(OldPasswordBox.Password)
        ' This is an exact string comparison, so the stored value must have been produced by the
        ' same GenerateSHA512String.
        If hashedOldPw = dbc.readField("SELECT sellenex_customer_admintool_acl.`admin_pass` FROM `sellenex_customer_admintool_acl` WHERE sellenex_customer_admintool_acl.id_customer_admintool_acl = " & accountID) Then
            If NewPasswordBox.Password = retyped_newpw_txbx.Password Then
                dbc.execute("UPDATE sellenex_customer_admintool_acl SET admin_pass = '" & SHA.GenerateSHA512String(NewPasswordBox.Password) & "' WHERE id_customer_admintool_acl =" & accountID)

                Dim Registry As Microsoft.Win32.RegistryKey
                ' CreateSubKey makes sure the key exists before the SetValue calls write to it.
                Registry = My.Computer.Registry.CurrentUser.CreateSubKey("Software\ipa-api_admintool_save\")
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\ipa-api_admintool_save\", "localname", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln("testMDE@gmx.at", ChrW(198) & "ssword"))
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\ipa-api_admintool_save\", "localpass", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(NewPasswordBox.Password, "localpass"))
                diaHostMessageText.Text = "Password succesfully changed"
                diaHostMessage.IsOpen = True


                ' Later authentication in this session, such as in ObjekteDoctypes, reads
                ' MainWindow.adminPass and so picks up the new password.
                MainWindow.adminPass = NewPasswordBox.Password
                AccountLogin.adminPass = NewPasswordBox.Password

                Me.Close()

            Else
                diaHostMessageText.Text = "New password is not the same as in retype"
                diaHostMessage.IsOpen = True
            End If
        Else
            diaHostMessageText.Text = "Old Password is wrong"
            diaHostMessage.IsOpen = True
        End If

    End Sub

    Private Sub cancel_btn_Click(ByVal sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        Me.Close()
    End Sub

    Private Sub diaHostMessage_DialogClosing(ByVal sender As Object, eventArgs As DialogClosingEventArgs) Handles diaHostMessage.DialogClosing
        Try
            ' Only the success message closes the window when the dialog closes. Error messages
            ' close just the dialog, so the user can try again.
            If diaHostMessageText.Text = "Password succesfully changed" Then
                Me.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Loads the shared resource dictionary so the dialog host and controls use the main
        ' window's styles.
        Resources.MergedDictionaries.Add(MainWindow.dict)
    End Sub
End Class
