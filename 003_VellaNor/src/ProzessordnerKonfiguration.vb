' Reads a JSON configuration file once, in the constructor, into a base folder, a message email
' address and a list of folder entries, each with a name, a type and a template path.
Imports System.IO
Imports Newtonsoft.Json

Public Class ProzessordnerKonfigurationLesen

    Private ReadOnly _dateiPfad As String
    Public Property Konfiguration As ProzessordnerKonfigurationDaten

    Sub New(dateiPfad As String)
        _dateiPfad = dateiPfad
        Load()
    End Sub

    ''' <summary>
    ''' A missing file or JSON that deserializes to Nothing yields defaults, while exceptions from
    ''' reading or parsing pass out of the constructor.
    ''' </summary>
    Private Sub Load()
        If Not File.Exists(_dateiPfad) Then
            Konfiguration = New ProzessordnerKonfigurationDaten()
            Return
        End If

        Dim json = File.ReadAllText(_dateiPfad)
        Konfiguration = JsonConvert.DeserializeObject(Of ProzessordnerKonfigurationDaten)(json)

        If Konfiguration Is Nothing Then
            Konfiguration = New ProzessordnerKonfigurationDaten()
        End If

        ' Nullwerte absichern
        If Konfiguration.Basisordner Is Nothing Then Konfiguration.Basisordner = ""
        If Konfiguration.EmailNachrichten Is Nothing Then Konfiguration.EmailNachrichten = ""
        ' A JSON null overrides the property initializers, so these checks let callers use every
        ' property without testing for Nothing.
        If Konfiguration.Ordner Is Nothing Then Konfiguration.Ordner = New List(Of OrdnerEintrag)()
    End Sub

End Class

Public Class ProzessordnerKonfigurationDaten
    Public Property Basisordner As String = ""
    Public Property EmailNachrichten As String = ""
    Public Property Ordner As List(Of OrdnerEintrag) = New List(Of OrdnerEintrag)()
End Class

Public Class OrdnerEintrag
    Public Property OrdnerName As String = ""
    Public Property Typ As String = ""
    Public Property SerializedDocumentTemplatePfad As String = ""
End Class
