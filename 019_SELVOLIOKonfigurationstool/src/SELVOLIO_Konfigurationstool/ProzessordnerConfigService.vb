' Supports the configuration tool's process-folder grid. ProzessordnerScanner lists the two-digit
' subfolders of a base folder. ProzessordnerConfigService loads and saves the configuration as
' JSON with Newtonsoft.Json, filling in defaults so the grid always gets a list.
Imports Newtonsoft.Json

Namespace SELVOLIO_Konfigurationstool
''' <summary>
''' Zeile des Prozessordner-Grids: derselbe Eintrag, den der Dienst (VellaNor.ProzessordnerEintrag) liest.
''' </summary>
Public Class ProzessordnerEintragRow
    Inherits ProzessordnerEintrag
End Class

''' <summary>
''' Findet die zweistelligen Prozessordner (00 bis 99) unterhalb des e-fach-Basisordners.
''' </summary>
Public NotInheritable Class ProzessordnerScanner
    ''' <summary>
    ''' The private constructor allows only the shared members to be used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsValidOrdnerName(ordnerName As String) As Boolean
        ' Accepts exactly two characters from '0' to '9': "07" passes, while "7", "7a" and "100"
        ' fail, and Nothing gives False.
        Return ordnerName IsNot Nothing AndAlso ordnerName.Length = 2 AndAlso ordnerName.All(Function(c) c >= "0"c AndAlso c <= "9"c)
    End Function

    Public Shared Function GetOrdnerNamen(basisordner As String) As List(Of String)
        ' A blank or missing base folder gives an empty list instead of an exception.
        If String.IsNullOrWhiteSpace(basisordner) OrElse Not System.IO.Directory.Exists(basisordner) Then
            Return New List(Of String)()
        End If

        ' A trailing separator is trimmed so GetFileName returns the folder's own name. Since
        ' every kept name has two digits, text order matches numeric order: 00, 05, 42.
        Return System.IO.Directory.GetDirectories(basisordner).
            Select(Function(x) System.IO.Path.GetFileName(x.TrimEnd(System.IO.Path.DirectorySeparatorChar))).
            Where(Function(x) IsValidOrdnerName(x)).
            OrderBy(Function(x) x).
            ToList()
    End Function
End Class

''' <summary>
''' Liest und schreibt die Prozessordner-Konfiguration (JSON) in der Form, die der Dienst
''' mit ProzessordnerKonfigurationService liest.
''' </summary>
Public NotInheritable Class ProzessordnerConfigService
    Private Sub New()
    End Sub

    Public Shared Function Load(pfad As String) As ProzessordnerKonfiguration
        Dim konfiguration As ProzessordnerKonfiguration = Nothing

        ' Malformed JSON throws from DeserializeObject. A missing file, or JSON that is null,
        ' yields a new default configuration.
        If System.IO.File.Exists(pfad) Then
            konfiguration = JsonConvert.DeserializeObject(Of ProzessordnerKonfiguration)(System.IO.File.ReadAllText(pfad))
        End If

        If konfiguration Is Nothing Then
            konfiguration = New ProzessordnerKonfiguration()
        End If

        ' Ordner is never Nothing after Load, so callers can add entries without checking.
        If konfiguration.Ordner Is Nothing Then
            konfiguration.Ordner = New List(Of ProzessordnerEintrag)()
        End If

        Return konfiguration
    End Function

    Public Shared Sub Save(pfad As String, konfiguration As ProzessordnerKonfiguration)
        ' For a bare file name the directory is empty, so no folder is created and the file is
        ' written relative to the current directory.
        Dim verzeichnis As String = System.IO.Path.GetDirectoryName(pfad)

        If Not String.IsNullOrWhiteSpace(verzeichnis) Then
            System.IO.Directory.CreateDirectory(verzeichnis)
        End If

        ' An existing file is replaced. The text is written as indented JSON in UTF-8 with a byte
        ' order mark, which File.ReadAllText in Load recognises.
        System.IO.File.WriteAllText(pfad, JsonConvert.SerializeObject(konfiguration, Formatting.Indented), System.Text.Encoding.UTF8)
    End Sub
End Class
End Namespace
