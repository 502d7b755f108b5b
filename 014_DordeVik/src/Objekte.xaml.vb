' Code-behind for a WPF window that lists the account's view objects with their room names in a
' grid, adds new objects from a name, a room and an icon, and deletes or edits the selected
' object. The constructor picks a local or cloud database and authenticates, then loads the rooms,
' the objects and the icon files. get_Rooms is the refresh path: it refills the shared roomlist
' and AllObjects, and it runs again after every successful add or delete. Adding resolves the
' chosen room name back to an ID through roomlist.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports Microsoft.Identity.Client
Imports Newtonsoft.Json.Linq
Imports System.IO
Public Class Objekte
#Region "Classwide Declarations"
    Dim dict As New ResourceDictionary
    Dim ipa As New ipa_api.sellenex.ipadbconnect.IPA_API
    Dim connection As Boolean
    Dim bgwGetValues As New BackgroundWorker()
    ''' <summary>
    ''' Replaced on each get_Rooms call; btnAdd_Click searches it to turn the room name shown in
    ''' ddlRooms back into a room ID.
    ''' </summary>
    Dim roomlist As New List(Of Object)
    ''' <summary>
    ''' Bound once as the grid's ItemsSource and then cleared and refilled in place, so the grid
    ''' follows each refresh.
    ''' </summary>
    Dim AllObjects As New ObservableCollection(Of _object)
    Dim IconList As New ObservableCollection(Of IconItem)
#End Region

#Region "Constructor"


    Public Sub New()
        InitializeComponent()
        ' A value of 0 selects the local database at DB_IP and DB_Port, and 1 selects the cloud.
        ' Any other value skips both setups, leaves connection False, and still goes on to
        ' authenticate.
        Select Case MainWindow.IsCloud
            Case 0
                connection = ipa.SetLocalDB(MainWindow.DB_IP, MainWindow.DB_Port, True)
            Case 1
                connection = CBool(ipa.SetCloudDB(1))
        End Select
        ipa.Authenticate(MainWindow.AdminUsername, MainWindow.adminPass)

        Me.Resources.MergedDictionaries.Add(MainWindow.dict)

        get_Rooms()
        getIcons()

    End Sub

