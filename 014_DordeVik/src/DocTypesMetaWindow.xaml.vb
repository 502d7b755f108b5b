' Shows a window for creating or editing one metadata entry of a document type, read from and
' written to the database through the passed DBConnecter with SQL text built at runtime. The short
' constructor prepares a new entry and shows only the document type's name; the longer one loads
' an existing entry into the fields. Every edit handler sets a shared change flag, which the
' closing handler checks before letting the window close. Saving validates the fields, then either
' updates the loaded entry or inserts a new one under the document type, and closes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class DocTypesMetaWindow
    ''' <summary>
    ''' Set by every TextChanged and Checked handler of the editable fields, and cleared after
    ''' loading and after saving.
    ''' </summary>
    Private AnyValueChanged As Boolean = False
    Dim dbc As DBConnecter
    Dim accountID As Integer
    Dim gDocTypeID As Integer
    Dim editmode As Boolean = False
    ''' <summary>
    ''' Stays -1 in create mode; only the edit constructor sets it, and the save step uses it to
    ''' pick the row to update.
    ''' </summary>
    Dim gDocTypeMetaID As Integer = -1

    Public Sub New(ldbc As DBConnecter, accID As Integer, DocTypeID As Integer)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        dbc = ldbc
        accountID = accID
        gDocTypeID = DocTypeID
        ' The document type's name is looked up by gDocTypeID and shown for context only; its
        ' textbox has no change handler.
        doctype_nametxbx.Text = dbc.readField(StringDecryptor.Decrypt("61876af09dc30190d87dcb4e86aaeb38a69290960437c9acac06b830199de987", 60383) & gDocTypeID & StringDecryptor.Decrypt("be4a621bb09d1abf", 57395)).ToString()


    End Sub
    Public Sub New(ldbc As DBConnecter, accID As Integer, DocTypeID As Integer, DocTypeMetaID As Integer)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        editmode = True
        dbc = ldbc
        accountID = accID
        gDocTypeID = DocTypeID
        gDocTypeMetaID = DocTypeMetaID

        ' The returned list is read by position: 0 name, 1 type, 2 required flag, 3 zone, 4 value.
        Dim DocTypMetaList As List(Of String) = dbc.getAllFields(StringDecryptor.Decrypt("a110c3d4c23ef8cbdd7330dea014d74a5b19bb3c128f0c27", 61745) & gDocTypeMetaID & StringDecryptor.Decrypt("be4a621bb09d1abf", 57755))
        doctype_nametxbx.Text = dbc.readField(StringDecryptor.Decrypt("920f92946d7c06aacd4f6feb2fa83892aff216b86396ca8f", 61496) & gDocTypeID & StringDecryptor.Decrypt("be4a621bb09d1abf", 57755)).ToString()
        dtm_nametxbx.Text = DocTypMetaList(0)
        typ_txbx.Text = DocTypMetaList(1)
        ' A stored 1 selects "yes"; any other value selects "no", so exactly one radio button
        ' starts checked.
        If (DocTypMetaList(2) = 1) Then
            req_yes_rdbtn.IsChecked = True
        Else

            req_no_rdbtn.IsChecked = True
        End If

        zone_txbx.Text = DocTypMetaList(3)
        wert_txbx.Text = DocTypMetaList(4)
        ' Filling the fields above fires the change handlers, so the flag is cleared here to count
        ' only user edits.
        AnyValueChanged = False
    End Sub

    Private Sub dtm_nametxbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles dtm_nametxbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub typ_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles typ_txbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub zone_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles zone_txbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub wert_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles wert_txbx.TextChanged
        AnyValueChanged = True


    End Sub


    Private Sub req_yes_rdbtn_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles req_yes_rdbtn.Checked
        AnyValueChanged = True
    End Sub


    Private Sub req_no_rdbtn_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles req_no_rdbtn.Checked
        AnyValueChanged = True
    End Sub

    Private Sub save_btn_Click(sender As Object, e As Windows.RoutedEventArgs) Handles save_btn.Click
        If Not perform_checks() Then
            MsgBox(StringDecryptor.Decrypt("e34b431f1d9a222e1d0b5e858fcf9249", 59276))
            Return
        End If

        Dim dtmname As String = dtm_nametxbx.Text
        Dim dtmtyp As String = typ_txbx.Text
        Dim dtmzone As String = zone_txbx.Text
        Dim dtmwert As String = wert_txbx.Text
        ' Stored as 1 or 0 and appended to the SQL text as a number.
        Dim dtmrequired As Object
        If req_yes_rdbtn.IsChecked = True Then
            dtmrequired = 1
        Else
            dtmrequired = 0
        End If

        ' Edit mode updates the row with gDocTypeMetaID; otherwise a new row is inserted with
        ' gDocTypeID and the five field values in that order.
        If editmode Then
            dbc.execute(StringDecryptor.Decrypt("2a4ab66757aef37748d5a6eeb7301bb1d78514821401d20b9bc4cddc69d4bb60", 62063) & dtmname & StringDecryptor.Decrypt("828c8c48ab9b0e46", 57655) & dtmtyp & StringDecryptor.Decrypt("736d97c3b5aeabeaded44a7f2ef491a7e433da57ef32ef85", 58844) & dtmrequired & StringDecryptor.Decrypt("a9be5a5b73bd001e49fbbf132e36a72c25be8a0240d470f4", 61486) & dtmzone & StringDecryptor.Decrypt("bbead2de1b5b77b05849bcbc5b92ccea473929c4ed01ba7a", 58982) & dtmwert & StringDecryptor.Decrypt("2e6c79f3bc86a5d0acf5322b84936222d82e079b23330c82", 61388) & gDocTypeMetaID & StringDecryptor.Decrypt("b9fca11c9e62ee753010d8ded657e689", 57471))
            MsgBox(StringDecryptor.Decrypt("e7ee4e3f2493a58b57c5a71aa76234adf3d114b13a16f878", 58351), MsgBoxStyle.OkOnly, Nothing)
        Else
            dbc.execute(StringDecryptor.Decrypt("3506346d222c41ed04096311494e078870732d856d6755d3", 62042) & gDocTypeID & StringDecryptor.Decrypt("7f796987c10b8a81cc3d3449e4cea4fe", 61237) & dtmname & StringDecryptor.Decrypt("7f796987c10b8a81cc3d3449e4cea4fe", 61237) & dtmtyp & StringDecryptor.Decrypt("7f796987c10b8a81cc3d3449e4cea4fe", 61237) & dtmrequired & StringDecryptor.Decrypt("7f796987c10b8a81cc3d3449e4cea4fe", 61237) & dtmzone & StringDecryptor.Decrypt("7f796987c10b8a81cc3d3449e4cea4fe", 61237) & dtmwert & StringDecryptor.Decrypt("5ae6e69d1854da26f46c81fbd84f42a1", 61010))
            MsgBox(StringDecryptor.Decrypt("ac366b3ae51da9129fad9219fcc146939f9d2553adfd0c98", 59774), MsgBoxStyle.OkOnly, Nothing)
        End If
        ' Cleared before Close so the closing check does not ask about changes that were just
        ' saved.
        AnyValueChanged = False
        Close()


    End Sub

    Private Sub cancel_btn_Click(sender As Object, e As Windows.RoutedEventArgs) Handles cancel_btn.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' With unsaved changes, answering No sets e.Cancel and keeps the window open; without changes
    ''' nothing is asked.
    ''' </summary>
    Private Sub DocTypesMetaWindow_Closing(sender As Object, e As CancelEventArgs)
        If AnyValueChanged Then
            If MessageBox.Show(StringDecryptor.Decrypt("9eb169bf7958dae81b882af021c10fb46f705db4c8d6ac31141125dd5de37b2b", 63107), StringDecryptor.Decrypt("a3df1626a5531c6870a9e26763e5f785", 62393),
                           MessageBoxButton.YesNo, MessageBoxImage.Information) = MessageBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub


    Private Sub DocTypesMetaWin_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        ' Adds MainWindow's shared resource dictionary so this window takes the same resources.
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
    End Sub
    ''' <summary>
    ''' Returns False at the first empty required text field or when no radio button is checked;
    ''' True only when all pass.
    ''' </summary>
    Private Function perform_checks() As Boolean

        If dtm_nametxbx.Text = "" Then
            Return False
        End If
        If typ_txbx.Text = "" Then
            Return False
        End If

        ' Each value is True when its button is not checked. Example: neither checked gives True
        ' And True, so the check fails; with "no" checked the second is False and the check
        ' passes.
        Dim radio_required_yes As Boolean? = Not req_yes_rdbtn.IsChecked

        Dim radio_required_no As Boolean? = Not req_no_rdbtn.IsChecked

        If radio_required_yes And radio_required_no Then
            Return False
        End If


        If zone_txbx.Text = "" Then
            Return False
        End If
        If wert_txbx.Text = "" Then
            Return False
        End If


        Return True
    End Function

End Class
