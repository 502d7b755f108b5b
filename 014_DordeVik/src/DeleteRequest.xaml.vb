' Shows every document type from the IPA service in one grid, and in a second grid the types
' assigned as filters to one view object, so the user can add or remove assignments. The
' constructor connects to a local or cloud database, authenticates with the admin credentials held
' by MainWindow, puts the object id and name into labels, and then loads both lists. Each button
' handler sends one change to the service and, if it succeeds, reloads both grids from the service
' instead of editing them in place. The object id lives only in lblObjektId and is read back from
' there.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports pelvozo
Imports pelvozo.license
Imports ipa_api.IPA_API
Imports ipa_api.sellenex.ipadbconnect.helper
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.ipaFunctionResultTypes
Imports ipa_api.sellenex.ipadbconnect.exceptions
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Collections.ObjectModel
Imports MaterialDesignThemes.Wpf
Imports System.Linq
Imports pelvozo.logging
Imports pelvozo.communication
Imports ipa_api.sellenex.ipadbconnect.iscsystem

Partial Public Class ObjekteDoctypes
    Private ipa As New ipa_api.sellenex.ipadbconnect.IPA_API
    Dim connection As Boolean
    Private AllDoctypes As New ObservableCollection(Of _doctype)
    Private ZugeordneteDoctypes As New ObservableCollection(Of _doctype)

    Sub New(objId As String, objName As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


        ' An IsCloud of 0 selects the local database by IP and port, and 1 selects the cloud
        ' database. Any other value selects no database and leaves connection False.
        Select Case MainWindow.IsCloud
            Case 0
                connection = ipa.SetLocalDB(MainWindow.DB_IP, MainWindow.DB_Port, True)
            Case 1

                connection = ipa.SetCloudDB(1)
        End Select
        ipa.Authenticate(MainWindow.AdminUsername, MainWindow.adminPass)
        Resources.MergedDictionaries.Add(MainWindow.dict)

        lblObjektId.Content = objId
        lblObjektName.Content = objName

        LoadDoctypes()

    End Sub

    Private Sub LoadDoctypes()
        Try

            Dim DoctypesList = ipa.GetDocTypes()
            AllDoctypes.Clear()
            For Each Dt In DoctypesList

                Dim docType = New _doctype
                docType.DocTypeId = Dt.ID
                docType.dt_name = Dt.Name
                AllDoctypes.Add(docType)

            Next
            datagridAllDoctypes.ItemsSource = AllDoctypes

            ' The label content is passed as the object id, so the labels must be filled before
            ' LoadDoctypes runs.
            Dim selectedDT = ipa.GetFilteredDoctypesOfViewObjectID(lblObjektId.Content)
            ZugeordneteDoctypes.Clear()

            ' Names come from AllDoctypes, so an assigned id missing from the full list is
            ' skipped. For example, assigned ids {3, 9} with only type 3 known give one row.
            For Each assignedId As Integer In selectedDT.ResultList

                Dim matches = AllDoctypes.Where(Function(x) x.DocTypeId = assignedId)
                If matches.Count > 0 Then
                    ' A new instance is built, so the two grids never share a row object.
                    Dim dts As New _doctype()
                    dts.DocTypeId = matches(0).DocTypeId
                    dts.dt_name = matches(0).dt_name
                    ZugeordneteDoctypes.Add(dts)
                End If

            Next


            datagridZugeordneteDoctypes.ItemsSource = ZugeordneteDoctypes

        Catch ex As Exception
            ' If either service call fails, the message is shown and the rest of the load is
            ' skipped.
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click
        Try
            If Not IsNothing(datagridAllDoctypes.SelectedItem) Then
                ' DocTypeId is read late-bound from the selected row, and the object id is
                ' converted from the label text to Int32.
                Dim result = ipa.AddFilterDocTypeIDToViewObjectID(datagridAllDoctypes.SelectedItem.DocTypeId, Convert.ToInt32(lblObjektId.Content))
                If result.Success Then
                    LoadDoctypes()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs) Handles btnRemove.Click
        Try
            If Not IsNothing(datagridZugeordneteDoctypes.SelectedItem) Then
                Dim result = ipa.RemoveFIlterDocTypeIDFromViewObjectID(datagridZugeordneteDoctypes.SelectedItem.DocTypeId, Convert.ToInt32(lblObjektId.Content))
                If result.Success Then

                    LoadDoctypes()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Row model bound to both grids.
''' </summary>
Class _doctype
    Public Property DocTypeId As Integer
    Public Property dt_name As String

End Class
