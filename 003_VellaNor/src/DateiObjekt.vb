''' <summary>
''' Holds one file's values as plain settable properties with no checks; strings left unset stay
''' Nothing and the size stays 0.
''' </summary>
Public Class DateiObjekt
    Public Property GesamterSpeicherpfad As String
    Public Property Dateiname As String
    Public Property Dateiendung As String
    Public Property Dateidatum As Date
    Public Property Dateigroesse As Long
    Public Property Dokumententext As String
    Public Property KIErgebnis As String


End Class