#End Region


    Private Sub get_Rooms()

        Try
            Dim rooms = ipa.GetRoomList()
            Dim objects As OperationalResult(Of String)
            Dim allObjectList As List(Of Object)

            ' This must be assigned before the object loop, because the loop resolves each
            ' object's room name from this list.
            roomlist = rooms.ResultObjectList

            objects = ipa.GetAllViewObjectsOfAccount()

            If (objects.Success) Then
                AllObjects.Clear()
                allObjectList = objects.ResultObjectList
                ' Each object gets the name of the first room whose ID equals IsInRoom. If no room
                ' matches, obj_roomName stays Nothing while obj_roomID still keeps the raw value.
                For Each item As ViewObject_Object In allObjectList
                    Dim room_obj = New _object
                    room_obj.obj_ID = item.ID
                    room_obj.obj_name = item.Name

                    For Each _room In roomlist
                        If _room.ID = item.IsInRoom Then
                            room_obj.obj_roomName = _room.roomname
                            Exit For
                        End If
                    Next
                    room_obj.obj_roomID = item.IsInRoom
                    room_obj.obj_imageID = item.ImageID

                    AllObjects.Add(room_obj)
                Next
            End If

            ' The room list is rebuilt from roomlist even when the object query fails.
            ddlRooms.Items.Clear()

            For Each item As RoomObject In roomlist
                ddlRooms.Items.Add(item.roomname)
            Next

            datagridObjekte.ItemsSource = AllObjects

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click

        Try
            Dim newObj As OperationalResult(Of String)

            ' Only names of at least three characters after trimming are sent. Shorter ones
            ' disable the button and return.
            If txbName.Text.Trim().Length > 2 Then

                Dim tmp_obj As New _object With {.obj_name = txbName.Text.Trim()}


                ' The room is matched by its displayed name and the first match wins. With no
                ' match, obj_roomID stays 0.
                For Each item As RoomObject In roomlist
                    If item.roomname = ddlRooms.Text Then
                        tmp_obj.obj_roomID = item.ID
                        Exit For
                    End If
                Next

                Dim IconID As Integer = 0

                If IsNothing(ddlIcons.SelectedItem) Then
                    IconID = 0
                Else
                    ' The icon ID is parsed from the icon's file name, so "12.png" gives 12. A
                    ' non-numeric file name throws here, and the empty Catch swallows it.
                    IconID = Convert.ToInt32(ddlIcons.SelectedItem.Label)
                End If

                newObj = ipa.AddViewObject(IconID, tmp_obj.obj_name, tmp_obj.obj_roomID)

                If newObj.Success Then
                    lblFehler.Visibility = Visibility.Collapsed
                    txbName.Text = String.Empty
                    ddlRooms.Text = String.Empty
                    ddlIcons.SelectedValue = Nothing
                    btnAdd.IsEnabled = False

                    ' Refreshes the grid; the Exit Sub that follows skips the message assignment
                    ' below, so that line runs only on failure.
                    get_Rooms()

                    Exit Sub
                Else
                    lblFehler.Visibility = Visibility.Visible
                End If

            Else
                btnAdd.IsEnabled = False
                Exit Sub
            End If

            lblFehler.Content = newObj.ResultMessage

        Catch ex As Exception

        End Try

    End Sub

    Private Sub txbName_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles txbName.PreviewTextInput

        ' The first character may only be a letter, digit, lowercase umlaut, ß or space. Later
        ' characters also allow ÄÖÜ and the characters : . _ , ; - /.
        If txbName.Text.Trim().Length = 0 Then
            Dim TitleregexObject As New Regex("[a-zA-Z0-9äöüß ]")
            Dim TitleinputMatched As Match = TitleregexObject.Match(e.Text)

            If Not TitleinputMatched.Success Then
                e.Handled = True
            End If

            If txbName.Text.Trim().Length >= 2 Then
                btnAdd.IsEnabled = True
            Else
                btnAdd.IsEnabled = False
            End If
        Else
            Dim regexObjectArea As New Regex("[a-zA-Z0-9äöüßÄÖÜ:._,;\-/ ]")
            Dim inputMatchedArea As Match = regexObjectArea.Match(e.Text)
            If Not inputMatchedArea.Success Then
                e.Handled = True
            End If
            ' PreviewTextInput fires before the character is inserted, so this measures the old
            ' text. For example, typing "c" after "ab" sees length 2 and enables the button, and
            ' after insertion "abc" passes btnAdd's check for more than 2 characters.
            If txbName.Text.Trim().Length >= 2 Then
                btnAdd.IsEnabled = True
            Else
                btnAdd.IsEnabled = False
            End If
        End If
    End Sub

    Private Sub deleteObject()

        Try
            ' SelectedItem is accessed late-bound. With no selection this throws, and the Catch
            ' shows the message.
            If MsgBox(CStr(MainWindow.dict.Item("CONF_objectDel")) & datagridObjekte.SelectedItem.obj_name, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Dim doDel As OperationalResult(Of String)

                doDel = ipa.DeleteViewObject(datagridObjekte.SelectedItem.obj_ID)
                lblFehler.Visibility = Visibility.Collapsed
                If doDel.Success Then
                    get_Rooms()
                    Exit Sub
                Else
                    lblFehler.Visibility = Visibility.Visible
                End If
                ' This line runs only when the delete fails, because success exits before it.
                lblFehler.Content = doDel.ResultMessage

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub editObject()

        Try
            ' Opens a modal dialog for the selected object's ID and name; the grid is not reloaded
            ' afterwards.
            Dim dias As New ObjekteDoctypes(datagridObjekte.SelectedItem.obj_ID, datagridObjekte.SelectedItem.obj_name)
            dias.ShowDialog()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub getIcons()

        Try

            ' Every file in this folder becomes an icon whatever its extension, and each is loaded
            ' as a BitmapImage from its absolute path.
            Dim imagefiles = Directory.GetFiles(GlobalVariables.appPath & "\Images-Icons\IconsObjects")

            For i As Integer = 0 To imagefiles.Length() - 1

                Dim iconPath = imagefiles(i)

                Dim icon As New IconItem With
                    {.Image = New BitmapImage(New Uri(iconPath, UriKind.Absolute)),
                     .Label = System.IO.Path.GetFileNameWithoutExtension(iconPath)}

                IconList.Add(icon)
            Next

            ddlIcons.ItemsSource = IconList
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
End Class

''' <summary>
''' Row model for the grid, flattened from ViewObject_Object with the room name resolved from
''' roomlist.
''' </summary>
Class _object

    Public Property obj_ID As Integer
    Public Property obj_name As String
    Public Property obj_imageID As Integer
    Public Property obj_roomName As String
    Public Property obj_roomID As Integer

End Class

''' <summary>
''' Pairs an icon image with its file name without extension; btnAdd_Click parses that name as the
''' icon ID.
''' </summary>
Public Class IconItem
    Public Property Image As BitmapImage
    Public Property Label As String
End Class
