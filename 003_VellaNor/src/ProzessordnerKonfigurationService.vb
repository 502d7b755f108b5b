' Resolves per-folder settings from a JSON configuration file. The constructor and Reload both
' read the file through LoadConfig and store the result in _config. Every public lookup starts
' from GetEintrag, which finds an entry by folder name. GetTyp adds a normalized, non-empty type.
' The two path methods return the entry's trimmed path or, if none is configured, a default built
' from global settings. Each failure is logged as an error and then thrown, so callers get an
' exception rather than Nothing.
Imports System.IO
Imports Newtonsoft.Json

Public Class ProzessordnerKonfigurationService
    Private ReadOnly _configFilePath As String
    ''' <summary>
    ''' Replaced as a whole by Reload. It is set only from a successful LoadConfig, which either
    ''' returns a result or throws.
    ''' </summary>
    Private _config As ProzessordnerKonfiguration

    Public Sub New(configFilePath As String)
        _configFilePath = configFilePath
        ' A missing, empty or unparsable file makes the constructor throw, so no instance exists
        ' without loaded configuration.
        _config = LoadConfig()
    End Sub

    Public Function GetEintrag(ordnerName As String) As ProzessordnerEintrag
        If String.IsNullOrWhiteSpace(ordnerName) Then
            Throw New ArgumentException("Ordnername darf nicht leer sein.", NameOf(ordnerName))
        End If

        ' The match is ordinal and case-insensitive, so "Eingang" finds an entry stored as
        ' "EINGANG". If names are duplicated, the first entry in file order wins.
        Dim eintrag = _config.Ordner.FirstOrDefault(Function(x) String.Equals(x.OrdnerName, ordnerName, StringComparison.OrdinalIgnoreCase))
        If eintrag Is Nothing Then
            WorkingLogger.LogError("ProzessordnerKonfigurationService: Kein Eintrag fuer Ordnername '" & ordnerName & "' gefunden.")
            Throw New Exception("Kein Prozessordner-Eintrag gefunden fuer Ordnername: " & ordnerName)
        End If

        WorkingLogger.LogDebug("ProzessordnerKonfigurationService: Eintrag gefunden fuer '" & ordnerName & "', Typ='" & eintrag.Typ & "', SerializedPfad='" & If(eintrag.SerializedDocumentTemplatePfad, String.Empty) & "', BasisPfad='" & If(eintrag.SelvoLioTemplateXmlPfad, String.Empty) & "'.")
        Return eintrag
    End Function

    Public Function GetTyp(ordnerName As String) As String
        Dim eintrag = GetEintrag(ordnerName)
        ' Callers get the normalized value, never the raw Typ text from the file, and
        ' GetBasisXmlPfad's Select Case compares against it.
        Dim normalizedTyp = ProzessordnerTypen.Normalize(eintrag.Typ)

        If String.IsNullOrWhiteSpace(normalizedTyp) Then
            WorkingLogger.LogError("ProzessordnerKonfigurationService: Ungueltiger Typ fuer Ordnername '" & ordnerName & "': '" & If(eintrag.Typ, String.Empty) & "'.")
            Throw New Exception("Ungueltiger oder leerer Typ fuer Ordnername: " & ordnerName)
        End If

        WorkingLogger.LogDebug("ProzessordnerKonfigurationService: Typ fuer Ordnername '" & ordnerName & "' ermittelt: '" & normalizedTyp & "'.")
        Return normalizedTyp
    End Function

    Public Function GetSerializedTemplatePfad(ordnerName As String) As String
        Dim eintrag = GetEintrag(ordnerName)

        Dim resultPath As String
        ' A whitespace-only value counts as unset and falls back to the default. A set value is
        ' trimmed, so "  C:\t.xml " becomes "C:\t.xml".
        If Not String.IsNullOrWhiteSpace(eintrag.SerializedDocumentTemplatePfad) Then
            resultPath = eintrag.SerializedDocumentTemplatePfad.Trim()
        Else
            resultPath = Path.Combine(GlobalSettings.IPA_RA_TemplateXmlOrdner, GlobalSettings.IPA_RA_SerializedDocumentTemplate)
        End If

        WorkingLogger.LogDebug("ProzessordnerKonfigurationService: SerializedDocumentTemplate-Pfad für '" & ordnerName & "' ist '" & resultPath & "'.")
        Return resultPath
    End Function

    Public Function GetBasisXmlPfad(ordnerName As String) As String
        Dim eintrag = GetEintrag(ordnerName)

        Dim resultPath As String
        If Not String.IsNullOrWhiteSpace(eintrag.SelvoLioTemplateXmlPfad) Then
            resultPath = eintrag.SelvoLioTemplateXmlPfad.Trim()
        Else
            ' Only reached when no explicit path is configured. GetTyp repeats the entry lookup
            ' and throws first if the type normalizes to empty.
            Dim typ = GetTyp(ordnerName)
            ' Compares the normalized type against three fixed names. Any other non-empty type
            ' ends in the exception below.
            Select Case typ
                Case "AuswertungPVV"
                    resultPath = Path.Combine(GlobalSettings.IPA_RA_TemplateXmlOrdner, "SELVOLIO_AuswertungPVV.xml")
                Case "Anforderung"
                    resultPath = Path.Combine(GlobalSettings.IPA_RA_TemplateXmlOrdner, "SELVOLIO_Anforderung.xml")
                Case "Mandant"
                    resultPath = Path.Combine(GlobalSettings.IPA_RA_TemplateXmlOrdner, "SELVOLIO_Mandant.xml")
                Case Else
                    WorkingLogger.LogError("ProzessordnerKonfigurationService: Kein BasisXml-Pfad fuer Ordnername '" & ordnerName & "' moeglich.")
                    Throw New Exception("Kein BasisXml-Pfad fuer den Typ ermittelbar.")
            End Select
        End If

        WorkingLogger.LogDebug("ProzessordnerKonfigurationService: BasisXml-Pfad für '" & ordnerName & "' ist '" & resultPath & "'.")
        Return resultPath
    End Function

    Public Sub Reload()
        ' If LoadConfig throws, this assignment is skipped and the previous configuration stays in
        ' use.
        _config = LoadConfig()
        WorkingLogger.LogDebug("ProzessordnerKonfigurationService: Konfiguration neu geladen aus '" & _configFilePath & "'.")
    End Sub

    Private Function LoadConfig() As ProzessordnerKonfiguration
        If String.IsNullOrWhiteSpace(_configFilePath) Then
            WorkingLogger.LogError("ProzessordnerKonfigurationService: Konfigurationsdatei nicht angegeben.")
            Throw New Exception("Pfad zur Prozessordner-Konfiguration ist nicht gesetzt.")
        End If

        If Not File.Exists(_configFilePath) Then
            WorkingLogger.LogError("ProzessordnerKonfigurationService: Konfigurationsdatei nicht gefunden unter: " & _configFilePath)
            Throw New FileNotFoundException("Prozessordner-Konfigurationsdatei nicht gefunden.", _configFilePath)
        End If

        Dim json = File.ReadAllText(_configFilePath)
        ' Empty or whitespace-only content is caught here, before deserialization, so it gets its
        ' own message.
        If String.IsNullOrWhiteSpace(json) Then
            WorkingLogger.LogError("ProzessordnerKonfigurationService: Konfigurationsdatei ist leer: " & _configFilePath)
            Throw New Exception("FEHLER: Die Prozessordner-Konfigurationsdatei ist leer: " & _configFilePath)
        End If

        Dim result = JsonConvert.DeserializeObject(Of ProzessordnerKonfiguration)(json)
        ' DeserializeObject returns Nothing for content such as the JSON literal null. Malformed
        ' JSON instead raises a Newtonsoft exception, which passes through without being logged
        ' here.
        If result Is Nothing Then
            WorkingLogger.LogError("ProzessordnerKonfigurationService: Konfigurationsdatei konnte nicht deserialisiert werden: " & _configFilePath)
            Throw New Exception("FEHLER: Die Prozessordner-Konfigurationsdatei konnte nicht gelesen werden: " & _configFilePath)
        End If

        ' A file without an Ordner list gets an empty list, so lookups end in GetEintrag's "not
        ' found" error rather than a null reference.
        If result.Ordner Is Nothing Then
            result.Ordner = New List(Of ProzessordnerEintrag)()
        End If

        WorkingLogger.LogDebug("ProzessordnerKonfigurationService: Konfigurationsdatei erfolgreich geladen: " & _configFilePath & ", Anzahl Eintraege: " & result.Ordner.Count.ToString())
        Return result
    End Function

End Class
