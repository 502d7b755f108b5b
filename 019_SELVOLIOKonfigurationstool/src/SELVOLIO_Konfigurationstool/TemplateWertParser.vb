' Splits a raw template value into its kind and content, and builds the raw text back from those
' parts. A value is a prompt when it is wrapped in "¿…?", a standard variable when wrapped in
' "§…§", and fixed text otherwise. Parse and BuildValue both trim their input first and treat
' Nothing as an empty string, so a built value parses back to the same parts.
Namespace SELVOLIO_Konfigurationstool
Public NotInheritable Class TemplateWertParser
    Private Sub New()
    End Sub

    Public Shared Sub Parse(rawValue As String, ByRef quelle As TemplateWertQuelle, ByRef wert As String, ByRef standardvariable As String)
        ' Fixed text is the fallback: every output is set here, and the prompt and variable checks
        ' below only override them.
        rawValue = NormalizeValue(rawValue)
        quelle = TemplateWertQuelle.FesterWert
        wert = rawValue
        standardvariable = String.Empty

        If IsPrompt(rawValue) Then
            quelle = TemplateWertQuelle.Prompt
            ' Strips the two marker characters and trims what remains, so "¿ Name ?" gives the
            ' prompt text "Name".
            wert = rawValue.Substring(1, rawValue.Length - 2).Trim()
            standardvariable = String.Empty
            Return
        End If

        If IsStandardvariable(rawValue) Then
            quelle = TemplateWertQuelle.Standardvariable
            wert = String.Empty
            ' "§Pfad§" gives the variable name "Pfad" and leaves the value text empty.
            standardvariable = rawValue.Substring(1, rawValue.Length - 2).Trim()
        End If
    End Sub

    Public Shared Function BuildValue(quelle As TemplateWertQuelle, wert As String, standardvariable As String) As String
        wert = NormalizeValue(wert)
        standardvariable = NormalizeValue(standardvariable)

        Select Case quelle
            Case TemplateWertQuelle.Prompt
                ' An empty name yields an empty string rather than a bare "¿?" or "§§".
                If String.IsNullOrWhiteSpace(wert) Then
                    Return String.Empty
                End If

                Return "¿" & wert & "?"
            Case TemplateWertQuelle.Standardvariable
                If String.IsNullOrWhiteSpace(standardvariable) Then
                    Return String.Empty
                End If

                Return "§" & standardvariable & "§"
            Case Else
                ' Fixed text is returned trimmed, and so is any quelle value the enum does not
                ' name.
                Return wert
        End Select
    End Function

    Public Shared Function IsPrompt(value As String) As Boolean
        value = NormalizeValue(value)
        ' The length rule excludes short values: "¿a?" has only three characters, so it stays
        ' fixed text.
        Return value.StartsWith("¿", StringComparison.Ordinal) AndAlso
               value.EndsWith("?", StringComparison.Ordinal) AndAlso
               value.Length >= 4
    End Function

    Public Shared Function IsStandardvariable(value As String) As Boolean
        value = NormalizeValue(value)
        ' A value starting with "§§" is never a variable, so "§§" itself and "§§x§" remain fixed
        ' text.
        Return Not value.StartsWith("§§", StringComparison.Ordinal) AndAlso
               value.StartsWith("§", StringComparison.Ordinal) AndAlso
               value.EndsWith("§", StringComparison.Ordinal) AndAlso
               value.Length >= 2
    End Function

    Private Shared Function NormalizeValue(value As String) As String
        If value Is Nothing Then
            Return String.Empty
        End If

        Return value.Trim()
    End Function
End Class
End Namespace
