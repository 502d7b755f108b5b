Imports System.Text

Public Module IbanHelper

    ''' <summary>
    ''' Entfernt unerwünschte Zeichen und andere Konvertierungen aus der Eingabe
    ''' </summary>
    ''' <param name="iban"></param>
    ''' <returns></returns>
    Public Function NormalizeIban(iban As String) As String
        If iban Is Nothing Then Return String.Empty
        Dim s As String = New String(iban.Where(Function(ch) Not Char.IsWhiteSpace(ch)).ToArray())
        Return s.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Prüft Does Iban valid
    ''' </summary>
    ''' <param name="iban"></param>
    ''' <returns></returns>
    Public Function IsValidIban(iban As String) As Boolean
        If String.IsNullOrWhiteSpace(iban) Then Return False

        ' Normalisieren
        iban = NormalizeIban(iban)

        ' Formatprüfung für europäische IBANs: 15…34 Zeichen
        If iban.Length < 15 OrElse iban.Length > 34 Then Return False

        ' Ersten vier Zeichen prüfen: zweistelliger Ländercode + zwei Prüfziffern
        If Not Char.IsLetter(iban(0)) OrElse Not Char.IsLetter(iban(1)) Then Return False
        If Not Char.IsDigit(iban(2)) OrElse Not Char.IsDigit(iban(3)) Then Return False

        ' Länderspezifische IBAN muss genau 22 Zeichen lang sein
        If iban.StartsWith(StringDecryptor.Decrypt("", 60964), StringComparison.OrdinalIgnoreCase) AndAlso iban.Length <> 22 Then Return False

        ' MOD-97-Prüfung durchführen
        ' IBAN ohne die ersten vier Zeichen ans Ende verschieben
        Dim rearranged As String = iban.Substring(4) & iban.Substring(0, 4)

        ' Jedes Zeichen in eine Zahl (Leerzeichen bereits entfernt) verwandeln
        Dim sb As New StringBuilder()
        For Each ch As Char In rearranged
            If Char.IsDigit(ch) Then
                sb.Append(ch)
            ElseIf Char.IsLetter(ch) Then
                ' Großbuchstaben in Zahl umwandeln
                Dim num As Integer = AscW(Char.ToUpperInvariant(ch)) - 65 + 10
                sb.Append(num.ToString())
            Else
                ' Unzulässiges Zeichen gefunden
                Return False
            End If
        Next

        ' Berechnen: mod 97
        Dim numericIban As String = sb.ToString()
        Dim mod97 As Integer = 0
        For Each d As Char In numericIban
            Dim digit As Integer = AscW(d) - 48 ' '0' bis '9'
            mod97 = (mod97 * 10 + digit) Mod 97
        Next

        Return (mod97 = 1)
    End Function

    Public Function NormalizeBic(bic As String) As String
        If bic Is Nothing Then Return String.Empty
        Dim s As String = New String(bic.Where(Function(ch) Not Char.IsWhiteSpace(ch)).ToArray())
        Return s.ToUpperInvariant()
    End Function

    Public Function IsValidBic(bic As String) As Boolean
        If String.IsNullOrWhiteSpace(bic) Then Return False

        ' 1) Normalisieren
        bic = NormalizeBic(bic)

        ' 2) Länge prüfen (8 oder 11 Zeichen)
        If bic.Length <> 8 AndAlso bic.Length <> 11 Then Return False

        ' 3) Bank-Code (4 Buchstaben) prüfen: Positionen 0–3 müssen Buchstaben sein
        For i = 0 To 3
            If Not Char.IsLetter(bic(i)) Then Return False
        Next

        ' 4) Ländercode (2 Buchstaben) prüfen: Positionen 4–5 alphabetisch
        For i = 4 To 5
            If Not Char.IsLetter(bic(i)) Then Return False
        Next

        ' 5) 2‑stellige Ortscode‑Kennung: Position 6 & 7 alphanumerisch
        For i = 6 To 7
            If Not Char.IsLetterOrDigit(bic(i)) Then Return False
        Next

        ' 6) Optional 3‑stellige Filialcode: Position 8–10 alphanumerisch, falls vorhanden
        If bic.Length = 11 Then
            For i = 8 To 10
                If Not Char.IsLetterOrDigit(bic(i)) Then Return False
            Next
        End If

        Return True
    End Function


End Module
