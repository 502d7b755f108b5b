' Keeps the form's variable pick-lists in step with the mailbox-watch checkbox. When the box is
' ticked, the mailbox variable names in varsEmail go into ddlNewDataExchangerVariable. The fixed
' entries resFormDefaultvarNone, resFormVariablenTypDocname, resFormVariablenTypDocNr and
' resFormVariablenTypDefaultQueue go into the other dropdowns and into the shared varlst
' collection. Unticking removes the same entries again. The add and remove halves mirror each
' other, so a tick followed by an untick returns every list to its earlier contents.
Imports System.Drawing.Imaging
Imports GdPicture14
Imports ipa_api
Imports zalratecrive.GoogleDriveService
Imports zalratecrive.itC_DriveFile
Imports Google.Apis.Drive.v3.Data
Imports zalratec.gd_types
Imports System.Net.Http.Headers
Imports System.CodeDom
Imports NativeSDK.Settings
Imports iniFileClass
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs on each change of chbWatchMailbox.Checked, so the add branch and the remove branch
    ''' alternate with the checkbox state. Items.Add on a combo box does not reject duplicates. If
    ''' any of these dropdowns is also filled elsewhere with the same strings, a tick adds a second
    ''' copy, and an untick removes the first matching copy it finds.
    ''' </summary>
    Private Sub WatchMailboxCheckedChanged(c As Object, e As EventArgs) Handles chbWatchMailbox.CheckedChanged

        ' Only the varsEmail part is inside this Try. An exception in the fixed-entry section
        ' further down is not logged here and reaches the caller of the event.
        Try

            If chbWatchMailbox.Checked = True Then
                ' varsEmail is read into a local and walked in order, so its entries are appended
                ' to the end of ddlNewDataExchangerVariable in the same order. For example, an
                ' array of three names adds three items after whatever the list already holds.
                Dim lst As String() = varsEmail
                For Each varEMail As String In lst
                    ddlNewDataExchangerVariable.Items.Add(varEMail)
                Next
            Else
                ' Each name from varsEmail is removed by value. Items.Remove takes out only the
                ' first matching entry and leaves the list unchanged when the name is not present.
                ' Because of this, an untick with no earlier tick does not fail.
                Dim lst As String() = varsEmail
                For Each varEMail As String In lst
                    ddlNewDataExchangerVariable.Items.Remove(varEMail)
                Next
            End If
        Catch ex As Exception
            ' The log entry combines the resMiscLoggingInit prefix with the exception message. It
            ' is tagged with the resMiscError category and this handler's name, read through
            ' reflection so it follows any rename of the method.
            Logging(My.Resources.resMiscLoggingInit & ex.Message, My.Resources.resMiscError, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try




        ' Reads the checkbox a second time instead of using a stored value. Both blocks therefore
        ' see the same state, because nothing between them changes it.
        If chbWatchMailbox.Checked Then
            ' resFormDefaultvarNone is added first to each of these sixteen dropdowns. This puts
            ' it ahead of the other mailbox entries, which are appended further down in this
            ' branch.
            ddlStampVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlPDFTitelVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlPDFVerfasserVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlPDFThemaVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlPDFStichwoerterVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlStorePathVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlFileNameVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlScanlogVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlMetaFileTextVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlMetaFileStoreVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlVariablesEmailVon.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlVariablesEmailAn.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlVariablesEmailCC.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlVariablesEmailBCC.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlVariablesEmailBetreff.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlVariablesEmailBody.Items.Add(My.Resources.resFormDefaultvarNone)

            ' ddlESMVariables gets all four fixed entries in one block, in the order none,
            ' document name, document number, default queue. This differs from
            ' ddlAddBarcodeStampVar and varlst below, which start with the document name.
            ddlESMVariables.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlESMVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlESMVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlESMVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)


            ' The document-name entry goes into the same sixteen dropdowns that received
            ' resFormDefaultvarNone above. It lands right after that entry in each of them.
            ddlStampVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlPDFTitelVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlPDFVerfasserVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlPDFThemaVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlPDFStichwoerterVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlStorePathVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlFileNameVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlScanlogVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlMetaFileTextVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlMetaFileStoreVariables.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlVariablesEmailVon.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlVariablesEmailAn.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlVariablesEmailCC.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlVariablesEmailBCC.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlVariablesEmailBetreff.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlVariablesEmailBody.Items.Add(My.Resources.resFormVariablenTypDocname)


            ' Each dropdown gets the document number and then the default queue, paired per
            ' control. After this block each of the sixteen lists ends with none, document name,
            ' document number and default queue.
            ddlStampVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlStampVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlPDFTitelVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlPDFTitelVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlPDFVerfasserVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlPDFVerfasserVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlPDFThemaVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlPDFThemaVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlPDFStichwoerterVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlPDFStichwoerterVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlStorePathVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlStorePathVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlFileNameVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlFileNameVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlScanlogVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlScanlogVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlMetaFileTextVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlMetaFileTextVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlMetaFileStoreVariables.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlMetaFileStoreVariables.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlVariablesEmailVon.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlVariablesEmailVon.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlVariablesEmailAn.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlVariablesEmailAn.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlVariablesEmailCC.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlVariablesEmailCC.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlVariablesEmailBCC.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlVariablesEmailBCC.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlVariablesEmailBetreff.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlVariablesEmailBetreff.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)
            ddlVariablesEmailBody.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlVariablesEmailBody.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)

            ' ddlFaxEmailTo receives only two of the four entries, document name then none. The
            ' remove branch correspondingly takes out just these two.
            ddlFaxEmailTo.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlFaxEmailTo.Items.Add(My.Resources.resFormDefaultvarNone)

            ' The barcode stamp dropdown gets all four entries, starting with the document name.
            ' This order is the same one used for varlst right after it.
            ddlAddBarcodeStampVar.Items.Add(My.Resources.resFormVariablenTypDocname)
            ddlAddBarcodeStampVar.Items.Add(My.Resources.resFormDefaultvarNone)
            ddlAddBarcodeStampVar.Items.Add(My.Resources.resFormVariablenTypDocNr)
            ddlAddBarcodeStampVar.Items.Add(My.Resources.resFormVariablenTypDefaultQueue)

            ' varlst is filled alongside the dropdowns so that code reading varlst sees the same
            ' mailbox entries the user can pick. Its four Remove calls in the other branch must
            ' stay matched to these four Add calls.
            varlst.Add(My.Resources.resFormVariablenTypDocname)
            varlst.Add(My.Resources.resFormDefaultvarNone)
            varlst.Add(My.Resources.resFormVariablenTypDocNr)
            varlst.Add(My.Resources.resFormVariablenTypDefaultQueue)

        Else

            ' Inside the Else this condition is always true, since the outer test already failed.
            ' Everything below therefore runs on every untick.
            If chbWatchMailbox.Checked = False Then

                ' Removes the four entries from varlst by value, in the order they were added. If
                ' varlst is a generic list, a missing value makes Remove return False without
                ' throwing.
                varlst.Remove(My.Resources.resFormVariablenTypDocname)
                varlst.Remove(My.Resources.resFormDefaultvarNone)
                varlst.Remove(My.Resources.resFormVariablenTypDocNr)
                varlst.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ' Mirrors the four additions to ddlAddBarcodeStampVar. Each call removes one
                ' matching item, so one tick and one untick cancel out exactly.
                ddlAddBarcodeStampVar.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlAddBarcodeStampVar.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlAddBarcodeStampVar.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlAddBarcodeStampVar.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)

                ' Removal here follows a different order from the add branch. The first eight
                ' dropdowns drop resFormDefaultvarNone, then ddlESMVariables is handled, then the
                ' remaining eight. Order does not matter for correctness, because each Remove
                ' works by value and not by position.
                ddlStampVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlPDFTitelVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlPDFVerfasserVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlPDFThemaVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlPDFStichwoerterVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlStorePathVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlFileNameVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlScanlogVariables.Items.Remove(My.Resources.resFormDefaultvarNone)

                ' All four ESM entries are cleared together, matching the single block that added
                ' them.
                ddlESMVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlESMVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlESMVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlESMVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)

                ddlMetaFileTextVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlMetaFileStoreVariables.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlVariablesEmailVon.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlVariablesEmailAn.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlVariablesEmailCC.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlVariablesEmailBCC.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlVariablesEmailBetreff.Items.Remove(My.Resources.resFormDefaultvarNone)
                ddlVariablesEmailBody.Items.Remove(My.Resources.resFormDefaultvarNone)


                ' Takes the document-name entry out of the same sixteen dropdowns that received
                ' it. Any of these controls added to or dropped from the add branch must be
                ' changed here too, or entries pile up or linger.
                ddlStampVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlPDFTitelVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlPDFVerfasserVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlPDFThemaVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlPDFStichwoerterVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlStorePathVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlFileNameVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlScanlogVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlMetaFileTextVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlMetaFileStoreVariables.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlVariablesEmailVon.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlVariablesEmailAn.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlVariablesEmailCC.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlVariablesEmailBCC.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlVariablesEmailBetreff.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlVariablesEmailBody.Items.Remove(My.Resources.resFormVariablenTypDocname)

                ' Removes the document-number and default-queue pairs from each of the sixteen
                ' dropdowns. This completes the return to the lists' contents from before the
                ' tick.
                ddlStampVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlStampVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlPDFTitelVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlPDFTitelVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlPDFVerfasserVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlPDFVerfasserVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlPDFThemaVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlPDFThemaVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlPDFStichwoerterVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlPDFStichwoerterVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlStorePathVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlStorePathVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlFileNameVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlFileNameVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlScanlogVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlScanlogVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlMetaFileTextVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlMetaFileTextVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlMetaFileStoreVariables.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlMetaFileStoreVariables.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlVariablesEmailVon.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlVariablesEmailVon.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlVariablesEmailAn.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlVariablesEmailAn.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlVariablesEmailCC.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlVariablesEmailCC.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlVariablesEmailBCC.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlVariablesEmailBCC.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlVariablesEmailBetreff.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlVariablesEmailBetreff.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)
                ddlVariablesEmailBody.Items.Remove(My.Resources.resFormVariablenTypDocNr)
                ddlVariablesEmailBody.Items.Remove(My.Resources.resFormVariablenTypDefaultQueue)

                ' Only the two entries that ddlFaxEmailTo received are removed. Removing document
                ' number or default queue here would take items this handler never added.
                ddlFaxEmailTo.Items.Remove(My.Resources.resFormVariablenTypDocname)
                ddlFaxEmailTo.Items.Remove(My.Resources.resFormDefaultvarNone)
            End If
        End If

    End Sub

End Class
