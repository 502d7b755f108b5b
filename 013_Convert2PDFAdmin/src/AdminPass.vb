''' <summary>
''' Copies the typed username, password and cloud server into shared fields on Form1, then closes
''' with DialogResult.OK so the caller reads them; AcceptButton lets Enter trigger OK.
''' </summary>
Public Class AdminPass


    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

        Try
            Form1.tmpUsername = txbUsername.Text
            Form1.tmpPassword = txbPassword.Text
            Form1.tmpCloudserver = txbCloudserver.Text
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex)
        End Try
    End Sub

    Private Sub AdminPass_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.AcceptButton = btnOk
    End Sub

End Class
