' The add-in's ribbon, in place of the ribbon the Office add-in tooling generates: it keeps the API session and
' the log-in the save dialog reports, and its save button opens SaveForm for the active workbook.
Public Class Ribbon1

    Private ReadOnly ipa As ipa_api.sellenex.ipadbconnect.IPA_API
    Private loggedIn As Boolean = False
    Private username As String = ""
    Private password As String = ""

    Public Sub New(ipa As ipa_api.sellenex.ipadbconnect.IPA_API)
        Me.ipa = ipa
    End Sub

    ''' <summary>Keeps the log-in made in SaveForm, so the next dialog opens logged in.</summary>
    Public Sub SetLogin(username As String, password As String)
        Me.username = username
        Me.password = password
        loggedIn = True
    End Sub

    ''' <summary>The save dialog with the ribbon's session and log-in state.</summary>
    Public Function NewSaveForm() As SaveForm
        Dim form As New SaveForm()
        form.SetIPA(ipa, loggedIn, username, password, Me)
        Return form
    End Function

    ''' <summary>The ribbon's save button.</summary>
    Public Sub SaveButton_Click(sender As Object, e As EventArgs)
        Using form = NewSaveForm()
            form.ShowDialog()
        End Using
    End Sub

End Class
