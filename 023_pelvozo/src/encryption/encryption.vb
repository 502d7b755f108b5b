' Both directions pass the key through NormalizeKey, so a key of any length yields a 32-byte AES
' key, and decryption works only with the same key bytes used to encrypt.
Imports System.Security.Cryptography

Namespace encryption

    ''' <summary>AES-256 (CBC, PKCS7); the random IV stands in front of the cipher text.</summary>
    Public Class encryption

        Public Shared Function AES_Encrypt(data As Byte(), key As Byte()) As Byte()
            Using aes As Aes = Aes.Create()
                aes.Key = NormalizeKey(key)
                aes.GenerateIV()
                Using enc = aes.CreateEncryptor()
                    Dim cipher = enc.TransformFinalBlock(data, 0, data.Length)
                    Return aes.IV.Concat(cipher).ToArray()
                End Using
            End Using
        End Function

        Public Shared Function AES_Decrypt(data As Byte(), key As Byte()) As Byte()
            Using aes As Aes = Aes.Create()
                aes.Key = NormalizeKey(key)
                ' The first 16 bytes are the IV that AES_Encrypt wrote; input shorter than that
                ' cannot be decrypted.
                aes.IV = data.Take(16).ToArray()
                Using dec = aes.CreateDecryptor()
                    Return dec.TransformFinalBlock(data, 16, data.Length - 16)
                End Using
            End Using
        End Function

        Private Shared Function NormalizeKey(key As Byte()) As Byte()
            ' A key of exactly 32 bytes is used as is; any other length, null or empty included,
            ' is hashed with SHA-256 to 32 bytes.
            If key IsNot Nothing AndAlso key.Length = 32 Then Return key
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(If(key, New Byte() {}))
            End Using
        End Function

    End Class

End Namespace
