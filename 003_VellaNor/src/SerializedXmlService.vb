Imports ipa_api
Imports System.IO
Imports System.Xml

''' <summary>
''' Service zur Serialisierung einer Fachdomänen-Datei in eine Basis-XML-Datei.
''' </summary>
''' <remarks>
''' Übernimmt Eingaben aus dem Posteingang, lädt die Basis-XML-Datei des zugeordneten Prozessordners,
''' speichert die Ausgabe als "*.ipa.xml" und
''' befüllt die SerializedDocumentData mit dem erzeugten Pfad.
''' </remarks>
Public Class SerializedXmlService

    ''' <summary>
    ''' Mapper zum Kopieren der Daten in das Basis-XML.
    ''' </summary>
    Private ReadOnly _mapper As XmlTemplateFieldMapper


    ''' <summary>
    ''' Initialisiert eine neue Instanz des <see cref="SerializedXmlService"/>
    ''' und erstellt den benötigten <see cref="XmlTemplateFieldMapper"/>.
    ''' </summary>
    Public Sub New()
        _mapper = New XmlTemplateFieldMapper()
    End Sub


    ''' <summary>
    ''' Erstellt die serialisierte XML‑Datei (Basis‑XML gefüllt mit Metadaten).
    ''' </summary>
    ''' <param name="data">Serialisierungsdaten (Ausgangspfad, Fachdomäne, Basis‑XML, Metadaten).</param>
    ''' <param name="outputPath">Vollständiger Pfad der Fachdomänen‑Datei (Posteingang).</param>
    ''' <returns>Pfad zur erstellten *.ipa.xml-Datei.</returns>
    ''' <exception cref="ArgumentNullException">Wenn data null ist.</exception>
    ''' <exception cref="ArgumentException">Wenn outputPath leer ist.</exception>
    ''' <exception cref="FileNotFoundException">Wenn die Basis‑XML‑Vorlage nicht existiert.</exception>
    ''' <exception cref="Exception">Bei Ungültigkeit der erzeugten Datei oder sonstigen Zugriffsfehlern.</exception>
    Public Function CreateSerializedFile(ByVal data As SerializedDocumentData, ByVal outputPath As String) As String
        If data Is Nothing Then
            Throw New ArgumentNullException(NameOf(data))
        End If

        If String.IsNullOrWhiteSpace(outputPath) Then
            Throw New ArgumentException("Pfad une    xml: muss angegeben werden.", NameOf(outputPath))
        End If

        '<--GET SUBFOLDER-->
        '12.08.2025 - Get-Methode für Subfolder (ProcessingPath)
        Dim processingPath As String = GetSubfolder(outputPath, GlobalSettings.RA_Folder_Posteingang)
        Dim konfigurationService As New ProzessordnerKonfigurationService(GlobalSettings.ProzessordnerKonfigurationFile)
        Dim sourcePath As String = konfigurationService.GetBasisXmlPfad(processingPath)
        WorkingLogger.LogDebug("Start xml-serialized. InputFile: " & outputPath & " | Subfolder: " & processingPath & " | templates(xml) source base path: " & sourcePath & "| Type: " & If(data.DocumentType, String.Empty) & ".")

        '11.08.2025 - Basis-XML existiert?
        If Not IO.File.Exists(sourcePath) Then
            WorkingLogger.LogError("Xml-template couldn't find: " & sourcePath)
            Throw New FileNotFoundException("Xml-template(unserialized) couldn't find: ", sourcePath)
        End If

        '<--CREATE SERIALIZD FILE-->
        '11.08.2025 - Serialisierten Dateipfad berechnen
        Dim serializedPath As String = GetNormalizedFullPath(outputPath)

        '12.08.2025 - Zielverzeichnis validieren und erstellen
        Dim targetDirectory As String = Path.GetDirectoryName(serializedPath)
        If String.IsNullOrWhiteSpace(targetDirectory) Then
            WorkingLogger.LogError("Destination directory path invalid: " & serializedPath)
            Throw New Exception("Destination directory path invalid: " & serializedPath)
        End If
        Directory.CreateDirectory(targetDirectory)

        ValidateSerializedOutput(serializedPath)

        '12.08.2025 - Temporäre Datei im Zielverzeichnis: Dateiname + GUID
        Dim tempFileName As String = Path.Combine(targetDirectory, Path.GetFileName(serializedPath) & ".tmp." & Guid.NewGuid().ToString("N"))

        ' XML-Lesen, Mapping und Schreiben in Datei
        Try
            ' Quelle: Basis-XML laden
            Dim bXml As New XmlDocument()
            bXml.PreserveWhitespace = True
            bXml.Load(sourcePath)

            '<--MAPPING/ROOT TO CLASS-->

            ' Datenübernahme: SerializedDocumentData → Basis-XML (auf XmlDocument)
            _mapper.MapToXml(bXml, data)

            Dim xmlWriterSettings As New XmlWriterSettings With {
                .Encoding = New System.Text.UTF8Encoding(False),
                .Indent = True
            }

            ' Speichern von Datei unter temporäre Namen
            Using bWriter As XmlWriter = XmlWriter.Create(tempFileName, xmlWriterSettings)
                bXml.Save(bWriter)
            End Using

            '12.08.2025 - Vorhandene Zieldatei durch temporäre Datei ersetzen
            If File.Exists(serializedPath) Then File.Delete(serializedPath)
            File.Move(tempFileName, serializedPath)

            '12.08.2025 - Ergebnis-Pfad in Verarbeitungsdaten setzen
            data.SerializedFilePath = serializedPath
            WorkingLogger.LogDebug("xml-serialized file: " & serializedPath & " | Created file root: " & bXml.DocumentElement.Name & ".")
            Return serializedPath

        Catch ex As Exception
            Try
                If File.Exists(tempFileName) Then File.Delete(tempFileName)
            Catch deleteEx As Exception
                WorkingLogger.LogNormal("SerializedDocumentData Temp-file will be deleted. Could NOT delete the file: " & tempFileName & " " & deleteEx.Message)
            End Try
            WorkingLogger.LogError("Unserialisiertes Template isn't serialized or didn't save thru as: " & serializedPath & ", error: " & ex.ToString() & ".")
            Throw New Exception("Datei mit serialisiertem Template konnte nicht erfolgreich und verwendbar erstellt werden: " & serializedPath & ". " & ex.Message, ex)
        End Try
    End Function

#Region "Supporting"


    Public Function GetSubfolder(ByVal fullPath As String, ByVal raFolderPosteingang As String) As String
        If String.IsNullOrEmpty(fullPath) OrElse String.IsNullOrEmpty(raFolderPosteingang) Then
            Return String.Empty
        End If
        '13.08.2025 - Falls kein abschließender Backslash, ergänzen
        If Not raFolderPosteingang.EndsWith(Path.DirectorySeparatorChar) Then
            raFolderPosteingang &= Path.DirectorySeparatorChar
        End If

        '13.08.2025 - Muss mit RA-Eingangsordner beginnen
        If Not fullPath.StartsWith(raFolderPosteingang, StringComparison.OrdinalIgnoreCase) Then
            Return String.Empty
        End If

        '13.08.2025 - Nur den Unterordner-Teil erfassen
        Dim relativePath As String = fullPath.Substring(raFolderPosteingang.Length)
        Dim parts() As String = relativePath.Split(Path.DirectorySeparatorChar)

        ' Der erste Teil ist der Unterordner
        If parts.Length > 0 Then
            Return parts(0)
        End If
        Return String.Empty
    End Function


    ''' <summary>
    ''' Liefert den RA-Posteingang-relativen Pfad ab dem Unterordner.
    ''' Extrahiert den Pfad ab dem Unterordner unterhalb des in <see cref="GlobalSettings.RA_Folder_Posteingang"/>
    ''' konfigurierten Posteingangsordners.
    ''' </summary>
    ''' <param name="fullPath">Vollständiger Pfad der Quelldatei.</param>
    ''' <returns>Relativer Pfad nach Abschneiden des Posteingangspräfixes.</returns>
    Public Function GetPfadNachPosteingangOrdner(ByVal fullPath As String) As String
        If String.IsNullOrWhiteSpace(fullPath) Then Return String.Empty

        Dim raFolderPosteingang As String = GlobalSettings.RA_Folder_Posteingang
        If String.IsNullOrWhiteSpace(raFolderPosteingang) Then Return String.Empty

        Try
            Dim normalizedFullPath As String = GetNormalizedFullPath(fullPath)
            Dim normalizedReceiptsFolder As String = GetNormalizedFullPath(raFolderPosteingang)

            If Not normalizedReceiptsFolder.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
                normalizedReceiptsFolder &= IO.Path.DirectorySeparatorChar
            End If

            If Not normalizedFullPath.StartsWith(normalizedReceiptsFolder, StringComparison.OrdinalIgnoreCase) Then
                Return String.Empty
            End If

            Return normalizedFullPath.Substring(normalizedReceiptsFolder.Length)
        Catch
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Validiert den Zielpfad der serialisierten Datei.
    ''' Der Pfad muss nicht leer sein und mit *.ipa.xml enden.
    ''' </summary>
    ''' <param name="serializedPath">Pfad zur serialisierten Zieldatei.</param>
    Private Sub ValidateSerializedOutput(ByVal serializedPath As String)
        Dim serializedFileName As String = Path.GetFileName(serializedPath)

        If String.IsNullOrWhiteSpace(serializedFileName) Then
            WorkingLogger.LogError("RA Posteingang Serialized file name not be empty: " & serializedPath)
            Throw New Exception("Serialized file name not be empty: " & serializedPath)
        End If

        If Not serializedFileName.EndsWith(".ipa.xml", StringComparison.OrdinalIgnoreCase) Then
            WorkingLogger.LogError("RA Posteingang Serialized file couldn't to save as _ipa.xml " & serializedPath)
            Throw New Exception("Serialized file does not save in the _ipa.xml format: " & serializedPath)
        End If
    End Sub

    ''' <summary>
    ''' Liefert einen absoluten, normalisierten Pfad.
    ''' Fällt auf einen getrimmten Originalpfad zurück, wenn die Normalisierung fehlschlägt.
    ''' </summary>
    ''' <param name="path">Pfad der normalisiert werden soll.</param>
    ''' <returns>Normalisierter vollständiger Pfad oder getrimmter Fallback.</returns>
    Private Function GetNormalizedFullPath(ByVal path As String) As String
        If String.IsNullOrWhiteSpace(path) Then
            Return String.Empty
        End If
        Try
            Return IO.Path.GetFullPath(path).Trim()
        Catch
            Return path.Trim()
        End Try
    End Function

#End Region


End Class
