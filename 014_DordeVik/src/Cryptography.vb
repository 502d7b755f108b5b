Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class Cryptography
    Private TripleDes As TripleDESCryptoServiceProvider

    Public Sub New(key As String)
        ' Initialize the crypto tool.
        TripleDes = New TripleDESCryptoServiceProvider()

        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    ' Truncates the key if it is too long. Pads the key with extra 0 if
    ' it is too short.
    Private Function TruncateHash(key As String, length As Integer) As Byte()
        Dim sha1 = New SHA1CryptoServiceProvider()

        ' Hash the key.
        Dim keyBytes = Encoding.Unicode.GetBytes(key)
        Dim hash = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash.
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    ' Encrypts the data.
    Public Function EncryptData(plaintext As String) As String
        ' Convert the plaintext string to a byte array.
        Dim plaintextBytes = Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream.
        Dim ms = New MemoryStream()
        ' Create the encoder to write to the stream.
        Dim encStream = New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        encStream.FlushFinalBlock()

        ' Convert the encrypted string.
        Return Convert.ToBase64String(ms.ToArray())
    End Function

    ' Decrypts the data.
    Public Function DecryptData(encryptedtext As String) As String
        ' Convert the encrypted text string to a byte array.
        Dim encryptedBytes = Convert.FromBase64String(encryptedtext)

        ' Create the stream.
        Dim ms = New MemoryStream()
        ' Create the decoder to write to the stream.
        Dim decStream = New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        decStream.FlushFinalBlock()

        ' Convert the plaintext string.
        Return Encoding.Unicode.GetString(ms.ToArray())
    End Function

End Class
