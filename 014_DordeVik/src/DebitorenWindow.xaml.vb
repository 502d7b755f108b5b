' A WPF window that loads the account's debtor list through the IPA API and lets the user create,
' edit, save and delete entries, with the window bound to itself as DataContext. The constructor
' chooses a local or cloud database from MainWindow settings, authenticates, fetches the list as
' JSON and fills the Debitoren collection. Saving and deleting both serialize the whole Debitoren
' collection and send it through SetDebitorenOfAccount, so the server gets the complete list
' rather than one change. SelectedDebitor drives IsDetailsEnabled, and clearing it after a
' successful save or delete turns that flag off.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect

Public Class DebitorenWindow
    Implements INotifyPropertyChanged

    Private _debitoren As ObservableCollection(Of DebitorInfo)
    Private _selectedDebitor As DebitorInfo

    ''' <summary>
    ''' The setter raises PropertyChanged only when a different collection instance is assigned;
    ''' adding or removing items is reported by the ObservableCollection itself.
    ''' </summary>
    Public Property Debitoren As ObservableCollection(Of DebitorInfo)
        Get
            Return _debitoren
        End Get
        Set(value As ObservableCollection(Of DebitorInfo))
            If Not ReferenceEquals(_debitoren, value) Then
                _debitoren = value
                OnPropertyChanged(NameOf(Debitoren))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning a debtor enables IsDetailsEnabled and assigning Nothing disables it, because the
    ''' setter recomputes the flag from the new value.
    ''' </summary>
    Public Property SelectedDebitor As DebitorInfo
        Get
            Return _selectedDebitor
        End Get
        Set(value As DebitorInfo)
            If Not ReferenceEquals(_selectedDebitor, value) Then
                _selectedDebitor = value
                OnPropertyChanged(NameOf(SelectedDebitor))
                Me.IsDetailsEnabled = (_selectedDebitor IsNot Nothing)
            End If
        End Set
    End Property

    Private ipa As New ipa_api.sellenex.ipadbconnect.IPA_API

    Public Sub New()
        InitializeComponent()

        Debitoren = New ObservableCollection(Of DebitorInfo)()

        ' IsCloud 0 selects the local database by IP and port, 1 selects the cloud database; any
        ' other value configures neither before Authenticate runs.
        Select Case MainWindow.IsCloud
            Case 0
                ipa.SetLocalDB(MainWindow.DB_IP, MainWindow.DB_Port, True)
            Case 1
                Dim res_db = ipa.SetCloudDB(1)
        End Select

        Dim authRes = ipa.Authenticate(MainWindow.AdminUsername, MainWindow.adminPass)

        ' .Result blocks the UI thread until the request finishes; a blank response or a JSON
        ' result that deserializes to Nothing leaves the list empty.
        Dim getRes = ipa.GetAllDebitorenOfAccount().Result
        Dim tmp As New ObservableCollection(Of DebitorInfo)
        If Not String.IsNullOrWhiteSpace(getRes) Then
            Dim resList As List(Of DebitorInfo) = JsonConvert.DeserializeObject(Of List(Of DebitorInfo))(getRes)
            If Not IsNothing(resList) Then
                For Each debitor In resList
                    tmp.Add(debitor)
                Next
            End If
        End If

        ' The collection is filled completely before it is assigned, so bindings see one
        ' PropertyChanged for the finished list.
        Me.Debitoren = tmp

        ' Set DataContext
        Me.DataContext = Me
        ' SelectedDebitor is already Nothing here, so the setter body does not run and
        ' IsDetailsEnabled is set explicitly below.
        Me.SelectedDebitor = Nothing

        IsDetailsEnabled = False
    End Sub

    ''' <summary>
    ''' The new debtor gets a fresh GUID and is not in Debitoren yet, so a later save finds no
    ''' matching DebitorId and takes the add branch.
    ''' </summary>
    Private Sub NewDebitor()
        Dim debitor As New DebitorInfo()
        debitor.DebitorId = Guid.NewGuid.ToString
        debitor.IsActive = True
        debitor.DefaultBatchBooking = True
        debitor.PaymentServiceLevel = "DD"
        debitor.DefaultExecutionMode = "Single"
        SelectedDebitor = debitor
    End Sub

    Private Sub BtnNewDebitor_Click(sender As Object, e As RoutedEventArgs)
        NewDebitor()
    End Sub

    Private Sub BtnSaveDebitor_Click(sender As Object, e As RoutedEventArgs)
        If SelectedDebitor Is Nothing Then
            MessageBox.Show("Kein Debitor zum Speichern ausgewählt.", "Info", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' --- Normalize + temp-fix Deutschland country code ---
        SelectedDebitor.Iban = IbanHelper.NormalizeIban(SelectedDebitor.Iban)
        ' IBAN and BIC are normalized first so that the required-field checks, validation and
        ' duplicate comparison all work on the normalized values.
        SelectedDebitor.Bic = IbanHelper.NormalizeBic(SelectedDebitor.Bic)

        ' DE IBAN should store CountryCode "DE"
        If Not String.IsNullOrWhiteSpace(SelectedDebitor.Iban) AndAlso SelectedDebitor.Iban.StartsWith("DE", StringComparison.OrdinalIgnoreCase) Then
            ' CountryCode is only overwritten for IBANs starting with DE; for any other prefix the
            ' existing value is kept.
            SelectedDebitor.CountryCode = "DE"
        End If

        ' --- Required fields (Name, IBAN, BIC, SEPA type) ---
        Dim missing As New List(Of String)

        ' All missing fields are collected before any message is shown; for example an empty Name
        ' and BIC produce one warning listing both lines, each prefixed with "- ".
        If String.IsNullOrWhiteSpace(SelectedDebitor.Name) Then
            missing.Add("Name des Debitors")
        End If

        If String.IsNullOrWhiteSpace(SelectedDebitor.Iban) Then
            missing.Add("IBAN")
        End If

        If String.IsNullOrWhiteSpace(SelectedDebitor.Bic) Then
            missing.Add("BIC")
        End If

        If String.IsNullOrWhiteSpace(SelectedDebitor.PaymentServiceLevel) Then
            missing.Add("SEPA Typ (PaymentServiceLevel)")
        End If

        If missing.Any() Then
            MessageBox.Show(
                "Bitte fülle folgende Pflichtfelder aus:" & Environment.NewLine &
                "- " & String.Join(Environment.NewLine & "- ", missing),
                "Fehlende Eingaben",
                MessageBoxButton.OK,
                MessageBoxImage.Warning
            )
            Return
        End If

        ' --- IBAN validieren ---
        If Not IbanHelper.IsValidIban(SelectedDebitor.Iban) Then
            MessageBox.Show(
                "Die angegebene IBAN ist ungültig." & Environment.NewLine &
                "Bitte prüfe die Eingabe und versuche es erneut.",
                "Ungültige IBAN",
                MessageBoxButton.OK,
                MessageBoxImage.Warning
            )
            Return
        End If

        ' --- BIC validieren ---
        If Not IbanHelper.IsValidBic(SelectedDebitor.Bic) Then
            MessageBox.Show(
                "Die angegebene BIC ist ungültig." & Environment.NewLine &
                "Bitte prüfe die Eingabe und versuche es erneut.",
                "Ungültige BIC",
                MessageBoxButton.OK,
                MessageBoxImage.Warning
            )
            Return
        End If

        ' ----- Duplikate prüfen: nur noch IBAN -----
        Dim existingByIban = Debitoren.FirstOrDefault(
        Function(d) String.Equals(d.Iban, SelectedDebitor.Iban, StringComparison.OrdinalIgnoreCase) _
                    AndAlso d.DebitorId <> SelectedDebitor.DebitorId)

        ' The duplicate search ignores the entry with the same DebitorId, so re-saving a debtor
        ' with its own unchanged IBAN is not flagged; IBAN case is ignored in the comparison.
        If existingByIban IsNot Nothing Then
            MessageBox.Show(
            "Es existiert bereits ein Debitor mit dieser IBAN." & Environment.NewLine &
            "Existierender Debitor: " & existingByIban.Name,
            "Debitor-Duplikat",
            MessageBoxButton.OK,
            MessageBoxImage.Warning)
            Return
        End If

        ' Entscheiden, ob es ein neuer Debitor ist oder ein Update
        Dim existing = Debitoren.FirstOrDefault(Function(d) d.DebitorId = SelectedDebitor.DebitorId)

        ' The update branch does not touch the collection and sends it as it stands, so edits to
        ' SelectedDebitor reach the payload only if it is the same instance held in Debitoren.
        If existing Is Nothing Then
            ' The new debtor is added before serialization so the payload includes it.
            Debitoren.Add(SelectedDebitor)

            Dim payload = JsonConvert.SerializeObject(Debitoren)
            Dim res = ipa.SetDebitorenOfAccount(payload)
            If res.Success Then
                MessageBox.Show("Debitor gespeichert.", "Erfolg", MessageBoxButton.OK, MessageBoxImage.Information)
                ' Clearing the selection on success also sets IsDetailsEnabled to False via the
                ' SelectedDebitor setter.
                SelectedDebitor = Nothing
                dgDebitoren.SelectedItem = Nothing
            End If
        Else
            Dim payload = JsonConvert.SerializeObject(Debitoren)
            Dim res = ipa.SetDebitorenOfAccount(payload)
            If res.Success Then
                MessageBox.Show("Debitor gespeichert.", "Erfolg", MessageBoxButton.OK, MessageBoxImage.Information)
                SelectedDebitor = Nothing
                dgDebitoren.SelectedItem = Nothing
            End If
        End If
    End Sub

    Private Sub BtnDeleteDebitor_Click(sender As Object, e As RoutedEventArgs)
        If SelectedDebitor Is Nothing Then
            MessageBox.Show("Kein Debitor zum Löschen ausgewählt.", "Info", MessageBoxButton.OK, MessageBoxImage.Information)
            Return
        End If

        ' Only an explicit Yes proceeds; No leaves the list and the server untouched.
        Dim result = MessageBox.Show(
            $"Soll der Debitor '{SelectedDebitor.Name}' wirklich gelöscht werden?",
            "Bestätigen",
            MessageBoxButton.YesNo,
            MessageBoxImage.Question
        )

        If result = MessageBoxResult.Yes Then
            Dim toDelete = SelectedDebitor
            ' The entry is removed locally first so the serialized list omits it; if the server
            ' call fails it is re-added, which places it at the end of the collection.
            Debitoren.Remove(toDelete)

            Dim payload = JsonConvert.SerializeObject(Debitoren)
            Dim res = ipa.SetDebitorenOfAccount(payload)
            If Not res.Success Then
                ' Rollback
                Debitoren.Add(toDelete)
                MessageBox.Show("Fehler beim Löschen des Debitors.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                MessageBox.Show("Debitor gelöscht.", "Erfolg", MessageBoxButton.OK, MessageBoxImage.Information)
                dgDebitoren.SelectedItem = Nothing
                SelectedDebitor = Nothing
            End If
        End If
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Used by every property setter here; handlers receive the window as sender and the property's
    ''' name.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Raises PropertyChanged only when the value actually changes, so repeated assignments of the
    ''' same Boolean notify nobody.
    ''' </summary>
    Public Property IsDetailsEnabled As Boolean
        Get
            Return _isDetailsEnabled
        End Get
        Set(value As Boolean)
            If _isDetailsEnabled <> value Then
                _isDetailsEnabled = value
                OnPropertyChanged(NameOf(IsDetailsEnabled))
            End If
        End Set
    End Property
    Private _isDetailsEnabled As Boolean

End Class
