Imports ipa.Arco.Infrastructure
Imports ipa.Arco.IsolierterReader

''' <summary>
''' A plain mutable data holder with no validation or behaviour: unset string properties stay
''' Nothing and unset integer properties stay zero.
''' </summary>
Public Class Dokument
        Public Property pointer As String
        Public Property Pfad As String
        Public Property Raum As Integer
        Public Property doctype As Integer
        Public Property box As Integer
        Public Property status As Integer

End Class
