' Shows a login dialog for admin accounts and records the outcome for the caller, which creates it
' with a DBConnecter and reads getLoginState and getAccountID after it closes. When it loads, it
' looks for an admin row whose stored hash matches the fixed default password. If one exists, it
' logs in as that account and opens pw_changer with the old password filled in and locked.
' Otherwise the login button checks the username, hashes the password as SHA-512 hex and looks up
' the Admin table. On a match it stores the id and writes both credentials, encrypted, under the
' current-user and local-machine registry hives.
Imports System.Windows
Imports System.Windows.Controls

Public Class AccountLogin
    Dim LoginCorrect As Boolean = False
    ''' <summary>
    ''' -1 stands for "no account"; getAccountID also returns -1 while LoginCorrect is False.
    ''' </summary>
    Dim AccountID As Integer = -1
    Dim DatabaseConnecter As DBConnecter
    Dim adminUsername As String = ""
    ''' <summary>
    ''' Shared, so the value outlives this dialog; it is set on every login attempt, including
    ''' failed ones.
    ''' </summary>
    Public Shared adminPass As String = ""

    Public Sub New(dbc As DBConnecter)
        ' This call is required by the designer.
        InitializeComponent()
        DatabaseConnecter = dbc
        user_txbx.Focus()
        ' Add any initialization after the InitializeComponent() call.
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
    End Sub

    Public Function getAccountID() As Integer
        If LoginCorrect = True Then Return AccountID
        Return -1
    End Function

    Public Function getLoginState() As Boolean
        Return LoginCorrect
    End Function

    Public Function getAdminUsername() As String
        Return adminUsername
    End Function
    Public Function getAdminPass() As String
        Return adminPass
    End Function


    Private Sub login_btn_Click(sender As Object, e As RoutedEventArgs) Handles login_btn.Click
        ' The username is concatenated straight into the query, so it must match the AntiSQLi
        ' pattern first; the password never enters the query as typed, only as its hex hash.
        If DBConnecter.AntiSQLi.IsMatch(user_txbx.Text) = False Then
            MsgBox("Ungültige Zeichen. Es sind nur Zahlen, Buchstaben, Unterstrich, Minus und Punkt erlaubt.")
            Return
        End If
        Dim password As String
        ' The hash must have the same form as Admin.password: 128 uppercase hex digits.
        password = SHA.GenerateSHA512String(pw_txbx.Password)
        Dim dataset As String = DatabaseConnecter.readField("SELECT id FROM Admin WHERE name = '" + user_txbx.Text + "' AND password = '" + password + ("';"))
        adminUsername = user_txbx.Text
        adminPass = pw_txbx.Password
        ' An empty result from readField means no row matched both the name and the hash.
        If dataset = "" Then
            MsgBox("Ungültiger Benutzername oder Passwort.")
        Else
            AccountID = Convert.ToInt16(dataset)
            LoginCorrect = True
            ' CreateSubKey makes sure the parent key exists; SetValue then creates Admin_Login
            ' below it if needed.
            My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\IT_Services_Software\")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\IT_Services_Software\Admin_Login", "adminName", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(adminUsername, "Administrator"))
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\IT_Services_Software\Admin_Login", "adminPassword", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(adminPass, "Administrator"))

            My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\IT_Services_Software\")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\IT_Services_Software\Admin_Login", "adminName", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(adminUsername, "Administrator"))
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\IT_Services_Software\Admin_Login", "adminPassword", pelvozo.encryption.StringVerschlusseln.StringVerschluesseln(adminPass, "Administrator"))

            Close()
        End If
    End Sub

    Private Sub cancel_btn_Click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        Close()
    End Sub

    ''' <summary>
    ''' Runs once the window is shown; any exception, such as a failed database query, is swallowed
    ''' by the empty Catch.
    ''' </summary>
    Private Sub AccountLogin_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim shaPass As String = SHA.GenerateSHA512String("password")
            Dim dataset As String = DatabaseConnecter.readField("SELECT id FROM Admin WHERE password = '" + shaPass + "';")
            adminUsername = "admin@suite.example"
            adminPass = "password"
            If dataset <> "" Then
                AccountID = Convert.ToInt16(dataset)
                LoginCorrect = True
                ' The login dialog is closed before ShowDialog blocks on the password changer, so
                ' only that dialog stays open.
                Close()
                Dim passwordChanger As pw_changer = New pw_changer(DatabaseConnecter, AccountID)
                passwordChanger.OldPasswordBox.Password = "password"
                passwordChanger.OldPasswordBox.IsEnabled = False
                passwordChanger.ShowDialog()
            End If
        Catch ex As Exception
            'checks if DB connection is established
        End Try

    End Sub
End Class
