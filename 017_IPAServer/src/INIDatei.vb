Imports System.Text

Namespace Global.iniFileClass
    ''' <summary>
    ''' Reads and writes values of an INI file ([Section] / Key=Value lines), the way Config.ini of
    ''' the service is read (ConfigLoadStartIni) and written by the admin program.
    ''' </summary>
    Public Class INIDatei
        Public Property Pfad As String = ""

        ''' <summary>The value of key in section; the default where the file, section or key is missing.
        ''' At most size - 1 characters are returned.</summary>
        Public Function WertLesen(section As String, key As String, Optional standard As String = "", Optional size As Integer = 1024) As String
            Dim value As String = standard
            If File.Exists(Pfad) Then
                Dim current As String = Nothing
                For Each raw In File.ReadAllLines(Pfad, Encoding.Default)
                    Dim line = raw.Trim()
                    If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                        current = line.Substring(1, line.Length - 2).Trim()
                    ElseIf current IsNot Nothing AndAlso String.Equals(current, section, StringComparison.OrdinalIgnoreCase) AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                        Dim i = line.IndexOf("="c)
                        If String.Equals(line.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                            value = line.Substring(i + 1).Trim()
                            Exit For
                        End If
                    End If
                Next
            End If
            If size > 0 AndAlso value.Length > size - 1 Then value = value.Substring(0, size - 1)
            Return value
        End Function

        ''' <summary>Sets key in section, adding the section or key where missing.</summary>
        Public Sub WertSchreiben(section As String, key As String, value As String)
            Dim lines As New List(Of String)
            If File.Exists(Pfad) Then lines.AddRange(File.ReadAllLines(Pfad, Encoding.Default))
            Dim sectionStart As Integer = -1
            Dim sectionEnd As Integer = lines.Count
            For i = 0 To lines.Count - 1
                Dim line = lines(i).Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    If sectionStart >= 0 Then
                        sectionEnd = i
                        Exit For
                    End If
                    If String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase) Then sectionStart = i
                ElseIf sectionStart >= 0 AndAlso line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    lines(i) = key & "=" & value
                    File.WriteAllLines(Pfad, lines, Encoding.Default)
                    Return
                End If
            Next
            If sectionStart < 0 Then
                lines.Add("[" & section & "]")
                sectionEnd = lines.Count
            End If
            lines.Insert(sectionEnd, key & "=" & value)
            File.WriteAllLines(Pfad, lines, Encoding.Default)
        End Sub
    End Class
End Namespace
