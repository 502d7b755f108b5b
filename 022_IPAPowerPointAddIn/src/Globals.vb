' In place of the Globals class the Office add-in tooling generates: the running add-in for the add-in's forms.
' It stands in the root namespace, so that the forms' "Globals" finds it before the VB runtime's Globals.
Friend NotInheritable Class Globals

    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn As ThisAddIn

End Class
