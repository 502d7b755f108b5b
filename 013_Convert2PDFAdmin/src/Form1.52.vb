' Runs a fixed list of two model names against every entry of ddlChatGptKiModell, building a
' prompt and a temperature for each pair and passing them to CallChatGptApi. For each pair it
' reads text through gd_routines.GetAllTextinPdfFile with the model name, and skips the pair with
' a message box if that fails. Doc types come from _ipaApi. Whether OutputPath holds the first
' German task text decides if the user prompt is built from doc type names or from every doc
' type's metadata names. Errors are caught per pair and per model, so the loops carry on after a
' message box.
Imports System.Globalization
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging
Imports zalratec

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Async Sub AskChatGpt3Test(OutputPath As String, Index As Integer, FileName As String)
        ' Runs once per call, before any model or combo entry is processed.
        If IO.File.Exists(appPath & "api_key.txt") Then
            IO.File.Delete(appPath & "api_key.txt")
        End If

        'Moderne Modelle abrufen und verarbeiten
        Dim aiModels As New List(Of String)
        ' Each name here is passed both to text extraction and, as the model, to CallChatGptApi.
        aiModels.Add("gpt-4o")
        aiModels.Add("gpt-4o-2024-08-06")

        ' 2. Für jedes Modell extrahieren
        For Each Model In aiModels

            Try
                ' Extraktion mit dem definierten Prompt und Modell
                For Each item In ddlChatGptKiModell.Items

                    ' The inner Try means a failure for one combo entry is reported and the loop
                    ' moves on to the next entry, not the next model.
                    Try
                        ' Processes pending window messages so the form stays responsive between
                        ' requests.
                        System.Windows.Forms.Application.DoEvents()

                        Dim infileText As New OperationalResult(Of String)
                        infileText = gd_routines.GetAllTextinPdfFile(Model)
                        Dim infileTextString As String = ""

                        ' On failure, Continue For skips only the current combo entry; the model
                        ' loop is unaffected.
                        If infileText.Success Then
                            infileTextString = infileText.ResultMessage

                        Else
                            MsgBox(String.Format("Fehler beim Text-Auslesen aus dem Datei-Inhalt: {0} {1}", Model, item))
                            Continue For

                        End If

                        ' OutputPath is replaced only when Model contains "360_" or "EGBB";
                        ' otherwise the caller's value stays. "360_" is tested first, so a name
                        ' containing both gets the first text.
                        If Model.Contains("360_") Then
                            OutputPath = "Deine Aufgabe ist es das jeweilige Objekt anhand von Eigentümername, Straße und Hausnummer zu identifizieren. Nutze ausschließlich die Namen der Objekte, wie sie auf der Eigentumsliste aufgeführt sind. Ziehe ausschließlich die Objekt-Namen aus der Eintragung und notiere dabe nur den Namen der Wohnungseigentümer. Achte darauf, dass die Wohnungsnummer in der Regel immer Zahlen enthält und wichtig für die Identifizierung des Objektes ist. Die Fragestellung ist nur für Beträge größer als 0,00 €. Suche immer auch nach einem Eintrag 'Guthaben' im Text und beachte das die Wohnungsnummer immer wichtig zur Identifizierung ist."

                        ElseIf Model.Contains("EGBB") Then
                            OutputPath = "Deine Aufgabe ist es das jeweilige Objekt anhand von Eigentümername, Straße und Hausnummer zu identifizieren. Nutze ausschließlich die Namen der Objekte, wie sie auf der Eigentumsliste aufgeführt sind. Ziehe ausschließlich die Objekt-Namen aus der Eintragung und notiere dabei nur den Namen der Wohnungseigentümer. Die Fragestellung ist nur für Beträge größer als 0,00 €. Suche immer auch nach einem Eintrag 'Guthaben' im Text. Ich als EigentümerIn bestätige, dass ich über das Guthaben ordnungsgemäß abgerechnet wurde."
                        End If

                        Dim systemMessage As String = ""
                        If CallByName(CallByName(item, "", CallType.Method), "", CallType.Method, "") Or CallByName(item, "", CallType.Method, "") Then
                            systemMessage = ""
                        ElseIf CallByName(CallByName(item, "", CallType.Method), "", CallType.Method, "") Or item = "" Then
                            systemMessage = ""
                        End If

                        Dim docTypeNames As String = ""
                        ' Doc types are fetched again on every inner iteration.
                        Dim docTypes As List(Of DocTypeObject) = _ipaApi.GetDocTypes()
                        Dim userPrompt As String
                        Dim temperature As Single

                        For Each docType As DocTypeObject In docTypes
                            docTypeNames = docTypeNames & docType.Name & ""
                        Next

                        userPrompt = ""
                        ' If OutputPath contains the "360_" task text, the else branch builds a
                        ' metadata list. Any other value, including the "EGBB" text, takes the
                        ' doc-type-names branch.
                        If Not OutputPath.Contains("Deine Aufgabe ist es das jeweilige Objekt anhand von Eigentümername, Straße und Hausnummer zu identifizieren. Nutze ausschließlich die Namen der Objekte, wie sie auf der Eigentumsliste aufgeführt sind. Ziehe ausschließlich die Objekt-Namen aus der Eintragung und notiere dabe nur den Namen der Wohnungseigentümer. Achte darauf, dass die Wohnungsnummer in der Regel immer Zahlen enthält und wichtig für die Identifizierung des Objektes ist. Die Fragestellung ist nur für Beträge größer als 0,00 €. Suche immer auch nach einem Eintrag 'Guthaben' im Text und beachte das die Wohnungsnummer immer wichtig zur Identifizierung ist.") Then
                            If Not String.IsNullOrEmpty(docTypeNames) Then
                                userPrompt = "" & String.Format("", docTypeNames) & "" & OutputPath & "" & infileTextString & ""
                            Else
                                userPrompt = ""
                            End If
                        Else
                            Dim metadataList As String = ""
                            For Each docType As DocTypeObject In docTypes
                                metadataList = metadataList & "" & docType.Name & ""
                                ' Metadata is fetched by doc type ID. ResultObjectList is cast to
                                ' List(Of Object), and each element is read as a
                                ' DocTypeMetadataObject for its name.
                                Dim metadataResult As OperationalResult(Of String) = _ipaApi.GetAllMetadataFromDoctype(docType.ID)
                                For Each metadata As DocTypeMetadataObject In CType(metadataResult.ResultObjectList, List(Of Object))
                                    metadataList = metadataList & "" & metadata.name & ""
                                Next
                                metadataList &= ""
                            Next
                            userPrompt = "" & metadataList & "" & infileTextString & "" & OutputPath
                        End If

                        ' This default of 0.2 applies only when FileName is null or empty.
                        temperature = 0.2F
                        If Not String.IsNullOrEmpty(FileName) Then
                            FileName = FileName.Replace("", "")
                            ' FileName is parsed as a number with the invariant culture, so "0.7"
                            ' gives 0.7. A failed parse sets temperature to 0, which the clamp
                            ' below then raises to 0.1.
                            Single.TryParse(FileName, NumberStyles.Any, CultureInfo.InvariantCulture, temperature)
                            ' Clamps to the range 0.1 to 2.0; for example "3" becomes 2.0 and
                            ' "0.05" becomes 0.1.
                            temperature = Math.Min(Math.Max(temperature, 0.1F), 2.0F)
                        End If

                        ' Each combo entry is converted to a string and sent with the prompt,
                        ' temperature, system message, model, extracted text, OutputPath and
                        ' Index.
                        CallChatGptApi(CStr(item), userPrompt, temperature, systemMessage, Model, infileTextString, OutputPath, Index)
                    Catch ex As Exception
                        MsgBox("Fehler beim Extrahieren von Metadaten mit " & Model)
                    End Try
                Next

            Catch ex As Exception
                ' Catches failures outside the per-entry Try, such as enumerating the combo items;
                ' the next model is still processed.
                MsgBox("Fehler beim Extrahieren von Metadaten mit " & Model)

            End Try

        Next

    End Sub

End Class
