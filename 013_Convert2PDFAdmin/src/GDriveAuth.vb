' Collects Google Drive client settings, runs an authorization through GoogleDriveService and
' stores the settings in a Simple3Des-encrypted file in the startup folder. On load, that file is
' decrypted and split on "~" to refill the fields. Saving writes client ID, client key,
' application name and username, each followed by "~", so loading reads them back by position. On
' success, Form1's authorize button turns green and the form closes.
Imports System.IO

Public Class GDriveAuth
    Private Sub btnAuthorize_Click(sender As Object, e As EventArgs) Handles btnAuthorize.Click
        Try
            Dim sMsgBoxText As String = ""
            ' If Anzeigesprache is neither value, the prompt stays empty but the Yes/No question
            ' is still shown.
            Select Case Form1.Anzeigesprache
                Case "en-US"
                    sMsgBoxText = "Use now the Account " & txbGDriveUsername.Text & " and continue the process to authorize the Application to access the Google Drive!"
                Case "de-DE"
                    sMsgBoxText = "Benutzen Sie jetzt das Account " & txbGDriveUsername.Text & " und setzen den Prozess fort, um der Anwendung den Zugriff auf ihr Google Drive zu erlauben!"
            End Select
            If MsgBox(sMsgBoxText, MsgBoxStyle.YesNo, "Google Drive Authorization") = MsgBoxResult.Yes Then
                Dim actDateTime As DateTime = DateTime.Now
                ' Date and time parts are joined without padding, so month 3 and day 5 give "35";
                ' the result is appended to the username as the fourth argument.
                Dim Datestr As String = actDateTime.Year.ToString & actDateTime.Month.ToString & actDateTime.Day.ToString & actDateTime.Hour.ToString & actDateTime.Minute.ToString & actDateTime.Second.ToString & actDateTime.Millisecond.ToString
                Dim myService As New GoogleDriveService()
                myService.CreateDriveService(txbGDriveClientID.Text, txbGDriveClientkey.Text, txbGDriveApplicationName.Text, txbGDriveUsername.Text & Datestr)
                Dim myText = ""
                myText = txbGDriveClientID.Text & "~"
                myText &= txbGDriveClientkey.Text & "~"
                myText &= txbGDriveApplicationName.Text & "~"
                myText &= txbGDriveUsername.Text & "~"
                Dim sdt As New Simple3Des("QNLrN%0ghnFmeiMM")
                Dim cipherText As String = sdt.EncryptData(myText)
                ' Overwrites any earlier file, and the load handler reads this same path.
                File.WriteAllText(Application.StartupPath & "\GD_encrypted.txt", cipherText)
                If MsgBox("Authorization done successfully!", MsgBoxStyle.OkOnly, Nothing) = MsgBoxResult.Ok Then
                    Form1.btnGDriveAuthorize.BackColor = Color.Green
                    Me.Close()
                End If
            Else
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GDriveAuth_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If File.Exists(Application.StartupPath & "\GD_encrypted.txt") Then
                Dim sdt As New Simple3Des("QNLrN%0ghnFmeiMM")
                Dim cipherText As String = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\GD_encrypted.txt")
                ' Every field ends with "~", so the split adds an empty last element; index 3
                ' holds the saved username, which is not restored because the Windows user name
                ' replaces it.
                Dim myArray = sdt.DecryptData(cipherText).Replace("{", "").Split("~")
                txbGDriveClientID.Text = myArray(0)
                txbGDriveClientkey.Text = myArray(1)
                txbGDriveApplicationName.Text = myArray(2)
            End If
            txbGDriveUsername.Text = Environment.UserName
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Process.Start("https://solrenix.com/wp-content/uploads/Local_Google_Drive_de.pdf")
        Catch ex As Exception

        End Try
    End Sub
End Class
