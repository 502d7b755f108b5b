' Keeps the form's variable pickers in step with the OCR zone 6 and 7 checkboxes. Ticking a zone's
' checkbox appends that zone's variable name, pZone6Coords or pZone7Coords, to nineteen dropdown
' lists and to varlst, so the zone can be picked as a placeholder for stamps, PDF metadata, store
' paths, file names, scan logs, meta files, e-mail, fax, ESM and barcode stamps. Unticking removes
' the same name from varlst and from the same nineteen lists, then empties the zone's coordinate
' textbox. The two handlers differ only in the zone number, and both rely on CheckedChanged
' alternating between the checked and unchecked branch.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Items.Add appends without checking for an existing entry, so each list holds the name only
    ''' once as long as ticks and unticks alternate; CheckedChanged fires only when the checked
    ''' state actually changes.
    ''' </summary>
    Public Sub chbOCRZone6_CheckChanged(sender As Object, e As EventArgs) Handles chbOCRZone6.CheckedChanged
        If chbOCRZone6.Checked = True Then
            ddlStampVariables.Items.Add("pZone6Coords")
            ddlPDFTitelVariables.Items.Add("pZone6Coords")
            ddlPDFVerfasserVariables.Items.Add("pZone6Coords")
            ddlPDFThemaVariables.Items.Add("pZone6Coords")
            ddlPDFStichwoerterVariables.Items.Add("pZone6Coords")
            ddlStorePathVariables.Items.Add("pZone6Coords")
            ddlFileNameVariables.Items.Add("pZone6Coords")
            ddlScanlogVariables.Items.Add("pZone6Coords")
            ddlMetaFileTextVariables.Items.Add("pZone6Coords")
            ddlMetaFileStoreVariables.Items.Add("pZone6Coords")

            ddlVariablesEmailBetreff.Items.Add("pZone6Coords")
            ddlVariablesEmailBody.Items.Add("pZone6Coords")
            ddlFaxNumber.Items.Add("pZone6Coords")
            ddlFaxEmailTo.Items.Add("pZone6Coords")
            ddlVariablesEmailAn.Items.Add("pZone6Coords")
            ddlVariablesEmailCC.Items.Add("pZone6Coords")
            ddlVariablesEmailBCC.Items.Add("pZone6Coords")
            ddlESMVariables.Items.Add("pZone6Coords")
            ddlAddBarcodeStampVar.Items.Add("pZone6Coords")
            varlst.Add("pZone6Coords")
        Else
            ' The remove branch covers the same nineteen lists as the add branch, only in a
            ' different order; a ComboBox's Items.Remove does nothing when the name is absent, so
            ' those lists are left unchanged if the name is already gone.
            varlst.Remove("pZone6Coords")
            ddlAddBarcodeStampVar.Items.Remove("pZone6Coords")

            ddlESMVariables.Items.Remove("pZone6Coords")

            ddlVariablesEmailAn.Items.Remove("pZone6Coords")
            ddlVariablesEmailCC.Items.Remove("pZone6Coords")
            ddlVariablesEmailBCC.Items.Remove("pZone6Coords")

            ddlStampVariables.Items.Remove("pZone6Coords")
            ddlPDFTitelVariables.Items.Remove("pZone6Coords")
            ddlPDFVerfasserVariables.Items.Remove("pZone6Coords")
            ddlPDFThemaVariables.Items.Remove("pZone6Coords")
            ddlPDFStichwoerterVariables.Items.Remove("pZone6Coords")
            ddlStorePathVariables.Items.Remove("pZone6Coords")
            ddlFileNameVariables.Items.Remove("pZone6Coords")
            ddlScanlogVariables.Items.Remove("pZone6Coords")
            ddlMetaFileTextVariables.Items.Remove("pZone6Coords")
            ddlMetaFileStoreVariables.Items.Remove("pZone6Coords")

            ddlVariablesEmailBetreff.Items.Remove("pZone6Coords")
            ddlVariablesEmailBody.Items.Remove("pZone6Coords")

            ddlFaxNumber.Items.Remove("pZone6Coords")
            ddlFaxEmailTo.Items.Remove("pZone6Coords")

            ' The coordinates are cleared only on unticking, so ticking the zone again starts with
            ' an empty textbox and the coordinates have to be entered anew.
            txbOCRZone6Coordinates.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as zone 6 with pZone7Coords; any new picker list has to be added to both
    ''' branches of both handlers so that adding and removing stay symmetric.
    ''' </summary>
    Public Sub chbOCRZone7_CheckChanged(sender As Object, e As EventArgs) Handles chbOCRZone7.CheckedChanged
        If chbOCRZone7.Checked = True Then
            ddlStampVariables.Items.Add("pZone7Coords")
            ddlPDFTitelVariables.Items.Add("pZone7Coords")
            ddlPDFVerfasserVariables.Items.Add("pZone7Coords")
            ddlPDFThemaVariables.Items.Add("pZone7Coords")
            ddlPDFStichwoerterVariables.Items.Add("pZone7Coords")
            ddlStorePathVariables.Items.Add("pZone7Coords")
            ddlFileNameVariables.Items.Add("pZone7Coords")
            ddlScanlogVariables.Items.Add("pZone7Coords")
            ddlMetaFileTextVariables.Items.Add("pZone7Coords")
            ddlMetaFileStoreVariables.Items.Add("pZone7Coords")

            ddlVariablesEmailBetreff.Items.Add("pZone7Coords")
            ddlVariablesEmailBody.Items.Add("pZone7Coords")
            ddlFaxNumber.Items.Add("pZone7Coords")
            ddlFaxEmailTo.Items.Add("pZone7Coords")
            ddlVariablesEmailAn.Items.Add("pZone7Coords")
            ddlVariablesEmailCC.Items.Add("pZone7Coords")
            ddlVariablesEmailBCC.Items.Add("pZone7Coords")
            ddlESMVariables.Items.Add("pZone7Coords")
            ddlAddBarcodeStampVar.Items.Add("pZone7Coords")
            varlst.Add("pZone7Coords")
        Else
            varlst.Remove("pZone7Coords")
            ddlAddBarcodeStampVar.Items.Remove("pZone7Coords")

            ddlESMVariables.Items.Remove("pZone7Coords")

            ddlVariablesEmailAn.Items.Remove("pZone7Coords")
            ddlVariablesEmailCC.Items.Remove("pZone7Coords")
            ddlVariablesEmailBCC.Items.Remove("pZone7Coords")

            ddlStampVariables.Items.Remove("pZone7Coords")
            ddlPDFTitelVariables.Items.Remove("pZone7Coords")
            ddlPDFVerfasserVariables.Items.Remove("pZone7Coords")
            ddlPDFThemaVariables.Items.Remove("pZone7Coords")
            ddlPDFStichwoerterVariables.Items.Remove("pZone7Coords")
            ddlStorePathVariables.Items.Remove("pZone7Coords")
            ddlFileNameVariables.Items.Remove("pZone7Coords")
            ddlScanlogVariables.Items.Remove("pZone7Coords")
            ddlMetaFileTextVariables.Items.Remove("pZone7Coords")
            ddlMetaFileStoreVariables.Items.Remove("pZone7Coords")

            ddlVariablesEmailBetreff.Items.Remove("pZone7Coords")
            ddlVariablesEmailBody.Items.Remove("pZone7Coords")

            ddlFaxNumber.Items.Remove("pZone7Coords")
            ddlFaxEmailTo.Items.Remove("pZone7Coords")

            ' As with zone 6, zone 7's coordinates are emptied only when the zone is switched off.
            txbOCRZone7Coordinates.Text = ""
        End If
    End Sub

End Class
