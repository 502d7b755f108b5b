' Builds the user list shown in userListview and lets an administrator attach or remove a
' dock-state file for the selected users. LoadUsers reads a flat field list from
' MainWindow.DatabaseConnection and pairs each user with online status, last-seen time and stored
' view name from MainWindow.IpaApi. It then binds the result to the list view. Both button
' handlers write through IpaApi for each selected row and then call LoadUsers again so the list
' shows the change.
Imports System.Security.Cryptography
Imports System.Text
Imports ipa_api
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Windows
Imports Microsoft.Win32
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Data.OleDb
Imports System.ComponentModel.Design
Imports System.ServiceProcess
Imports System.IO
Imports pelvozo
Imports System.Collections.ObjectModel

Public Class UserViews
    ''' <summary>
    ''' Flat list of user fields, nine per user in this order: name, email, enabled flag, ID, then
    ''' five document permission flags.
    ''' </summary>
    Dim globalUserList As List(Of String)

    Public Property users As ObservableCollection(Of UserInformation)

    Public Sub New()
        InitializeComponent()
        LoadUsers()
    End Sub

    Private Sub LoadUsers()

        ' The query text is built around MainWindow.globalAccountID, so the list covers only that
        ' account's users.
        globalUserList = MainWindow.DatabaseConnection.getAllFields(StringDecryptor.Decrypt("", 60706) & MainWindow.globalAccountID & StringDecryptor.Decrypt("", 60680))
        users = New ObservableCollection(Of UserInformation)

        Dim tempOnlineUsers As OperationalResult(Of String) = MainWindow.IpaApi.GetOnlineUsers
        Dim tempOfflineUsers As OperationalResult(Of String) = MainWindow.IpaApi.GetOfflineUsers

        ' Each pass reads indices i to i+8; the i += 8 at the end plus the loop's own step moves i
        ' by nine, e.g. 0, 9, 18.
        For i = 0 To globalUserList.Count - 1


            Dim userView = ""
            Dim userDockState = MainWindow.IpaApi.GetUserView(globalUserList(i + 3))
            ' The first element of GetUserView holds stored JSON whose XMLString entry becomes the
            ' view name; an empty element leaves the name blank.
            If Not String.IsNullOrEmpty(userDockState(0)) Then
                userView = Newtonsoft.Json.JsonConvert.DeserializeObject(CStr(userDockState(0)))("XMLString")
            End If

            ' Online status is a membership test of the user ID in the online result list; every
            ' other user takes the offline branch.
            If tempOnlineUsers.ResultList.Contains(globalUserList(i + 3)) Then ' User is online
                users.Add(New UserInformation With {.Username = globalUserList(i).ToString, .Email = MainWindow.DatabaseConnection.getNormalCharacter(globalUserList(i + 1).ToString), .isEnabled = globalUserList(i + 2), .userID = globalUserList(i + 3), .DeleteDoc = globalUserList(i + 4), .RemoveDocFromBox = globalUserList(i + 5), .MoveDocToIPAServer = globalUserList(i + 6), .ExportDoc = globalUserList(i + 7), .ChangeMetadata = globalUserList(i + 8), .isOnline = True, .UserDockStateName = userView})

            Else

                ' The offline entry is matched by ID; if none matches, a fixed fallback text from
                ' StringDecryptor is used as the last-seen time.
                Dim curSelectedUser = CType(tempOfflineUsers.ResultObjectList.Find(Function(x) x.ID = globalUserList(i + 3)), OfflineUser_Object)
                Dim lastSeenTime As String

                If Not IsNothing(curSelectedUser) Then
                    lastSeenTime = curSelectedUser.LastSeen
                Else
                    lastSeenTime = StringDecryptor.Decrypt("", 61374)
                End If
                users.Add(New UserInformation With {.Username = globalUserList(i).ToString, .Email = MainWindow.DatabaseConnection.getNormalCharacter(globalUserList(i + 1).ToString), .isEnabled = globalUserList(i + 2), .userID = globalUserList(i + 3), .DeleteDoc = globalUserList(i + 4), .RemoveDocFromBox = globalUserList(i + 5), .MoveDocToIPAServer = globalUserList(i + 6), .ExportDoc = globalUserList(i + 7), .ChangeMetadata = globalUserList(i + 8), .isOnline = False, .lastSeen = lastSeenTime.ToString, .UserDockStateName = userView})


            End If
            i += 8
        Next

        ' The whole collection is rebound rather than updated item by item, so each reload
        ' replaces all rows.
        userListview.ItemsSource = users

    End Sub

    Private Sub btnAddDockState_Click(sender As Object, e As RoutedEventArgs) Handles btnAddDockState.Click
        Try
            Dim x As New OpenFileDialog()

            x.Filter = StringDecryptor.Decrypt("", 63377)

            x.Multiselect = False

            x.ShowDialog()

            ' A cancelled dialog leaves FileName empty, so File.Exists is false and nothing is
            ' sent.
            If File.Exists(x.FileName) = False Then Exit Sub


            If MessageBox.Show(StringDecryptor.Decrypt("", 62727) & x.FileName & StringDecryptor.Decrypt("", 62725) & CStr(userListview.SelectedItems.Count) & StringDecryptor.Decrypt("", 63050), "", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                For Each user In userListview.SelectedItems

                    'Serialize DockState to String
                    Dim content = File.ReadAllText(x.FileName)
                    ' The file text is sent as Base64 of its UTF-8 bytes, paired with the bare
                    ' file name in a two-entry JSON object; the file is read again for each
                    ' selected user.
                    Dim encodedContent = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(content))
                    Dim Jsonstr = Newtonsoft.Json.JsonConvert.SerializeObject(New Dictionary(Of String, String) From {{StringDecryptor.Decrypt("", 61470), IO.Path.GetFileName(x.FileName)}, {StringDecryptor.Decrypt("", 58113), encodedContent}})

                    ' user comes from SelectedItems as Object, so userID is resolved at run time
                    ' from the bound UserInformation row.
                    Dim test = MainWindow.IpaApi.AddUserView(user.userID, Jsonstr)
                Next
                ' Reloading queries all users again so the view names shown match what was stored.
                LoadUsers()
            Else
                Exit Sub
            End If

        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnDeleteDockState_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteDockState.Click
        Try

            ' The prompt includes the number of selected rows; answering No deletes nothing.
            Dim newResult = MessageBox.Show(StringDecryptor.Decrypt("", 60167) & CStr(userListview.SelectedItems.Count) & StringDecryptor.Decrypt("", 58650), "", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If newResult = MessageBoxResult.Yes Then
                For Each user In userListview.SelectedItems
                    MainWindow.IpaApi.DeleteUserView(user.userID)
                Next
                LoadUsers()
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
