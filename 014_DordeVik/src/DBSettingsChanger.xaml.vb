' A WPF dialog where the user enters a config database server and port, tests a connection with
' them and, on success, saves both to the current user's registry and closes with a success flag.
' FillFields prefills the fields, falling back to defaults. GetStatus reports the flag once the
' dialog has closed. Port input is filtered both when typing and when pasting.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Class DBSettingsChanger
    Private SM As SettingsManager
    ''' <summary>
    ''' Set to True only by a successful connection test, so closing through cancel or the window
    ''' frame leaves it False.
    ''' </summary>
    Private status As Boolean = False
    Dim crypto As New Cryptography("YOUR_CRYPTO_KEY")

    Private defaultServer As String = "config-db.example"
    Private defaultPort As String = "3306"
    Private defaultUser As String = ""
    Private defaultPass As String = ""
    Private defaultTable As String = "ipatest"

    Public Sub New(ByVal settings As SettingsManager)


        ' This call is required by the designer.
        InitializeComponent()
        DataObject.AddPastingHandler(port_txbx, AddressOf pasteHandle)
        ' Add any initialization after the InitializeComponent() call.
        Me.SM = settings
    End Sub
    Public Sub FillFields(ByVal server As String, ByVal Port As Integer, ByVal Database As String, ByVal Uid As String, ByVal Passwd As String)

        server_txbx.Text = IIf(server = "", defaultServer, server)
        ' A port of -1 means none was given and shows the default port instead.
        port_txbx.Text = IIf(Port = -1, defaultPort, Port.ToString())

    End Sub
    Public Function GetStatus() As Boolean
        Return status
    End Function
    ''' <summary>
    ''' Matches any run of characters other than digits and dots, so "3306" passes, "33a" fails, and
    ''' an empty string passes.
    ''' </summary>
    Private Shared ReadOnly _regex As Regex = New Regex("[^0-9.]+")
    Private Shared Function IsValidNumber(ByVal input As String) As Boolean
        Return Not _regex.IsMatch(input)
    End Function

    Private Sub NumberValidationTextBox(ByVal sender As Object, ByVal e As TextCompositionEventArgs) Handles port_txbx.PreviewTextInput
        ' Marking the event handled drops the typed text before it reaches the box.
        e.Handled = Not IsValidNumber(e.Text)
    End Sub

    Private Sub pasteHandle(ByVal sender As Object, ByVal e As DataObjectPastingEventArgs)
        Dim _regex As Regex = New Regex("[^0-9.]+")
        ' Pastes that carry no text are always cancelled.
        If e.DataObject.GetDataPresent(GetType(String)) Then
            If Not IsValidNumber(CStr(e.DataObject.GetData(GetType(String)))) Then
                e.CancelCommand()
            End If
        Else
            e.CancelCommand()
        End If
    End Sub

    Private Sub connect_Click(sender As Object, e As RoutedEventArgs) Handles submit_btn.Click
        Dim test As New DBConnecter(server_txbx.Text, CInt(port_txbx.Text), "ipasuitev9_engagementconfig", crypto.DecryptData("ENCRYPTED_DB_USER"), crypto.DecryptData("ENCRYPTED_DB_PASSWORD"))
        ' The registry is written only after the test succeeds, and status is set before Close so
        ' the caller reads True.
        If test.testConnection = True Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\IPASuiteRegistry", "ConfigDBaddress", server_txbx.Text)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\IPASuiteRegistry", "ConfigDBport", port_txbx.Text)
            status = True
            Me.Close()
        Else
            MsgBox("Failed to connect to the database with the given configuration?")
        End If

    End Sub

    Private Sub cancel_Click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        Me.Close()
    End Sub


    Protected Overrides Sub OnPreviewKeyDown(e As System.Windows.Input.KeyEventArgs)
        MyBase.OnPreviewKeyDown(e)

    End Sub

    Private Sub DBSettingsChanger_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Merges the shared main window dictionary into this dialog's resources when it loads.
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
    End Sub

End Class
