' Keeps one decoded entry per checkbox in step with its checkbox state across the form's variable
' drop-downs and the shared varlst collection. Each handler runs on CheckedChanged: on checking,
' it decodes its text through EmbeddedTextLoader.DecodeText with its own number and adds that text
' to twenty-one item lists plus varlst. On unchecking, it decodes the same text again and removes
' it from the same twenty-two places. The two handlers differ only in the checkbox and the number
' passed to the decoder, 59488 for chbBC3 and 61099 for chbBC4.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "BarCode3"

    ''' <summary>
    ''' Runs only when chbBC3's state flips, so calls alternate between the add branch and the
    ''' remove branch. Each add is undone by the matching remove one toggle later.
    ''' </summary>
    Public Sub chbBC3_CheckedChange(sender As Object, e As EventArgs) Handles chbBC3.CheckedChanged

        ' The ElseIf test below is the exact complement of this one, so every event takes one of
        ' the two branches.
        If chbBC3.Checked Then

            ' The text is decoded afresh for each control rather than stored once. Matching later
            ' relies on DecodeText giving equal text for the same arguments, because String
            ' compares by value.
            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlVariablesEmailVon.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlVariablesEmailAn.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlVariablesEmailCC.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlVariablesEmailBCC.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ddlChangeFileOwner.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))
            ' Items.Add does not check for an existing entry. If the text is already present from
            ' elsewhere, this adds a second copy.
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("", 59488))


            ' varlst is form-level state defined outside this file. Adding here makes the entry
            ' visible to any other code in the form that reads varlst, not only to these
            ' drop-downs.
            varlst.Add(EmbeddedTextLoader.DecodeText("", 59488))


        ElseIf chbBC3.Checked = False Then

            ' The removal order differs from the add order, starting with varlst and the last two
            ' drop-downs filled above. Order does not matter here because each Remove acts on its
            ' own collection.
            varlst.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ' Items.Remove looks the item up by equality and removes only the first match. If the
            ' text is absent, it returns without error, so unchecking a box whose entry was never
            ' added is harmless.
            ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlChangeFileOwner.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlVariablesEmailVon.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlVariablesEmailAn.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlVariablesEmailCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlVariablesEmailBCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

            ' After this line, all twenty-one drop-downs from the add branch and varlst have had
            ' one copy of the entry removed, which restores each list to its state before the
            ' matching check.
            ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 59488))

        End If

        Return
    End Sub

#End Region

#Region "BarCode4"

    ''' <summary>
    ''' Same pattern as chbBC3_CheckedChange, keyed to chbBC4 and to the text decoded from 61099.
    ''' Its entry is tracked independently, so either checkbox can be on without the other.
    ''' </summary>
    Public Sub chbBC4_CheckedChange(sender As Object, e As EventArgs) Handles chbBC4.CheckedChanged

        ' When both boxes are checked, each drop-down holds both entries in the order the boxes
        ' were checked. For example, checking chbBC4 before chbBC3 puts 61099's text ahead of
        ' 59488's.
        If chbBC4.Checked Then

            ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlVariablesEmailVon.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlVariablesEmailAn.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlVariablesEmailCC.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlVariablesEmailBCC.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlChangeFileOwner.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))
            ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("", 61099))

            ' As in the chbBC3 handler, the entry reaches varlst only after all twenty-one
            ' drop-downs have received it.
            varlst.Add(EmbeddedTextLoader.DecodeText("", 61099))

        ElseIf chbBC4.Checked = False Then
            ' Removing this entry leaves chbBC3's entry untouched, because each text is matched by
            ' value and the two come from different decoder numbers.
            varlst.Remove(EmbeddedTextLoader.DecodeText("", 61099))
            ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))
            ddlChangeFileOwner.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlVariablesEmailVon.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlVariablesEmailAn.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlVariablesEmailCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlVariablesEmailBCC.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

            ' Like the chbBC3 handler, this branch ends with ddlESMVariables, and after it the
            ' same twenty-two collections have each lost one copy.
            ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("", 61099))

        End If
    End Sub

#End Region

End Class
