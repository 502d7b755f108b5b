' FileEncryption: encrypts and decrypts document files for the file docstore and gives their MD5 hash.
' Written from its callers (IPA_API.13/.16/.17/.21/_Worker); it stood nowhere. AES-256 with a random IV
' stored in front of the content; the key comes from the key placeholder, as the other keys of this part.

Public Class FileEncryption
    Private Const KeyText As String = "<FILE_ENCRYPTION_KEY_PLACEHOLDER>"

    Private Function CreateAes() As Aes
        Dim aesAlg As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            aesAlg.Key = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(KeyText))
        End Using
        Return aesAlg
    End Function

    Public Sub Verschluesseln(ByVal sourceFile As String, ByVal targetFile As String)
        Using aesAlg = CreateAes()
            aesAlg.GenerateIV()
            Using output As New FileStream(targetFile, FileMode.Create, FileAccess.Write)
                output.Write(aesAlg.IV, 0, aesAlg.IV.Length)
                Using crypt As New CryptoStream(output, aesAlg.CreateEncryptor(), CryptoStreamMode.Write)
                    Using input As New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
                        input.CopyTo(crypt)
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Sub Entschluesseln(ByVal sourceFile As String, ByVal targetFile As String)
        Using aesAlg = CreateAes()
            Using input As New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
                Dim iv(15) As Byte
                input.Read(iv, 0, iv.Length)
                aesAlg.IV = iv
                Using crypt As New CryptoStream(input, aesAlg.CreateDecryptor(), CryptoStreamMode.Read)
                    Using output As New FileStream(targetFile, FileMode.Create, FileAccess.Write)
                        crypt.CopyTo(output)
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Function MD5FileHash(ByVal filePath As String) As String
        Using md5Alg As MD5 = MD5.Create()
            Using input As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                Return BitConverter.ToString(md5Alg.ComputeHash(input)).Replace("-", "").ToLowerInvariant()
            End Using
        End Using
    End Function
End Class
