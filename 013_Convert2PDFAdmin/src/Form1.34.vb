' Keeps the form's variable pick lists in step with two check boxes. Checking one adds its
' variable to a fixed set of list controls and to varlst, and unchecking removes it from the same
' places. Each variable name comes from EmbeddedTextLoader.DecodeText with a fixed input and key,
' called afresh on every line. Removal finds entries by value, so it depends on those calls giving
' equal strings each time. Both handlers share varlst and most of the lists. The OCR zone handler
' also drives ddlNewDataExchangerVariable from varsTextExtractZone and clears the zone coordinates
' when it is switched off.
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs on every change of the check state, so adding and removing alternate. The add branch
    ''' fills sixteen lists plus varlst, and the remove branch empties the same sixteen and varlst.
    ''' Neither branch touches ddlVariablesEmailAn, ddlVariablesEmailCC or ddlVariablesEmailBCC,
    ''' which the OCR zone handler does fill.
    ''' </summary>
    Public Sub chbRegex7_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex7.CheckedChanged
        If chbRegex7.Checked = True Then
            'Variable hinzufügen
            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))

            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))

            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ' varlst gets the same decoded name as the lists, so it lists the variables that are
            ' currently switched on.
            varlst.Add(EmbeddedTextLoader.DecodeText("$_regex7", 58314))

        Else
            'Variable weg
            varlst.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ' Each Remove matches by value the text added on check. A list that does not hold the
            ' name is left unchanged, so the order of these removals, which differs from the add
            ' order, has no effect on the result.
            ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))
            ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("$_regex7", 58314))

        End If
    End Sub

    ''' <summary>
    ''' Works in two passes on each state change. It first adds or removes the zone names from
    ''' varsTextExtractZone in ddlNewDataExchangerVariable. It then adds or removes one decoded
    ''' variable name in nineteen lists plus varlst.
    ''' </summary>
    Public Sub chbOCRZone1_CheckChanged(sender As Object, e As EventArgs) Handles chbOCRZone1.CheckedChanged
        If chbOCRZone1.Checked = True Then
            'Variable hinzufügen
            For Each ocrzone As String In varsTextExtractZone
                ' Each string in varsTextExtractZone is offered as its own entry. For example, a
                ' collection of three names adds three entries here.
                ddlNewDataExchangerVariable.Items.Add(ocrzone)
            Next
        ElseIf chbOCRZone1.Checked = False Then
            ' Unchecking walks the same collection. It removes exactly what was added only if
            ' varsTextExtractZone has not changed since the box was checked. A name dropped from
            ' the collection in between stays in ddlNewDataExchangerVariable.
            For Each ocrzone As String In varsTextExtractZone
                ddlNewDataExchangerVariable.Items.Remove(ocrzone)
            Next
        End If

        ' The state is tested again for the second pass, so the data exchanger list is complete
        ' before the shared variable lists change.
        If chbOCRZone1.Checked = True Then
            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))

            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))

            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ' The email recipient lists An, CC and BCC receive this variable here, in addition to
            ' the sixteen lists the regex7 handler also uses.
            ddlVariablesEmailAn.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailCC.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailBCC.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ' varlst is updated last when adding and first when removing, mirroring the regex7
            ' handler.
            varlst.Add(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))

        ElseIf chbOCRZone1.Checked = False Then
            'Variable weg
            varlst.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ' Removal covers the same nineteen lists as the add branch above, each matched by the
            ' decoded text.
            ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailAn.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailCC.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailBCC.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))
            ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("$_[UMSCHLAG_TEXT]", 60095))

            ' The coordinates are cleared only when the zone is switched off. Checking the box
            ' again starts with an empty field, and this handler does not bring back the previous
            ' zone.
            txbOCRZone1Coordinates.Text = ""
        End If
    End Sub


End Class
