' GetSimilarity turns each text into lowercase word counts through WordCounts, then divides the
' dot product of the two count maps by the product of their lengths, so word order plays no part.
Imports System.Text.RegularExpressions

Namespace MachineLearning

    ''' <summary>Similarity of two texts: the cosine of their word-count vectors (0 to 1).</summary>
    Public Class DokumentenAehnlichkeitBerechnen

        Public Shared Function GetSimilarity(text1 As String, text2 As String) As Double
            Dim a = WordCounts(text1), b = WordCounts(text2)
            ' A text with no word characters, null included, gives 0 here, which also keeps the
            ' division below from dividing by zero.
            If a.Count = 0 OrElse b.Count = 0 Then Return 0
            Dim dot As Double = a.Where(Function(w) b.ContainsKey(w.Key)).Sum(Function(w) CDbl(w.Value) * b(w.Key))
            Dim normA = Math.Sqrt(a.Values.Sum(Function(v) CDbl(v) * v))
            Dim normB = Math.Sqrt(b.Values.Sum(Function(v) CDbl(v) * v))
            Return dot / (normA * normB)
        End Function

        Private Shared Function WordCounts(text As String) As Dictionary(Of String, Integer)
            Return Regex.Matches(If(text, "").ToLowerInvariant(), "\w+").Cast(Of Match)().
                GroupBy(Function(m) m.Value).ToDictionary(Function(g) g.Key, Function(g) g.Count())
        End Function

    End Class

End Namespace
