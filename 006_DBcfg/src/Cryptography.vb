' Encrypts and decrypts strings with Triple DES using a key and IV derived by hashing text with
' SHA-1. The constructor sets the key and IV once, and every encrypt or decrypt call on the
' instance reuses them. Strings go through UTF-16 bytes and Base64 text. The token variant of
' decryption turns failures into a returned message, and it can append a status line to a log
' file.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class Cryptography
    ''' <summary>
    ''' Relative path, so the log lands in the process's current working directory.
    ''' </summary>
    Dim appPath As String = "Krypto_cpt.err"
    Dim tdes As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider
    Dim createlog As Boolean = True

    ''' <summary>
    ''' Only the value "1" turns logging on; any other value turns it off.
    ''' </summary>
    Public Sub New(key As String, Optional defaultcpt As String = "1")
        If defaultcpt = "1" Then
            createlog = True
        Else
            createlog = False
        End If

        ' With the provider's default 192-bit key this asks for 24 bytes. SHA-1 yields 20, so the
        ' key is padded with 4 zero bytes.
        tdes.Key = compatKey(key, tdes.KeySize \ 8)
        ' The IV is hashed from an empty string and cut to 8 bytes, so it does not depend on the
        ' key. Changing this would stop existing ciphertext from decrypting.
        tdes.IV = compatKey("", tdes.BlockSize \ 8)
    End Sub

    Private Function compatKey(ByVal text As String, ByVal size As Integer) As Byte()
        Dim hash As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider
        Dim data As Byte() = Encoding.Unicode.GetBytes(text)
        Dim result As Byte() = hash.ComputeHash(data)
        ' Resizes to exactly size bytes, truncating the hash or zero-padding it.
        ReDim Preserve result(size - 1)
        Return result
    End Function

    Public Function EncryptData(plaintext As String) As String
        Dim plainbuffer As Byte() = Encoding.Unicode.GetBytes(plaintext)
        Dim ms As MemoryStream = New MemoryStream
        Dim enStream As CryptoStream = New CryptoStream(ms, tdes.CreateEncryptor(), CryptoStreamMode.Write)
        enStream.Write(plainbuffer, 0, plainbuffer.Length)
        ' Writes the final padded block; without it the output would lack its last block.
        enStream.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray())
    End Function

    Public Function DecryptData(encryptedtext As String) As String
        ' Throws on malformed Base64, and FlushFinalBlock throws on a wrong key or bad padding.
        Dim encryptbuffer As Byte() = Convert.FromBase64String(encryptedtext)
        Dim ms As MemoryStream = New MemoryStream
        Dim enStream As CryptoStream = New CryptoStream(ms, tdes.CreateDecryptor(), CryptoStreamMode.Write)
        enStream.Write(encryptbuffer, 0, encryptbuffer.Length)
        enStream.FlushFinalBlock()
        Return Encoding.Unicode.GetString(ms.ToArray())
    End Function

    Public Function DecryptDataConnectToken(encryptedtext As String) As String
        Try
            Dim encryptbuffer As Byte() = Convert.FromBase64String(encryptedtext)
            Dim ms As MemoryStream = New MemoryStream
            Dim enStream As CryptoStream = New CryptoStream(ms, tdes.CreateDecryptor(), CryptoStreamMode.Write)
            enStream.Write(encryptbuffer, 0, encryptbuffer.Length)
            enStream.FlushFinalBlock()
            If createlog = True Then
                Try
                    File.AppendAllText(appPath, "Krypto_Successful" + vbCrLf)
                Catch ex As Exception

                End Try
            End If
            Return Encoding.Unicode.GetString(ms.ToArray())
        Catch ex As Exception
            If createlog = True Then
                Try
                    File.AppendAllText(appPath, "Krypto_Exc: " + ex.Message + "|SKIP" + vbCrLf)
                Catch exc As Exception

                End Try
            End If
            ' Callers get the exception text instead of plaintext, so a failure can only be
            ' recognised by inspecting the returned string.
            Return ex.Message
        End Try
    End Function
End Class
