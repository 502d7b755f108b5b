Imports System.IO

Public NotInheritable Class SachbearbeiterHelper
    Private Sub New()
        ' Statische Klasse - keine Instanzen
    End Sub


    ''' <summary>
    ''' Ermittelt die Postfachnummer eines Sachbearbeiters aus der BenutzerIniPfad-Datei
    ''' </summary>
    ''' <param name="sachbearbeiterKuerzel">Kürzel des Sachbearbeiters</param>
    ''' <returns>Postfachnummer als String oder leeren String</returns>
    Public Shared Function ErmittlePostfachnummer(sachbearbeiterKuerzel As String) As String
        Try
            If String.IsNullOrWhiteSpace(sachbearbeiterKuerzel) Then Return String.Empty
            If String.IsNullOrWhiteSpace(GlobalSettings.BenutzerIniPfad) Then Return String.Empty
            If Not File.Exists(GlobalSettings.BenutzerIniPfad) Then Return String.Empty

            Dim aktuelleSektion As String = String.Empty

            For Each zeile In File.ReadAllLines(GlobalSettings.BenutzerIniPfad)
                Dim s As String = zeile.Trim()

                ' Sektion erkennen: [X]
                If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                    aktuelleSektion = s.Trim("["c, "]"c)
                    Continue For
                End If

                ' Nur innerhalb von Sektion reagieren
                If aktuelleSektion = String.Empty Then Continue For

                If s.StartsWith("kuerzel=", StringComparison.OrdinalIgnoreCase) Then
                    Dim kuerzel As String = s.Substring("kuerzel=".Length).Trim()

                    If String.Equals(kuerzel, sachbearbeiterKuerzel.Trim(), StringComparison.OrdinalIgnoreCase) Then
                        ' Treffer: Aktuelle Sektion ist die Postfachnummer
                        Return aktuelleSektion
                    End If
                End If
            Next

            Return String.Empty


        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
