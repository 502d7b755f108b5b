' Dialog of the zone OCR selector (ZoneOCRSelector.btnReplaceCharacters): one character replacement
' "TextBox1 -> TextBox2" added to the zone's replacement list, pairs written "from<to" and joined by "~"
' (the form in which the service splits them).
Public Class ReplaceCharactersZoneOCR

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        If TextBox1.Text <> "" Then
            Dim pair = TextBox1.Text & "<" & TextBox2.Text
            Dim list = ZoneOCRSelector.txbReplaceCharacters.Text
            ZoneOCRSelector.txbReplaceCharacters.Text = If(list = "", pair, list & "~" & pair)
        End If
        Me.Close()
    End Sub

End Class
