Imports System.Text.RegularExpressions

Public Class EingabeTextUeberpruefungen

    ''' <summary>
    ''' Eingabe über ein angegebenes Regex 
    ''' </summary>
    ''' <param name="eingabe">string zur Überprüfung</param>
    ''' <param name="maxLenght">maximale Anzahl von string Zeichen in Eingabe. Ohne Eingabe wird max-Länge nicht überprüft</param>
    ''' <returns>true = Eingabe erfolgreich, false = nicht erfolgreich</returns>
    Public Shared Function Text0(eingabe As String,
                                ByVal pattern As String,
                           Optional ByVal maxLenght As Integer = -1) As Boolean
        ' ---------------------------------------------------------------
        Dim reg As String = pattern

        Dim ergebnis As Boolean = Regex.IsMatch(eingabe, reg)

        If maxLenght > 0 Then
            If eingabe.Length > maxLenght Then
                ergebnis = False
            End If
        End If

        Return ergebnis
    End Function

    ''' <summary>
    ''' Eingabe auf deutsche Umlaute und Sonderzeichen überprüfen
    ''' </summary>
    ''' <param name="eingabe">string zur überprüfung</param>
    ''' <param name="maxLenght">maximale Anzahl von string Zeichen in Eingabe. Ohne Eingabe wird max-Länge nicht überprüft</param>
    ''' <returns>true = Eingabe erfolgreich, false = nicht erfolgreich</returns>
    Public Shared Function Text1(eingabe As String,
                           Optional ByVal maxLenght As Integer = -1) As Boolean
        'erlaubt a-z, A-Z, 0-9, Sonderzeichen: ÄÖÜäöüßáàéèíìóòúùñÑñÑ' , ' ", + (), =, /, \, !, ?, %, &, *, /, :, _, -, Leerzeichen 
        'und alle Zeilenumbruchzeichen 
        Dim reg As String = "^[a-zA-Z0-9ÄäÖöÜüßáàéèíìóòúùñÑñÑ\-\s_\/&*$%!?\;:,.]+$"
        Dim ergebnis As Boolean = Regex.IsMatch(eingabe, reg)

        If maxLenght > 0 Then
            If eingabe.Length > maxLenght Then
                ergebnis = False
            End If
        End If

        Return ergebnis
    End Function
    ''' <summary>
    ''' Eingabe auf Umlaute und Sonderzeichen 
    ''' für irische Orte und Straßen-Namen überprüfen
    ''' </summary>
    ''' <param name="eingabe">string zur überprüfung</param>
    ''' <param name="maxLenght">maximale Anzahl von string Zeichen in Eingabe. Ohne Eingabe wird max-Länge nicht überprüft</param>
    ''' <returns>true = Eingabe erfolgreich, false = nicht erfolgreich</returns>
    Public Shared Function Text2(eingabe As String,
                           Optional ByVal maxLenght As Integer = -1) As Boolean
        'erlaubt a-z, A-Z, 0-9, Sonderzeichen: ÄÖÜäöüßáàéèíìóòúùñÑñÑ' , ' ", + (), =, /, \, !, ?, %, &, *, /, :, _, -, Leerzeichen 
        'und alle Zeilenumbruchzeichen
        Dim reg As String = "^[a-zA-Z0-9ÄäÖöÜüßáàéèíìóòúùñÑñÑ\-\s_\/&*$%!?\;:,.]+$"

        Dim ergebnis As Boolean = Regex.IsMatch(eingabe, reg)

        If maxLenght > 0 Then
            If eingabe.Length > maxLenght Then
                ergebnis = False
            End If
        End If

        Return ergebnis
    End Function
    ''' <summary>
    ''' Eingabe auf Umlaute und Sonderzeichen 
    ''' für nicht-irische Orte und Straßen-Namen überprüfen
    ''' </summary>
    ''' <param name="eingabe">string zur überprüfung</param>
    ''' <param name="maxLenght">maximale Anzahl von string Zeichen in Eingabe. Ohne Eingabe wird max-Länge nicht überprüft</param>
    ''' <returns>true = Eingabe erfolgreich, false = nicht erfolgreich</returns>
    Public Shared Function Text3(eingabe As String,
                           Optional ByVal maxLenght As Integer = -1) As Boolean
        'erlaubt a-z, A-Z, 0-9, Sonderzeichen: ÄÖÜäöüßáàéèíìóòúùñÑñÑ' , ' ", + (), =, /, \, !, ?, %, &, *, /, :, _, -, Leerzeichen 
        'und alle Zeilenumbruchzeichen
        Dim reg As String = "^[a-zA-Z0-9ÄäÖöÜüßáàéèíìóòúùñÑñÑ\-\s_\/+()=/\\&*$%!?\;:,.']+$"
        Dim ergebnis As Boolean = Regex.IsMatch(eingabe, reg)

        If maxLenght > 0 Then
            If eingabe.Length > maxLenght Then
                ergebnis = False
            End If
        End If

        Return ergebnis
    End Function

End Class
