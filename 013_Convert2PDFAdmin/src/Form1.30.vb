' Keeps one variable entry in step with the chbBC7 checkbox: when the box is ticked, the text from
' EmbeddedTextLoader.DecodeText is added to 21 variable drop-down lists and to varlst, and when it
' is cleared, the same text is removed from the same lists and from varlst. The entry comes from
' the same DecodeText arguments on every call, and the form compares that text to find what to
' remove. Each list that receives the entry in the ticked branch also loses it in the cleared
' branch, so the two branches stay symmetric.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every change of chbBC7.Checked, whether a user ticks the box or code sets the
    ''' property. Adds and removes therefore alternate, and one entry is added per tick.
    ''' </summary>
    Public Sub chbBC7_CheckedChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbBC7.CheckedChanged
        If chbBC7.Checked = True Then
            ' Each call decodes the entry again rather than reusing one result. Removal later
            ' matches by text, so it works only while DecodeText returns the same text for these
            ' arguments.
            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ' The e-mail sender, recipient, copy, subject and body lists take the same entry as
            ' the stamp, PDF metadata, path and file lists above.
            ddlVariablesEmailVon.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlVariablesEmailAn.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlVariablesEmailCC.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlVariablesEmailBCC.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ' The fax and later lists follow the same pattern, so the variable can be inserted
            ' into every field that offers a variable list.
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlChangeFileOwner.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            ' varlst is updated along with the controls, so code that reads varlst sees the same
            ' set of enabled variables that the drop-downs offer.
            varlst.Add(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))

        Else
            ' In this branch the box is always unchecked, so this test always passes.
            If chbBC7.Checked = False Then
                ' Items.Remove deletes the first entry equal to the decoded text and does nothing
                ' if that text is not present.
                varlst.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ' The removals run in a different order from the additions, but they cover the
                ' same 21 lists plus varlst.
                ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlChangeFileOwner.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlVariablesEmailVon.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlVariablesEmailAn.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlVariablesEmailCC.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlVariablesEmailBCC.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
                ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText(ChrW(50814), 57478))
            End If

        End If

    End Sub

End Class
