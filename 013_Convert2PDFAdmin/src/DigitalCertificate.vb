' Lets the user edit digital-signature settings for PDF signing and keeps them in one encrypted
' file under the startup folder. Saving joins the fourteen control values into a comma-separated
' string, encrypts it with Simple3Des and writes it out. Loading reads the same file, decrypts it
' and splits it back by position, so the save order and the load indices must stay in step. The
' stamp checkbox shows or hides the stamp-placement controls, and one file dialog serves both the
' certificate picker and the stamp image picker. Errors in save and load are written to the log
' file through Logging.
Imports System.IO

Public Class DigitalCertificate
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            Dim sAllField As String = ""
            ' The order of fields here sets the indices read back in Form1_Load, and every field,
            ' including the last, is followed by a comma.
            sAllField = txbdsPfxFile.Text & ","
            sAllField &= txbdsSignaturePassword.Text & ","
            ' A Boolean concatenates as "True" or "False", which CBool turns back into the
            ' checkbox state on load.
            sAllField &= chbdsSignatureWithStamp.Checked & ","
            sAllField &= txbdsImageSignature.Text & ","
            sAllField &= chbdsValidationMark.Checked & ","
            sAllField &= txbdsReason.Text & ","
            sAllField &= txbdsLocation.Text & ","
            sAllField &= txbdsContactInfo.Text & ","
            sAllField &= txbdsSignerName.Text & ","
            sAllField &= txbdsDestXBottomLeft.Text & ","
            sAllField &= txbdsDestYBottomLeft.Text & ","
            sAllField &= txbdsWidth.Text & ","
            sAllField &= txbdsHeight.Text & ","
            sAllField += ddldsCertificationLevel.SelectedItem & ","

            ' The same key string must be used here and in Form1_Load, or the saved file cannot be
            ' decrypted.
            Dim myCrypto As Simple3Des = New Simple3Des("fpoi$)")
            Dim stringEncrypted = myCrypto.EncryptData(sAllField)
            File.WriteAllText(Application.StartupPath & "\Utilities\certificate\informazioni.gs", stringEncrypted)
            ' MsgBox with its default buttons shows only OK, so the form closes once the message
            ' is acknowledged.
            If MsgBox("Informazioni salvate!") = MsgBoxResult.Ok Then
                Me.Close()
            End If

        Catch ex As Exception
            Logging("Error save_Click: " & ex.Message, GlobalVariables.gLogLevelError, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub
    Public Sub Logging(ByVal msg As String,
                            ByVal level As String,
                            ByVal processname As String)

        ' aggiunge una riga al file di log
        Try
            ' The third argument True appends to the file, and any exception is swallowed so that
            ' a logging failure never interrupts the caller.
            My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\logs\" & My.Application.Info.ProductName & ".log", My.Application.Info.ProductName & " " & Now & " " & processname & "  " & msg & vbCrLf, True)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' With no saved file the form keeps its designer defaults.
            If File.Exists(Application.StartupPath & "\Utilities\certificate\informazioni.gs") Then
                Dim myCrypto As Simple3Des = New Simple3Des("fpoi$)")
                Dim stringEncrypted = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\Utilities\certificate\informazioni.gs")
                ' Line feeds are removed before splitting. Because save ends every field with a
                ' comma, the split gives fifteen items, and the last one, which is empty, is
                ' ignored.
                Dim sELenco() As String = myCrypto.DecryptData(stringEncrypted).Replace(vbLf, "").Split(","c)

                txbdsPfxFile.Text = sELenco(0)
                txbdsSignaturePassword.Text = sELenco(1)
                ' Setting Checked here raises chbdsSignatureWithStamp_CheckedChanged when the
                ' value changes, which updates the visibility of the stamp controls.
                chbdsSignatureWithStamp.Checked = CBool(sELenco(2))
                txbdsImageSignature.Text = sELenco(3)
                chbdsValidationMark.Checked = CBool(sELenco(4))
                txbdsReason.Text = sELenco(5)
                txbdsLocation.Text = sELenco(6)
                txbdsContactInfo.Text = sELenco(7)
                txbdsSignerName.Text = sELenco(8)
                txbdsDestXBottomLeft.Text = sELenco(9)
                txbdsDestYBottomLeft.Text = sELenco(10)
                txbdsWidth.Text = sELenco(11)
                txbdsHeight.Text = sELenco(12)
                ddldsCertificationLevel.SelectedItem = sELenco(13)
            End If
        Catch ex As Exception
            Logging("Error Form1_Load: " & ex.Message, GlobalVariables.gLogLevelError, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    Private Sub chbdsSignatureWithStamp_CheckedChanged(sender As Object, e As EventArgs) Handles chbdsSignatureWithStamp.CheckedChanged
        Try
            ' Both branches set the same eleven controls, so any stamp-related control added to
            ' the form has to be listed in both.
            If chbdsSignatureWithStamp.Checked = True Then
                txbdsDestXBottomLeft.Visible = True
                txbdsDestYBottomLeft.Visible = True
                txbdsImageSignature.Visible = True
                btndsSignatureStamp.Visible = True
                chbdsValidationMark.Visible = True
                txbdsWidth.Visible = True
                txbdsHeight.Visible = True
                Label178.Visible = True
                Label183.Visible = True
                Label184.Visible = True
                Label185.Visible = True
            Else
                txbdsDestXBottomLeft.Visible = False
                txbdsDestYBottomLeft.Visible = False
                txbdsImageSignature.Visible = False
                btndsSignatureStamp.Visible = False
                chbdsValidationMark.Visible = False
                txbdsWidth.Visible = False
                txbdsHeight.Visible = False
                Label178.Visible = False
                Label183.Visible = False
                Label184.Visible = False
                Label185.Visible = False
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private Sub btndsSelectPFX_Click(sender As Object, e As EventArgs) Handles btndsSelectPFX.Click
        ' The dialog is shared with btndsSignatureStamp_Click, so its filter and file name are
        ' reset on every use.
        ofddsSelectPFX.Filter = "PFX files (*.pfx)|*.pfx"
        ofddsSelectPFX.FileName = ""
        If ofddsSelectPFX.ShowDialog() = DialogResult.OK Then
            txbdsPfxFile.Text = ofddsSelectPFX.FileName.ToString()
        End If
    End Sub

    Private Sub btndsSignatureStamp_Click(sender As Object, e As EventArgs) Handles btndsSignatureStamp.Click
        ' Only .jpg files are offered for the stamp image, and the chosen path goes into
        ' txbdsImageSignature for saving.
        ofddsSelectPFX.Filter = "Image files (*.jpg)|*.jpg"
        ofddsSelectPFX.FileName = ""
        If ofddsSelectPFX.ShowDialog() = DialogResult.OK Then
            txbdsImageSignature.Text = ofddsSelectPFX.FileName.ToString()
        End If
    End Sub
End Class
