' Builds a SerializedDocumentData for one file from a template chosen by the E-Fach folder's
' configured document type. Build first fills in the text, extension and type, then looks for a
' matching Akte in the text. If one is found, it takes that Akte's number and its
' SachbearbeiterKuerzel. Finally it replaces placeholders in every readable and writable public
' string property except ExtractedText. These include file names, yyyyMMdd dates, a GUID, paths
' under the RA_Folder_Posteingang setting and a Postfachnummer.
Imports System.IO
Imports System.Linq.Expressions
Imports System.Reflection

Public Class SerializedDocumentBuilder
    Private ReadOnly _templateProvider As SerializedDocumentTemplateProvider
    Private ReadOnly _documentType As String

    ''' <summary>
    ''' The type and template provider are resolved once here, so every Build on this instance uses
    ''' the same document type and template.
    ''' </summary>
    Public Sub New(efachOrdner As String)
        Dim konfigurationsService As New ProzessordnerKonfigurationService(GlobalSettings.ProzessordnerKonfigurationFile)

        _documentType = konfigurationsService.GetTyp(efachOrdner)
        WorkingLogger.LogDebug("SerializedDocumentBuilder: E-Fach-Ordner '" & efachOrdner & "' -> Dokumenttyp '" & _documentType & "'.")
        _templateProvider = New SerializedDocumentTemplateProvider(efachOrdner, _documentType)
    End Sub

    Public Function Build(fi As FileInfo, extractedText As String) As SerializedDocumentData
        If fi Is Nothing Then
            Throw New ArgumentNullException(NameOf(fi))
        End If

        WorkingLogger.LogDebug("SerializedDocumentBuilder: Starte Build für Datei '" & fi.FullName & "' als Dokumenttyp '" & _documentType & "'.")
        Dim sd As SerializedDocumentData = _templateProvider.LoadTemplate()
        ' A null text becomes empty, so matching and later string work always get a string.
        sd.ExtractedText = If(extractedText, String.Empty)
        sd.SourceFileExtension = If(fi.Extension, String.Empty)
        sd.DocumentType = _documentType

        Dim bestMatch As SelvoLioAkte = AktenErkennungService.FindBestMatch(sd.ExtractedText)
        ' This stays empty when no Akte matches, and the empty value is still passed on for the
        ' Postfachnummer lookup.
        Dim fallbackSachbearbeiter As String = String.Empty

        If bestMatch IsNot Nothing Then
            sd.sAkte = bestMatch.Aktennummer
            fallbackSachbearbeiter = bestMatch.SachbearbeiterKuerzel

            WorkingLogger.LogDebug("Dokumentendatei '" & fi.FullName & "' erfolgreich zugeordnet. Aktennummer '" & sd.sAkte & "' übernommen.")

        Else
            WorkingLogger.LogDebug("Keine passende Akte für das Dokument '" & fi.FullName & "' übernommen.")
        End If

        ' This runs after sAkte, DocumentType and the extension are assigned, so placeholders
        ' inside those values are replaced too.
        ReplaceStringProperties(sd, fi, fallbackSachbearbeiter)
        WorkingLogger.LogDebug("SerializedDocumentBuilder: Erzeuge SerializedDocumentData - Datei: '" & fi.FullName & "', Typ: '" & sd.DocumentType & "', Endung: '" & sd.SourceFileExtension & "'.")

        Return sd
    End Function

    Private sub ReplaceStringProperties(sd As SerializedDocumentData, fi As FileInfo, sFallbackSachbearbeiter as String)
        Dim properties = GetType(SerializedDocumentData).GetProperties(BindingFlags.Instance Or BindingFlags.Public)

        For Each propInfo In properties
            If propInfo.PropertyType Is GetType(String) Then
                ' ExtractedText is skipped so that document text containing something like {UUID}
                ' is left exactly as read.
                If propInfo.CanRead AndAlso propInfo.CanWrite AndAlso Not String.Equals(propInfo.Name, "ExtractedText", StringComparison.OrdinalIgnoreCase) Then
                    Dim value As String = TryCast(propInfo.GetValue(sd, Nothing), String)

                    ' Null or whitespace values are left untouched.
                    If Not String.IsNullOrWhiteSpace(value) Then
                        Dim replaced As String = ReplacePlaceholdersInString(value, fi, sFallbackSachbearbeiter)

                        propInfo.SetValue(sd, replaced, Nothing)
                    End If
                End If
            End If
        Next

        WorkingLogger.LogDebug("Metadatenplatzhalter für Datei '" & fi.FullName & "' ersetzt.")
    End Sub
    
    Private Function ReplacePlaceholdersInString(value As String, fi As FileInfo, sFallbackSachbearbeiter As String
        ) As String
        Dim replaced As String = value
        ' The relative path is computed once per property value and reused for both relative-path
        ' placeholders.
        Dim relativesDokument As String = GetRelativePath(fi.FullName)

        ' {UUID} and {TIMESTAMP} are evaluated on each call, so two template properties that both
        ' contain {UUID} get different GUIDs.
        replaced = replaced.Replace("{FILE_PATH}", fi.FullName). _
            Replace("{FILE_NAME}", fi.Name). _
            Replace("{FILE_NAME_WITHOUT_EXT}", Path.GetFileNameWithoutExtension(fi.Name)). _
            Replace("{FILE_EXT}", fi.Extension). _
            Replace("{FILE_CREATED}", fi.CreationTime.ToString("yyyyMMdd")). _
            Replace("{FILE_MODIFIED}", fi.LastWriteTime.ToString("yyyyMMdd")). _
            Replace("{TIMESTAMP}", DateTime.Now.ToString("yyyyMMdd")). _
            Replace("{UUID}", Guid.NewGuid().ToString()). _
            Replace("{RELATIVER_PFAD}", relativesDokument). _
            Replace("{RELATIVER_PFAD_NORM}", relativesDokument). _
            Replace("{FULL_PATH}", CombineNormalizedPaths(GlobalSettings.RA_Folder_Posteingang, Hilfsfunktionen.GetProcessFolder(fi.FullName) & "\" & Path.GetFileName(fi.FullName)))

        ' The Postfachnummer lookup runs for every non-blank property, even when the value has no
        ' such placeholder.
        Dim postfachnummerEmpfänger As String = SachbearbeiterHelper.ErmittlePostfachnummer(sFallbackSachbearbeiter)
        Return replaced.Replace("{sPostfachnummerEmpfaenger}", postfachnummerEmpfänger)

    End Function

    ''' <summary>
    ''' The result for base "C:\In\" and "X\a.pdf" is "C:\In\X\a.pdf". If either side is blank, the
    ''' other is returned unchanged.
    ''' </summary>
    Private Function CombineNormalizedPaths(basisVerzeichnis As String, dateipfad As String) As String
        If String.IsNullOrWhiteSpace(basisVerzeichnis) Then
            Return dateipfad
        End If

        If String.IsNullOrWhiteSpace(dateipfad) Then
            Return basisVerzeichnis
        End If

        ' Path.Combine returns dateipfad alone when it is rooted.
        Return Path.Combine(basisVerzeichnis.TrimEnd("\"c), dateipfad)
    End Function

    ''' <summary>
    ''' The path is returned relative to RA_Folder_Posteingang. For base "C:\Post" and file
    ''' "C:\Post\A\b.pdf", the result is "A\b.pdf". A file outside the base, or a blank input, gives
    ''' an empty string.
    ''' </summary>
    Private Function GetRelativePath(dateiPfad As String) As String
        If String.IsNullOrWhiteSpace(dateiPfad) Then
            Return String.Empty
        End If

        Dim basisVerzeichnis = GlobalSettings.RA_Folder_Posteingang
        If String.IsNullOrWhiteSpace(basisVerzeichnis) Then
            Return String.Empty
        End If

        Dim vollständigerDateiPfad = Path.GetFullPath(dateiPfad)
        Dim vollständigesSyncVerzeichnis = Path.GetFullPath(basisVerzeichnis)

        ' The trailing separator stops "C:\Post2\x.pdf" from counting as inside "C:\Post".
        If Not vollständigesSyncVerzeichnis.EndsWith(Path.DirectorySeparatorChar) Then
            vollständigesSyncVerzeichnis += Path.DirectorySeparatorChar
        End If

        If Not vollständigerDateiPfad.StartsWith(vollständigesSyncVerzeichnis,
                                            StringComparison.OrdinalIgnoreCase) Then
            Return String.Empty
        End If

        Return vollständigerDateiPfad.Substring(vollständigesSyncVerzeichnis.Length)

    End Function

End Class
