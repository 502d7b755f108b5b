' Wraps Regex to return the start of a match, the position just after it, the text of a group, or
' whether a pattern matches at all. Each method catches exceptions, for example from an invalid
' pattern or a Nothing input, and returns a fixed value instead: -1, an error text or False.
Imports System.Text.RegularExpressions
Public Class regexFunctions
    ' Herausfinden, ob ein Text in einem anderen enthalten ist
    ' Regex Computer-Pattern und Text (Pattern darf 1 Ausdruck sein)
    ' ob der Text in gefunden wurde 
    Public Shared Function GetStartPositionOfText(str As String, pattern As String) As Integer
        Try
            Dim match1 = Regex.Match(str, pattern)
            ' A failed Match has Index 0, so "no match" returns the same 0 as a match at the
            ' start. Only an exception gives -1.
            Dim start = match1.Index
            Return start
        Catch ex As Exception
            Return -1
        End Try
    End Function
    Public Shared Function GetEndPositionOfText(str As String, pattern As String) As Integer
        Dim match1 As Match
        Try
            Dim length As Integer = -1
            ' On a match, Exit Do continues to the calculation. Otherwise Exit Try skips to Return
            ' 0. For "abcdef" and "cd", 2 + 2 gives 4.
            Do
                match1 = Regex.Match(str, pattern)
                If match1.Success Then
                    Exit Do
                End If
                Exit Try
            Loop Until 1 = 0
            Dim start As Integer = match1.Index
            length = match1.Length
            Return start + length
        Catch ex As Exception
            Return -1
        End Try
        ' Reached only when the pattern does not match.
        Return 0
    End Function
    Public Shared Function GetMatch(str As String, pattern As String, Optional group As Integer = 0) As String
        Dim ret = ""
        Try
            Dim rgx As New Regex(pattern)
            Dim foundMatch = rgx.Match(str)
            If foundMatch.Success Then
                ' A group number the pattern does not define yields an empty Value rather than an
                ' exception.
                ret = foundMatch.Groups(group).Value
            Else
                ret = ""
            End If
        Catch ex As Exception
            ' The error text is returned in place of the match text.
            ret = "Fehler bei der Funkton Regex.GetMatch: " + ex.Message
        End Try
        Return ret
    End Function
    Public Shared Function IsMatch(str As String,
                                    pattern As String,
                                    Optional group As Integer = 0,
                                    Optional start As Integer = 0) As Boolean
        Dim ret = False
        Try
            ' True if the pattern matches anywhere in str. An invalid pattern or Nothing gives
            ' False through Catch.
            ret = Regex.IsMatch(str, pattern)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

End Class
