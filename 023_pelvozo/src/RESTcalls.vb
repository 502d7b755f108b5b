' Sends one HTTP request with the given method and raw header lines and reads the whole response
' body as UTF-8 into an OperationalResult(Of String). Accept is installed as the certificate
' validation callback on the shared ServicePointManager, so it applies to every request in the
' process after the first call. Any failure is reported through the result's flags and message,
' not thrown.
Imports System.Net
Imports System.IO
Imports pelvozo.logging
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Public Class RESTcalls
#Region "REST-Calls"
    ' ________________________________________________________________________________
    ' REST-Call: Anpassen das Anruf eines REST-Servers
    Private Shared Function Accept(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) As Boolean
        ' Accepts a server certificate only when validation reported no SSL policy errors.
        Return policyErrors = SslPolicyErrors.None
    End Function
    Public Shared Function RestCall(uri As String, RestMethod As String, val As String,
     headers As List(Of String)) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            ' val is appended as is after "?p=", so "api" and "42" give "api?p=42".
            Dim request As HttpWebRequest =
             DirectCast(HttpWebRequest.Create(uri + "?p=" + val), HttpWebRequest)
            ' The loop body runs once: Exit Do leaves after a success, and an exception leaves
            ' through Catch.
            Do
                request.Method = RestMethod
                For Each item In headers
                    ' Each entry must be a complete "Name: value" line, otherwise Headers.Add
                    ' throws and the call fails.
                    request.Headers.Add(item)
                Next
                request.ContentType = "application/x-www-form-urlencoded"
                ServicePointManager.ServerCertificateValidationCallback = AddressOf Accept
                ' GetResponse throws a WebException for error status codes, so those end in Catch.
                Dim response As WebResponse = request.GetResponse()
                Dim responseStream As Stream = response.GetResponseStream()
                ' New Byte(1000) gives 1001 bytes. Only the first ant bytes of each read are
                ' copied, and reading stops when Read returns 0.
                Dim buffer() As Byte = New Byte(1000) {}
                Dim bytes As New List(Of Byte)()
                Dim ant As Integer = responseStream.Read(buffer, 0, buffer.Length)
                While ant <> 0
                    For i As Integer = 0 To (ant - 1)
                        bytes.Add(buffer(i))
                    Next
                    ant = responseStream.Read(buffer, 0, buffer.Length)
                End While
                ' Decoding happens once, after all chunks are collected, so a multi-byte character
                ' split across two reads still decodes correctly.
                result.Result = Encoding.UTF8.GetString(bytes.ToArray)
                response.Close()
                responseStream.Close()
                result.Success = True
                Exit Do
            Loop Until 1 = 0

            Return result
        Catch ex As Exception
            result.HasException = True
            result.Success = False
            result.HasError = True
            result.ExceptionMessage = ex.Message
            Return result
        End Try
    End Function
#End Region
End Class
