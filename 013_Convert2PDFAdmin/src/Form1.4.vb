' Applies the licensing state to this form by setting up the LicenseSpring manager, loading and
' checking the current license, and enabling or disabling edition-specific controls from flags
' held elsewhere on the form. InitializeLicense configures the shared manager singleton that
' TryToLoadLicense_v8 later reads through GetInstance, and both hand unexpected license exceptions
' to ShowLicenseError, which ends the process. The three Deactivate methods each read one edition
' flag and set a fixed group of controls either way, so calling one again after its flag changes
' brings the UI back in line.
Imports System.IO
Imports LicenseSpring

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub InitializeLicense()
        Try
            ' The configuration is kept in a form field as well as passed to Initialize, so it
            ' stays reachable after this method returns.
            configuration = LSConfig.CreateConfiguration()
            Dim manager As ILicenseManager = LicenseSpring.LicenseManager.GetInstance()
            manager.Initialize(configuration, Nothing)

            Dim currentLicense As License = manager.CurrentLicense()

            ' LocalCheck runs only for a license that exists and was not activated offline; any
            ' exception it throws goes to ShowLicenseError and ends the program.
            If currentLicense IsNot Nothing AndAlso Not currentLicense.IsOfflineActivated() Then
                currentLicense.LocalCheck()

            End If
        Catch ex As Exception
            ShowLicenseError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the current license passes its local check. An expired license shows a
    ''' message and returns False, and every other failure goes to ShowLicenseError.
    ''' </summary>
    Function TryToLoadLicense_v8() As Boolean
        ' Keeps licenseSpring.json and LicenseCheck.json mirrored: whichever one exists is copied
        ' to the missing one. When both exist or neither exists, nothing is copied. appPath is
        ' joined without a separator, so it must already end with one.
        If File.Exists(appPath & "licenseSpring.json") Then
            If Not File.Exists(appPath & "LicenseCheck.json") Then
                ' File.Copy without overwrite is used only after confirming the target is absent,
                ' so it does not fail on an existing file.
                File.Copy(appPath & "licenseSpring.json", appPath & "LicenseCheck.json")
            End If
        Else
            If File.Exists(appPath & "LicenseCheck.json") Then
                File.Copy(appPath & "LicenseCheck.json", appPath & "licenseSpring.json")
            End If
        End If

        Try
            ' Deine Logik, um die Lizenz zu laden
            Dim manager As ILicenseManager = LicenseSpring.LicenseManager.GetInstance()
            ' The result is stored in the MyLicense form field, so other code sees the license
            ' loaded here.
            MyLicense = manager.CurrentLicense()

            MyLicense.LocalCheck()
            ' http://support.licensespring.com/license-states
            Dim t = MyLicense.IsValid()

            Return True
        Catch ex As Exception
            ' Expiry is handled here with its own message and a False return, so an expired
            ' license does not reach ShowLicenseError and its forced exit.
            If TypeOf ex Is LicenseSpring.LicenseExpiredException Then
                Dim message = "Ihre Lizenz ist abgelaufen. Das Programm kann nicht mehr ausgeführt werden"
                MessageBox.Show(Me, message)
                Return False
            Else
                ShowLicenseError(ex)

            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shows one message for the first exception type that matches, then a connection message
    ''' chosen by display language, then exits the process. Callers never continue after it returns.
    ''' </summary>
    Private Sub ShowLicenseError(ByVal ex As Exception)
        If TypeOf ex Is LicenseSpringException Then
            System.Windows.Forms.MessageBox.Show("Es gibt ein Problem mit Ihrer Lizenz: " & ex.Message & "Bitte Wenden Sie sich an den Support von IPA Scan", "Lizenzproblem")
        ElseIf TypeOf ex Is LicenseActivationException Then
            System.Windows.Forms.MessageBox.Show("Es gibt ein Probelm mit der Lizenzaktivierung: " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is LicenseExpiredException Then
            System.Windows.Forms.MessageBox.Show("Ihre Lizenz ist abgelaufen. " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is ActivationFileException Then
            System.Windows.Forms.MessageBox.Show("Es gibt ein Problem mit der Aktivierungsdatei: " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is LicenseNotFoundException Then
            System.Windows.Forms.MessageBox.Show("Es konnte keine Lizenz gefunden werden: " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is LicenseServerException Then
            System.Windows.Forms.MessageBox.Show("Der Lizenzerver gab eine Fehlermeldung zurück: " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is LicenseStateException Then
            System.Windows.Forms.MessageBox.Show("Die Lizenz hat Null eine ungültige status: " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is DeviceNotLicensedException Then
            System.Windows.Forms.MessageBox.Show("Dieses Gerät ist nun für die Lizenz lizensiert: " & ex.Message, "Lizenzproblem")
        ElseIf TypeOf ex Is UnknownLicenseSpringException Then
            System.Windows.Forms.MessageBox.Show("Wir konnten Ihre Anfagre nicht verarbeiten: " & ex.Message, "Lizenzproblem")
        Else
            ' Any exception type not listed above gets this generic message without ex.Message.
            System.Windows.Forms.MessageBox.Show("Wir konnten keine Lizenz für diese Installation finden oder eine Lizenz ist ungültig. Bitte kontaktieren Sie umgehend das Office von IPA Scan", "Lizenzproblem")
        End If
        ' Only "Deutsch" and "English" produce the second message; any other Anzeigesprache value
        ' shows none before the exit.
        Select Case Anzeigesprache
            Case "Deutsch"
                MsgBox("Es ist kein Zugriff auf unseren Lizenzserver möglich, bitte überprüfen Sie die Verbindung")
            Case "English"

                MsgBox("There is currently no access to our license server, please check the connection")
        End Select
        ' Exit code 0 is returned even though the exit is caused by a license error.
        Environment.Exit(0)

    End Sub

    ''' <summary>
    ''' Either an enterprise license or master-server status unlocks these features; only when both
    ''' flags are False are they locked.
    ''' </summary>
    Public Sub DeactivateFunctionsBecauseItIsNotEnteprise()
        Try
            ' Both operands are plain Booleans, so the non-short-circuit And gives the same result
            ' as AndAlso.
            If IsEnterpriseLicense = False And IsMasterServer = False Then 'ordinary customer

                chbTMActive.Enabled = False
                ' Locking also clears these two checkboxes, so a saved True setting is switched
                ' off for non-enterprise customers.
                chbTMActive.Checked = False
                chbFaxSendFax.Enabled = False
                chbFaxSendFax.Checked = False
                ddlMaxThreads.Enabled = False
                chbEnableESM.Enabled = False
                chbDeletePagesWithSpecificText.Enabled = False
                ' The lblEnt labels are shown only in the locked state, and are hidden again when
                ' the features are unlocked.
                lblEnt1.Visible = True
                lblEnt2.Visible = True
                lblEnt3.Visible = True
                lblEnt4.Visible = True
                lblEnt5.Visible = True
                lblEnt6.Visible = True
                btnOmrTemplateCreator.Enabled = False
                ZoneOCRSelector.chbIsBlank.Enabled = False
                ZoneOCRSelector.txbBlankConfidence.Enabled = False
                ' An exception in this Try is swallowed, and any controls already set keep their
                ' new state.
                chbEmailSplitAttachment.Enabled = False

            Else

                ' Unlocking re-enables controls but does not re-check the boxes cleared above, and
                ' it does not change chbFaxSendFax.
                chbTMActive.Enabled = True
                ddlMaxThreads.Enabled = True
                chbEnableESM.Enabled = True
                chbDeletePagesWithSpecificText.Enabled = True
                lblEnt1.Visible = False
                lblEnt2.Visible = False
                lblEnt3.Visible = False
                lblEnt4.Visible = False
                lblEnt5.Visible = False
                lblEnt6.Visible = False
                btnOmrTemplateCreator.Enabled = True
                ZoneOCRSelector.chbIsBlank.Enabled = True
                ZoneOCRSelector.txbBlankConfidence.Enabled = True
                chbEmailSplitAttachment.Enabled = True

            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub DeactivateFunctionsBecauseItIsSelvoLio()
        Try
            ' This edition disables most configuration panels and presets barcode splitting on the
            ' value "SelvoLio".
            If IsSelvoLioEdition = True Then
                pnlInputMail.Enabled = False
                pnlXerox.Enabled = False
                pnlIpaInpunt.Enabled = False
                pnlPDFSettings.Enabled = False
                pnlOCR.Enabled = False
                pnlBarcode.Enabled = False
                pnlStamps.Enabled = False
                pnlPictureEnhancement.Enabled = False
                pnlDataExchanger.Enabled = False
                pnlOtherSettings.Enabled = False
                pnlCloud.Enabled = False
                pnlElneLin.Enabled = False
                pnlEmail.Enabled = False
                pnlESM.Enabled = False
                chbPageCountFinalPDF.Enabled = False
                chbScanlog.Enabled = False
                chbExtractTextAsMetafile.Enabled = False
                chbSwissQr.Enabled = False
                chbAttachMetadataFileToPDF.Enabled = False
                pnlPrint.Enabled = False
                pnlSAP.Enabled = False
                pnlScan2Home.Enabled = False
                chbBarcodeSplit.Checked = True
                lblBarcodesplit1.Visible = True
                txbBarcodeSplitValue.Text = "SelvoLio"
                txbBarcodeSplitValue.Visible = True
                ' FindString does a case-insensitive prefix match. If no item starts with
                ' "Code39", it returns -1, which leaves the list with no selection.
                ddlBarcodetypTrennen.SelectedIndex = ddlBarcodetypTrennen.FindString("Code39")
                chbBC1.Checked = True
                ddlBC1Typ.SelectedIndex = ddlBC1Typ.FindString("Code39")

            Else

                ' The else branch re-enables the panels only; the barcode split presets written
                ' above stay as they are.
                pnlInputMail.Enabled = True
                pnlXerox.Enabled = True
                pnlIpaInpunt.Enabled = True
                pnlPDFSettings.Enabled = True
                pnlOCR.Enabled = True
                pnlBarcode.Enabled = True
                pnlStamps.Enabled = True
                pnlPictureEnhancement.Enabled = True
                pnlDataExchanger.Enabled = True
                pnlOtherSettings.Enabled = True
                pnlCloud.Enabled = True
                pnlElneLin.Enabled = True
                pnlEmail.Enabled = True
                pnlESM.Enabled = True
                chbPageCountFinalPDF.Enabled = True
                chbScanlog.Enabled = True
                chbExtractTextAsMetafile.Enabled = True
                chbSwissQr.Enabled = True
                chbAttachMetadataFileToPDF.Enabled = True
                pnlPrint.Enabled = True
                pnlSAP.Enabled = True
                pnlScan2Home.Enabled = True

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Despite the method name, this both unlocks the AI controls when IsAIEdition is True and
    ''' locks them when it is False.
    ''' </summary>
    Public Sub DeactivateFunctionsBecauseItIsNotAiEdition()
        Try
            If IsAIEdition Then
                txbChatGptPrompt.ReadOnly = False
                btnTestChatGPT.Enabled = True
                chbChatGptAcceptPrivacy.Enabled = True
                chbChatGtpRecognizeDoctype.Enabled = True
                txbChatGptTemperature.Enabled = True
            Else
                ' The prompt is made read-only instead of disabled, so its text can still be
                ' selected and scrolled.
                txbChatGptPrompt.ReadOnly = True
                btnTestChatGPT.Enabled = False
                chbChatGptAcceptPrivacy.Enabled = False
                chbChatGtpRecognizeDoctype.Enabled = False
                txbChatGptTemperature.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
