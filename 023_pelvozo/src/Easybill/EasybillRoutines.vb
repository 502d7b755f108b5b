' Sends a GET request carrying an authentication header to a web API and reads the whole response
' body as text.
Namespace Easybill
Public Class EasybillRoutines
    Public Shared Function GetAllSerialnumbers() As List(Of String)
        Dim lst As List(Of String) = New List(Of String)

        Dim request As Net.WebRequest = Net.WebRequest.Create("https://api.easybill.example/")
        request.Method = "GET"
        request.ContentType = "text/xml"
        request.Headers.Add("emAuthentication", "YOUR_EASYBILL_API_KEY")

        ' The nested Using blocks close the reader and the response stream before the function
        ' returns.
        Using stream2 As IO.Stream = request.GetResponse().GetResponseStream()
            Using reader2 As New IO.StreamReader(stream2)
                Dim cert As String = reader2.ReadToEnd()
                Return lst
            End Using
        End Using

    End Function
End Class
End Namespace
