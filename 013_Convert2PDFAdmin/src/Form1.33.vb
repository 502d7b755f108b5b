' Keeps the placeholder tokens %regex4%, %regex5% and %regex6% offered in the form's variable
' pickers in step with three checkboxes. Each CheckedChanged handler reads its own box's new
' state. Ticking the box appends the token to sixteen dropdowns and to varlst, and unticking it
' takes the token out of varlst and the same sixteen dropdowns. The handlers share those dropdowns
' and varlst, but each one only touches its own token.
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	'START: Regex 4
	Public Sub chbRegex4_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex4.CheckedChanged
		' The handler runs on every change of Checked, including changes made from code, so the
		' branch depends only on the box's state after the change.
		If chbRegex4.Checked = True Then
			' Items.Add appends without checking for an existing entry, so the token goes to the
			' end of each list. Unless a combo box is sorted, tokens appear in the order their
			' boxes were ticked: ticking Regex 6 and then Regex 4 lists %regex6% above %regex4%.
			ddlStampVariables.Items.Add("%regex4%")
			ddlPDFTitelVariables.Items.Add("%regex4%")
			ddlPDFVerfasserVariables.Items.Add("%regex4%")
			ddlPDFThemaVariables.Items.Add("%regex4%")
			ddlPDFStichwoerterVariables.Items.Add("%regex4%")
			ddlStorePathVariables.Items.Add("%regex4%")
			ddlFileNameVariables.Items.Add("%regex4%")
			ddlScanlogVariables.Items.Add("%regex4%")
			ddlMetaFileTextVariables.Items.Add("%regex4%")
			ddlMetaFileStoreVariables.Items.Add("%regex4%")
			ddlVariablesEmailBetreff.Items.Add("%regex4%")
			ddlVariablesEmailBody.Items.Add("%regex4%")
			ddlFaxNumber.Items.Add("%regex4%")
			ddlFaxEmailTo.Items.Add("%regex4%")
			ddlESMVariables.Items.Add("%regex4%")
			ddlAddBarcodeStampVar.Items.Add("%regex4%")
			' varlst receives the token along with the dropdowns, so it holds the same set of
			' enabled regex tokens as the pickers.
			varlst.Add("%regex4%")
		Else
			' Removal covers varlst and the same sixteen dropdowns the checked branch filled, only
			' in a different order, which does not change the outcome.
			varlst.Remove("%regex4%")
			' ComboBox Items.Remove matches by value and drops only the first match. If the token
			' is absent it does nothing and raises no error.
			ddlAddBarcodeStampVar.Items.Remove("%regex4%")
			ddlESMVariables.Items.Remove("%regex4%")
			ddlStampVariables.Items.Remove("%regex4%")
			ddlPDFTitelVariables.Items.Remove("%regex4%")
			ddlPDFVerfasserVariables.Items.Remove("%regex4%")
			ddlPDFThemaVariables.Items.Remove("%regex4%")
			ddlPDFStichwoerterVariables.Items.Remove("%regex4%")
			ddlStorePathVariables.Items.Remove("%regex4%")
			ddlFileNameVariables.Items.Remove("%regex4%")
			ddlScanlogVariables.Items.Remove("%regex4%")
			ddlMetaFileTextVariables.Items.Remove("%regex4%")
			ddlMetaFileStoreVariables.Items.Remove("%regex4%")
			ddlVariablesEmailBetreff.Items.Remove("%regex4%")
			ddlVariablesEmailBody.Items.Remove("%regex4%")
			ddlFaxNumber.Items.Remove("%regex4%")
			ddlFaxEmailTo.Items.Remove("%regex4%")
		End If
	End Sub
	'END: Regex 4

	'START: Regex 5
	Public Sub chbRegex5_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex5.CheckedChanged
		' This follows the Regex 4 handler for the %regex5% token. The dropdowns named in both
		' branches must stay identical, or a token would be left behind after unticking or never
		' offered after ticking.
		If chbRegex5.Checked = True Then
			ddlStampVariables.Items.Add("%regex5%")
			ddlPDFTitelVariables.Items.Add("%regex5%")
			ddlPDFVerfasserVariables.Items.Add("%regex5%")
			ddlPDFThemaVariables.Items.Add("%regex5%")
			ddlPDFStichwoerterVariables.Items.Add("%regex5%")
			ddlStorePathVariables.Items.Add("%regex5%")
			ddlFileNameVariables.Items.Add("%regex5%")
			ddlScanlogVariables.Items.Add("%regex5%")
			ddlMetaFileTextVariables.Items.Add("%regex5%")
			ddlMetaFileStoreVariables.Items.Add("%regex5%")
			ddlVariablesEmailBetreff.Items.Add("%regex5%")
			ddlVariablesEmailBody.Items.Add("%regex5%")
			ddlFaxNumber.Items.Add("%regex5%")
			ddlFaxEmailTo.Items.Add("%regex5%")
			ddlESMVariables.Items.Add("%regex5%")
			ddlAddBarcodeStampVar.Items.Add("%regex5%")
			varlst.Add("%regex5%")
		Else
			varlst.Remove("%regex5%")
			ddlAddBarcodeStampVar.Items.Remove("%regex5%")
			ddlESMVariables.Items.Remove("%regex5%")
			ddlStampVariables.Items.Remove("%regex5%")
			ddlPDFTitelVariables.Items.Remove("%regex5%")
			ddlPDFVerfasserVariables.Items.Remove("%regex5%")
			ddlPDFThemaVariables.Items.Remove("%regex5%")
			ddlPDFStichwoerterVariables.Items.Remove("%regex5%")
			ddlStorePathVariables.Items.Remove("%regex5%")
			ddlFileNameVariables.Items.Remove("%regex5%")
			ddlScanlogVariables.Items.Remove("%regex5%")
			ddlMetaFileTextVariables.Items.Remove("%regex5%")
			ddlMetaFileStoreVariables.Items.Remove("%regex5%")
			ddlVariablesEmailBetreff.Items.Remove("%regex5%")
			ddlVariablesEmailBody.Items.Remove("%regex5%")
			ddlFaxNumber.Items.Remove("%regex5%")
			ddlFaxEmailTo.Items.Remove("%regex5%")
		End If
	End Sub
	'END: Regex 5

	'START: Regex 6
	Public Sub chbRegex6_CheckChanged(sender As Object, e As EventArgs) Handles chbRegex6.CheckedChanged
		' This follows the same add-or-remove pattern for %regex6%, with the same sixteen
		' dropdowns plus varlst in each branch.
		If chbRegex6.Checked = True Then
			ddlStampVariables.Items.Add("%regex6%")
			ddlPDFTitelVariables.Items.Add("%regex6%")
			ddlPDFVerfasserVariables.Items.Add("%regex6%")
			ddlPDFThemaVariables.Items.Add("%regex6%")
			ddlPDFStichwoerterVariables.Items.Add("%regex6%")
			ddlStorePathVariables.Items.Add("%regex6%")
			ddlFileNameVariables.Items.Add("%regex6%")
			ddlScanlogVariables.Items.Add("%regex6%")
			ddlMetaFileTextVariables.Items.Add("%regex6%")
			ddlMetaFileStoreVariables.Items.Add("%regex6%")
			ddlVariablesEmailBetreff.Items.Add("%regex6%")
			ddlVariablesEmailBody.Items.Add("%regex6%")
			ddlFaxNumber.Items.Add("%regex6%")
			ddlFaxEmailTo.Items.Add("%regex6%")
			ddlESMVariables.Items.Add("%regex6%")
			ddlAddBarcodeStampVar.Items.Add("%regex6%")
			varlst.Add("%regex6%")
		Else
			' Unticking reverses the add above by removing from varlst first, then from each
			' dropdown.
			varlst.Remove("%regex6%")
			ddlAddBarcodeStampVar.Items.Remove("%regex6%")
			ddlESMVariables.Items.Remove("%regex6%")
			ddlStampVariables.Items.Remove("%regex6%")
			ddlPDFTitelVariables.Items.Remove("%regex6%")
			ddlPDFVerfasserVariables.Items.Remove("%regex6%")
			ddlPDFThemaVariables.Items.Remove("%regex6%")
			ddlPDFStichwoerterVariables.Items.Remove("%regex6%")
			ddlStorePathVariables.Items.Remove("%regex6%")
			ddlFileNameVariables.Items.Remove("%regex6%")
			ddlScanlogVariables.Items.Remove("%regex6%")
			ddlMetaFileTextVariables.Items.Remove("%regex6%")
			ddlMetaFileStoreVariables.Items.Remove("%regex6%")
			ddlVariablesEmailBetreff.Items.Remove("%regex6%")
			ddlVariablesEmailBody.Items.Remove("%regex6%")
			ddlFaxNumber.Items.Remove("%regex6%")
			ddlFaxEmailTo.Items.Remove("%regex6%")
		End If
	End Sub
	'END: Regex 6
End Class
