' Supplies the selectable type names and maps a type to a template file suffix. Both path
' functions depend on that mapping, so an unknown type gives an empty string instead of a path.
Namespace SELVOLIO_Konfigurationstool
Public NotInheritable Class TypOptionen
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new list is built on each call, so callers can change it freely. "test" is accepted by
    ''' GetTemplateSuffix but is not offered here.
    ''' </summary>
    Public Shared Function GetStandardwerte() As System.Collections.Generic.List(Of String)
        Return New System.Collections.Generic.List(Of String) From {
            "lokal",
            "cloud",
            "demo"
        }
    End Function

    Public Shared Function GetTemplateSuffix(typ As String) As String
        If String.IsNullOrWhiteSpace(typ) Then
            Return String.Empty
        End If

        ' Matching ignores case and outer spaces: " Test " maps to "demo".
        Select Case typ.Trim().ToLowerInvariant()
            Case "lokal"
                Return "lokal"
            Case "cloud"
                Return "cloud"
            Case "test", "demo"
                Return "demo"
            Case Else
                Return String.Empty
        End Select
    End Function

    ' Volle Pfade (auch für den Dienst): Mono liest Backslashes nur in absoluten Pfaden als Trenner.
    Public Shared Function GetSelvoLioTemplateXmlPfad(typ As String) As String
        Dim suffix As String = GetTemplateSuffix(typ)

        ' Callers must check for an empty result, because an unknown type produces no path.
        If String.IsNullOrWhiteSpace(suffix) Then
            Return String.Empty
        End If

        ' The relative path is resolved against the current working directory: "Cloud" becomes
        ' "…\Vorlagen\SELVOLIO\selvolio_template_cloud.xml" under it.
        Return System.IO.Path.GetFullPath("Vorlagen\SELVOLIO\selvolio_template_" & suffix & ".xml")
    End Function

    Public Shared Function GetBasisSerializedTemplatePfad(typ As String) As String
        Dim suffix As String = GetTemplateSuffix(typ)

        If String.IsNullOrWhiteSpace(suffix) Then
            Return String.Empty
        End If

        Return System.IO.Path.GetFullPath("Vorlagen\Basis\templates_serialized_" & suffix & ".xml")
    End Function
End Class
End Namespace
