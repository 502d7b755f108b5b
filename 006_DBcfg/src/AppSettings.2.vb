' Prints a colored console banner: the title between decoded text, an optional subtitle, a blank
' line and a closing line.
Option Compare Text

Partial Module AppSettings

    Private Sub WriteBanner(title As String, Optional subtitle As String = "")

        Console.ForegroundColor = ConstantLookups.GetInt32Constant(13)
        Console.WriteLine(StringDecryptor.DecryptString("", 63483) & title & StringDecryptor.DecryptString("", 58383))
        If subtitle <> "" Then Console.WriteLine(StringDecryptor.DecryptString("", 59019) & subtitle)
        Console.WriteLine()
        Console.WriteLine(StringDecryptor.DecryptString("", 58846))
        ' Resets the colors so later console output keeps its default look.
        Console.ResetColor()

    End Sub

End Module
