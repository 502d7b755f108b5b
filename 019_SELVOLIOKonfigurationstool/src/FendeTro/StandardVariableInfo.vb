' Holds one standard variable as a name plus a German description, and renders it for display as
' "Name: Beschreibung".
Namespace FendeTro
    Public Class StandardVariableInfo

        Public Property Name As String
        Public Property Beschreibung As String

        ''' <summary>
        ''' Starts both properties as empty strings instead of Nothing, so a default instance
        ''' renders as ": ".
        ''' </summary>
        Public Sub New()
            Name = String.Empty
            Beschreibung = String.Empty
        End Sub

        Public Sub New(ByVal name As String, ByVal beschreibung As String)
            Me.Name = name
            Me.Beschreibung = beschreibung
        End Sub

        Public Overrides Function ToString() As String
            Return Name + ": " + Beschreibung
        End Function

    End Class
End Namespace
