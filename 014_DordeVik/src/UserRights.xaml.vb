' Builds a bindable list of account users with their document permissions, online state and dock
' layout name, and writes permission changes back. bind reads one flat field list for the current
' account and slices it into per-user groups. It adds to each group from the online, offline and
' user-view calls and assigns the result to userListview. saveUserRights sends one row's flags to
' EditUserPerms and then calls bind again, so the list is rebuilt from stored data.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized.BitVector32
Imports System.Windows

Public Class UserRights
    ''' <summary>
    ''' Flat field list with nine consecutive entries per user: name, email, enabled, ID, then the
    ''' five permission flags.
    ''' </summary>
    Private globalUserList As List(Of String)
    Public Property users As ObservableCollection(Of UserInformation)
    Sub New()
        InitializeComponent()
        bind()
    End Sub

    Private Sub bind()
        globalUserList = MainWindow.DatabaseConnection.getAllFields("_ChangeToCurrentAccount_" & MainWindow.globalAccountID & "_WhereUserID")
        users = New ObservableCollection(Of UserInformation)
        Dim onlineUsers = MainWindow.IpaApi.GetOnlineUsers()
        Dim offlineUsers = MainWindow.IpaApi.GetOfflineUsers()
        ' Adding 8 at the loop's end plus the Next step of 1 moves Index by 9 per user, so the
        ' first user reads entries 0 to 8 and the second starts at 9.
        For Index = 0 To globalUserList.Count - 1

            Dim dockStateName As String = ""
            Dim dockLayout = MainWindow.IpaApi.GetUserView(globalUserList(Index + 3))

            ' An empty first entry leaves dockStateName empty; otherwise the entry is parsed as
            ' JSON and only its Value property is kept.
            If Not String.IsNullOrEmpty(dockLayout(0)) Then
                dockStateName = Newtonsoft.Json.JsonConvert.DeserializeObject(dockLayout(0))("Value")
            End If

            If onlineUsers.ResultList.Contains(globalUserList(Index + 3)) Then

                users.Add(New UserInformation With {.Username = globalUserList(Index).ToString,
                          .Email = MainWindow.DatabaseConnection.getNormalCharacter(globalUserList(Index + 1).ToString),
                          .isEnabled = globalUserList(Index + 2),
                          .userID = globalUserList(Index + 3),
                          .DeleteDoc = globalUserList(Index + 4),
                          .RemoveDocFromBox = globalUserList(Index + 5),
                          .MoveDocToIPAServer = globalUserList(Index + 6),
                          .ExportDoc = globalUserList(Index + 7),
                          .ChangeMetadata = globalUserList(Index + 8),
                          .isOnline = True,
                         .UserDockStateName = dockStateName})
            Else
                Dim result As ipa_api.sellenex.ipadbconnect.objects.OfflineUser_Object
                Dim lastSeen As String
                ' Offline users are matched by the ID at offset 3; with no match the row shows a
                ' fixed text instead of a last-seen time.
                result = offlineUsers.ResultObjectList.Find(Function(x) x.ID = globalUserList(Index + 3))
                If IsNothing(result) = False Then
                    lastSeen = result.LastSeen
                Else
                    lastSeen = "No sign-on record."
                End If
                users.Add(New UserInformation With {.Username = globalUserList(Index).ToString,
                        .Email = MainWindow.DatabaseConnection.getNormalCharacter(globalUserList(Index + 1).ToString),
                        .isEnabled = globalUserList(Index + 2),
                        .userID = globalUserList(Index + 3),
                        .DeleteDoc = globalUserList(Index + 4),
                        .RemoveDocFromBox = globalUserList(Index + 5),
                        .MoveDocToIPAServer = globalUserList(Index + 6),
                        .ExportDoc = globalUserList(Index + 7),
                        .ChangeMetadata = globalUserList(Index + 8),
                        .isOnline = False,
                        .lastSeen = lastSeen.ToString,
                        .UserDockStateName = dockStateName})
            End If
            Index += 8
        Next
        userListview.ItemsSource = users
    End Sub

    Private Sub saveUserRights(sender As Object, e As RoutedEventArgs)
        Try
            Dim cb = sender.Tag
            ' The sender's DataContext is the bound UserInformation row, so its current flag
            ' values are the ones sent.
            MainWindow.IpaApi.EditUserPerms(sender.DataContext.userID, sender.DataContext.DeleteDoc, sender.DataContext.RemoveDocFromBox, sender.DataContext.MoveDocToIPAServer, sender.DataContext.ExportDoc, sender.DataContext.ChangeMetadata)
            ' Rebinding replaces users with a fresh collection read back from the database.
            bind()
        Catch ex As Exception
            ' A failure in the call or the rebind is shown in a message box, and the list view
            ' keeps its previous items.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
