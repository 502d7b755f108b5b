''' <summary>
''' Akten und Sachbearbeiter der SELVOLIO-Datenbank, wie sie der SelvoLioCacheService lädt und hält.
''' </summary>
Public Class SelvoLioCacheData
    ''' <summary>
    ''' Both lists start empty, so code can iterate them before anything is loaded without a null
    ''' check.
    ''' </summary>
    Public Property Akten As List(Of SelvoLioAkte) = New List(Of SelvoLioAkte)()
    Public Property Sachbearbeiter As List(Of SelvoLioSachbearbeiter) = New List(Of SelvoLioSachbearbeiter)()
    ''' <summary>
    ''' A plain Date, so until it is set it holds Date.MinValue.
    ''' </summary>
    Public Property LetzteAktualisierung As Date
End Class

''' <summary>Eine Akte (Zeile aus VBAKTEN/BEAKTE).</summary>
Public Class SelvoLioAkte
    Public Property GUIDAkte As String
    Public Property Aktennummer As String
    Public Property Kurzbezeichnung As String
    Public Property Bezeichnung As String
    ''' <summary>
    ''' Nullable, so the date can be Nothing; ArchiviertAm works the same way.
    ''' </summary>
    Public Property AnlageDatum As Date?
    Public Property SachbearbeiterKuerzel As String
    ''' <summary>
    ''' Holds an object beside the SachbearbeiterKuerzel string, and nothing in this class keeps the
    ''' two in step.
    ''' </summary>
    Public Property Sachbearbeiter As SelvoLioSachbearbeiter
    Public Property Aktenkennzeichen As String
    Public Property Bemerkung As String
    Public Property Jahrgang As String
    Public Property Mandant As String
    Public Property ArchiviertAm As Date?
End Class

''' <summary>Ein Sachbearbeiter (Kürzel aus AKTEN.SBKurzel).</summary>
Public Class SelvoLioSachbearbeiter
    Public Property Id As Integer
    Public Property Kuerzel As String
    Public Property Name As String
    Public Property Vorname As String
    Public Property AnzeigeName As String
    ''' <summary>
    ''' Boolean?, so it has three states: True, False, or Nothing when not set.
    ''' </summary>
    Public Property Aktiv As Boolean?
End Class
