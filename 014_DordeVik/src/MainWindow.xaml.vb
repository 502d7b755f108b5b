Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports ipa_api.sellenex.ipadbconnect
Imports pelvoZo
Imports ipa_api.sellenex.ipadbconnect.network
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.sellenex.ipadbconnect.utility
Imports DordeVik.MainFunc
Imports pelvoZo.network
Imports System.ServiceProcess
Imports ipa_api.sellenex.ipadbconnect.enums
Imports ipa_api.sellenex.ipadbconnect.IPAConfig
Imports SendGrid
Imports SendGrid.Helpers.Mail
Imports Microsoft.Identity.Client

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Holds the state and the named controls of the tool's main WPF window, with no logic of its
    ''' own. Shared fields (database connection, API instance, account ID, admin credentials,
    ''' database address, resource dictionary) live once per application domain, so any code can
    ''' reach them without a window reference and every window sees the same values. Instance fields
    ''' hold the loaded user, room and box data, the license, the account settings, the SMTP and
    ''' Office 365 sign-in state, and the background workers for long tasks. The Friend WithEvents
    ''' fields refer to the window's controls, so handlers in this partial class can bind to them
    ''' with Handles clauses.
    ''' </summary>
    Public Shared IsCloud As Integer = 0
    Public Shared DatabaseConnection As DBConnecter

    ''' <summary>
    ''' Constructed once when the class's shared fields first initialize, so every window reads and
    ''' writes the same dictionary rather than a copy of its own.
    ''' </summary>
    Public Shared dict As New ResourceDictionary()
    ''' <summary>
    ''' Built during shared initialization, before any instance constructor runs, so the API object
    ''' exists as soon as MainWindow is first touched.
    ''' </summary>
    Public Shared IpaApi As New IPA_API
    ''' <summary>
    ''' An Integer that starts at 0 until code assigns it, so a 0 here can also mean that no account
    ''' has been set yet.
    ''' </summary>
    Public Shared globalAccountID As Integer
    ''' <summary>
    ''' Both names are typed String by the single As clause, and as Shared values they outlive any
    ''' one window and stay readable across the assembly and beyond.
    ''' </summary>
    Public Shared AdminUsername, adminPass As String
    ''' <summary>
    ''' All three are List(Of String) and start as Nothing, so each must be assigned before Add or
    ''' Count is called on it.
    ''' </summary>
    Dim globalUserList, globalBoxList, globalRoomList As List(Of String)
    ''' <summary>
    ''' The three collections are auto-properties that start as Nothing; ObservableCollection tells
    ''' bound list views when items are added, removed or moved, but not when a property inside an
    ''' item changes.
    ''' </summary>
    Public Property users As ObservableCollection(Of UserInformation)
    Public Property boxes As ObservableCollection(Of BoxInformation)
    Public Property rooms As ObservableCollection(Of RoomInformation)
    ''' <summary>
    ''' DB_IP starts as Nothing and DB_Port as 0, so code that joins them into an address must first
    ''' check that both have been set.
    ''' </summary>
    Public Shared DB_IP As String
    Public Shared DB_Port As Integer
    ''' <summary>
    ''' Holds the result of a Microsoft.Identity.Client token request, which carries the access
    ''' token and its expiry time; it stays Nothing until a sign-in succeeds.
    ''' </summary>
    Private authResult As AuthenticationResult

    ''' <summary>
    ''' Friend WithEvents means a Handles clause in this class follows the field, so assigning a
    ''' different control to it moves the handlers to the new control.
    ''' </summary>
    Friend WithEvents cUser As System.Windows.Controls.ColumnDefinition
    Friend WithEvents header As System.Windows.Controls.Grid
    Friend WithEvents txbProgrammname As System.Windows.Controls.TextBlock
    Friend WithEvents ddlSprache As System.Windows.Controls.ComboBox
    Friend WithEvents header2 As System.Windows.Controls.Grid
    Friend WithEvents btnDashboard As System.Windows.Controls.Button
    Friend WithEvents btnWorkflow As System.Windows.Controls.Button
    Friend WithEvents btnLicense As System.Windows.Controls.Button
    Friend WithEvents btnDocTypes As System.Windows.Controls.Button
    Friend WithEvents btnObjects As System.Windows.Controls.Button
    Friend WithEvents btnTemplates As System.Windows.Controls.Button
    Friend WithEvents btnDocStore As System.Windows.Controls.Button
    Friend WithEvents btnIpDb As System.Windows.Controls.Button
    Friend WithEvents btnExportAll As System.Windows.Controls.Button
    Friend WithEvents btnGlobalSettings As System.Windows.Controls.Button
    Friend WithEvents btnChangeAdmin As System.Windows.Controls.Button
    Friend WithEvents btnDeleteDocs As System.Windows.Controls.Button
    Friend WithEvents btnShowDbLog As System.Windows.Controls.Button
    Friend WithEvents btnBackup As System.Windows.Controls.Button
    Friend WithEvents btnShowDebitorlist As System.Windows.Controls.Button
    Friend WithEvents gridUsers2 As System.Windows.Controls.Grid
    Friend WithEvents btnUserAdd As System.Windows.Controls.Button
    Friend WithEvents btnUserRemove As System.Windows.Controls.Button
    Friend WithEvents btnUserPwReset As System.Windows.Controls.Button
    Friend WithEvents btnShowToken As System.Windows.Controls.Button
    Friend WithEvents btnOpenUserRights As System.Windows.Controls.Button
    Friend WithEvents btnDefineDockState As System.Windows.Controls.Button
    Friend WithEvents btnUserRefresh As System.Windows.Controls.Button
    Friend WithEvents gridUsers As System.Windows.Controls.Grid
    Friend WithEvents userListview As System.Windows.Controls.ListView
    Friend WithEvents gridRaeumeBoxen1 As System.Windows.Controls.Grid
    Friend WithEvents btnRightAdd As System.Windows.Controls.Button
    Friend WithEvents btnRightRemove As System.Windows.Controls.Button
    Friend WithEvents btnEditSettings As System.Windows.Controls.Button
    Friend WithEvents btnRightPanelRefresh As System.Windows.Controls.Button
    Friend WithEvents gridRaeumeBoxen As System.Windows.Controls.Grid
    Friend WithEvents tabRaumBox As System.Windows.Controls.TabControl
    Friend WithEvents tabRaum As System.Windows.Controls.TabItem
    Friend WithEvents RoomListview As System.Windows.Controls.ListView
    Friend WithEvents tabBox As System.Windows.Controls.TabItem
    Friend WithEvents boxListview As System.Windows.Controls.ListView
    Friend WithEvents gridZugehoerigkeit1 As System.Windows.Controls.Grid
    Friend WithEvents stpZugehoerigkeit As System.Windows.Controls.StackPanel
    Friend WithEvents btnBoxAdd As System.Windows.Controls.Button
    Friend WithEvents btnBoxRemove As System.Windows.Controls.Button
    Friend WithEvents gridZugehoerigkeit As System.Windows.Controls.Grid
    Friend WithEvents boxes_cbx As System.Windows.Controls.ComboBox
    Friend WithEvents rooms_cbx As System.Windows.Controls.ComboBox
    Friend WithEvents usersInBoxListview As System.Windows.Controls.ListView
    Friend WithEvents HeaderBox As System.Windows.Controls.GridViewColumn
    Friend WithEvents usersInRoomListview As System.Windows.Controls.ListView
    Friend WithEvents HeaderRaum As System.Windows.Controls.GridViewColumn
    ''' <summary>
    ''' A MaterialDesign DialogHost shows its dialog content over the window while its IsOpen
    ''' property is True, and each dialog in this window has its own host.
    ''' </summary>
    Friend WithEvents diaHostMessage As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents diaHostMessageText As System.Windows.Controls.TextBlock
    Friend WithEvents diaHostToken As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents diaHostTokenUeberschrift As System.Windows.Controls.TextBlock
    Friend WithEvents diaHostTokenText As System.Windows.Controls.TextBlock
    Friend WithEvents btnDiaHostTokenCopy As System.Windows.Controls.Button
    Friend WithEvents diaHostSetDocStore As MaterialDesignThemes.Wpf.DialogHost
    ''' <summary>
    ''' A ToggleButton's IsChecked is Nullable(Of Boolean), so reading it as a plain Boolean has to
    ''' handle Nothing, which means the indeterminate state.
    ''' </summary>
    Friend WithEvents tbtDocStoreInDB As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents stpDocStorePath As System.Windows.Controls.StackPanel
    Friend WithEvents txbDocStoreFolder As System.Windows.Controls.TextBox
    Friend WithEvents txbResetStatusOneDoc As System.Windows.Controls.TextBox
    Friend WithEvents btnResetStatusOneDoc As System.Windows.Controls.Button
    Friend WithEvents btnResetStatus As System.Windows.Controls.Button
    Friend WithEvents diaHostSetIpDb As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents txbIpDb As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Holds the port as text, while DB_Port is an Integer, so the text must parse as a whole
    ''' number before it can be stored there.
    ''' </summary>
    Friend WithEvents txbPortDb As System.Windows.Controls.TextBox
    Friend WithEvents btnTestDbConnection As System.Windows.Controls.Button
    Friend WithEvents diaHostTemplates As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents lstTemplates As System.Windows.Controls.ListView
    Friend WithEvents stpConfirmDeleteAllTemplates As System.Windows.Controls.StackPanel
    Friend WithEvents txbConfirmDeleteAllTemplates As System.Windows.Controls.TextBox
    Friend WithEvents diaHostDeleteDocs As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents txbConfirmDelete As System.Windows.Controls.TextBox
    ''' <summary>
    ''' SelectedDate is Nullable(Of Date) and stays Nothing until the user picks a date.
    ''' </summary>
    Friend WithEvents dtpDeleteDocs As System.Windows.Controls.DatePicker
    Friend WithEvents txbDeleteDocID As System.Windows.Controls.TextBox
    Friend WithEvents diaHostGlobaleEinstellungen As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents tbtEncryptDocumentsInDB As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents tbtUserNotification As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents tbtSmtpUseLocal As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents cardSmtp As MaterialDesignThemes.Wpf.Card
    Friend WithEvents txbSmtpStdemail As System.Windows.Controls.TextBox
    Friend WithEvents txbSmtpServer As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Plain text like the database port box, so a value that does not parse as a number has to be
    ''' caught before it is used as an SMTP port.
    ''' </summary>
    Friend WithEvents txbSmtpPort As System.Windows.Controls.TextBox
    ''' <summary>
    ''' IsChecked is Nullable(Of Boolean) here as well, which matters when it is tested directly in
    ''' an If.
    ''' </summary>
    Friend WithEvents chbSmtpSsl As System.Windows.Controls.CheckBox
    Friend WithEvents txbSmtpUser As System.Windows.Controls.TextBox
    ''' <summary>
    ''' A WPF PasswordBox does not expose its text as a bindable property, so code reads and sets
    ''' the Password property directly.
    ''' </summary>
    Friend WithEvents txbSmtpPass As System.Windows.Controls.PasswordBox
    Friend WithEvents txbSmtpO365ClientId As System.Windows.Controls.TextBox
    Friend WithEvents btnSmtpO365Connect As System.Windows.Controls.Button
    Friend WithEvents btnSmtpO365SignOut As System.Windows.Controls.Button
    Friend WithEvents txbSmtpO365User As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Another nullable IsChecked, handled the same way as the SSL check box.
    ''' </summary>
    Friend WithEvents chbSmtpO365Token As System.Windows.Controls.CheckBox
    Friend WithEvents btnSmtpTest As System.Windows.Controls.Button
    Friend WithEvents txbSmtpTestResult As System.Windows.Controls.TextBlock
    Friend WithEvents diaHostBackup As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents lstBackups As System.Windows.Controls.ListView
    Friend WithEvents diaHostLizenzierung As MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents btnLicActivateTrialLicense As System.Windows.Controls.Button
    Friend WithEvents btnLicActivateLicense As System.Windows.Controls.Button
    Friend WithEvents btnLicDeactivateLicense As System.Windows.Controls.Button
    Friend WithEvents btnLicRefreshLicense As System.Windows.Controls.Button
    Friend WithEvents btnLicResetServerlicenses As System.Windows.Controls.Button
    ''' <summary>
    ''' Shown with a value that is filled in by code, not entered by the user.
    ''' </summary>
    Friend WithEvents lblGenutzterDocStoreSpeicher As System.Windows.Controls.Label
    Friend WithEvents btnLicCloseDialoghost As System.Windows.Controls.Button
    Friend WithEvents txbCheck1 As System.Windows.Controls.TextBlock
    Friend WithEvents txbCheck2 As System.Windows.Controls.TextBlock
    Friend WithEvents txbCheck3 As System.Windows.Controls.TextBlock
    Friend WithEvents txbCheck4 As System.Windows.Controls.TextBlock
    Friend WithEvents txbCheck5 As System.Windows.Controls.TextBlock
    Friend WithEvents txbCheck6 As System.Windows.Controls.TextBlock
    Friend WithEvents txbCheckResult As System.Windows.Controls.TextBlock
    Friend WithEvents lblDocStorePfad As System.Windows.Controls.Label
    Friend WithEvents lblBenutzer As System.Windows.Controls.Label
    Friend WithEvents lblRaueme As System.Windows.Controls.Label
    Friend WithEvents lblBoxen As System.Windows.Controls.Label
    Friend WithEvents lblDokumententypen As System.Windows.Controls.Label
    Friend WithEvents footer As System.Windows.Controls.Grid
    ''' <summary>
    ''' Sits in the footer grid declared just above it.
    ''' </summary>
    Friend WithEvents angemeldetAs As System.Windows.Controls.Label

End Class
