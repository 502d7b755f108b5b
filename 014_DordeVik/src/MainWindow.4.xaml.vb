' Handlers for the main window's right-hand panel, which works on boxes or on rooms depending on
' the shared boxmode flag, and on the users linked to them. Each database action reads the
' selected list item, builds SQL text from globalAccountID and names passed through EscapeSql, and
' runs it through DatabaseConnection. It then calls the matching Load method so the lists show the
' new database state. When a needed selection is missing, a message from dict is shown in the
' diaHostMessage dialog and no SQL runs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Xaml
Imports MaterialDesignThemes.Wpf
Imports Microsoft.Win32.SafeHandles

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Doubles backslashes and single quotes so a name can sit inside a quoted SQL literal, e.g.
    ''' O'Brien\A becomes O''Brien\\A; the two replacements don't create each other's characters, so
    ''' their order doesn't change the result.
    ''' </summary>
    Private Shared Function EscapeSql(value As String) As String
        Return Replace(Replace(value, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Deletes the selected box or room only after the user answers Yes. Success is judged by
    ''' reloading the list and comparing item counts: if there were 4 entries before and still 4
    ''' after LoadBoxes or LoadRooms, the error message is shown.
    ''' </summary>
    Private Sub DeleteSelected(sender As Object, e As RoutedEventArgs) Handles btnRightRemove.Click
        'Delete Elements in listviews
        If boxmode = True Then
            ' The cast runs before the null check; a missing selection just gives Nothing here,
            ' and ent is only used in the branch where the selection exists.
            Dim ent As BoxInformation = boxListview.SelectedItem
            If boxListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marbox")
                diaHostMessage.IsOpen = True
            Else
                If MessageBox.Show(CStr(dict("Messages_setpro")) & ent.Boxname & CStr(dict("Messages_settoemp")), CStr(dict("Messages_settoempQ")), MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                    ' The count must be taken before the DELETE and the reload, or there is
                    ' nothing to compare against afterwards.
                    Dim myint As Integer = boxListview.Items.Count
                    DatabaseConnection.execute("DELETE FROM Box_Information WHERE AccountID = " & globalAccountID & " AND Boxname = '" & EscapeSql(ent.Boxname) & "';")
                    LoadBoxes()
                    If boxListview.Items.Count = myint Then
                        diaHostMessageText.Text = dict("Messages_ERR")
                        diaHostMessage.IsOpen = True
                    End If

                End If
            End If

        Else
            Dim ent As RoomInformation = RoomListview.SelectedItem
            If RoomListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marRoo")
                diaHostMessage.IsOpen = True
            Else
                If MessageBox.Show(CStr(dict("Messages_setpro")) & ent.Roomname & CStr(dict("Messages_settoemp")), CStr(dict("Messages_settoempQ")), MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                    Dim myint As Integer = RoomListview.Items.Count
                    ' Room deletion is scoped to the current account just like box deletion, so
                    ' equal names under other accounts are left alone.
                    DatabaseConnection.execute("DELETE FROM Room_Information WHERE AccountID = " & globalAccountID & " AND Roomname = '" & EscapeSql(ent.Roomname) & "';")
                    LoadRooms()
                    If RoomListview.Items.Count = myint Then
                        diaHostMessageText.Text = dict("Messages_ERR")
                        diaHostMessage.IsOpen = True
                    End If

                End If
            End If
        End If

        ' The membership panel is hidden in every path, including cancel and error, because its
        ' contents may belong to an entry that no longer exists.
        stpZugehoerigkeit.Visibility = Visibility.Collapsed
        usersInBoxListview.Visibility = Visibility.Collapsed
        usersInRoomListview.Visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' If the mouse is released where no row is selected, SelectedItem is Nothing, the late-bound
    ''' member access throws, and the empty Catch turns the click into a no-op.
    ''' </summary>
    Private Sub RoomListview_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles RoomListview.MouseUp
        'Showing Users in Goup RightPanel after Mouse Button is clicked (Like Click LMB)
        Try
            usersInBoxListview.Visibility = Visibility.Collapsed

            Dim str As String = sender.SelectedItem.Roomname.ToString()
            ' The combo box is set to the clicked room before LoadRoomUsers runs, so the combo box
            ' and header both match the row the user picked.
            rooms_cbx.Text = str
            HeaderRaum.Header = CStr(dict("grptitle_room_header")) & ": " & str
            usersInRoomListview.Visibility = Visibility.Visible
            stpZugehoerigkeit.Visibility = Visibility.Visible

            LoadRoomUsers()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' ShowDialog blocks until the add window closes, and the list is reloaded afterwards whether
    ''' or not anything was saved.
    ''' </summary>
    Private Sub AddNew(sender As Object, e As RoutedEventArgs) Handles btnRightAdd.Click
        'Add Element in lisview room or box
        If boxmode = True Then
            Dim addb As New AddBoxWindow(DatabaseConnection, globalAccountID)
            addb.ShowDialog()
            LoadBoxes()
        Else
            Dim addb As New AddRoomWindow(DatabaseConnection, globalAccountID)
            addb.ShowDialog()
            LoadRooms()
        End If
    End Sub
    ''' <summary>
    ''' Opens the same add window, but passes the selected entry's current values so it starts
    ''' filled in; the list is reloaded once the dialog closes.
    ''' </summary>
    Private Sub EditSelected(sender As Object, e As RoutedEventArgs) Handles btnEditSettings.Click
        'Edit Element in listview and its AddWindow
        If boxmode = True Then
            Dim ent As BoxInformation = boxListview.SelectedItem
            If boxListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marBox")
                diaHostMessage.IsOpen = True
            Else
                Dim AddB As New AddBoxWindow(DatabaseConnection, globalAccountID, ent.Boxname, ent.Inputpath, ent.Outputpath)
                AddB.ShowDialog()
                LoadBoxes()
            End If
        Else
            Dim ent As RoomInformation = RoomListview.SelectedItem
            If RoomListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marRoom")
                diaHostMessage.IsOpen = True
            Else
                Dim AddR As New AddRoomWindow(DatabaseConnection, globalAccountID, ent.Roomname)
                AddR.ShowDialog()
                LoadRooms()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any exception from creating or showing the document types window is swallowed, so a failure
    ''' leaves the main window unchanged.
    ''' </summary>
    Private Sub OpenDocTypes(sender As Object, e As RoutedEventArgs) Handles btnDocTypes.Click
        'Open Documenttypes Window
        Try
            Dim dtpw As New DocTypesWindow65(DatabaseConnection, globalAccountID)

            dtpw.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Works like the room handler: a click with no selected row throws inside the Try and is
    ''' ignored.
    ''' </summary>
    Private Sub boxListview_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles boxListview.MouseUp
        'Showing Users in Goup RightPanel after Mouse Button is clicked (Like Click LMB)
        Try
            Dim selected As String = sender.SelectedItem.Boxname.ToString()
            'Get selected string and set it to one in cbx
            boxes_cbx.Text = selected
            HeaderBox.Header = CStr(dict("grptitle_box_header")) & ": " & selected
            usersInBoxListview.Visibility = Visibility.Visible
            stpZugehoerigkeit.Visibility = Visibility.Visible
            LoadBoxUsers()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Links every selected user to the selected box or room. Each username is looked up by UserId
    ''' within the current account, and the link table stores names rather than IDs. The lists are
    ''' reloaded once, after the loop.
    ''' </summary>
    Private Sub AssignUsers(sender As Object, e As RoutedEventArgs) Handles btnBoxAdd.Click
        'Add User Into Box
        If boxmode = True Then
            ' Or evaluates both checks; either empty selection is enough to show the message.
            If userListview.SelectedItem Is Nothing Or boxListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marUsermarBox")
                diaHostMessage.IsOpen = True
            Else
                For Each User In userListview.SelectedItems
                    Dim Username As String = DatabaseConnection.readField("SELECT Username FROM User_Information WHERE User_Information.UserID = " & User.UserId & " AND User_Information.AccountID = " & globalAccountID & ";")
                    Dim boxname As String = DatabaseConnection.readField("SELECT Boxname FROM Box_Information WHERE Box_Information.Boxname = '" & EscapeSql(CStr(boxListview.SelectedValue.Boxname)) & "' AND Box_Information.AccountID = " & globalAccountID & ";")
                    ' An existing link only shows the message; the loop goes on, so other selected
                    ' users are still added in the same click.
                    If DatabaseConnection.getAllFields("SELECT * FROM User_in_Box WHERE Username = '" & EscapeSql(Username) & "' AND Boxname = '" & EscapeSql(boxname) & "';").Count > 0 Then
                        diaHostMessageText.Text = dict("Messages_UserInf")
                        diaHostMessage.IsOpen = True
                    Else
                        DatabaseConnection.execute("INSERT INTO User_in_Box (Username, Boxname) VALUES ('" & EscapeSql(Username) & "', '" & EscapeSql(boxname) & "');")
                    End If
                Next
                LoadBoxUsers()
            End If
            'room case
        Else
            If userListview.SelectedItem Is Nothing Or RoomListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marUsermarRoom")
                diaHostMessage.IsOpen = True
            Else
                For Each User In userListview.SelectedItems
                    Dim Username As String = DatabaseConnection.readField("SELECT Username FROM User_Information WHERE User_Information.UserID = " & User.UserId & " AND User_Information.AccountID = " & globalAccountID & ";")
                    ' The room case reads the room's Business_Unit, and User_in_Room is keyed by
                    ' it. Rooms A and B that share business unit X therefore share one membership
                    ' list, and adding a user through A also shows them under B.
                    Dim roomname As String = DatabaseConnection.readField("SELECT Business_Unit FROM Room_Information WHERE Room_Information.Roomname = '" & EscapeSql(CStr(RoomListview.SelectedValue.Roomname)) & "' AND Room_Information.AccountID = " & globalAccountID & ";")
                    If DatabaseConnection.getAllFields("SELECT * FROM User_in_Room WHERE Username = '" & EscapeSql(Username) & "' AND Business_Unit = '" & EscapeSql(roomname) & "';").Count > 0 Then
                        diaHostMessageText.Text = dict("Messages_UserInf")
                        diaHostMessage.IsOpen = True
                    Else
                        DatabaseConnection.execute("INSERT INTO User_in_Room (Username, Business_Unit) VALUES ('" & EscapeSql(Username) & "', '" & EscapeSql(roomname) & "');")
                    End If
                Next
                LoadRoomUsers()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the links between the selected users and the selected box or room. The DELETE runs
    ''' without checking that a link exists first; for a missing link it simply matches no rows.
    ''' </summary>
    Private Sub RemoveUsers(sender As Object, e As RoutedEventArgs) Handles btnBoxRemove.Click
        'Remove User From Box
        If boxmode = True Then
            If usersInBoxListview.SelectedItem Is Nothing Or boxListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marUmarGrp")
                diaHostMessage.IsOpen = True
            Else
                For Each user In usersInBoxListview.SelectedItems
                    Dim username As String = DatabaseConnection.readField("SELECT Username FROM User_Information WHERE User_Information.UserID = " & user.UserID & " AND User_Information.AccountID = " & globalAccountID & ";")
                    ' The box name is read back from Box_Information within the current account,
                    ' so the DELETE uses the stored value instead of the list's display value.
                    Dim boxname As String = DatabaseConnection.readField("SELECT Boxname FROM Box_Information WHERE Box_Information.Boxname = '" & EscapeSql(CStr(boxListview.SelectedValue.Boxname)) & "' AND Box_Information.AccountID = " & globalAccountID & ";")
                    DatabaseConnection.execute("DELETE FROM User_in_Box WHERE User_in_Box.Username = '" & EscapeSql(username) & "' AND User_in_Box.Boxname = '" & EscapeSql(boxname) & "';")
                Next
                LoadBoxUsers()
            End If
            'room case
        Else
            If usersInRoomListview.SelectedItem Is Nothing Or RoomListview.SelectedItem Is Nothing Then
                diaHostMessageText.Text = dict("Messages_marUsermarRoom")
                diaHostMessage.IsOpen = True
            Else
                For Each user In usersInRoomListview.SelectedItems
                    Dim username As String = DatabaseConnection.readField("SELECT Username FROM User_Information WHERE User_Information.UserID = " & user.UserID & " AND User_Information.AccountID = " & globalAccountID & ";")
                    ' Matching the add path, removal is by Business_Unit, so it drops the user
                    ' from every room that shares that business unit.
                    Dim roomname As String = DatabaseConnection.readField("SELECT Business_Unit FROM Room_Information WHERE Room_Information.Roomname = '" & EscapeSql(CStr(RoomListview.SelectedValue.Roomname)) & "' AND Room_Information.AccountID = " & globalAccountID & ";")
                    DatabaseConnection.execute("DELETE FROM User_in_Room WHERE User_in_Room.Username = '" & EscapeSql(username) & "' AND User_in_Room.Business_Unit = '" & EscapeSql(roomname) & "';")
                Next
                LoadRoomUsers()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads the room membership list whenever a different room is chosen in the combo box.
    ''' </summary>
    Private Sub OnUserSelectionChanged2(sender As Object, e As SelectionChangedEventArgs) Handles rooms_cbx.SelectionChanged
        'ComboBox choice Select
        LoadRoomUsers()
    End Sub
    Private Sub ReloadUsers(sender As Object, e As RoutedEventArgs) Handles btnUserRefresh.Click
        LoadUsers()
    End Sub
    ''' <summary>
    ''' Reloads only the list for the current mode and refills its combo box, so the combo box
    ''' offers the same entries as the list.
    ''' </summary>
    Private Sub RefreshLists(sender As Object, e As RoutedEventArgs) Handles btnRightPanelRefresh.Click
        If boxmode = True Then
            LoadBoxes()
            FillBoxComboBox()
        Else
            LoadRooms()
            FillRoomComboBox()
        End If
    End Sub
End Class
