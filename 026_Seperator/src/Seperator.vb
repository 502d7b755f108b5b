' A Windows Forms window builds a one-page PDF separator sheet with GdPicture and writes it to
' disk. The load handler fills read-only fields with the user, machine, date and time. The Add
' buttons append those values to ContentBox. SaveButton picks the output folder and reveals
' GeneratePdfButton. That button draws a header, two labelled text lines and, for the chosen
' barcode type, up to two barcodes, then saves the file.
Imports System.IO
Imports GdPicture14

Public Class Seperator
    Private Sub Seperator_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim licenseManager As LicenseManager = New LicenseManager()

        ' Registration runs before any GdPicture object is created, because every later use of the
        ' library happens after the form has loaded.
        licenseManager.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")

        UserNameBox.Text = Environment.UserName.ToString
        ComputerNameBox.Text = Environment.MachineName.ToString
        ' Date.Today is assigned straight to Text, so Visual Basic's implicit Date-to-String
        ' conversion sets the format under the current culture.
        DateBox.Text = Date.Today
        TimeBox.Text = Date.Now.ToShortTimeString
        ' Index 1 preselects the second entry of the list, so the Select Case in
        ' GeneratePdfButton_Click always has an item to match unless the user clears it.
        BarcodeTypeBox.SelectedIndex = 1

    End Sub
    Private Sub BrowseFolderButton_Click(sender As Object, e As EventArgs) Handles BrowseFolderButton.Click
        SourceFolderDialog.ShowDialog()
        SelectedPathBox.Text = SourceFolderDialog.SelectedPath.ToString
    End Sub
    Private Sub AddUserNameButton_Click(sender As Object, e As EventArgs) Handles AddUserNameButton.Click
        ' Values are appended with no separator, so adding user "user" and then machine "PC1"
        ' gives "userPC1".
        ContentBox.Text = ContentBox.Text & UserNameBox.Text
    End Sub
    Private Sub AddComputerNameButton_Click(sender As Object, e As EventArgs) Handles AddComputerNameButton.Click
        ContentBox.Text = ContentBox.Text & ComputerNameBox.Text
    End Sub

    Private Sub AddDateButton_Click(sender As Object, e As EventArgs) Handles AddDateButton.Click
        ContentBox.Text = ContentBox.Text & DateBox.Text
    End Sub

    Private Sub AddTimeButton_Click(sender As Object, e As EventArgs) Handles AddTimeButton.Click
        ContentBox.Text = ContentBox.Text & TimeBox.Text
    End Sub

    Private Sub AddPathButton_Click(sender As Object, e As EventArgs) Handles AddPathButton.Click
        ContentBox.Text = ContentBox.Text & SelectedPathBox.Text
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        SaveFolderDialog.ShowDialog()
        ' The file name is always print.pdf inside the chosen folder. If the dialog is cancelled,
        ' SelectedPath stays at its previous value, which may be empty.
        OutputPathBox.Text = SaveFolderDialog.SelectedPath & "\print.pdf"
        ' The generate button is hidden until a save location has been chosen, which enforces the
        ' order SaveButton, then GeneratePdfButton.
        GeneratePdfButton.Visible = True
    End Sub

    Private Sub GeneratePdfButton_Click(sender As Object, e As EventArgs) Handles GeneratePdfButton.Click
        Try
            Dim gdpictureImaging As GdPictureImaging = New GdPictureImaging()
            Dim gdPicturePDF As GdPicturePDF = New GdPicturePDF()
            Dim status As GdPictureStatus = gdPicturePDF.NewPDF()

            If status <> GdPictureStatus.OK Then
                MessageBox.Show("Error creating new PDF file", "Status = " + status.ToString)
                Return
            End If

            ' Unit and origin must be set before NewPage and every draw call, so that all later
            ' coordinates are millimetres measured down from the top-left corner. 210 by 297 mm is
            ' an A4 page.
            gdPicturePDF.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
            gdPicturePDF.SetOrigin(PdfOrigin.PdfOriginTopLeft)
            status = gdPicturePDF.NewPage(210, 297)

            If status <> GdPictureStatus.OK Then
                MessageBox.Show("Error creating new PDF page", "Status = " + status.ToString)
                Return
            End If

            Dim boldFont As String = gdPicturePDF.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaBold)
            Dim italicFont As String = gdPicturePDF.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaItalic)

            gdPicturePDF.SetLineColor(Color.Gray)
            gdPicturePDF.SetLineWidth(2)
            gdPicturePDF.DrawRoundedRectangle(10, 5, 190, 20, 3, False, True)
            gdPicturePDF.SetTextSize(30)
            ' The text box spans the bordered header area, so the title is centred inside the
            ' rounded frame.
            gdPicturePDF.DrawTextBox(italicFont, 10, 5, 200, 25, TextAlignment.TextAlignmentCenter, TextAlignment.TextAlignmentCenter, "Seperator")

            gdPicturePDF.SetLineColor(Color.Black)
            gdPicturePDF.SetLineWidth(0.1)
            gdPicturePDF.SetTextSize(10)
            gdPicturePDF.DrawText(boldFont, 10, 40, "Username")
            gdPicturePDF.DrawText(boldFont, 10, 50, "Machinename")


            gdPicturePDF.DrawRectangle(5, 30, 200, 40, False, True)

            gdPicturePDF.DrawText(boldFont, 35, 40, ContentBox.Text)
            gdPicturePDF.DrawText(boldFont, 35, 50, SecondContentBox.Text)


            ' The item is compared as text against the four labels below. Any other item draws no
            ' barcode but still saves the page.
            Select Case BarcodeTypeBox.SelectedItem
                Case "DataMatrix"

                    ' Empty fields are skipped, and each barcode has its own vertical slot: the
                    ' first at y 80 and the second at y 150.
                    If ContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcodeDataMatrix(ContentBox.Text, BarcodeDataMatrixEncodingMode.BarcodeDataMatrixEncodingModeUndefined, BarcodeDataMatrixVersion.BarcodeDataMatrixVersionAuto, 5, 30, 80, Color.Black)
                    End If
                    If SecondContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcodeDataMatrix(SecondContentBox.Text, BarcodeDataMatrixEncodingMode.BarcodeDataMatrixEncodingModeUndefined, BarcodeDataMatrixVersion.BarcodeDataMatrixVersionAuto, 5, 30, 150, Color.Black)
                    End If
                Case "QR-Code"

                    If ContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcodeQrCode(ContentBox.Text, BarcodeQREncodingMode.BarcodeQREncodingModeUndefined, BarcodeQRErrorCorrectionLevel.BarcodeQRErrorCorrectionLevelM, 0, 1, 5, 30, 80, Color.Black, Color.White)
                    End If
                    If SecondContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcodeQrCode(SecondContentBox.Text, BarcodeQREncodingMode.BarcodeQREncodingModeUndefined, BarcodeQRErrorCorrectionLevel.BarcodeQRErrorCorrectionLevelM, 0, 1, 5, 30, 150, Color.Black, Color.White)
                    End If
                Case "Deutsche Post"

                    Dim width As Integer = gdpictureImaging.Barcode1DWriteGetMinWidth(Barcode1DWriterType.Barcode1DWriterDPLeitcode, ContentBox.Text)
                    ' The minimum width is divided by 2.54 and the height is a quarter of the
                    ' result. A minimum width of 254 gives a width of 100 and a height of 25.
                    width = CInt(1 * width / 2.54)
                    Dim height As Integer = CInt(width / 4)

                    If ContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcode1D(Barcode1DWriterType.Barcode1DWriterDPLeitcode, ContentBox.Text, 30, 80, width, height, 0, 0, 0, 255)
                    End If
                    If SecondContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcode1D(Barcode1DWriterType.Barcode1DWriterDPLeitcode, SecondContentBox.Text, 30, 150, width, height, 0, 0, 0, 255)
                    End If

                Case "Code 128"

                    Dim width As Integer = gdpictureImaging.Barcode1DWriteGetMinWidth(Barcode1DWriterType.Barcode1DWriterCode128, ContentBox.Text)
                    width = CInt(1 * width / 2.54)
                    Dim height As Integer = CInt(width / 4)

                    If ContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcode1D(Barcode1DWriterType.Barcode1DWriterCode128, ContentBox.Text, 30, 80, width, height, 0, 0, 0, 255)
                    End If
                    If SecondContentBox.Text <> String.Empty Then
                        gdPicturePDF.DrawBarcode1D(Barcode1DWriterType.Barcode1DWriterCode128, SecondContentBox.Text, 30, 150, width, height, 0, 0, 0, 255)
                    End If

            End Select

            ' With no output path the save is skipped. Status then still holds OK from NewPage, so
            ' no error is shown and no file is written.
            If OutputPathBox.Text <> "" Then
                If Not File.Exists(OutputPathBox.Text) Then
                    ' A missing file may also mean a missing folder, so the parent directory is
                    ' created first. When the file already exists, its folder does too.
                    My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(OutputPathBox.Text))
                End If
                status = gdPicturePDF.SaveToFile(OutputPathBox.Text, PdfEncryption.PdfEncryptionNone, CStr(False), "", True, True, False, False, False, True, False, True)
                MsgBox("Datei gespeichert")
            End If

            If status <> GdPictureStatus.OK Then
                MessageBox.Show("Error during PDF encoding", "Status = " + status.ToString)
                Return
            End If

            ' Only the fully successful path reaches this line. The early Returns and the Catch
            ' leave the document without a CloseDocument call.
            gdPicturePDF.CloseDocument()
            gdpictureImaging = Nothing
            gdPicturePDF = Nothing

        Catch ex As Exception
            ' Any exception raised while building or saving the PDF ends the handler here with
            ' only its message shown.
            MsgBox("Error : " + ex.Message)
        End Try
    End Sub
End Class
