' Holder of one metadata text box (Form1.15 LoadIpaMetadata): keeps the box and strips from its text
' the characters that a value used in file and folder names cannot hold.
Friend Class RegexTextFilter

    Public TargetTextBox As TextBox

    Public Sub New(ByVal other As RegexTextFilter)
        If other IsNot Nothing Then TargetTextBox = other.TargetTextBox
    End Sub

    Public Sub RemoveInvalidCharacters(sender As Object, e As EventArgs)
        If TargetTextBox Is Nothing Then Return
        Dim pattern = "[" & System.Text.RegularExpressions.Regex.Escape(New String(System.IO.Path.GetInvalidFileNameChars())) & "]"
        Dim cleaned = System.Text.RegularExpressions.Regex.Replace(TargetTextBox.Text, pattern, "")
        If cleaned <> TargetTextBox.Text Then
            Dim pos = Math.Max(0, TargetTextBox.SelectionStart - (TargetTextBox.Text.Length - cleaned.Length))
            TargetTextBox.Text = cleaned
            TargetTextBox.SelectionStart = pos
        End If
    End Sub

End Class
