' Switches which configuration panel the form shows when one of its PictureBox controls is
' clicked. The handlers work on three separate groups: four input panels, ten output panels and
' seven settings panels, each group with its own balken controls. Every show handler makes one
' panel of its group and one paired balken control visible, and hides the rest of that group, so
' the group acts like a tab strip whose state is held only in the controls' Visible flags. One
' more handler clears part of the settings group without showing anything. The input and settings
' handlers wrap their work in Try and pass any exception message to Logging with the handler's
' name, while the output handlers run without a Try block.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on a PictureBox16 click and leaves pnlInputMail with balken16 as the only visible pair
    ''' of the input group; the other three input handlers repeat this four-panel, four-balken
    ''' pattern with a different pair.
    ''' </summary>
    Private Sub ShowInputMailPanel(sender As Object, e As EventArgs) Handles PictureBox16.Click
        ' An exception from any assignment is caught here, so the group keeps whatever partial
        ' state the earlier lines produced and the error does not reach the caller of the Click
        ' event.
        Try
            pnlInputFolder.Visible = False
            pnlInputMail.Visible = True
            pnlIpaInpunt.Visible = False
            pnlXerox.Visible = False
            balken23.Visible = False
            balken16.Visible = True
            balken5.Visible = False
            balken24.Visible = False
        Catch ex As Exception
            ' GetCurrentMethod().Name gives this handler's own name, so renaming the Sub changes
            ' what Logging receives; the exception text goes in the first argument.
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking PictureBox23 leaves pnlIpaInpunt and balken23 visible; none of the input handlers
    ''' calls BringToFront, so the stacking order of the input panels is not changed by them.
    ''' </summary>
    Private Sub ShowIpaInputPanel(sender As Object, e As EventArgs) Handles PictureBox23.Click
        Try
            pnlInputFolder.Visible = False
            pnlInputMail.Visible = False
            pnlXerox.Visible = False
            pnlIpaInpunt.Visible = True
            balken16.Visible = False
            balken5.Visible = False
            balken23.Visible = True
            balken24.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Xerox input pair: pnlXerox and balken24 are shown and the other three input panels and
    ''' balken are hidden.
    ''' </summary>
    Private Sub ShowXeroxPanel(sender As Object, e As EventArgs) Handles PictureBox24.Click
        Try
            pnlInputFolder.Visible = False
            pnlInputMail.Visible = False
            pnlIpaInpunt.Visible = False
            pnlXerox.Visible = True
            balken16.Visible = False
            balken5.Visible = False
            balken23.Visible = False
            balken24.Visible = True
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Clears rather than switches: five settings panels and balken1, 2, 3, 4 and 8 are hidden,
    ''' while pnlPictureEnhancement, pnlDataExchanger, Balken20 and Balken21 keep their current
    ''' Visible value.
    ''' </summary>
    Private Sub HideSettingsPanels(sender As Object, e As EventArgs) Handles PictureBox15.Click
        Try
            pnlOtherSettings.Visible = False
            pnlOCR.Visible = False
            pnlBarcode.Visible = False
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Output-group handler for PictureBox14: pnlPrint and balken12 become the visible pair, and
    ''' the nine other output panels and ten other output balken are hidden. With no Try block, an
    ''' exception here propagates out of the Click handler.
    ''' </summary>
    Private Sub ShowPrintPanel(sender As Object, e As EventArgs) Handles PictureBox14.Click
        pnlPrint.Visible = True
        ' BringToFront moves the panel to the top of its parent's z-order, so it draws above any
        ' sibling control still visible in the same area.
        pnlPrint.BringToFront()
        pnlEmail.Visible = False
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlSAP.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        ' Balken25, 22, 19 and 17, like pnlESM, pnlCloud and pnlElneLin, are only ever hidden by
        ' these handlers, never shown by them.
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken17.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        Balken13.Visible = False
        ' Example: a click on PictureBox10 followed by one on PictureBox14 ends with pnlSAP and
        ' balken10 hidden and pnlPrint and balken12 visible.
        balken12.Visible = True
    End Sub

    ''' <summary>
    ''' Email pair: pnlEmail with Balken13; the capital B makes no difference because Visual Basic
    ''' names are case-insensitive.
    ''' </summary>
    Private Sub ShowEmailPanel(sender As Object, e As EventArgs) Handles PictureBox13.Click
        pnlEmail.Visible = True
        pnlEmail.BringToFront()
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlSAP.Visible = False
        pnlPrint.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken17.Visible = False
        balken12.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        Balken13.Visible = True
    End Sub

    ''' <summary>
    ''' Fax pair: pnlFax with balken18, which is set visible last after the other ten output balken
    ''' are cleared.
    ''' </summary>
    Private Sub ShowFaxPanel(sender As Object, e As EventArgs) Handles PictureBox12.Click
        pnlFax.Visible = True
        pnlFax.BringToFront()
        pnlMetadaten.Visible = False
        pnlScan2Home.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlSAP.Visible = False
        pnlEmail.Visible = False
        pnlPrint.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken17.Visible = False
        balken12.Visible = False
        Balken13.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
        balken18.Visible = True
    End Sub

    ''' <summary>
    ''' Metadata pair: pnlMetadaten with balken11. A new output panel needs a hide line in all seven
    ''' output show handlers, or it stays visible next to the chosen one.
    ''' </summary>
    Private Sub ShowMetadataPanel(sender As Object, e As EventArgs) Handles PictureBox11.Click
        pnlMetadaten.Visible = True
        pnlMetadaten.BringToFront()
        pnlScan2Home.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlSAP.Visible = False
        pnlEmail.Visible = False
        pnlPrint.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken17.Visible = False
        balken12.Visible = False
        Balken13.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = True
    End Sub

    ''' <summary>
    ''' SAP pair: pnlSAP with balken10.
    ''' </summary>
    Private Sub ShowSapPanel(sender As Object, e As EventArgs) Handles PictureBox10.Click
        pnlSAP.Visible = True
        pnlSAP.BringToFront()
        pnlScan2Home.Visible = False
        pnlAusgabeFilesystem.Visible = False
        pnlMetadaten.Visible = False
        pnlEmail.Visible = False
        pnlPrint.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken17.Visible = False
        balken12.Visible = False
        Balken13.Visible = False
        balken6.Visible = False
        balken9.Visible = False
        balken10.Visible = True
        balken11.Visible = False
    End Sub

    ''' <summary>
    ''' Scan2Home pair: pnlScan2Home with balken9.
    ''' </summary>
    Private Sub ShowScan2HomePanel(sender As Object, e As EventArgs) Handles PictureBox9.Click
        pnlScan2Home.Visible = True
        pnlScan2Home.BringToFront()
        pnlAusgabeFilesystem.Visible = False
        pnlSAP.Visible = False
        pnlMetadaten.Visible = False
        pnlEmail.Visible = False
        pnlPrint.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken17.Visible = False
        balken12.Visible = False
        Balken13.Visible = False
        balken6.Visible = False
        balken9.Visible = True
        balken10.Visible = False
        balken11.Visible = False
    End Sub

    ''' <summary>
    ''' Shows pnlOtherSettings with balken8 and hides the other six settings panels and six settings
    ''' balken, including Balken20 and Balken21, which no handler here sets visible.
    ''' </summary>
    Private Sub ShowOtherSettingsPanel(sender As Object, e As EventArgs) Handles PictureBox8.Click
        Try
            pnlOtherSettings.Visible = True
            pnlOtherSettings.BringToFront()
            pnlOCR.Visible = False
            pnlBarcode.Visible = False
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False
            pnlPictureEnhancement.Visible = False
            pnlDataExchanger.Visible = False
            Balken20.Visible = False
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = True
            Balken21.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Output-filesystem pair: pnlAusgabeFilesystem with balken6, completing the seven output show
    ''' handlers.
    ''' </summary>
    Private Sub ShowOutputFilesystemPanel(sender As Object, e As EventArgs) Handles PictureBox6.Click
        pnlAusgabeFilesystem.Visible = True
        pnlAusgabeFilesystem.BringToFront()
        pnlScan2Home.Visible = False
        pnlSAP.Visible = False
        pnlMetadaten.Visible = False
        pnlEmail.Visible = False
        pnlPrint.Visible = False
        pnlFax.Visible = False
        pnlESM.Visible = False
        pnlCloud.Visible = False
        pnlElneLin.Visible = False
        balken25.Visible = False
        balken22.Visible = False
        balken19.Visible = False
        balken18.Visible = False
        balken17.Visible = False
        balken12.Visible = False
        Balken13.Visible = False
        balken6.Visible = True
        balken9.Visible = False
        balken10.Visible = False
        balken11.Visible = False
    End Sub

    ''' <summary>
    ''' Input-folder pair: pnlInputFolder with balken5, the fourth input pair.
    ''' </summary>
    Private Sub ShowInputFolderPanel(sender As Object, e As EventArgs) Handles PictureBox5.Click
        Try
            pnlInputFolder.Visible = True
            pnlInputMail.Visible = False
            pnlIpaInpunt.Visible = False
            pnlXerox.Visible = False
            balken23.Visible = False
            balken5.Visible = True
            balken16.Visible = False
            balken24.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' PDF settings pair: pnlPDFSettings with balken4, brought to the front of its parent like the
    ''' other settings panels.
    ''' </summary>
    Private Sub ShowPdfSettingsPanel(sender As Object, e As EventArgs) Handles PictureBox4.Click
        Try
            pnlPDFSettings.Visible = True
            pnlPDFSettings.BringToFront()
            pnlStamps.Visible = False
            pnlBarcode.Visible = False
            pnlOCR.Visible = False
            pnlOtherSettings.Visible = False
            pnlPictureEnhancement.Visible = False
            pnlDataExchanger.Visible = False
            Balken20.Visible = False
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = True
            balken8.Visible = False
            Balken21.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Stamps pair: pnlStamps with balken3.
    ''' </summary>
    Private Sub ShowStampsPanel(sender As Object, e As EventArgs) Handles PictureBox3.Click
        Try
            pnlStamps.Visible = True
            pnlStamps.BringToFront()
            pnlPDFSettings.Visible = False
            pnlBarcode.Visible = False
            pnlOCR.Visible = False
            pnlOtherSettings.Visible = False
            pnlPictureEnhancement.Visible = False
            pnlDataExchanger.Visible = False
            Balken20.Visible = False
            balken1.Visible = False
            balken2.Visible = False
            balken3.Visible = True
            balken4.Visible = False
            balken8.Visible = False
            Balken21.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Barcode pair: pnlBarcode with balken2.
    ''' </summary>
    Private Sub ShowBarcodePanel(sender As Object, e As EventArgs) Handles PictureBox2.Click
        Try
            pnlBarcode.Visible = True
            pnlBarcode.BringToFront()
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False
            pnlOCR.Visible = False
            pnlOtherSettings.Visible = False
            pnlPictureEnhancement.Visible = False
            pnlDataExchanger.Visible = False
            Balken20.Visible = False
            balken1.Visible = False
            balken2.Visible = True
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = False
            Balken21.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' OCR pair: pnlOCR with balken1; pnlPictureEnhancement and pnlDataExchanger are hidden by
    ''' every settings show handler but shown by none of them.
    ''' </summary>
    Private Sub ShowOcrPanel(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Try
            pnlOCR.Visible = True
            pnlOCR.BringToFront()
            pnlBarcode.Visible = False
            pnlPDFSettings.Visible = False
            pnlStamps.Visible = False
            pnlOtherSettings.Visible = False
            pnlPictureEnhancement.Visible = False
            pnlDataExchanger.Visible = False
            Balken20.Visible = False
            balken1.Visible = True
            balken2.Visible = False
            balken3.Visible = False
            balken4.Visible = False
            balken8.Visible = False
            Balken21.Visible = False
        Catch ex As Exception
            Logging("" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
