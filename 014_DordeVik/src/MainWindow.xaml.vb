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
    Public Shared IpaApi As New ipa_api.sellenex.ipadbconnect.IPA_API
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


End Class
