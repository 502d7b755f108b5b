' Builds an instruction and a prompt for a ChatGPT request about one file, sends them through
' CallChatGptApi, then refreshes the monthly AI cost label. The title selects the instruction. The
' doc types from _ipaApi feed the prompt, either as a list of names or, when the folder name
' contains a given embedded text, as per-type metadata names. Label sets the temperature, and
' Anzeigesprache picks the cost prefix.
Imports System.Globalization
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Async Function RunChatGptRequestAsync(FileName As String, FolderName As String, Extension As String, Index As Integer, Label As String, Title As String) As Task
        Dim instruction As String = ""
        ' Two title markers share one instruction, and a title matching neither marker leaves the
        ' instruction empty.
        If Title.Contains(EmbeddedTextLoader.DecodeText("", 58000)) Or Title.Contains(EmbeddedTextLoader.DecodeText("", 60963)) Then
            instruction = EmbeddedTextLoader.DecodeText("", 62642)
        ElseIf Title.Contains(EmbeddedTextLoader.DecodeText("", 61407)) Then
            instruction = EmbeddedTextLoader.DecodeText("", 62587)
        End If

        Dim docTypeNames As String = ""
        Dim docTypes As List(Of DocTypeObject) = _ipaApi.GetDocTypes()
        For Each docType As DocTypeObject In docTypes
            ' Every name gets the same separator appended, so the list ends with a trailing
            ' separator.
            docTypeNames = docTypeNames & docType.Name & EmbeddedTextLoader.DecodeText("", 60665)
        Next

        Dim prompt As String = ""
        If Not FolderName.Contains(EmbeddedTextLoader.DecodeText("", 60205)) Then
            ' With no doc types the list stays empty, and a fixed prompt without the file or
            ' folder name is used.
            If Not String.IsNullOrEmpty(docTypeNames) Then
                prompt = EmbeddedTextLoader.DecodeText("", 60717) & String.Format(EmbeddedTextLoader.DecodeText("", 59672), docTypeNames) & EmbeddedTextLoader.DecodeText("", 60553) & FolderName & EmbeddedTextLoader.DecodeText("", 58733) & FileName & EmbeddedTextLoader.DecodeText("", 61035)
            Else
                prompt = EmbeddedTextLoader.DecodeText("", 57439)
            End If
        Else
            Dim metadataText As String = ""
            For Each docType As DocTypeObject In docTypes
                ' Each doc type adds its name, one entry per metadata name fetched by its ID, and
                ' a closing text, costing one API call per type.
                metadataText = metadataText & EmbeddedTextLoader.DecodeText("", 62818) & docType.Name & EmbeddedTextLoader.DecodeText("", 57486)
                Dim metadataResult As OperationalResult(Of String) = _ipaApi.GetAllMetadataFromDoctype(docType.ID)
                For Each metadata As DocTypeMetadataObject In metadataResult.ResultObjectList
                    metadataText = metadataText & EmbeddedTextLoader.DecodeText("", 57352) & metadata.name & EmbeddedTextLoader.DecodeText("", 59376)
                Next
                metadataText &= EmbeddedTextLoader.DecodeText("", 60345)
            Next
            prompt = EmbeddedTextLoader.DecodeText("", 62350) & metadataText & EmbeddedTextLoader.DecodeText("", 62403) & FileName & EmbeddedTextLoader.DecodeText("", 63182) & FolderName
        End If

        Dim temperature As Single = 0.2F
        If Not String.IsNullOrEmpty(Label) Then
            Label = Label.Replace(EmbeddedTextLoader.DecodeText("", 57629), EmbeddedTextLoader.DecodeText("", 57638))
            ' On a parse failure TryParse sets temperature to 0, which the clamp raises to 0.1.
            ' "3.5" becomes 2.0, and an empty Label keeps 0.2.
            Single.TryParse(Label, NumberStyles.Any, CultureInfo.InvariantCulture, temperature)
            temperature = Math.Min(Math.Max(temperature, 0.1F), 2.0F)
        End If

        CallChatGptApi(Title, prompt, temperature, instruction, Extension, FileName, FolderName, Index)

        Dim costPrefix As String = ""
        Select Case Anzeigesprache
            Case EmbeddedTextLoader.DecodeText("", 57612)
                costPrefix = EmbeddedTextLoader.DecodeText("", 62498)
            Case Else
                costPrefix = EmbeddedTextLoader.DecodeText("", 60298)
        End Select

        Dim costResult As OperationalResult(Of String) = _ipaApi.GetAllChatGptCOSTLogsOfActualMonth()
        ' CallByName reads the property named by the embedded text from element zero by late
        ' binding, so the month's log list needs at least one entry.
        lblAiCost.Text = costPrefix & CallByName(costResult.ResultObjectList(0), EmbeddedTextLoader.DecodeText("", 57876), CallType.Get).ToString() & EmbeddedTextLoader.DecodeText("", 57782)
    End Function

End Class
