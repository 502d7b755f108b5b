' Keeps the variable choices offered by the form's many drop-down lists in step with three check
' boxes, as part of the Form1 partial class. Each handler runs whenever its box's Checked state
' changes, including when code sets it. When checked, it adds one decoded text entry to sixteen
' drop-downs and to the shared varlst collection. When unchecked, it removes that same entry
' again. The first box also adds or removes the strings in varsTextVar in
' ddlNewDataExchangerVariable. The lists stay balanced only because checking and unchecking
' alternate, so each add is later matched by exactly one remove.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


   ''' <summary>
   ''' Handles the first check box. It differs from the other two handlers because it also adds or
   ''' removes the varsTextVar strings in ddlNewDataExchangerVariable, and does this before the
   ''' common entry is handled.
   ''' </summary>
   Public Sub chbRegex1_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex1.CheckedChanged

      ' Each element of varsTextVar becomes its own item, so ddlNewDataExchangerVariable grows by
      ' varsTextVar's count on every check. For example, with three strings, three items are
      ' added.
      If (chbRegex1.Checked = True) Then
         For Each textVariable As String In varsTextVar
            ddlNewDataExchangerVariable.Items.Add(textVariable)
         Next
      ElseIf chbRegex1.Checked = False Then
         ' ComboBox Items.Remove looks up items by equality and drops only the first match; a
         ' value that is absent is ignored. If varsTextVar changed between check and uncheck, only
         ' the strings present in both passes are removed.
         For Each removedVariable As String In varsTextVar
            ddlNewDataExchangerVariable.Items.Remove(removedVariable)
         Next
      End If

      ' The entry is decoded again on each call instead of being kept in a variable. Removal
      ' therefore works only if DecodeText returns an equal string every time, because
      ' Items.Remove matches by value, not by the same instance.
      If chbRegex1.Checked = True Then
         ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
         ' varlst receives the same entry as the drop-downs, so code that reads varlst sees the
         ' same set of optional variables that the user can pick from.
         varlst.Add(EmbeddedTextLoader.DecodeText("text1", 60349))
      ElseIf chbRegex1.Checked = False Then
         ' The removal order differs from the add order. This has no effect, because each
         ' collection is handled on its own and no step depends on another.
         varlst.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ' If an equal string was already in a drop-down from another source, this removes the
         ' first occurrence. That occurrence may be the earlier item rather than the one added by
         ' the check.
         ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
         ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("text1", 60349))
      End If
   End Sub

   ''' <summary>
   ''' Handles the second check box with the same add and remove pattern as the first, using its own
   ''' decoded entry. It does not touch ddlNewDataExchangerVariable or varsTextVar.
   ''' </summary>
   Public Sub chbRegex2_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex2.CheckedChanged
      If chbRegex2.Checked = True Then
         ' Adding is not guarded by a presence check. A second check event without an uncheck in
         ' between leaves two equal items in each list and in varlst.
         ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
         varlst.Add(EmbeddedTextLoader.DecodeText("text2", 61382))
      ElseIf chbRegex2.Checked = False Then
         ' Removal mirrors the sixteen drop-downs and varlst filled above. A list that is missing
         ' here would keep the entry after the box is cleared.
         varlst.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
         ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("text2", 61382))
      End If
   End Sub

   ''' <summary>
   ''' Handles the third check box in the same way as the second, with a third decoded entry. The
   ''' two parameters passed to DecodeText are the only thing that sets this handler's entry apart.
   ''' </summary>
   Public Sub chbRegex3_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex3.CheckedChanged

      If chbRegex3.Checked = True Then
         ddlStampVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFTitelVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFVerfasserVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFThemaVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFStichwoerterVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlStorePathVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlFileNameVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlScanlogVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlMetaFileTextVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlMetaFileStoreVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlVariablesEmailBetreff.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlVariablesEmailBody.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlFaxNumber.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlFaxEmailTo.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlESMVariables.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlAddBarcodeStampVar.Items.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
         ' As in the other handlers, the entry is put into varlst after the drop-downs. On
         ' uncheck, varlst is cleared of the entry first.
         varlst.Add(EmbeddedTextLoader.DecodeText("text3", 59779))
      ElseIf chbRegex3.Checked = False Then
         ' This branch is reached for every unchecked state. Clearing a box that never added its
         ' entry therefore calls Remove on absent items, which the drop-downs ignore.
         varlst.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlAddBarcodeStampVar.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlESMVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlStampVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFTitelVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFVerfasserVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFThemaVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlPDFStichwoerterVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlStorePathVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlFileNameVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlScanlogVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlMetaFileTextVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlMetaFileStoreVariables.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlVariablesEmailBetreff.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlVariablesEmailBody.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlFaxNumber.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
         ddlFaxEmailTo.Items.Remove(EmbeddedTextLoader.DecodeText("text3", 59779))
      End If

   End Sub

End Class
