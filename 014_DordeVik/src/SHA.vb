' Hashes the UTF-8 bytes of the input with SHA-256 or SHA-512 and returns the digest as uppercase
' hex, 64 or 128 characters long.
Imports System.Security.Cryptography
Imports System.Text

Public Class SHA
    Public Shared Function GenerateSHA256String(inputString As [Object]) As String
        Dim sha256Hash As SHA256 = SHA256.Create()
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(inputString)
        Dim hash As Byte() = sha256Hash.ComputeHash(bytes)
        Dim builder As New StringBuilder()
        For i As Integer = 0 To hash.Length - 1
            ' "X2" writes each byte as exactly two uppercase hex digits, e.g. 10 becomes "0A", so
            ' the string length stays fixed.
            builder.Append(hash(i).ToString("X2"))
        Next
        Return builder.ToString()
    End Function

    Public Shared Function GenerateSHA512String(inputString As [Object]) As String
        Dim sha512Hash As SHA512 = SHA512.Create()
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(inputString)
        Dim hash As Byte() = sha512Hash.ComputeHash(bytes)
        Dim builder As New StringBuilder()
        For i As Integer = 0 To hash.Length - 1
            builder.Append(hash(i).ToString("X2"))
        Next
        Return builder.ToString()
    End Function
End Class
