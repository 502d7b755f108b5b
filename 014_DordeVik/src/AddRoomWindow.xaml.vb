' Window for adding a single room, adding several rooms from multi-line text, or renaming an
' existing room for one account, with each change sent through the given DBConnecter as SQL built
' from the entered text. The constructor used sets editmode and oldname, which decide whether
' saving inserts or updates. The TextChanged flag gates saving and decides whether cancelling asks
' before discarding.
Imports System.Windows
Imports System.Windows.Controls

Class AddRoomWindow
    Private AnyValueChanged As Boolean = False, dbc As DBConnecter, accountID As Integer, editmode As Boolean = False, oldname As String

    Public Sub New(ByVal ldbc As DBConnecter, ByVal accID As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        dbc = ldbc
        accountID = accID
    End Sub
    Public Sub New(ByVal ldbc As DBConnecter, ByVal accID As Integer, ByVal currentName As String)

        ' This call is required by the designer.
        InitializeComponent()
        editmode = True
        dbc = ldbc
        accountID = accID
        oldname = currentName
        roomname_txbx.Text = oldname
        ' Assigning Text above raises TextChanged and sets the flag, so it is reset here to treat
        ' the prefilled name as unchanged.
        AnyValueChanged = False
    End Sub
    ''' <summary>
    ''' Text failing the AntiSQLi pattern shows a message and returns False, so callers keep the
    ''' window open; otherwise the insert runs and True is returned.
    ''' </summary>
    Private Function createRoom(ByVal roomName As String) As Boolean
        If Not DBConnecter.AntiSQLi.IsMatch(roomName) Then
            MsgBox("Der Text enthält mögliche SQL Injection Versuche")
            Return False
        End If
        dbc.execute("INSERT INTO Rooms(roomName, accID) VALUES('" + roomName + "', " + CStr(accountID) + ")")
        Return True
    End Function
    Private Function editRoom(ByVal roomName As String) As Boolean
        If Not DBConnecter.AntiSQLi.IsMatch(roomName) Then
            MsgBox("Der Text enthält mögliche SQL Injection Versuche")
            Return False
        End If
        ' Rows are matched by account and the old name, so every room of this account with that
        ' name is renamed.
        dbc.execute("UPDATE Rooms set roomName = '" + roomName + "' WHERE accID = " + CStr(accountID) + " AND roomName = '" + oldname + "'")
        Return True
    End Function

    Private Sub save_btn_Click(sender As Object, e As RoutedEventArgs) Handles save_btn.Click
        ' If the text was never edited, Save does nothing and the window stays open.
        If AnyValueChanged Then
            If editmode Then
                If editRoom(roomname_txbx.Text) Then
                    Me.Close()
                End If
            ElseIf createRoom(roomname_txbx.Text) Then
                Me.Close()
            End If
        End If
    End Sub

    Private Sub cancel_btn_Click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        If AnyValueChanged Then
            If MessageBox.Show("Es wurden Änderungen vorgenommen, willst du diese wirklich verwerfen?", "Warnung", MessageBoxButton.YesNo, MessageBoxImage.Information) = MessageBoxResult.Yes Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    Private Sub roomname_txbx_TextChanged(sender As Object, e As TextChangedEventArgs) Handles roomname_txbx.TextChanged
        AnyValueChanged = True
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Resources.MergedDictionaries.Add(MainWindow.dict)
        Me.roomname_txbx.Focus()
    End Sub

    Private Sub save_btnMulti_Click(sender As Object, e As RoutedEventArgs) Handles save_btnMulti.Click
        Try
            ' Splitting on LF alone leaves a trailing CR on Windows line ends, removed below, e.g.
            ' "A\r\nB" gives "A" and "B".
            Dim lines() As String = txbCreateMultipleBoxes.Text.Split({ChrW(10)})
            For i As Integer = 0 To lines.Length - 1
                Dim roomName As String = lines(i)
                roomName = roomName.Replace("""", "").Replace(ChrW(10), "").Replace(vbCrLf, "").Replace(vbCr, "")

                If roomName = "" Then
                    Continue For
                End If

                ' The result is ignored, so a rejected line only shows its message and the
                ' remaining lines are still inserted.
                createRoom(roomName)
            Next
            Close()
        Catch ex As Exception
            ''dummycode to make protect this code against exceptions
        End Try
    End Sub
End Class
