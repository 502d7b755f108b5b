' Keeps the variable pickers on the form in step with OCR zones 4 and 5. When a zone's checkbox is
' ticked, its token is added to every variable dropdown and to varlst. When it is cleared, the
' token is taken out of all of them and the zone's coordinates are erased. The two handlers are
' identical except for the zone number, so a change to one should be made to the other.
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports GdPicture14
Imports Newtonsoft.Json
Imports Mail
Imports pelvozo
Imports Microsoft.Identity.Client
Imports zalratecrive
Imports System.Security.AccessControl
Imports ipa_api
Imports garnodex
Imports NativeSDK.Settings

Imports LicenseSpring
Imports System.Net.Http

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every change of the box's state, including changes made from code, so loading saved
    ''' settings that tick the box also publishes the token. Each of the nineteen dropdowns receives
    ''' the same literal "&amp;&amp;Zone4&amp;&amp;". The removal branch matches it by string
    ''' equality, so the spelling must stay identical in both branches.
    ''' </summary>
    Public Sub chbOCRZone4_CheckChanged(sender As Object, e As EventArgs) Handles chbOCRZone4.CheckedChanged
        ' Add does not check for an existing entry. Because CheckedChanged fires only when the
        ' state actually flips, adds and removes alternate and each list holds at most one copy.
        If chbOCRZone4.Checked = True Then
            ddlStampVariables.Items.Add("&&Zone4&&")
            ddlPDFTitelVariables.Items.Add("&&Zone4&&")
            ddlPDFVerfasserVariables.Items.Add("&&Zone4&&")
            ddlPDFThemaVariables.Items.Add("&&Zone4&&")
            ddlPDFStichwoerterVariables.Items.Add("&&Zone4&&")
            ddlStorePathVariables.Items.Add("&&Zone4&&")
            ddlFileNameVariables.Items.Add("&&Zone4&&")
            ddlScanlogVariables.Items.Add("&&Zone4&&")
            ddlMetaFileTextVariables.Items.Add("&&Zone4&&")
            ddlMetaFileStoreVariables.Items.Add("&&Zone4&&")
            ddlVariablesEmailBetreff.Items.Add("&&Zone4&&")
            ddlVariablesEmailBody.Items.Add("&&Zone4&&")
            ddlFaxNumber.Items.Add("&&Zone4&&")
            ddlFaxEmailTo.Items.Add("&&Zone4&&")
            ddlVariablesEmailAn.Items.Add("&&Zone4&&")
            ddlVariablesEmailCC.Items.Add("&&Zone4&&")
            ddlVariablesEmailBCC.Items.Add("&&Zone4&&")
            ddlESMVariables.Items.Add("&&Zone4&&")
            ddlAddBarcodeStampVar.Items.Add("&&Zone4&&")
            ' varlst is updated after the dropdowns, so it holds the same tokens as them. It
            ' presumably feeds code elsewhere that resolves variables.
            varlst.Add("&&Zone4&&")
        Else
            ' The removal branch covers the same nineteen dropdowns as the add branch, only in a
            ' different order. A combo box's Items.Remove does nothing when the token is absent,
            ' so unticking a zone that was never added does not throw.
            varlst.Remove("&&Zone4&&")
            ddlAddBarcodeStampVar.Items.Remove("&&Zone4&&")
            ddlESMVariables.Items.Remove("&&Zone4&&")
            ddlVariablesEmailAn.Items.Remove("&&Zone4&&")
            ddlVariablesEmailCC.Items.Remove("&&Zone4&&")
            ddlVariablesEmailBCC.Items.Remove("&&Zone4&&")
            ddlStampVariables.Items.Remove("&&Zone4&&")
            ddlPDFTitelVariables.Items.Remove("&&Zone4&&")
            ddlPDFVerfasserVariables.Items.Remove("&&Zone4&&")
            ddlPDFThemaVariables.Items.Remove("&&Zone4&&")
            ddlPDFStichwoerterVariables.Items.Remove("&&Zone4&&")
            ddlStorePathVariables.Items.Remove("&&Zone4&&")
            ddlFileNameVariables.Items.Remove("&&Zone4&&")
            ddlScanlogVariables.Items.Remove("&&Zone4&&")
            ddlMetaFileTextVariables.Items.Remove("&&Zone4&&")
            ddlMetaFileStoreVariables.Items.Remove("&&Zone4&&")
            ddlVariablesEmailBetreff.Items.Remove("&&Zone4&&")
            ddlVariablesEmailBody.Items.Remove("&&Zone4&&")
            ddlFaxNumber.Items.Remove("&&Zone4&&")
            ddlFaxEmailTo.Items.Remove("&&Zone4&&")
            ' The coordinates are cleared only when the zone is turned off, so a disabled zone
            ' does not keep an old region. Turning the zone back on leaves the field empty until
            ' it is filled in again.
            txbOCRZone4Coordinates.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' This is the same add and remove pattern for zone 5, using the token
    ''' "&amp;&amp;Zone5&amp;&amp;" and its own coordinates textbox.
    ''' </summary>
    Public Sub chbOCRZone5_CheckChanged(sender As Object, e As EventArgs) Handles chbOCRZone5.CheckedChanged
        If chbOCRZone5.Checked = True Then
            ddlStampVariables.Items.Add("&&Zone5&&")
            ddlPDFTitelVariables.Items.Add("&&Zone5&&")
            ddlPDFVerfasserVariables.Items.Add("&&Zone5&&")
            ddlPDFThemaVariables.Items.Add("&&Zone5&&")
            ddlPDFStichwoerterVariables.Items.Add("&&Zone5&&")
            ddlStorePathVariables.Items.Add("&&Zone5&&")
            ddlFileNameVariables.Items.Add("&&Zone5&&")
            ddlScanlogVariables.Items.Add("&&Zone5&&")
            ddlMetaFileTextVariables.Items.Add("&&Zone5&&")
            ddlMetaFileStoreVariables.Items.Add("&&Zone5&&")
            ddlVariablesEmailBetreff.Items.Add("&&Zone5&&")
            ddlVariablesEmailBody.Items.Add("&&Zone5&&")
            ddlFaxNumber.Items.Add("&&Zone5&&")
            ddlFaxEmailTo.Items.Add("&&Zone5&&")
            ddlVariablesEmailAn.Items.Add("&&Zone5&&")
            ddlVariablesEmailCC.Items.Add("&&Zone5&&")
            ddlVariablesEmailBCC.Items.Add("&&Zone5&&")
            ddlESMVariables.Items.Add("&&Zone5&&")
            ddlAddBarcodeStampVar.Items.Add("&&Zone5&&")
            ' As with zone 4, varlst gets the token last so that it matches the dropdowns.
            varlst.Add("&&Zone5&&")
        Else
            varlst.Remove("&&Zone5&&")
            ddlAddBarcodeStampVar.Items.Remove("&&Zone5&&")
            ddlESMVariables.Items.Remove("&&Zone5&&")
            ddlVariablesEmailAn.Items.Remove("&&Zone5&&")
            ddlVariablesEmailCC.Items.Remove("&&Zone5&&")
            ddlVariablesEmailBCC.Items.Remove("&&Zone5&&")
            ddlStampVariables.Items.Remove("&&Zone5&&")
            ddlPDFTitelVariables.Items.Remove("&&Zone5&&")
            ddlPDFVerfasserVariables.Items.Remove("&&Zone5&&")
            ddlPDFThemaVariables.Items.Remove("&&Zone5&&")
            ddlPDFStichwoerterVariables.Items.Remove("&&Zone5&&")
            ddlStorePathVariables.Items.Remove("&&Zone5&&")
            ddlFileNameVariables.Items.Remove("&&Zone5&&")
            ddlScanlogVariables.Items.Remove("&&Zone5&&")
            ddlMetaFileTextVariables.Items.Remove("&&Zone5&&")
            ddlMetaFileStoreVariables.Items.Remove("&&Zone5&&")
            ddlVariablesEmailBetreff.Items.Remove("&&Zone5&&")
            ddlVariablesEmailBody.Items.Remove("&&Zone5&&")
            ddlFaxNumber.Items.Remove("&&Zone5&&")
            ddlFaxEmailTo.Items.Remove("&&Zone5&&")
            ' Only zone 5's coordinates are reset here, and zone 4's field is left untouched.
            txbOCRZone5Coordinates.Text = ""
        End If
    End Sub

End Class
