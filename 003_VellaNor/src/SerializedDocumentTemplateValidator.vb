' Checks a JSON document template against the field list of a Basis XML file and collects findings
' instead of throwing. ValidateTemplateFile checks both paths, parses the JSON and reads the Basis
' root's child element names. It then runs three passes that all append to one shared result:
' unknown or unmapped JSON properties become warnings, Basis fields without a JSON property become
' errors, and selected fields get emptiness and value checks. Only errors decide IsValid, and
' findings are also logged through WorkingLogger.
Imports System.IO
Imports System.Xml
Imports Newtonsoft.Json.Linq

''' <summary>
''' Starts valid with empty lists; the validator appends findings and sets IsValid itself.
''' </summary>
Public Class SerializedDocumentTemplateValidationResult
    Public Property IsValid As Boolean = True
    Public Property Errors As New List(Of String)()
    Public Property Warnings As New List(Of String)()
End Class

Public Class SerializedDocumentTemplateValidator

    ''' <summary>
    ''' Path and emptiness checks stop at the first failure with a single error, so a missing
    ''' template hides a missing Basis file; after parsing, all passes run and may add many
    ''' findings.
    ''' </summary>
    Public Function ValidateTemplateFile(templatePath As String,
                                         basisXmlPath As String) As SerializedDocumentTemplateValidationResult
        Dim result As New SerializedDocumentTemplateValidationResult()

        Try
            If String.IsNullOrWhiteSpace(templatePath) Then
                result.IsValid = False
                result.Errors.Add("A sorosított sablon elérési útja üres.")
                Return result
            End If

            If Not File.Exists(templatePath) Then
                result.IsValid = False
                result.Errors.Add("A sorosított sablon nem található: " & templatePath)
                Return result
            End If

            If String.IsNullOrWhiteSpace(basisXmlPath) Then
                result.IsValid = False
                result.Errors.Add("A Basis XML elérési útja üres.")
                Return result
            End If

            If Not File.Exists(basisXmlPath) Then
                result.IsValid = False
                result.Errors.Add("A Basis XML nem található: " & basisXmlPath)
                Return result
            End If

            Dim jsonText As String = File.ReadAllText(templatePath)

            If String.IsNullOrWhiteSpace(jsonText) Then
                result.IsValid = False
                result.Errors.Add("A sorosított sablon üres: " & templatePath)
                Return result
            End If

            Dim templateJson As JObject = Nothing

            ' Parsed separately so syntax problems get a short message; a JSON array or scalar at
            ' the root also fails here, because JObject.Parse needs an object.
            Try
                templateJson = JObject.Parse(jsonText)
            Catch ex As Exception
                result.IsValid = False
                result.Errors.Add("A sorosított sablon nem értelmezhető JSON-ként: " & ex.Message)
                Return result
            End Try

            ' Failures while loading the XML are not caught here and fall through to the outer
            ' handler, which records the full exception text.
            Dim basisFieldNames As HashSet(Of String) = ReadBasisFieldNames(basisXmlPath)

            WorkingLogger.LogDebug(
                "SerializedDocumentTemplateValidator: validating template=""" & templatePath &
                """, basis=""" & basisXmlPath &
                """, basis_field_count=" & basisFieldNames.Count.ToString() &
                ", json_property_count=" & System.Linq.Enumerable.Count(templateJson.Properties()).ToString())

            ' None of these passes stops early, so one template can collect warnings and errors
            ' from each.
            ValidateTemplatePropertiesAgainstBasis(templateJson, basisFieldNames, result)
            ValidateMappedBasisFields(templateJson, basisFieldNames, result)
            ValidateImportantFields(templateJson, basisFieldNames, result)

            ' Recomputed from the error list only: a template with ten warnings and no errors is
            ' valid.
            result.IsValid = (result.Errors.Count = 0)

            WorkingLogger.LogDebug(
                "SerializedDocumentTemplateValidator: templatePath=""" & templatePath &
                """, result.IsValid=" & result.IsValid.ToString() &
                ", errors=" & result.Errors.Count.ToString() &
                ", warnings=" & result.Warnings.Count.ToString())

            Return result

        Catch ex As Exception
            result.IsValid = False
            result.Errors.Add("A sorosított sablon validációja sikertelen: " & ex.ToString())
            Return result
        End Try
    End Function

    Private Function ReadBasisFieldNames(basisXmlPath As String) As HashSet(Of String)
        Dim basisXmlDoc As New XmlDocument()
        basisXmlDoc.Load(basisXmlPath)

        If basisXmlDoc.DocumentElement Is Nothing Then
            Throw New Exception("A Basis XML gyökérelem üres: " & basisXmlPath)
        End If

        ' Case-insensitive, so a Basis element named Kelt and a JSON property KELT match in the
        ' Contains checks below.
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Only direct element children of the root count; attributes, text and deeper elements are
        ' ignored, and a repeated element name is stored once.
        For Each childNode As XmlNode In basisXmlDoc.DocumentElement.ChildNodes
            If childNode.NodeType = XmlNodeType.Element Then
                result.Add(childNode.Name)
            End If
        Next

        Return result
    End Function

    Private Sub ValidateTemplatePropertiesAgainstBasis(templateJson As JObject,
                                                       basisFieldNames As HashSet(Of String),
                                                       result As SerializedDocumentTemplateValidationResult)
        ' Known names are the public instance properties of SerializedDocumentData whose type is
        ' String; properties of any other type count as unknown.
        Dim knownJsonPropertyNames As HashSet(Of String) =
            New HashSet(Of String)(System.Linq.Enumerable.Where(GetType(SerializedDocumentData).GetProperties(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public), Function(p) p.PropertyType Is GetType(String)).Select(Function(p) p.Name), StringComparer.OrdinalIgnoreCase)

        For Each templateProperty As JProperty In templateJson.Properties()
            If Not knownJsonPropertyNames.Contains(templateProperty.Name) Then
                result.Warnings.Add("Ismeretlen template JSON property: " & templateProperty.Name)
                WorkingLogger.LogNormal(
                    "SerializedDocumentTemplateValidator warning: unknown template property " &
                    templateProperty.Name)
                ' An unknown property gets only this one warning and skips the Basis check below.
                Continue For
            End If

            If Not basisFieldNames.Contains(templateProperty.Name) Then
                result.Warnings.Add("Olyan JSON property, amelyhez nincs alaptérkép-mező a Basis XML-ben: " & templateProperty.Name)
                WorkingLogger.LogNormal(
                    "SerializedDocumentTemplateValidator warning: JSON property without Basis field " &
                    templateProperty.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reverse direction of ValidateTemplatePropertiesAgainstBasis: each Basis field needs a JSON
    ''' counterpart, and a missing one is an error rather than a warning.
    ''' </summary>
    Private Sub ValidateMappedBasisFields(templateJson As JObject,
                                     basisFieldNames As HashSet(Of String),
                                     result As SerializedDocumentTemplateValidationResult)
        For Each basisFieldName As String In basisFieldNames
            ' SelectToken reads the name as a JSON path; a property present with a null or empty
            ' value is still found, so only absence is reported here.
            If templateJson.SelectToken(basisFieldName) Is Nothing Then
                result.Errors.Add("Hiányzó Basis-mezőhöz tartozó JSON property: " & basisFieldName)
                WorkingLogger.LogError(
                    "SerializedDocumentTemplateValidator error: missing template property for Basis field " &
                    basisFieldName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fields are checked only when the Basis lists them. An empty ESZAMLASZAM gets two warnings,
    ''' one from ValidateRequiredStringField and one below; a missing one gets the error from
    ''' ValidateMappedBasisFields plus the warning below, since the null-conditional ToString yields
    ''' Nothing.
    ''' </summary>
    Private Sub ValidateImportantFields(templateJson As JObject,
                                        basisFieldNames As HashSet(Of String),
                                        result As SerializedDocumentTemplateValidationResult)
        ValidateRequiredStringField(templateJson, basisFieldNames, "ESZAMLASZAM", result)
        ValidateRequiredStringField(templateJson, basisFieldNames, "KELT", result)
        ValidateRequiredStringField(templateJson, basisFieldNames, "TIPUS", result)
        ValidateRequiredStringField(templateJson, basisFieldNames, "ITEM_NYELV", result)

        If basisFieldNames.Contains("ESZAMLASZAM") Then
            If String.IsNullOrWhiteSpace(templateJson.SelectToken("ESZAMLASZAM")?.ToString()) Then
                result.Warnings.Add("Üres Basis-mezőérték: ESZAMLASZAM")
                WorkingLogger.LogNormal("SerializedDocumentTemplateValidator warning: empty value for ESZAMLASZAM")
            End If
        End If

        If basisFieldNames.Contains("TIPUS") Then
            If String.IsNullOrWhiteSpace(templateJson.SelectToken("TIPUS")?.ToString()) Then
                result.Warnings.Add("Üres Basis-mezőérték: TIPUS")
                WorkingLogger.LogNormal("SerializedDocumentTemplateValidator warning: empty value for TIPUS")
            End If
        End If

        ' Only a non-empty TIPUS is tested, with ordinal case-sensitive Contains: "Bejövő számla"
        ' passes, while "Számla" with a capital S or "Nyugta" adds a warning.
        If basisFieldNames.Contains("TIPUS") Then
            Dim tipusValue As String = templateJson.SelectToken("TIPUS")?.ToString()
            If Not String.IsNullOrWhiteSpace(tipusValue) AndAlso
               Not tipusValue.Contains("számla") AndAlso
               Not tipusValue.Contains("számla") Then
                result.Warnings.Add("Nem jellemző TIPUS érték.")
                WorkingLogger.LogNormal("SerializedDocumentTemplateValidator warning: unusual TIPUS value")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Warns on an empty or whitespace-only value of a field the Basis lists and the JSON contains;
    ''' absent fields are left to ValidateMappedBasisFields.
    ''' </summary>
    Private Sub ValidateRequiredStringField(templateJson As JObject,
                                            basisFieldNames As HashSet(Of String),
                                            basisFieldName As String,
                                            result As SerializedDocumentTemplateValidationResult)
        If Not basisFieldNames.Contains(basisFieldName) Then Exit Sub

        Dim jsonToken As JToken = templateJson.SelectToken(basisFieldName)

        If jsonToken Is Nothing Then
            Exit Sub
        End If

        ' ToString on a string token gives its raw text, so "" and "   " both warn, as does a JSON
        ' null, which also prints as an empty string.
        If String.IsNullOrWhiteSpace(jsonToken.ToString()) Then
            result.Warnings.Add("Üres Basis-mezőérték: " & basisFieldName & """")
            WorkingLogger.LogNormal(
                "SerializedDocumentTemplateValidator warning: empty required string value for """ &
                basisFieldName & """")
        End If
    End Sub

End Class
