' Stand-in for Chilkat.StringBuilder (not served): a text buffer, also filled by Http.QuickGetSb.
Namespace Chilkat
    Public Class StringBuilder
        Private ReadOnly _text As New System.Text.StringBuilder()

        Public Function GetAsString() As String
            Return _text.ToString()
        End Function

        Public Sub Clear()
            _text.Clear()
        End Sub

        Public Function AppendInt(value As Integer) As Boolean
            _text.Append(value.ToString(Globalization.CultureInfo.InvariantCulture))
            Return True
        End Function

        Public Function SetString(value As String) As Boolean
            _text.Clear()
            _text.Append(value)
            Return True
        End Function

        ''' <summary>Replaces every occurrence of find (case-insensitive) with the number; returns the count.</summary>
        Public Function ReplaceI(find As String, value As Integer) As Integer
            Dim current As String = _text.ToString()
            Dim count As Integer = 0
            Dim index As Integer = current.IndexOf(find, StringComparison.OrdinalIgnoreCase)
            Dim replacement As String = value.ToString(Globalization.CultureInfo.InvariantCulture)
            While index >= 0
                current = current.Substring(0, index) & replacement & current.Substring(index + find.Length)
                count += 1
                index = current.IndexOf(find, index + replacement.Length, StringComparison.OrdinalIgnoreCase)
            End While
            SetString(current)
            Return count
        End Function
    End Class
End Namespace
