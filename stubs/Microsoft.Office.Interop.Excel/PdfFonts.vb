' Stand-in support: the fonts PDFsharp draws with, taken from the fonts installed on this machine.
Imports PdfSharp.Fonts

Friend Class PdfFonts
    Implements IFontResolver

    Private Shared ReadOnly Candidates As String() = {"DejaVuSans.ttf", "LiberationSans-Regular.ttf", "arial.ttf"}
    Private Shared _file As String

    Friend Shared Sub Install()
        SyncLock Candidates
            If _file IsNot Nothing Then Return
            Dim dirs = {"/usr/share/fonts", "/usr/local/share/fonts", Environment.GetFolderPath(Environment.SpecialFolder.Fonts)}
            For Each name In Candidates
                For Each d In dirs.Where(Function(x) x <> "" AndAlso Directory.Exists(x))
                    _file = Directory.EnumerateFiles(d, name, SearchOption.AllDirectories).FirstOrDefault()
                    If _file IsNot Nothing Then Exit For
                Next
                If _file IsNot Nothing Then Exit For
            Next
            If _file Is Nothing Then Throw New FileNotFoundException("No font file found (" & String.Join(", ", Candidates) & ").")
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New PdfFonts()
        End SyncLock
    End Sub

    Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
        Return New FontResolverInfo("sans")
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
        Return File.ReadAllBytes(_file)
    End Function
End Class
