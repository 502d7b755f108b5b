' Picks the case record (SelvoLioAkte) that best fits a free text. FindBestMatch loads the cached
' records, pulls candidate number tokens out of the text with a fixed series of regular
' expressions, then tries an exact lookup and, only if that fails, an edit-distance match. Both
' lookups compare tokens and record numbers after the same NormalizeAktennummer step, so both
' sides must always go through it. The tolerant step accepts a result only at a distance of at
' most 1 and only when a single record reaches it. Otherwise the caller gets Nothing, or an empty
' string from FindBestAktennummer.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

''' <summary>
''' Zentrale Logik zum Erkennen der besten Aktennummer aus einem beliebigen Text.
''' Nutzt die Akten aus dem SelvoLioCacheService.
''' </summary>
Public NotInheritable Class AktenErkennungService

    ''' <summary>
    ''' The private constructor blocks instances, since the class has only Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Findet die beste Akte anhand eines beliebigen Eingabetexts.
    ''' Reihenfolge der Auswertung:
    ''' 1. Token aus dem Text extrahieren
    ''' 2. Exakter Treffer nach normalisierter Nummer
    ''' 3. Fehlertoleranter Treffer bei eindeutigem Ergebnis
    ''' </summary>
    Public Shared Function FindBestMatch(inputText As String) As SelvoLioAkte
        If String.IsNullOrWhiteSpace(inputText) Then
            Return Nothing
        End If

        ' A null or empty cache ends the search before any text is parsed.
        Dim aktenObject As List(Of SelvoLioAkte) = SelvoLioCacheService.GetAkten()
        If aktenObject Is Nothing OrElse aktenObject.Count = 0 Then
            Return Nothing
        End If

        Dim tokens As List(Of String) = ExtractTokens(inputText)
        If tokens.Count = 0 Then
            WorkingLogger.LogDebug("Keine verwertbaren Aktennummern-Token im Eingabetext gefunden.")
            Return Nothing
        End If

        WorkingLogger.LogDebug("Erkannte Aktennummern-Token: " & String.Join(", ", tokens))

        ' The exact lookup runs first so that a tolerant hit can never win over a record whose
        ' number matches exactly.
        Dim akte As SelvoLioAkte = FindExactMatch(tokens, aktenObject)
        If akte IsNot Nothing Then
            WorkingLogger.LogDebug("Aktennummer wurde exakt erkannt: " & akte.Aktennummer)
            Return akte
        End If

        akte = FindFuzzyMatch(tokens, aktenObject)
        If akte IsNot Nothing Then
            WorkingLogger.LogNormal("Aktennummer wurde fehlertolerant erkannt: " & akte.Aktennummer)
            Return akte
        End If

        WorkingLogger.LogDebug("Keine eindeutige Aktennummer im Eingabetext erkannt.")
        Return Nothing
    End Function

    ''' <summary>
    ''' Liefert die beste Aktennummer als Text zurück oder einen leeren Text.
    ''' </summary>
    Public Shared Function FindBestAktennummer(inputText As String) As String
        ' A blank input and a text with no matching record both end up as String.Empty, so callers
        ' cannot tell the two apart.
        Dim akte As SelvoLioAkte = FindBestMatch(inputText)
        If akte Is Nothing Then
            Return String.Empty
        End If

        Return akte.Aktennummer
    End Function

    ''' <summary>
    ''' Extrahiert plausible Aktennummern-Token aus freiem Text.
    ''' Die Reihenfolge richtet sich nach Sicherheit beziehungsweise Einzigartigkeit.
    ''' </summary>
    Private Shared Function ExtractTokens(inputText As String) As List(Of String)
        Dim ret As List(Of String) = New List(Of String)()
        If String.IsNullOrWhiteSpace(inputText) Then
            Return ret
        End If

        ' The patterns run in this order: six digits plus a letter; six digits, hyphen, four
        ' digits; six digits, slash, two or four digits; six digits with a backslash, hyphen,
        ' underscore or dot and two or four digits; six digits, whitespace, two digits. The
        ' lookarounds stop matches inside longer digit runs, e.g. 1234567/23 yields no token.
        Dim patterns As String() = {
            "(?<![\d/-])(\d{6}[A-Za-z])(?![\w/-])",
            "(?<![\d-])(\d{6}-\d{4})(?![\d-])",
            "(?<![\d/-])(\d{6})/(\d{2}|\d{4})(?![\w/-])",
            "(?<![\d-])(\d{6})[\\\-_\.](\d{2}|\d{4})(?![\d-])",
            "(?<![\d/-])(\d{6})\s+(\d{2})(?![\d/-])"
        }

        For Each pattern As String In patterns
            For Each matchItem As Match In Regex.Matches(inputText, pattern, RegexOptions.IgnoreCase)
                Dim token As String = matchItem.Value.Trim()
                If String.IsNullOrWhiteSpace(token) Then
                    Continue For
                End If

                ' Duplicates are dropped case-insensitively and the first occurrence is kept, so
                ' tokens are ordered first by pattern and then by position in the text.
                If ret.Contains(token, StringComparer.OrdinalIgnoreCase) = False Then ret.Add(token)
            Next
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Exakter Treffer nach normalisierter Aktennummer.
    ''' </summary>
    Private Shared Function FindExactMatch(tokens As List(Of String), aktenObject As List(Of SelvoLioAkte)) As SelvoLioAkte
        ' The index is keyed by the normalized number and ignores case. When two records normalize
        ' to the same key, the first one in cache order wins.
        Dim akteByAktennummer As New Dictionary(Of String, SelvoLioAkte)(StringComparer.OrdinalIgnoreCase)

        For Each akte As SelvoLioAkte In aktenObject
            If akte Is Nothing OrElse String.IsNullOrWhiteSpace(akte.Aktennummer) Then
                Continue For
            End If

            Dim normalizedAktennummer As String = NormalizeAktennummer(akte.Aktennummer)
            If String.IsNullOrWhiteSpace(normalizedAktennummer) Then
                Continue For
            End If

            If akteByAktennummer.ContainsKey(normalizedAktennummer) = False Then
                akteByAktennummer.Add(normalizedAktennummer, akte)
            End If

        Next

        ' Tokens are tried in extraction order, so the first token with a hit decides, even if a
        ' later token would match another record.
        For Each token As String In tokens
            Dim normalizedToken As String = NormalizeAktennummer(token)
            If String.IsNullOrWhiteSpace(normalizedToken) Then
                Continue For
            End If

            If akteByAktennummer.ContainsKey(normalizedToken) Then
                Return akteByAktennummer(normalizedToken)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Fehlertoleranter Treffer:
    ''' - es wird nur akzeptiert, wenn genau eine Akte die kleinste Distanz erreicht
    ''' - maximale Distanz = 1, damit nicht zu viele Fremdtreffer entstehen
    ''' </summary>
    Private Shared Function FindFuzzyMatch(tokens As List(Of String), aktenObject As List(Of SelvoLioAkte)) As SelvoLioAkte
        ' bestToken keeps the raw token only for the log message. The normalized form drives the
        ' second pass.
        Dim bestToken As String = String.Empty
        Dim bestNormalizedToken As String = String.Empty
        Dim bestDistance As Integer = Integer.MaxValue

        For Each token As String In tokens
            Dim normalizedToken As String = NormalizeAktennummer(token)
            If String.IsNullOrWhiteSpace(normalizedToken) Then
                Continue For
            End If

            For Each akte As SelvoLioAkte In aktenObject
                If akte Is Nothing OrElse String.IsNullOrWhiteSpace(akte.Aktennummer) Then
                    Continue For
                End If

                Dim normalizedAktennummer As String = NormalizeAktennummer(akte.Aktennummer)
                If String.IsNullOrWhiteSpace(normalizedAktennummer) Then
                    Continue For
                End If

                Dim distance As Integer = CalculateDamerauLevenshteinDistance(normalizedToken, normalizedAktennummer)
                ' Strict less-than keeps the earliest token and record pair that reaches the
                ' minimum, so later ties do not replace it.
                If distance < bestDistance Then
                    bestDistance = distance
                    bestToken = token
                    bestNormalizedToken = normalizedToken
                End If

            Next
        Next

        If String.IsNullOrWhiteSpace(bestNormalizedToken) Then
            Return Nothing
        End If

        ' A gap of two edits, e.g. 123456/23 against 123457/24, is rejected here. 123456/23
        ' against 123456/24 is one edit and passes.
        If bestDistance > 1 Then
            Return Nothing
        End If

        ' The second pass counts every record at the minimum distance from the winning token only.
        ' Ties reached through other tokens are not looked at. Two records that normalize to the
        ' same number count twice and make the result ambiguous.
        Dim candidates As List(Of SelvoLioAkte) = New List(Of SelvoLioAkte)()
        For Each akte As SelvoLioAkte In aktenObject
            If akte Is Nothing OrElse String.IsNullOrWhiteSpace(akte.Aktennummer) Then
                Continue For
            End If

            Dim normalizedAktennummer As String = NormalizeAktennummer(akte.Aktennummer)
            If String.IsNullOrWhiteSpace(normalizedAktennummer) Then
                Continue For
            End If

            Dim distance As Integer = CalculateDamerauLevenshteinDistance(bestNormalizedToken, normalizedAktennummer)
            If distance = bestDistance Then
                candidates.Add(akte)
            End If

        Next

        If candidates.Count = 1 Then
            Return candidates(0)
        End If

        WorkingLogger.LogError("Aktennummer-Fuzzy war nicht eindeutig: Token '" & bestToken & "' passt zu " & candidates.Count.ToString())
        Return Nothing
    End Function

    ''' <summary>
    ''' Bringt Aktennummern auf eine einheitliche Darstellung:
    ''' - Kleinschreibung
    ''' - alle Trennzeichen werden zu "/" vereinheitlicht
    ''' - Leerzeichen werden entfernt
    ''' </summary>
    Private Shared Function NormalizeAktennummer(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If

        ' Trimming and lower-casing make the comparison independent of case and surrounding
        ' spaces.
        Dim ret As String = value.Trim().ToLowerInvariant()

        ' Backslash, hyphen and underscore become a slash. Other characters are left as they are.
        ret = ret.Replace("\", "/")
        ret = ret.Replace("-", "/")
        ret = ret.Replace("_", "/")
        ret = Regex.Replace(ret, "\s+", "")

        ' Only the form of six digits, a slash and a suffix is rewritten further. Anything else is
        ' returned after the replacements above.
        Dim matchObj As Match = Regex.Match(ret, "^(\d{6})/(.+)$")
        If matchObj.Success = False Then
            Return ret
        End If

        Dim aktennummerBasis As String = matchObj.Groups(1).Value
        Dim jahresSuffix As String = matchObj.Groups(2).Value
        ' Example: 123456-2023 becomes 123456/2023, and the four-digit suffix starting with 20 is
        ' cut to 23, giving 123456/23. A suffix such as 1999 stays whole.
        If jahresSuffix.Length = 4 AndAlso jahresSuffix.StartsWith("20") Then
            jahresSuffix = jahresSuffix.Substring(2)
        End If

        Return aktennummerBasis & "/" & jahresSuffix
    End Function

    ''' <summary>
    ''' Fehlertoleranter Token-Abgleich über die Editierdistanz.
    ''' </summary>
    Private Shared Function CalculateDamerauLevenshteinDistance(source As String, target As String) As Integer
        ' An empty side costs the full length of the other. An empty source with a null target
        ' gives 0.
        If String.IsNullOrEmpty(source) Then
            Return If(target Is Nothing, 0, target.Length)
        End If

        If String.IsNullOrEmpty(target) Then
            Return source.Length
        End If

        ' This is single-row dynamic programming. ret(j) holds the distance between the current
        ' source prefix and the first j target characters. It starts as 0 to n for an empty source
        ' prefix.
        Dim ret(target.Length) As Integer
        For rowIndex As Integer = 0 To target.Length
            ret(rowIndex) = rowIndex
        Next

        For sourceIndex As Integer = 1 To source.Length
            ret(0) = sourceIndex
            ' previousDiagonal holds the previous row's value at column j-1. It starts as the old
            ' ret(0), which is sourceIndex - 1.
            Dim previousDiagonal As Integer = sourceIndex - 1

            For targetIndex As Integer = 1 To target.Length
                Dim upperValue As Integer = ret(targetIndex)
                Dim substitutionCost As Integer = If(source(sourceIndex - 1) = target(targetIndex - 1), 0, 1)

                ' Each cell takes the minimum of the cell above plus 1, the cell to the left plus
                ' 1, and the diagonal plus the substitution cost. The row is overwritten in place,
                ' so upperValue keeps the old value as the next diagonal.
                ret(targetIndex) = Math.Min(Math.Min(ret(targetIndex) + 1, ret(targetIndex - 1) + 1), previousDiagonal + substitutionCost)
                previousDiagonal = upperValue
            Next
        Next

        ' The last cell holds the distance between the whole source and the whole target.
        Return ret(target.Length)
    End Function

End Class
