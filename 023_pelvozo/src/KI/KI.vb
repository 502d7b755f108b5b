''' <summary>Prices of the AI models (US dollars per million tokens) and the factor the cost logs carry.</summary>
Public Class KI

    Public Shared faktor As Double = 1.0

    Private Shared ReadOnly Preise As New Dictionary(Of String, Double()) From {
        {"gpt-4o-mini", {0.15, 0.6}},
        {"gpt-4o", {2.5, 10.0}},
        {"gpt-4.1-nano", {0.1, 0.4}},
        {"gpt-4.1-mini", {0.4, 1.6}},
        {"gpt-4.1", {2.0, 8.0}},
        {"gpt-4-turbo", {10.0, 30.0}},
        {"gpt-4", {30.0, 60.0}},
        {"gpt-35-turbo", {0.5, 1.5}},
        {"gpt-3.5-turbo", {0.5, 1.5}}}

    Public Shared Function GetKiPreis(model As String, inputTokens As Integer, outputTokens As Integer) As Double
        Dim name = If(model, "").ToLowerInvariant()
        ' The first key in the dictionary's enumeration that prefixes the lowercased name wins.
        ' That is why longer keys such as gpt-4o-mini precede gpt-4o and gpt-4.
        For Each p In Preise
            If name.StartsWith(p.Key) Then
                ' Example: gpt-4o-mini with 1000 input and 500 output tokens gives (150 + 300) /
                ' 1e6 = 0.00045 dollars.
                Return (inputTokens * p.Value(0) + outputTokens * p.Value(1)) / 1000000.0
            End If
        Next
        ' An unmatched model, or Nothing (which becomes ""), costs 0.
        Return 0
    End Function

End Class
