Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions

Namespace SELVOLIO_Konfigurationstool
''' <summary>
''' Felder eines serialized document templates, wie der Template-Editor sie zeigt.
''' </summary>
Public Class SerializedTemplateConfig
    Public Property Felder As List(Of SerializedTemplateFeld) = New List(Of SerializedTemplateFeld)()
End Class

Public Class SerializedTemplateFeld
    Public Property Text As String
    Public Property Wert As String
End Class

''' <summary>
''' Liest und schreibt die Template-Datei in der Form, die der Dienst lädt (SerializedDocumentTemplateProvider):
''' ein flaches JSON-Objekt, Schlüssel = Feld, Wert = Text. Der Dienst erkennt Prompts als ${{…}},
''' der Editor als ¿…?: beim Laden und Speichern wird zwischen beiden Schreibweisen umgesetzt.
''' </summary>
Public NotInheritable Class SerializedTemplateConfigService
    Private Sub New()
    End Sub

    Public Shared Function Load(pfad As String) As SerializedTemplateConfig
        Dim config As New SerializedTemplateConfig()
        Dim json As JObject = JObject.Parse(System.IO.File.ReadAllText(pfad))

        For Each eigenschaft As JProperty In json.Properties()
            Dim wert As String = If(eigenschaft.Value.Type = JTokenType.Null, String.Empty, eigenschaft.Value.ToString())
            Dim prompt As Match = Regex.Match(wert.Trim(), "^\$\{\{(.*)\}\}$", RegexOptions.Singleline)

            If prompt.Success Then
                wert = "¿" & prompt.Groups(1).Value & "?"
            End If

            config.Felder.Add(New SerializedTemplateFeld With {.Text = eigenschaft.Name, .Wert = wert})
        Next

        Return config
    End Function

    Public Shared Sub Save(pfad As String, config As SerializedTemplateConfig)
        Dim json As New JObject()

        For Each feld As SerializedTemplateFeld In config.Felder
            Dim wert As String = If(feld.Wert, String.Empty)

            If TemplateWertParser.IsPrompt(wert) Then
                wert = "${{" & wert.Trim().Substring(1, wert.Trim().Length - 2) & "}}"
            End If

            json(feld.Text) = wert
        Next

        System.IO.File.WriteAllText(pfad, json.ToString(Formatting.Indented), System.Text.Encoding.UTF8)
    End Sub
End Class
End Namespace
