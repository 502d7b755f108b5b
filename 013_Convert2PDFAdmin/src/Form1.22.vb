' Keeps the form's option controls consistent with one another whenever the output format or a
' page-splitting checkbox changes. Each handler reads the current selection and shows, hides,
' enables, disables or clears the dependent controls, so the result depends only on the latest
' state. Fixed-page splitting and barcode splitting exclude each other: changing one checkbox sets
' the other, which raises the other's CheckedChanged handler in turn. Every handler catches any
' exception and passes its message to Logging with the form and method name, so a failure leaves
' the controls part-way updated.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub UpdateOutputFormatControls(ByVal sender As Object, ByVal e As EventArgs) Handles ddlOutputFormat.SelectedValueChanged
        Try
            ' Only plain "pdf" clears the warning label; every other format shows
            ' lblAttentionOutputFormat, and the store path turns red only when LoopSecurity is
            ' True.
            If ddlOutputFormat.SelectedItem = "pdf" Then
                txbFinalStorePath.BackColor = Color.White
                lblAttentionOutputFormat.Visible = False
            Else
                If LoopSecurity = True Then
                    txbFinalStorePath.BackColor = Color.Red
                    lblAttentionOutputFormat.Visible = True
                Else
                    txbFinalStorePath.BackColor = Color.White
                    lblAttentionOutputFormat.Visible = True
                End If

            End If


            ' Both spellings, "tif" and "tiff", show the TIFF compression and DPI controls; any
            ' other format hides them.
            If ddlOutputFormat.SelectedItem = "tif" Or ddlOutputFormat.SelectedItem = "tiff" Then
                ddlTifCompression.Visible = True
                lblTifCompression.Visible = True
                ddlDPIConvert2TIF.Visible = True
                lblTifRes1.Visible = True
                lblTifRes2.Visible = True
            Else
                ddlTifCompression.Visible = False
                lblTifCompression.Visible = False
                ddlDPIConvert2TIF.Visible = False
                lblTifRes1.Visible = False
                lblTifRes2.Visible = False
            End If

            ' For "jpg" the follow-up actions are unchecked as well as disabled, so no earlier
            ' selection stays active; choosing another format re-enables them but leaves them
            ' unchecked.
            If ddlOutputFormat.SelectedItem = "jpg" Then
                chbEmailAttachment.Enabled = False
                chbEmailAttachment.Checked = False
                chbFaxSendFax.Checked = False
                chbFaxSendFax.Enabled = False
                chbPrint.Checked = False
                chbPrint.Enabled = False
                chbSAPExport.Checked = False
                chbSAPExport.Enabled = False
                chbCreateMetafile.Checked = False
                chbCreateMetafile.Enabled = False
                chbEnableESM.Checked = False
                chbEnableESM.Enabled = False
            Else
                chbEmailAttachment.Enabled = True
                chbFaxSendFax.Enabled = True
                chbPrint.Enabled = True
                chbSAPExport.Enabled = True
                chbCreateMetafile.Enabled = True
                chbEnableESM.Enabled = True
            End If


            ' The insert-before-first and insert-after-last options are disabled for pdfa,
            ' pdfarch, tiff, tif, jpg and gif, but they are not unchecked, so a previous choice
            ' stays selected.
            If ddlOutputFormat.SelectedItem = "pdfa" Or ddlOutputFormat.SelectedItem = "pdfarch" Or ddlOutputFormat.SelectedItem = "tiff" Or
            ddlOutputFormat.SelectedItem = "tif" Or ddlOutputFormat.SelectedItem = "jpg" Or ddlOutputFormat.SelectedItem = "gif" Then
                rdbFileExistInsertAfterLast.Enabled = False
                rdbFileExistInsertBeforeFirst.Enabled = False
            Else
                rdbFileExistInsertAfterLast.Enabled = True
                rdbFileExistInsertBeforeFirst.Enabled = True
            End If

            If ddlOutputFormat.SelectedItem = "pdfa" Or ddlOutputFormat.SelectedItem = "docx" Then

                ' When both flags are False, the notice appears in the display language and the
                ' selection falls back to index 0. An Anzeigesprache other than "Deutsch" or
                ' "English" shows no notice, but the reset still happens.
                If AbbyActivate = False And IsEnterpriseLicense = False Then
                    Select Case Anzeigesprache
                        Case "Deutsch"
                            MsgBox("Die Enterprise-Lizenz dieses Programms enthält nicht die ABBY-Lizenz. Die Erstellung von pdfa-Dokumenten kann deshalb unter Beachtung der Abby-Vorschriften nicht genutzt werden." _
                                    )
                        Case "English"
                            MsgBox("The enterprise license for this program does not include the ABBY license. Creating pdfa documents without the ABBY license is therefore not possible.")
                    End Select


                    ' Setting SelectedIndex raises SelectedValueChanged again, so this handler
                    ' runs for the item at index 0 before the current call continues.
                    ddlOutputFormat.SelectedIndex = 0
                End If

                ' The empty Then branch means the tracker notice appears only when AbbyActivate is
                ' False and IsEnterpriseLicense is True. The test reads only the flags, so it runs
                ' even after the reset above.
                If AbbyActivate = True Or IsEnterpriseLicense = False Then
                Else
                    Select Case Anzeigesprache
                        Case "Deutsch"
                            MsgBox("Die Enterprise-Lizenz dieses Programms enthält keine Genehmigung für die Tracker-Ausgabe. Tracker-Finalisierungsparameter können nicht genutzt werden." _
                                    )
                        Case "English"
                            MsgBox("The enterprise license for this program does not include any authorization for tracker output. Tracker finalization parameters cannot be used.")
                    End Select
                End If
            End If
        Catch ex As Exception
            ' The German prefix, form name and method name identify where the exception occurred
            ' in the log.
            Logging("Fehler im Ablauf: " + ex.Message, "Form1", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Public Sub llbEmailExample_Click(ByVal sender As Object, ByVal e As EventArgs) Handles llbEmailExample.Click
        Try
            Dim strEmailBody As String

            ' Any format other than "text" gets the sample body, and "text" gets a notice instead.
            ' The ElseIf covers the remaining case, so txbEmailBody is overwritten each time.
            If ddlOutputFormat.SelectedItem <> "text" Then
                strEmailBody = "This is a test mail" + vbNewLine +
                                "Your very best regards" + vbNewLine +
                                "Your IPA-Server"
                txbEmailBody.Text = strEmailBody
            ElseIf ddlOutputFormat.SelectedItem = "text" Then
                strEmailBody = "You did not choose the correct output format"
                txbEmailBody.Text = strEmailBody
            End If
        Catch ex As Exception
            Logging("Fehler im Ablauf: " + ex.Message, "Form1", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub UpdateFixedPageSplittingControls(ByVal sender As Object, ByVal e As EventArgs) Handles chbFixedPageSplitting.CheckedChanged
        Try
            ' Checking fixed-page splitting unchecks barcode splitting and its delete-page option
            ' and disables the barcode inputs. Unchecking chbBarcodeSplit raises
            ' UpdateBarcodeSplitControls, which hides those barcode controls.
            If chbFixedPageSplitting.Checked = True Then
                txbFixedPageSplittingValue.Visible = True
                lblFixedPageSplittingValue.Visible = True
                chbBarcodeSplit.Enabled = False
                lblFixedPageSplitActive.Visible = True

                chbBarcodeSplit.Checked = False
                chbDeleteBarcodepage.Checked = False
                chbDeleteBarcodepage.Enabled = False
                txbBarcodeSplitValue.Enabled = False
                ddlBarcodetypTrennen.Enabled = False
            Else
                ' Unchecking re-enables the barcode controls but does not restore the checked
                ' states cleared above.
                txbFixedPageSplittingValue.Visible = False
                lblFixedPageSplittingValue.Visible = False
                chbBarcodeSplit.Enabled = True

                lblFixedPageSplitActive.Visible = False

                chbDeleteBarcodepage.Enabled = True
                txbBarcodeSplitValue.Enabled = True
                ddlBarcodetypTrennen.Enabled = True
            End If

        Catch ex As Exception
            Logging("Fehler im Ablauf: " + ex.Message, "Form1", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub UpdateBarcodeSplitControls(ByVal sender As Object, ByVal e As EventArgs) Handles chbBarcodeSplit.CheckedChanged
        Try
            ' Unchecking chbFixedPageSplitting raises UpdateFixedPageSplittingControls, whose Else
            ' branch re-enables the barcode inputs. The next line then disables the fixed-page
            ' checkbox, so both modes cannot be chosen together.
            If chbBarcodeSplit.Checked = True Then
                chbFixedPageSplitting.Checked = False
                chbFixedPageSplitting.Enabled = False
                lblBarcodeSplitActive.Visible = True
            Else
                chbFixedPageSplitting.Enabled = True
                lblBarcodeSplitActive.Visible = False
            End If
            ' The barcode detail controls follow the same checkbox, tested a second time after the
            ' exclusivity step.
            If chbBarcodeSplit.Checked = True Then
                lblBarcodesplit1.Visible = True
                lblBarcodesplit2.Visible = True
                Label100.Visible = True
                txbBarcodeSplitValue.Visible = True
                chbDeleteBarcodepage.Visible = True
                ddlBarcodetypTrennen.Visible = True
            Else
                lblBarcodesplit1.Visible = False
                lblBarcodesplit2.Visible = False
                Label100.Visible = False
                txbBarcodeSplitValue.Visible = False
                chbDeleteBarcodepage.Visible = False
                ddlBarcodetypTrennen.Visible = False
            End If
        Catch ex As Exception
            ' Logged the same way as the other handlers, so any controls not yet updated keep
            ' their previous visibility.
            Logging("Fehler im Ablauf: " + ex.Message, "Form1", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
