' Manages an account's document types and the metadata fields attached to each, reading and
' writing MySQL through the shared DBConnecter. A combo box holds the account's active
' document-type names. Picking one reloads the metadata list beneath it. Create, rename and remove
' act on the type named in the combo or text box, and then refill the combo. Metadata add and edit
' open a modal DocTypesMetaWindow and reload the list once it closes. Every query is limited to
' the account ID given to the constructor.
Imports System.ComponentModel
Imports Devart.Data.MySql
Imports Devart.Data.MySql.Entity.EntitySql
Imports System.Net.Sockets
Imports Newtonsoft.Json
Imports System.Net.WebRequestMethods
Imports MaterialDesignThemes.Wpf
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports LicenseSpring
Imports LicenseSpring.Status
Imports System.Security.Cryptography
Imports System.Windows.Documents
Partial Public Class DocTypesWindow
    ''' <summary>
    ''' Replaced with a new collection on every reload and bound to the list view, so it always
    ''' reflects the last query only.
    ''' </summary>
    Public Property doctypesmeta As ObservableCollection(Of DTMInformation)
    Private dbc As DBConnecter
    Private accountID As Integer

    Sub New(ByVal ldbc As DBConnecter, accID As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        dbc = ldbc
        ' Add any initialization after the InitializeComponent() call.
        accountID = accID
        ' Fills the combo at construction; the metadata list stays empty until a type is selected.
        refreshDoctypes()
    End Sub

    ''' <summary>
    ''' Escapes text for embedding in single-quoted SQL literals by doubling backslashes and single
    ''' quotes, for example O'Neil\A becomes O''Neil\\A; Nothing yields an empty string.
    ''' </summary>
    Private Shared Function SqlText(value As Object) As String
        If value Is Nothing Then Return ""
        Return CStr(value).Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Every change of the selected type reloads its metadata, including the change caused when
    ''' refreshDoctypes clears the items.
    ''' </summary>
    Private Sub doctyp_cbbx_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles doctyp_cbbx.SelectionChanged
        generateDoctypesMeta()

    End Sub

    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs) Handles btnRemove.Click
        Dim selectedMeta As DTMInformation
        selectedMeta = doctypeMetaListview.SelectedItem
        ' Checked before selectedMeta is dereferenced for the confirmation text.
        If doctypeMetaListview.SelectedItem Is Nothing = True Then
            MsgBox("Please select a metadata to remove")
        Else
            If MessageBox.Show("Are you sure you want to remove " & selectedMeta.Name & "?", "Warning", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                ' Soft delete that sets active to 0, matching both the ID and the label so only
                ' that exact row is hidden.
                dbc.execute("UPDATE metadatatypes SET metadatatypes.active = '0' WHERE metadatatypes.metadatatypeID = " & selectedMeta.ID & " AND metadatatypes.label ='" & SqlText(selectedMeta.Name) & "'")
                generateDoctypesMeta()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves the selected type name to its documenttypeID for this account, then loads that
    ''' type's active metadata; any exception is swallowed and the list keeps its previous contents.
    ''' </summary>
    Private Sub generateDoctypesMeta()
        Try
            Dim docTypeId As Integer
            docTypeId = dbc.readField("SELECT documenttypeID FROM documenttypes WHERE documenttypes.dta = '" & SqlText(doctyp_cbbx.SelectedValue) & "' AND documenttypes.accountID = '" & accountID & "' AND documenttypes.active = '1'")
            Dim res As List(Of String)
            res = dbc.getAllFields("SELECT metadatatypeID, label FROM metadatatypes WHERE documenttypeID = '" & Convert.ToString(docTypeId) & "' AND metadatatypes.active = '1'")
            doctypesmeta = New ObservableCollection(Of DTMInformation)
            ' getAllFields returns the two columns flattened row by row, so entries are read in
            ' pairs; {"5","Date","7","Amount"} gives (5, Date) and (7, Amount).
            For i = 0 To res.Count - 1 Step 2
                doctypesmeta.Add(New DTMInformation() With {.ID = (res(i).ToString), .Name = dbc.getNormalCharacter(res(i + 1).ToString)})
            Next
            doctypeMetaListview.ItemsSource = doctypesmeta
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' ID is kept as the string read from the query and handed on unchanged to the edit dialog.
    ''' </summary>
    Public Class DTMInformation
        Public Property ID As String
        Public Property Name As String
    End Class
    Private Sub refreshDoctypes()
        Try
            ' Cleared first so repeated refreshes do not append duplicate names.
            doctyp_cbbx.Items.Clear()
            Dim docTypeNames As List(Of String) = dbc.getAllFields("SELECT dta FROM documenttypes WHERE documenttypes.accountID = " & accountID & " AND documenttypes.active = '1'")
            For Each c In docTypeNames
                doctyp_cbbx.Items.Add(c)
            Next
        Catch ex As Exception

        End Try

    End Sub
    Private Sub CreateNewDTBtn_Click(sender As Object, e As RoutedEventArgs) Handles CreateNewDTBtn.Click

        Dim doctypes As List(Of String)
        ' An empty name only shows a message; nothing is written.
        If doctypename_txbx.Text = "" Then
            diaHostMessageText.Text = MainWindow.dict.Item(120)
            diaHostMessage.IsOpen = True
        Else
            doctypes = dbc.getAllFields("SELECT documenttypeID FROM documenttypes WHERE documenttypes.dta = '" & SqlText(doctypename_txbx.Text) & "' AND documenttypes.accountID = '" & accountID & "' AND documenttypes.active = '1'")

            ' The duplicate check looks only at active types of this account.
            If doctypes.Count > 0 Then
                diaHostMessageText.Text = MainWindow.dict.Item(121)
                diaHostMessage.IsOpen = True
            Else
                dbc.execute("INSERT INTO documenttypes (dta,accountID) VALUES ('" & SqlText(doctypename_txbx.Text) & "'," & accountID & ")")
                diaHostMessageText.Text = MainWindow.dict.Item(122) & doctypename_txbx.Text & MainWindow.dict.Item(123)
                diaHostMessage.IsOpen = True
                ' Refreshed after the insert so the new name shows up in the combo.
                refreshDoctypes()
            End If

        End If
    End Sub

    Private Sub RenameDTBtn_Click(sender As Object, e As RoutedEventArgs) Handles RenameDTBtn.Click
        Dim res As MessageBoxResult
        ' The confirmation text is assembled from dictionary entries around the old and new names.
        res = MessageBox.Show(MainWindow.dict.Item(124) & doctyp_cbbx.SelectedValue & MainWindow.dict.Item(126) & doctypename_txbx.Text & MainWindow.dict.Item(125), MainWindow.dict.Item(97), MessageBoxButton.YesNo, MessageBoxImage.Warning)
        Dim dt As String
        ' Captured before refreshDoctypes clears the combo, so the result message can still name
        ' the old type.
        dt = doctyp_cbbx.SelectedValue
        If res = MessageBoxResult.Yes Then
            ' Renames by matching the current name within the account, so every row of the account
            ' with that name is updated.
            dbc.execute("UPDATE documenttypes SET documenttypes.dta ='" & SqlText(doctypename_txbx.Text) & "' WHERE documenttypes.accountID =" & accountID & " AND documenttypes.dta = '" & SqlText(doctyp_cbbx.SelectedValue) & "'")
            refreshDoctypes()
            diaHostMessageText.Text = MainWindow.dict.Item(127) & dt & MainWindow.dict.Item(128) & doctypename_txbx.Text & MainWindow.dict.Item(129)
            diaHostMessage.IsOpen = True
        End If

    End Sub

    ''' <summary>
    ''' Only opens the confirmation dialog; the deactivation happens in the dialog's closing
    ''' handler.
    ''' </summary>
    Private Sub removedoctypebtn_Click(sender As Object, e As RoutedEventArgs) Handles removedoctypebtn.Click
        diaHostMessageText2.Text = MainWindow.dict.Item(130) & doctyp_cbbx.SelectedValue & MainWindow.dict.Item(131)
        diaHostMessage2.IsOpen = True
    End Sub

    Private Sub diaHostMessage2_DialogClosing(sender As Object, eventArgs As DialogClosingEventArgs) Handles diaHostMessage2.DialogClosing

        Try
            ' Only the "Ja" parameter deactivates; any other way of closing leaves the data
            ' untouched.
            If eventArgs.Parameter = "Ja" Then
                dbc.execute("UPDATE documenttypes SET documenttypes.active = '0' WHERE documenttypes.accountID = " & accountID & " AND documenttypes.dta = '" & SqlText(doctyp_cbbx.SelectedValue) & "'")
                Dim dt As String
                dt = doctyp_cbbx.SelectedValue
                refreshDoctypes()
                diaHostMessageText.Text = MainWindow.dict.Item(132) & dt & MainWindow.dict.Item(133)
                diaHostMessage.IsOpen = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click
        Dim res As String
        ' Nothing compared to an empty string counts as equal here, so a missing selection is
        ' rejected as well.
        If doctyp_cbbx.SelectedValue = "" = True Then
            MsgBox("Please select a doctype to add it to a metadata!")
            Exit Sub
        Else
            ' Matches by name and account without the active filter used elsewhere.
            res = dbc.readField("SELECT documenttypeID FROM documenttypes WHERE documenttypes.accountID = " & accountID & " AND documenttypes.dta = '" & SqlText(doctyp_cbbx.SelectedValue) & "'")
        End If
        ' ShowDialog blocks until the dialog closes, so the reload below sees its changes.
        Dim tmp As New DocTypesMetaWindow(dbc, accountID, res)
        tmp.ShowDialog()
        generateDoctypesMeta()
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs) Handles btnEdit.Click
        Dim selectedMeta As DTMInformation
        selectedMeta = doctypeMetaListview.SelectedItem
        If doctypeMetaListview.SelectedItem Is Nothing = True Then
            MsgBox("Please select a metadata to edit!")
            Exit Sub
        End If
        Dim res As String
        res = dbc.readField("SELECT documenttypeID FROM documenttypes WHERE documenttypes.accountID = " & accountID & " AND documenttypes.dta = '" & SqlText(doctyp_cbbx.SelectedValue) & "'")
        ' Passing the metadata ID as a fourth argument opens the dialog on that existing entry.
        Dim tmp As New DocTypesMetaWindow(dbc, accountID, res, selectedMeta.ID)
        tmp.ShowDialog()
        generateDoctypesMeta()
    End Sub

    Private Sub DocTypesWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Merges the shared dictionary into this window's resources when it loads.
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
    End Sub
End Class
