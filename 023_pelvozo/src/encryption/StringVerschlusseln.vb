' Turns strings into the byte arrays the AES helpers take: UTF-8 text and key go in, Base64 cipher
' text comes out, and back again.
Imports System.Text

Namespace encryption

    ''' <summary>Encrypts a text with a pass phrase into Base64, and back.</summary>
    Public Class StringVerschlusseln

        Public Shared Function StringVerschluesseln(text As String, Optional key As String = "") As String
            Dim cipher = encryption.AES_Encrypt(Encoding.UTF8.GetBytes(text), Encoding.UTF8.GetBytes(key))
            Return Convert.ToBase64String(cipher)
        End Function

        Public Shared Function StringEntschluesseln(text As String, Optional key As String = "") As String
            ' Only Base64 produced by StringVerschluesseln with the same key gives the text back.
            Dim plain = encryption.AES_Decrypt(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(key))
            Return Encoding.UTF8.GetString(plain)
        End Function

    End Class

End Namespace
