' Language pack of the admin program: texts by key and display language ("Deutsch", "Englisch").
' The sources hold the keys but no translations; a language file next to the program
' (LanguagePack.<language>.txt, lines "key=text") supplies them, and a key without a text stands for itself.
Imports System.IO

Namespace Global.NativeSDK.Utils

    Public NotInheritable Class LanguagePack

        Private Shared ReadOnly Tables As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Public Shared Function GetTextFromLanguage(ByVal key As String, ByVal language As String) As String
            Dim table As Dictionary(Of String, String) = Nothing
            SyncLock Tables
                If Not Tables.TryGetValue(If(language, ""), table) Then
                    table = Load(If(language, ""))
                    Tables(If(language, "")) = table
                End If
            End SyncLock
            Dim text As String = Nothing
            If table.TryGetValue(key, text) Then Return text
            Return key
        End Function

        Private Shared Function Load(ByVal language As String) As Dictionary(Of String, String)
            Dim table As New Dictionary(Of String, String)(StringComparer.Ordinal)
            Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguagePack." & language & ".txt")
            If System.IO.File.Exists(file) Then
                For Each line In System.IO.File.ReadAllLines(file)
                    Dim i = line.IndexOf("="c)
                    If i > 0 Then table(line.Substring(0, i).Trim()) = line.Substring(i + 1)
                Next
            End If
            Return table
        End Function

    End Class

End Namespace
