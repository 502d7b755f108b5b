' Stand-in for Chilkat.CkDateTime (not served): a point in time, kept in UTC.
Namespace Chilkat
    Public Class CkDateTime
        Private _utc As DateTime = DateTime.UtcNow

        Public Sub SetFromCurrentSystemTime()
            _utc = DateTime.UtcNow
        End Sub

        Public Sub AddSeconds(seconds As Integer)
            _utc = _utc.AddSeconds(seconds)
        End Sub

        ''' <summary>Seconds since 1970-01-01; with bLocal the local wall-clock time is counted instead of UTC.</summary>
        Public Function GetAsUnixTimeStr(bLocal As Boolean) As String
            Dim moment As DateTime = If(bLocal, _utc.ToLocalTime(), _utc)
            Dim seconds As Long = CLng(Math.Floor((moment - New DateTime(1970, 1, 1)).TotalSeconds))
            Return seconds.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
