' Stand-in for Chilkat.Url (not served): splits a URL into the parts the callers read.
Namespace Chilkat
    Public Class Url
        Public Property Host As String = String.Empty
        Public Property PathWithQueryParams As String = String.Empty

        Public Function ParseUrl(url As String) As Boolean
            Dim parsed As Uri = Nothing
            If Not Uri.TryCreate(url, UriKind.Absolute, parsed) Then Return False
            Host = parsed.Host
            PathWithQueryParams = parsed.PathAndQuery
            Return True
        End Function
    End Class
End Namespace
