' Collects a target folder, file name, reference and comment, then writes them into the main Form1
' settings and restarts the "Convert2PDF" Windows service. On load, three dropdowns are filled
' with placeholder tokens for the features currently enabled on Form1, and picking a token appends
' it to the matching text box. On store, the values are copied into Form1, an INI-style metafile
' body is built, PDF/A, MRC compression and barcode splitting are forced on, and the
' PDFProcessAgain flag is written to ServiceSettings.ini. The service is stopped and started only
' after that ini write, so the restarted service starts up with the new value.
Imports System.ServiceProcess


Public Class SelvoLio_Helper
    ''' <summary>
    ''' Writes through the default Form1 instance, so every setting lands on the main form's
    ''' controls rather than on a copy. The form closes at the end of the handler.
    ''' </summary>
    Private Sub btnStore_Click(sender As Object, e As EventArgs) Handles btnStore.Click

        ' The file name is stored exactly as typed, including any bracketed tokens picked from the
        ' dropdown.
        Form1.txbFinalStorePath.Text = txbSelvoLioImportFolder.Text
        Form1.txbFinalFileName.Text = txbSelvoLioFilename.Text

        ' CheckBox1 also shows or hides the reference and comment fields, so turning the metafile
        ' off here hides the fields that feed it.
        If Me.CheckBox1.Checked = True Then
            Form1.chbCreateMetafile.Checked = True
        Else
            Form1.chbCreateMetafile.Checked = False
        End If

        Form1.chbMetafileStorePathLikeFile.Checked = False
        ' The metafile folder is the import folder plus the selected output format as a subfolder.
        ' For example, C:\Import with format PDF gives C:\Import\PDF. With no format selected,
        ' SelectedItem is Nothing, & treats it as an empty string, and the path ends in a
        ' backslash.
        Form1.txbMetafileStorePath.Text = txbSelvoLioImportFolder.Text + "\" & Form1.ddlOutputFormat.SelectedItem

        Form1.txbMetafileNameExtension.Text = ".txt"
        Form1.rdbFileExistCreateNewFile.Checked = True

        ' Builds the INI-style metafile body with sections [Kopfdaten] and [Vorgangsdaten], where
        ' lines starting with ";" are comment lines. Field values are inserted verbatim with no
        ' escaping, so a line break inside a value continues onto the following lines.
        Dim MetaFileText As String = ""
        MetaFileText = "[Kopfdaten]" + vbNewLine
        MetaFileText += "Version=2.0" + vbNewLine + vbNewLine + "[Vorgangsdaten]" + vbNewLine

        MetaFileText += "Referenz=" + txbSelvoLioReference.Text + vbNewLine
        MetaFileText += "Dateiname=" + txbSelvoLioFilename.Text + vbNewLine + vbNewLine

        MetaFileText += ";Kommentar kann aus mehreren Zeilen bestehen." + vbNewLine
        MetaFileText += ";Zeilenumbruch kann direkt im Media Workflow Artikel im Editor eingefügt und hier direkt dargestellt werden." + vbNewLine
        MetaFileText += "Kommentar=" + txbSelvoLioComment.Text + vbNewLine + vbNewLine

        ' This is the last line of the body and has no trailing newline.
        MetaFileText += ";Durchsuchbare PDF" + vbNewLine + "MakePDFA=1"

        Form1.txbMetafileText.Text = MetaFileText

        'Generierter Barcode "BC1" wird als Trenner genutzt, PKey-Index soll 1 sein
        Form1.chbMakePDFA.Checked = True
        ' Index 2 selects the third entry of the PDF/A list. If the list holds fewer than three
        ' items, setting it throws ArgumentOutOfRangeException.
        Form1.ddlPDF_A_Standard.SelectedIndex = 2
        Form1.chbPDFUseMRCCompression.Checked = True
        Form1.chbBarcodeSplit.Checked = True
        Form1.lblBarcodesplit1.Visible = True
        Form1.txbBarcodeSplitValue.Text = "1"
        Form1.txbBarcodeSplitValue.Visible = True
        ' FindString returns the first item starting with "BC1", ignoring case, or -1 if there is
        ' none. Assigning -1 clears the selection instead of failing.
        Form1.ddlBarcodetypTrennen.SelectedIndex = Form1.ddlBarcodetypTrennen.FindString("BC1")

        Form1.chbBC1.Checked = True
        Form1.ddlBC1Typ.SelectedIndex = Form1.ddlBC1Typ.FindString("BC1")

        ' Writes the literal strings "True" or "False", which GetPdfProcessAgainInIni turns back
        ' into a Boolean with CBool.
        If CheckBox2.Checked = True Then
            SetPdfProcessAgainInIni("True")
        Else
            SetPdfProcessAgainInIni("False")
        End If

        Me.Cursor = Cursors.WaitCursor
        ' Ini neu lesen/initialisieren
        If ServiceStatus() = "Running" Then ServiceStop()
        System.Threading.Thread.Sleep(2000)


        ServiceStart()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns the ServiceControllerStatus name as text, such as "Running" or "Stopped". Unlike the
    ''' two methods below it has no Try, so if the service is not installed, reading Status throws
    ''' InvalidOperationException to the caller.
    ''' </summary>
    Public Function ServiceStatus()
        Dim s As New ServiceController("Convert2PDF")
        Return s.Status.ToString
    End Function

    ''' <summary>
    ''' WaitForStatus has no timeout here, so the call blocks the UI thread until the service
    ''' reports Running or an exception ends the wait.
    ''' </summary>
    Public Sub ServiceStart(Optional message As Boolean = True)
        Try
            Dim s As New ServiceController("Convert2PDF")
            s.Start()
            s.WaitForStatus(ServiceControllerStatus.Running)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Blocks in the same way until the service reports Stopped.
    ''' </summary>
    Public Sub ServiceStop()
        Try
            Dim s As New ServiceController("Convert2PDF")
            s.Stop()
            s.WaitForStatus(ServiceControllerStatus.Stopped)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnSetSelvoLioImportFolder_Click(sender As Object, e As EventArgs) Handles btnSetSelvoLioImportFolder.Click
        ' Cancelling the dialog leaves the current folder text unchanged.
        If fbdSelvoLioImportFolder.ShowDialog() <> DialogResult.OK Then Exit Sub
        txbSelvoLioImportFolder.Text = fbdSelvoLioImportFolder.SelectedPath.ToString
    End Sub

    ''' <summary>
    ''' Fills the token dropdowns and loads the stored PDFProcessAgain flag into CheckBox2.
    ''' </summary>
    Private Sub SelvoLio_Helper_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Versuch ein Default vor zu belegen
        ddlSelvoLioCommentVariables.SelectedIndex = 0
        ddlSelvoLioFilenameVariables.SelectedIndex = 0
        ddlSelvoLioReferenceVariables.SelectedIndex = 0
        CheckBox2.Checked = GetPdfProcessAgainInIni()
        ' In the IsSelvoLioEdition case, the reference field and its token list are locked.
        If Form1.IsSelvoLioEdition = True Then
            txbSelvoLioReference.Enabled = False
            ddlSelvoLioReferenceVariables.Enabled = False
        Else
            txbSelvoLioReference.Enabled = True
            ddlSelvoLioReferenceVariables.Enabled = True
        End If

        ' Tokens are appended after the designer items in a fixed order: OCR zones 1 to 7, three
        ' mailbox tokens, regex values 1 to 7, barcodes 1 to 7, then the export fields. Each token
        ' is added to all three lists, so the lists stay identical.
        If Form1.chbOCRZone1.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone1]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone1]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone1]")
        End If

        If Form1.chbOCRZone2.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone2]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone2]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone2]")
        End If

        If Form1.chbOCRZone3.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone3]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone3]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone3]")
        End If

        If Form1.chbOCRZone4.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone4]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone4]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone4]")
        End If

        If Form1.chbOCRZone5.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone5]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone5]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone5]")
        End If

        If Form1.chbOCRZone6.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone6]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone6]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone6]")
        End If

        If Form1.chbOCRZone7.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[OCR-Zone7]")
            ddlSelvoLioFilenameVariables.Items.Add("[OCR-Zone7]")
            ddlSelvoLioReferenceVariables.Items.Add("[OCR-Zone7]")
        End If


        ' The three mailbox tokens are offered only while mailbox watching is enabled on Form1.
        If Form1.chbWatchMailbox.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Absendername]")
            ddlSelvoLioFilenameVariables.Items.Add("[Absendername]")
            ddlSelvoLioReferenceVariables.Items.Add("[Absendername]")
            ddlSelvoLioCommentVariables.Items.Add("[Absender]")
            ddlSelvoLioFilenameVariables.Items.Add("[Absender]")
            ddlSelvoLioReferenceVariables.Items.Add("[Absender]")
            ddlSelvoLioCommentVariables.Items.Add("[Betreff]")
            ddlSelvoLioFilenameVariables.Items.Add("[Betreff]")
            ddlSelvoLioReferenceVariables.Items.Add("[Betreff]")

        End If

        If Form1.chbRegex1.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte1]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte1]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte1]")
        End If

        If Form1.chbRegex2.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte2]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte2]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte2]")
        End If

        If Form1.chbRegex3.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte3]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte3]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte3]")
        End If

        If Form1.chbRegex4.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte4]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte4]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte4]")
        End If

        If Form1.chbRegex5.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte5]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte5]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte5]")
        End If

        If Form1.chbRegex6.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte6]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte6]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte6]")
        End If

        If Form1.chbRegex7.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[Werte7]")
            ddlSelvoLioFilenameVariables.Items.Add("[Werte7]")
            ddlSelvoLioReferenceVariables.Items.Add("[Werte7]")
        End If

        If Form1.chbBC1.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC1]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC1]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC1]")
        End If

        If Form1.chbBC2.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC2]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC2]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC2]")
        End If

        If Form1.chbBC3.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC3]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC3]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC3]")
        End If

        If Form1.chbBC4.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC4]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC4]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC4]")
        End If

        If Form1.chbBC5.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC5]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC5]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC5]")
        End If

        If Form1.chbBC6.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC6]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC6]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC6]")
        End If

        If Form1.chbBC7.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[BC7]")
            ddlSelvoLioFilenameVariables.Items.Add("[BC7]")
            ddlSelvoLioReferenceVariables.Items.Add("[BC7]")
        End If
        ' The export field tokens are offered when any one of the three XML or XST reading modes
        ' is selected.
        If Form1.rbtReadXeroxXst.Checked = True Or Form1.rbtReadKyoXml.Checked = True Or Form1.rbtReadOtherXml.Checked = True Then
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_003]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_003]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_003]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_007]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_007]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_007]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_027]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_027]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_027]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_028]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_028]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_028]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_032]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_032]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_032]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_033]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_033]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_033]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_034]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_034]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_034]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportFieldId_035]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportFieldId_035]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportFieldId_035]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportField09]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportField09]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportField09]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportField10]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportField10]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportField10]")
            ddlSelvoLioCommentVariables.Items.Add("[ExportField11]")
            ddlSelvoLioFilenameVariables.Items.Add("[ExportField11]")
            ddlSelvoLioReferenceVariables.Items.Add("[ExportField11]")
        End If
    End Sub

    Private Sub ddlSelvoLioCommentVariables_TextChanged(sender As Object, e As EventArgs) Handles ddlSelvoLioCommentVariables.TextChanged
        ' Appends the chosen token at the end with no separator. For example, picking [BC1] and
        ' then [Betreff] yields "[BC1][Betreff]". Choosing the entry already shown does not change
        ' the text, so nothing is appended.
        txbSelvoLioComment.Text = txbSelvoLioComment.Text & ddlSelvoLioCommentVariables.SelectedItem
    End Sub

    Private Sub ddlSelvoLioFilenameVariables_TextChanged(sender As Object, e As EventArgs) Handles ddlSelvoLioFilenameVariables.TextChanged
        txbSelvoLioFilename.Text = txbSelvoLioFilename.Text & ddlSelvoLioFilenameVariables.SelectedItem
    End Sub

    Private Sub ddlSelvoLioReferenceVariables_TextChanged(sender As Object, e As EventArgs) Handles ddlSelvoLioReferenceVariables.TextChanged
        txbSelvoLioReference.Text = txbSelvoLioReference.Text & ddlSelvoLioReferenceVariables.SelectedItem
    End Sub


    ''' <summary>
    ''' Hidden fields keep their text, and btnStore_Click still writes Referenz and Kommentar into
    ''' the metafile body even when they are hidden.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Try
            If Me.CheckBox1.Checked = False Then
                Label139.Visible = False
                txbSelvoLioReference.Visible = False
                ddlSelvoLioReferenceVariables.Visible = False
                Label141.Visible = False
                txbSelvoLioComment.Visible = False
                ddlSelvoLioCommentVariables.Visible = False
            Else
                Label139.Visible = True
                txbSelvoLioReference.Visible = True
                ddlSelvoLioReferenceVariables.Visible = True
                Label141.Visible = True
                txbSelvoLioComment.Visible = True
                ddlSelvoLioCommentVariables.Visible = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the value under section MailServer, key PDFProcessAgain, in ServiceSettings.ini
    ''' inside Form1.appPath. Any exception from the ini class is swallowed.
    ''' </summary>
    Public Sub SetPdfProcessAgainInIni(bol As String)
        Dim objINIFile As New iniFileClass.INIDatei
        Try
            objINIFile.Pfad = Form1.appPath & "\ServiceSettings.ini"
            objINIFile.WertSchreiben("MailServer", "PDFProcessAgain", bol)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads the key with an empty default and a 1024-character buffer. A missing key returns an
    ''' empty string, CBool throws on it, and the catch leaves the result at False.
    ''' </summary>
    Function GetPdfProcessAgainInIni() As Boolean
        Dim objINIFile As New iniFileClass.INIDatei
        Dim value As Boolean = False
        Try
            objINIFile.Pfad = Form1.appPath & "\ServiceSettings.ini"
            value = CBool(objINIFile.WertLesen("MailServer", "PDFProcessAgain", "", 1024))
        Catch ex As Exception
        End Try
        Return value
    End Function
End Class
