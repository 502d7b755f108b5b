' Keeps the variable pick lists on the form in step with two checkboxes, chbBC1 and chbBC2.
' Checking a box adds one entry, the string EmbeddedTextLoader.DecodeText returns for that box's
' key, to 21 dropdowns and to varlst. Unchecking removes it from the same places, so each
' handler's add list and remove list must cover the same set. chbBC1 also adds or removes every
' string in varsBarcode from ddlNewDataExchangerVariable. Both handlers run only on
' CheckedChanged, so each add is followed by at most one remove before the next add.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs once each time chbBC1 flips. Its first block handles the varsBarcode entries and its
    ''' second block handles the single decoded entry, so one toggle updates both.
    ''' </summary>
    Sub chbBC1_CheckedChange(sender As Object, e As EventArgs) Handles chbBC1.CheckedChanged
        If chbBC1.Checked Then
            ' Copies each entry of varsBarcode into ddlNewDataExchangerVariable. If varsBarcode
            ' holds two names, checking the box adds those two items to the end of the list.
            For Each var As String In varsBarcode
                ddlNewDataExchangerVariable.Items.Add(var)
            Next
        ElseIf chbBC1.Checked = False Then
            ' Undoes the loop above by removing each varsBarcode entry again. This only matches
            ' the earlier add if varsBarcode still holds the same strings it held when the box was
            ' checked.
            For Each var As String In varsBarcode
                ddlNewDataExchangerVariable.Items.Remove(var)
            Next
        End If
        ' The chbBC1 entry is decoded afresh for every list, always with key 60498. Each Remove
        ' below therefore depends on DecodeText giving an equal string for the same arguments, or
        ' the entry would stay behind in that list.
        If chbBC1.Checked = True Then

            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailVon.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailAn.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailCC.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailBCC.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlChangeFileOwner.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("", 60498))
            ' varlst receives the same entry as the dropdowns. Code that reads varlst sees this
            ' variable only while chbBC1 is checked.
            varlst.Add(EmbeddedTextLoader.DecodeText("", 60498))
        ElseIf chbBC1.Checked = False Then

            ' Removes from varlst and from all 21 dropdowns filled in the branch above. The order
            ' differs from the add order but has no effect, since each removal stands on its own.
            ' A dropdown added above and left out here would keep a stale entry after unchecking.
            varlst.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlChangeFileOwner.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailVon.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailAn.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailBCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
            ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 60498))
        End If

    End Sub

    ''' <summary>
    ''' Does the same work as the chbBC1 handler for a second entry, decoded with key 57668. It has
    ''' no varsBarcode step, so ddlNewDataExchangerVariable is not affected by this box.
    ''' </summary>
    Sub chbBC2_CheckedChange(sender As Object, e As EventArgs) Handles chbBC2.CheckedChanged
        If chbBC2.Checked = True Then

            ' Adds the chbBC2 entry to the same 21 dropdowns that chbBC1 fills. When both boxes
            ' are checked, each of these lists holds both entries, in the order the boxes were
            ' checked.
            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailVon.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailAn.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailCC.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailBCC.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlChangeFileOwner.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("", 57668))
            ' Adds the chbBC2 entry to varlst alongside the dropdowns, so varlst lists it only
            ' while this box is checked.
            varlst.Add(EmbeddedTextLoader.DecodeText("", 57668))
        ElseIf chbBC2.Checked = False Then

            ' Mirrors the add branch for key 57668 across varlst and the same 21 dropdowns. The
            ' entry added by chbBC1 is left in place, so unchecking one box never removes the
            ' other box's variable.
            varlst.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlChangeFileOwner.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailVon.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailAn.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailBCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
            ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 57668))
        End If

    End Sub

End Class
