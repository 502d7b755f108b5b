' Loads account users, boxes and rooms from per-account database tables into observable
' collections bound to the window's list views, and fills the box and room combo boxes. Each table
' name is a prefix plus globalAccountID, and for membership lists also the selected box or room
' name. getAllFields returns one flat list of strings, which each loader slices into records with
' a fixed stride. LoadUsers also merges online/offline status and dock state from IpaApi.
' LoadBoxUsers and LoadRoomUsers read the current selection in boxListview or RoomListview, so
' they only show something once an item is selected.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Devart.Data.MySql
Imports ipa_api
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.license.LicenseSpring
Imports pelvozo.logging
Imports Microsoft.Identity.Client
Imports MaterialDesignThemes.Wpf
Imports System.Net.Mail
Imports System.ServiceProcess
Imports SendGrid

Partial Public Class MainWindow
    Inherits Window

    Private guiLanguage As String = My.Resources.Language.gl
    Private appPath As String = My.Application.Info.DirectoryPath
    Private boxmode As Boolean = False
    Private DocStorePath As String = ""
    ''' <summary>
    ''' Created together with the window, so each field below holds a ready instance from
    ''' construction on rather than Nothing.
    ''' </summary>
    Private _accountSettings As GlobalAccountSettings = New GlobalAccountSettings()
    Private bgwWerteAktualisieren As BackgroundWorker = New BackgroundWorker()
    Private smtpConfig As SMTPConfig_Object = New SMTPConfig_Object

    Private bgwSmtp As BackgroundWorker = New BackgroundWorker()
    Private bgwGenutzterSpeicherplatzErmitteln As BackgroundWorker = New BackgroundWorker
    Private o365OAuth2Object As Office365_OAuth2_Object = New Office365_OAuth2_Object
    Private bgwResetDocuments As BackgroundWorker = New BackgroundWorker()

    Private Sub LoadUsers()

        ' The result is a flat list holding nine consecutive fields per user, in the order used
        ' below: name, email, enabled flag, user ID, then five permission flags.
        globalUserList = DatabaseConnection.getAllFields("select field from accounts_" & globalAccountID)
        users = New ObservableCollection(Of UserInformation)()


        ' Both status lists are fetched once before the loop, so each user is matched against the
        ' same snapshot.
        Dim loadedOnlineUsersResult = IpaApi.GetOnlineUsers()
        Dim loadedOfflineUsersResult = IpaApi.GetOfflineUsers()

        ' The loop steps nine entries per user: the body adds 8 and Next adds 1. With 18 entries,
        ' i runs 0, then 9, then 18, which passes the bound of 17 and ends the loop.
        For i = 0 To globalUserList.Count - 1
            Dim dockStateName As String = ""
            Dim userView As Object = IpaApi.GetUserView(globalUserList(i + 3))
            ' The dock state name stays empty unless the user view's first Me_data entry is
            ' non-empty JSON holding the key ipa.UserDockStateName.
            If Not String.IsNullOrEmpty(userView.Me_data(0)) Then
                dockStateName = Newtonsoft.Json.JsonConvert.DeserializeObject(userView.Me_data(0))("ipa.UserDockStateName")
            End If

            ' Online status is decided by whether the user ID (offset 3) appears in the online
            ' result list.
            If loadedOnlineUsersResult.ResultList.Contains(globalUserList(i + 3)) Then
                users.Add(New UserInformation With {.Username = globalUserList(i).ToString, .Email = DatabaseConnection.getNormalCharacter(globalUserList(i + 1).ToString),
                                                    .isEnabled = globalUserList(i + 2), .userID = globalUserList(i + 3), .DeleteDoc = globalUserList(i + 4),
                                                    .RemoveDocFromBox = globalUserList(i + 5), .MoveDocToIPAServer = globalUserList(i + 6),
                                                    .ExportDoc = globalUserList(i + 7), .ChangeMetadata = globalUserList(i + 8), .isOnline = True,
                                                    .UserDockStateName = dockStateName})
            Else
                ' Offline users are matched by comparing each offline entry's ID, as a string,
                ' with the user ID.
                Dim offlineUser As OfflineUser_Object = loadedOfflineUsersResult.ResultObjectList.Find(Function(item) item.ID.ToString.Equals(globalUserList(i + 3)))
                Dim lastUserSeen As String
                If Not IsNothing(offlineUser) Then
                    lastUserSeen = offlineUser.LastSeen
                Else
                    ' This marker string is stored when the offline list has no entry for the
                    ' user.
                    lastUserSeen = "userNotSeen"
                End If
                users.Add(New UserInformation With {.Username = globalUserList(i).ToString, .Email = DatabaseConnection.getNormalCharacter(globalUserList(i + 1).ToString),
                                                    .isEnabled = globalUserList(i + 2), .userID = globalUserList(i + 3), .DeleteDoc = globalUserList(i + 4),
                                                    .RemoveDocFromBox = globalUserList(i + 5), .MoveDocToIPAServer = globalUserList(i + 6),
                                                    .ExportDoc = globalUserList(i + 7), .ChangeMetadata = globalUserList(i + 8), .isOnline = False, .lastSeen = lastUserSeen.ToString(), .UserDockStateName = dockStateName})
            End If
            i = i + 8
        Next
        userListview.ItemsSource = users

        Try
            ' Unlicensed clients are disabled only when a license object exists and reports itself
            ' valid. Any exception here is swallowed, so user loading still completes.
            If Not IsNothing(myLicense) Then
                If myLicense.IstGueltig = True Then
                    IpaApi.DisableUnlicensedClients()
                End If
            End If
        Catch ex As Exception

        End Try



        Try
            ' The log entry carries the running assembly version, and any failure to write it is
            ' ignored.
            IpaApi.WriteVersionUpgradeLog("New IPA-Tool version run: " & My.Application.Info.Version.ToString)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LoadBoxes()

        Try
            ' The reload happens only if globalBoxList was already assigned. Otherwise, and on any
            ' exception, the box list view keeps whatever source it had.
            If IsNothing(globalBoxList) = False Then
                globalBoxList = DatabaseConnection.getAllFields("select field from boxes_" & globalAccountID)
                boxes = New ObservableCollection(Of BoxInformation)()
                ' Each box takes three entries (name, input path, output path), so the body adds 2
                ' and Next adds 1.
                For i = 0 To globalBoxList.Count - 1
                    boxes.Add(New BoxInformation With {.Boxname = globalBoxList(i).ToString, .Inputpath = DatabaseConnection.getNormalCharacter(globalBoxList(i + 1).ToString), .Outputpath = DatabaseConnection.getNormalCharacter(globalBoxList(i + 2).ToString)})
                    i = i + 2
                Next
                boxListview.ItemsSource = boxes
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LoadRooms()

        Try
            If IsNothing(globalRoomList) = False Then
                globalRoomList = DatabaseConnection.getAllFields("select field from rooms_" & globalAccountID)
                ' Rooms are one field each and are sorted with the default string comparison
                ' before binding. Unlike the combo box, room names are not passed through
                ' getNormalCharacter.
                globalRoomList.Sort()
                rooms = New ObservableCollection(Of RoomInformation)()
                For i = 0 To globalRoomList.Count - 1
                    rooms.Add(New RoomInformation With {.Roomname = globalRoomList(i).ToString})
                Next
                RoomListview.ItemsSource = rooms
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub FillBoxComboBox()

        Dim allboxes As List(Of String) = DatabaseConnection.getAllFields("select field from boxes_" & globalAccountID)
        ' The combo box is cleared first, so repeated calls replace the items rather than
        ' appending to them.
        boxes_cbx.Items.Clear()

        For i = 0 To allboxes.Count - 1
            ' Every field returned by the query is added as its own item, after conversion by
            ' getNormalCharacter.
            boxes_cbx.Items.Add(DatabaseConnection.getNormalCharacter(allboxes(i)))
        Next

    End Sub

    Private Sub FillRoomComboBox()

        Dim allrooms As List(Of String) = DatabaseConnection.getAllFields("select field from rooms_" & globalAccountID)
        rooms_cbx.Items.Clear()

        For i = 0 To allrooms.Count - 1
            rooms_cbx.Items.Add(DatabaseConnection.getNormalCharacter(allrooms(i)))
        Next
    End Sub

    Private Sub LoadBoxUsers()

        Try
            ' With no box selected, SelectedValue is Nothing and ToString throws. The catch below
            ' then leaves usersInBoxListview unchanged.
            Dim users As List(Of String) = DatabaseConnection.getAllFields("select field from users_" & boxListview.SelectedValue.ToString & "_acc_" & globalAccountID)
            ' This local shadows the window's userListview control, so only usersInBoxListview is
            ' affected. Email is left empty because the membership table supplies only names.
            Dim userListview As ObservableCollection(Of UserInformation) = New ObservableCollection(Of UserInformation)()

            For Each row As String In users
                userListview.Add(New UserInformation With {.Username = row, .Email = ""})
            Next

            usersInBoxListview.ItemsSource = userListview
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LoadRoomUsers()

        ' An explicit check replaces a Try block here, so database errors from this query
        ' propagate to the caller.
        If IsNothing(RoomListview.SelectedValue) = False Then
            Dim users As List(Of String) = DatabaseConnection.getAllFields("select field from users_" & RoomListview.SelectedValue.ToString & "_acc_" & globalAccountID)
            Dim userListview As ObservableCollection(Of UserInformation) = New ObservableCollection(Of UserInformation)()

            For Each row As String In users
                userListview.Add(New UserInformation With {.Username = row, .Email = ""})
            Next

            usersInRoomListview.ItemsSource = userListview
        End If

    End Sub

    Public Sub New()
        InitializeComponent()
        ' The GlobalVariables instance is not stored; only its construction takes place here.
        Dim glv = New GlobalVariables()
    End Sub
End Class
