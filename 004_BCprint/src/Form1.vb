' Builds a one-page PDF in memory from the text typed in DataTextBox, with a framed header, a
' labelled field and a Data Matrix barcode of the same text, then sends it to the printer.
' Form1_Load registers the GdPicture license and makes Enter trigger PrintButton, so typing a
' value and pressing Enter runs PrintButton_Click.
Imports GdPicture14
Public Class Form1


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim lm As New GdPicture14.LicenseManager()
        ' The key is registered here so it is in place before PrintButton_Click creates any
        ' GdPicture object.
        lm.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")
        DataTextBox.Focus()
        Me.AcceptButton = PrintButton

    End Sub

    Private Sub PrintButton_Click(sender As Object, e As EventArgs) Handles PrintButton.Click

        Try
            Dim pdfDocument As GdPicturePDF
            pdfDocument = New GdPicturePDF
            ' The loop body runs only once: Exit Do at its end leaves it, and each status failure
            ' leaves the whole method through Exit Sub, which also skips SelectAll.
            Do
                Dim status As GdPictureStatus = pdfDocument.NewPDF
                If status <> GdPictureStatus.OK Then
                    MessageBox.Show("Un problème est survenu lors de la création du document. Veuillez nous contacter en incluantaussi la dernière ligne de code valide. Veuillez nous contacter en incluant aussi la description détaillée de l'étape ayant générée une erreur.", "Une erreur est survenue : " & status.ToString)
                    Exit Sub
                End If
                ' Units and origin are set before NewPage and any drawing, so 210 by 297 gives an
                ' A4 page in millimetres with Y growing downward from the top edge.
                pdfDocument.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
                pdfDocument.SetOrigin(PdfOrigin.PdfOriginTopLeft)
                status = pdfDocument.NewPage(210, 297)
                If status <> GdPictureStatus.OK Then
                    MessageBox.Show("Un problème est survenu lors de la création du document. Veuillez nous contacter en incluantaussi la dernière ligne de code valide. Veuillez nous contacter en incluant aussi la description détaillée de l'étape ayant générée une erreur.", "Une erreur est survenue : " & status.ToString)
                    Exit Sub
                End If
                Dim boldFontName As String = pdfDocument.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaBold)
                Dim obliqueFontName As String = pdfDocument.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaOblique)
                pdfDocument.SetLineColor(Color.Gray)
                pdfDocument.SetLineWidth(2)

                pdfDocument.DrawRoundedRectangle(10, 5, 190, 20, 3, False, True)
                pdfDocument.SetTextSize(30)
                pdfDocument.DrawTextBox(obliqueFontName, 10, 5, 200, 25, TextAlignment.TextAlignmentCenter, TextAlignment.TextAlignmentCenter, "GALDALIA Sciences")

                pdfDocument.SetLineColor(Color.Black)
                pdfDocument.SetLineWidth(0.1)
                pdfDocument.SetTextSize(12)
                pdfDocument.DrawText(boldFontName, 10, 40, "Code barre")

                ' This frame spans Y 30 to 50, so the label and the value drawn at Y 40 sit inside
                ' it.
                pdfDocument.DrawRectangle(5, 30, 200, 20, False, True)
                pdfDocument.DrawText(boldFontName, 50, 40, DataTextBox.Text)
                pdfDocument.DrawBarcodeDataMatrix(DataTextBox.Text, BarcodeDataMatrixEncodingMode.BarcodeDataMatrixEncodingModeUndefined, BarcodeDataMatrixVersion.BarcodeDataMatrixVersionAuto, 8, 30, 80, Color.Black)
                ' With empty text the document is still built and closed, but nothing is printed.
                If DataTextBox.Text = "" Then
                Else
                    pdfDocument.Print()
                End If
                pdfDocument.CloseDocument()
                DataTextBox.Focus()
                Exit Do
            Loop
            ' Selecting the text lets the next typed value replace the previous one.
            DataTextBox.SelectAll()
        Catch ex As Exception
        End Try

    End Sub
End Class
