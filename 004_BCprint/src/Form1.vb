Imports GdPicture14
Public Class Form1


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim lm As New GdPicture14.LicenseManager()
        lm.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")
        DataTextBox.Focus()
        Me.AcceptButton = PrintButton

    End Sub

    Private Sub btnaddbar_Click(sender As Object, e As EventArgs) Handles PrintButton.Click

        Try
            Dim myBarcode As GdPicturePDF
            myBarcode = New GdPicturePDF
            Do
                Dim status As GdPictureStatus = myBarcode.NewPDF
                If status <> GdPictureStatus.OK Then
                    MessageBox.Show("Un problème est survenu lors de la création du document. Veuillez nous contacter en incluantaussi la dernière ligne de code valide. Veuillez nous contacter en incluant aussi la description détaillée de l'étape ayant générée une erreur.", "Une erreur est survenue : " & status.ToString)
                    Exit Sub
                End If
                myBarcode.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
                myBarcode.SetOrigin(PdfOrigin.PdfOriginTopLeft)
                status = myBarcode.NewPage(210, 297)
                If status <> GdPictureStatus.OK Then
                    MessageBox.Show("Un problème est survenu lors de la création du document. Veuillez nous contacter en incluantaussi la dernière ligne de code valide. Veuillez nous contacter en incluant aussi la description détaillée de l'étape ayant générée une erreur.", "Une erreur est survenue : " & status.ToString)
                    Exit Sub
                End If
                Dim standardFontName As String = myBarcode.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaBold)
                Dim standardFontName2 As String = myBarcode.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaOblique)
                myBarcode.SetLineColor(Color.Gray)
                myBarcode.SetLineWidth(2)

                myBarcode.DrawRoundedRectangle(10, 5, 190, 20, 3, False, True)
                myBarcode.SetTextSize(30)
                myBarcode.DrawTextBox(standardFontName2, 10, 5, 200, 25, TextAlignment.TextAlignmentCenter, TextAlignment.TextAlignmentCenter, "GALDALIA Sciences")

                myBarcode.SetLineColor(Color.Black)
                myBarcode.SetLineWidth(0.1)
                myBarcode.SetTextSize(12)
                myBarcode.DrawText(standardFontName, 10, 40, "Code barre")

                myBarcode.DrawRectangle(5, 30, 200, 20, False, True)
                myBarcode.DrawText(standardFontName, 50, 40, DataTextBox.Text)
                myBarcode.DrawBarcodeDataMatrix(DataTextBox.Text, BarcodeDataMatrixEncodingMode.BarcodeDataMatrixEncodingModeUndefined, BarcodeDataMatrixVersion.BarcodeDataMatrixVersionAuto, 8, 30, 80, Color.Black)
                If DataTextBox.Text = "" Then
                Else
                    myBarcode.Print()
                End If
                myBarcode.CloseDocument()
                DataTextBox.Focus()
                Exit Do
            Loop
            DataTextBox.SelectAll()
        Catch ex As Exception
        End Try

    End Sub
End Class
