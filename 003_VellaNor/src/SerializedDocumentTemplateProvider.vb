' Resolves a template file and a base XML file for one folder through
' ProzessordnerKonfigurationService, and validates the template against the base XML before
' returning its content. The constructor sets every field, writes a built-in default template if
' no file exists at the resolved path, and then validates the file. LoadTemplate validates again,
' deserializes the JSON into SerializedDocumentData and stamps the normalized document type onto
' the result. All validation and loading failures surface as exceptions whose text is only the
' template path; the details go to WorkingLogger.
Imports Newtonsoft.Json

''' <summary>
''' Lädt und validiert serialisierte Dokumentvorlagen.
''' </summary>
Public Class SerializedDocumentTemplateProvider

    ''' <summary>
    ''' Resolved once from the configuration for the given folder. The existence check, the
    ''' validator and LoadTemplate all read this path, and TemplatePath exposes it.
    ''' </summary>
    Private ReadOnly _templatePath As String
    Private ReadOnly _validator As SerializedDocumentTemplateValidator
    ''' <summary>
    ''' Normalized value that picks the default template content and overwrites DocumentType on
    ''' every loaded template.
    ''' </summary>
    Private ReadOnly _documentType As String
    ''' <summary>
    ''' Passed to the validator as the reference file for the template; it is never read directly
    ''' here.
    ''' </summary>
    Private ReadOnly _basisXmlPath As String

    ''' <summary>
    ''' All four fields are assigned before EnsureTemplateFileExists and ValidateTemplate run,
    ''' because both read them. Construction can therefore write a file to disk, and it throws if
    ''' the template is invalid, so an instance only exists after one successful validation.
    ''' </summary>
    Public Sub New(ByVal efachOrdner As String, ByVal documentType As String)
        Dim konfigurationService As New ProzessordnerKonfigurationService(GlobalSettings.ProzessordnerKonfigurationFile)
        ' Normalized before anything else uses it, so the Select Case in
        ' BuildDefaultTemplateContent, the log lines and the loaded data all see the same value.
        _documentType = ProzessordnerTypen.Normalize(documentType)
        _templatePath = konfigurationService.GetSerializedTemplatePfad(efachOrdner)
        _basisXmlPath = konfigurationService.GetBasisXmlPfad(efachOrdner)
        WorkingLogger.LogDebug("SerializedDocumentTemplateProvider: Template-Pfad für Ordner " + efachOrdner + " und Dokumenttyp " + _documentType + ": " + _templatePath + ", Basis-XML: " + _basisXmlPath + ".")
        _validator = New SerializedDocumentTemplateValidator()

        ' Runs before validation so that a missing file has default content when the validator
        ' opens it. If the steps were swapped, a first run would validate a file that does not
        ' exist yet.
        EnsureTemplateFileExists()
        ValidateTemplate()
    End Sub

    ''' <summary>
    ''' Validates again on every call rather than relying on the constructor's check, so a file that
    ''' was edited after construction is rejected before it is deserialized.
    ''' </summary>
    Public Function LoadTemplate() As SerializedDocumentData
        ValidateTemplate()
        ' Malformed JSON makes Newtonsoft throw here before the null check is reached. Content
        ' that deserializes to Nothing, such as the JSON literal null, falls through to the check
        ' below.
        Dim templateData = JsonConvert.DeserializeObject(Of SerializedDocumentData)(System.IO.File.ReadAllText(_templatePath))

        If templateData Is Nothing Then
            WorkingLogger.LogError("SerializedDocumentTemplateProvider: Fehler beim Laden der Vorlage aus " + _templatePath)
            Throw New Exception("Fehler beim Laden der Vorlage aus " + _templatePath)
        End If

        ' Whatever DocumentType the file holds is replaced, so callers always get the type this
        ' provider was constructed with.
        templateData.DocumentType = _documentType
        WorkingLogger.LogDebug("SerializedDocumentTemplateProvider: Vorlage für " + _documentType + " aus " + _templatePath + " erfolgreich geladen.")
        Return templateData
    End Function

    ''' <summary>
    ''' Warnings are logged on every run, even for a valid template. Errors are logged only when the
    ''' result is invalid, and then an exception is thrown.
    ''' </summary>
    Private Sub ValidateTemplate()
        WorkingLogger.LogDebug("SerializedDocumentTemplateProvider: Starte Validierung für Vorlage " + _templatePath + " mit Basis-XML " + _basisXmlPath + " und Dokumenttyp " + _documentType + ".")
        Dim validationResult = _validator.ValidateTemplateFile(_templatePath, _basisXmlPath)

        For Each warning In validationResult.Warnings
            WorkingLogger.LogNormal("SerializedDocumentTemplateProvider: Validierungshinweis: " + warning)
        Next

        ' Validity is taken from IsValid alone, not from whether Errors is empty. The exception
        ' message carries only the path, so the individual errors can be found only in the error
        ' log.
        If Not validationResult.IsValid Then
            For Each errorMessage In validationResult.Errors
                WorkingLogger.LogError("SerializedDocumentTemplateProvider: Validierungsfehler: " + errorMessage)
            Next
            Throw New Exception("Vorlage ungültig: " + _templatePath)
        End If

        WorkingLogger.LogDebug("SerializedDocumentTemplateProvider: Validierung erfolgreich abgeschlossen für Vorlage " + _templatePath + ".")
    End Sub

    ''' <summary>
    ''' Never overwrites an existing file; the file only has to exist. Its content is checked later
    ''' by ValidateTemplate.
    ''' </summary>
    Private Sub EnsureTemplateFileExists()
        If System.IO.File.Exists(_templatePath) Then
            WorkingLogger.LogDebug("SerializedDocumentTemplateProvider: Vorlage existiert bereits: " + _templatePath + ".")
            Exit Sub
        End If

        ' The content is built before any directory is created, so an exception from
        ' BuildDefaultTemplateContent leaves the file system unchanged.
        Dim defaultTemplate As String = BuildDefaultTemplateContent(_documentType)
        Dim templateFolder As String = System.IO.Path.GetDirectoryName(_templatePath)

        ' GetDirectoryName returns an empty string for a bare file name and Nothing for a root
        ' path. In those cases no directory is created and the file is written relative to the
        ' current directory or the root.
        If Not String.IsNullOrWhiteSpace(templateFolder) Then
            System.IO.Directory.CreateDirectory(templateFolder)
        End If

        System.IO.File.WriteAllText(_templatePath, defaultTemplate)
        WorkingLogger.LogDebug("SerializedDocumentTemplateProvider: Default-Vorlage für " + _documentType + " angelegt: " + _templatePath + ".")
    End Sub

    ''' <summary>
    ''' Each branch joins a fixed sequence of ResourceStrings values with Environment.NewLine, so
    ''' line endings follow the platform. The first two cases are matched against the normalized
    ''' document type, and any other type falls to Case Else.
    ''' </summary>
    Private Function BuildDefaultTemplateContent(ByVal documentType As String) As String
        ' The Case expressions are ResourceStrings calls, evaluated in order until one matches the
        ' normalized type.
        Select Case documentType
            Case ResourceStrings.Decrypt("", 58651)
                ' Joins 48 values. It shares its first and last value with both other branches.
                Return String.Join(Environment.NewLine,
                    ResourceStrings.Decrypt("", 62577), ResourceStrings.Decrypt("", 62504), ResourceStrings.Decrypt("", 58739), ResourceStrings.Decrypt("", 63594),
                    ResourceStrings.Decrypt("", 58399), ResourceStrings.Decrypt("", 61926), ResourceStrings.Decrypt("", 58342), ResourceStrings.Decrypt("", 60156),
                    ResourceStrings.Decrypt("", 61376), ResourceStrings.Decrypt("", 58208), ResourceStrings.Decrypt("", 58926), ResourceStrings.Decrypt("", 58807),
                    ResourceStrings.Decrypt("", 61364), ResourceStrings.Decrypt("", 63002), ResourceStrings.Decrypt("", 58176), ResourceStrings.Decrypt("", 58624),
                    ResourceStrings.Decrypt("", 61102), ResourceStrings.Decrypt("", 60211), ResourceStrings.Decrypt("", 59934), ResourceStrings.Decrypt("", 63709),
                    ResourceStrings.Decrypt("", 59275), ResourceStrings.Decrypt("", 62127), ResourceStrings.Decrypt("", 60882), ResourceStrings.Decrypt("", 62193),
                    ResourceStrings.Decrypt("", 60215), ResourceStrings.Decrypt("", 60770), ResourceStrings.Decrypt("", 61015), ResourceStrings.Decrypt("", 58407),
                    ResourceStrings.Decrypt("", 58283), ResourceStrings.Decrypt("", 58566), ResourceStrings.Decrypt("", 60226), ResourceStrings.Decrypt("", 59493),
                    ResourceStrings.Decrypt("", 62072), ResourceStrings.Decrypt("", 59091), ResourceStrings.Decrypt("", 59818), ResourceStrings.Decrypt("", 62303),
                    ResourceStrings.Decrypt("", 61490), ResourceStrings.Decrypt("", 60366), ResourceStrings.Decrypt("", 59570), ResourceStrings.Decrypt("", 63181),
                    ResourceStrings.Decrypt("", 58936), ResourceStrings.Decrypt("", 60997), ResourceStrings.Decrypt("", 58920), ResourceStrings.Decrypt("", 60211),
                    ResourceStrings.Decrypt("", 61075), ResourceStrings.Decrypt("", 61849), ResourceStrings.Decrypt("", 63137), ResourceStrings.Decrypt("", 63114))
            ' Joins 54 values. It matches the first branch except at a few positions, and it
            ' inserts extra values before the same final value, so edits to the shared positions
            ' have to be made in all three lists.
            Case ResourceStrings.Decrypt("", 62173)
                Return String.Join(Environment.NewLine,
                    ResourceStrings.Decrypt("", 62577), ResourceStrings.Decrypt("", 62504), ResourceStrings.Decrypt("", 58739), ResourceStrings.Decrypt("", 63594),
                    ResourceStrings.Decrypt("", 58399), ResourceStrings.Decrypt("", 59571), ResourceStrings.Decrypt("", 58342), ResourceStrings.Decrypt("", 60156),
                    ResourceStrings.Decrypt("", 62584), ResourceStrings.Decrypt("", 58208), ResourceStrings.Decrypt("", 58926), ResourceStrings.Decrypt("", 58807),
                    ResourceStrings.Decrypt("", 61364), ResourceStrings.Decrypt("", 63002), ResourceStrings.Decrypt("", 58176), ResourceStrings.Decrypt("", 58624),
                    ResourceStrings.Decrypt("", 61102), ResourceStrings.Decrypt("", 60211), ResourceStrings.Decrypt("", 59934), ResourceStrings.Decrypt("", 63709),
                    ResourceStrings.Decrypt("", 59275), ResourceStrings.Decrypt("", 62127), ResourceStrings.Decrypt("", 60882), ResourceStrings.Decrypt("", 62193),
                    ResourceStrings.Decrypt("", 60215), ResourceStrings.Decrypt("", 57438), ResourceStrings.Decrypt("", 61015), ResourceStrings.Decrypt("", 58407),
                    ResourceStrings.Decrypt("", 58283), ResourceStrings.Decrypt("", 58566), ResourceStrings.Decrypt("", 60226), ResourceStrings.Decrypt("", 59493),
                    ResourceStrings.Decrypt("", 62072), ResourceStrings.Decrypt("", 59091), ResourceStrings.Decrypt("", 59818), ResourceStrings.Decrypt("", 62303),
                    ResourceStrings.Decrypt("", 61490), ResourceStrings.Decrypt("", 60366), ResourceStrings.Decrypt("", 59570), ResourceStrings.Decrypt("", 63181),
                    ResourceStrings.Decrypt("", 58936), ResourceStrings.Decrypt("", 60997), ResourceStrings.Decrypt("", 58920), ResourceStrings.Decrypt("", 60211),
                    ResourceStrings.Decrypt("", 61075), ResourceStrings.Decrypt("", 61849), ResourceStrings.Decrypt("", 57560), ResourceStrings.Decrypt("", 61810),
                    ResourceStrings.Decrypt("", 59679), ResourceStrings.Decrypt("", 60673), ResourceStrings.Decrypt("", 60295), ResourceStrings.Decrypt("", 59550),
                    ResourceStrings.Decrypt("", 58989), ResourceStrings.Decrypt("", 63114))
            ' Joins 49 values. It differs from the two named cases at more positions near the
            ' start and at one position before its end.
            Case Else
                Return String.Join(Environment.NewLine,
                    ResourceStrings.Decrypt("", 62577), ResourceStrings.Decrypt("", 59580), ResourceStrings.Decrypt("", 58739), ResourceStrings.Decrypt("", 62761),
                    ResourceStrings.Decrypt("", 61214), ResourceStrings.Decrypt("", 62955), ResourceStrings.Decrypt("", 58342), ResourceStrings.Decrypt("", 60156),
                    ResourceStrings.Decrypt("", 60014), ResourceStrings.Decrypt("", 58136), ResourceStrings.Decrypt("", 58926), ResourceStrings.Decrypt("", 58807),
                    ResourceStrings.Decrypt("", 61364), ResourceStrings.Decrypt("", 63002), ResourceStrings.Decrypt("", 58176), ResourceStrings.Decrypt("", 58624),
                    ResourceStrings.Decrypt("", 61102), ResourceStrings.Decrypt("", 60211), ResourceStrings.Decrypt("", 59934), ResourceStrings.Decrypt("", 63709),
                    ResourceStrings.Decrypt("", 59275), ResourceStrings.Decrypt("", 62127), ResourceStrings.Decrypt("", 60882), ResourceStrings.Decrypt("", 62193),
                    ResourceStrings.Decrypt("", 60215), ResourceStrings.Decrypt("", 60770), ResourceStrings.Decrypt("", 61015), ResourceStrings.Decrypt("", 58407),
                    ResourceStrings.Decrypt("", 58283), ResourceStrings.Decrypt("", 58566), ResourceStrings.Decrypt("", 60226), ResourceStrings.Decrypt("", 59493),
                    ResourceStrings.Decrypt("", 62072), ResourceStrings.Decrypt("", 59091), ResourceStrings.Decrypt("", 59818), ResourceStrings.Decrypt("", 62303),
                    ResourceStrings.Decrypt("", 61490), ResourceStrings.Decrypt("", 60366), ResourceStrings.Decrypt("", 59570), ResourceStrings.Decrypt("", 63181),
                    ResourceStrings.Decrypt("", 57405), ResourceStrings.Decrypt("", 60997), ResourceStrings.Decrypt("", 58920), ResourceStrings.Decrypt("", 60211),
                    ResourceStrings.Decrypt("", 61075), ResourceStrings.Decrypt("", 61849), ResourceStrings.Decrypt("", 57560), ResourceStrings.Decrypt("", 63121),
                    ResourceStrings.Decrypt("", 63114))
        End Select
    End Function

    ''' <summary>
    ''' Exposes the path resolved in the constructor. The path cannot change afterwards.
    ''' </summary>
    Public ReadOnly Property TemplatePath As String
        Get
            Return _templatePath
        End Get
    End Property

    ''' <summary>
    ''' Exposes the base XML path used for every validation run.
    ''' </summary>
    Public ReadOnly Property BasisXmlPath As String
        Get
            Return _basisXmlPath
        End Get
    End Property

End Class
