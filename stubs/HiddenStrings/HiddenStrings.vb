' Stand-in for the hidden-string helpers that the sources call (ResourceStrings, StringDecoder,
' StringResolver, ResourceStringLoader, EmbeddedTextLoader, StringDecryptor, ConstantLookups).
' The data behind them is not part of the sources: every member decodes nothing and returns
' String.Empty (GetInt32Constant: 0).

Public NotInheritable Class ResourceStrings
    Public Shared Function Decrypt(text As String, id As Integer) As String
        Return String.Empty
    End Function
    Public Shared Function GetString(id As Integer) As String
        Return String.Empty
    End Function
End Class

Public NotInheritable Class StringDecoder
    Public Shared Function Decode(text As String, id As Integer) As String
        Return String.Empty
    End Function
    Public Shared Function DecodeString(text As String, id As Integer) As String
        Return String.Empty
    End Function
    Public Shared Function DecodeText(text As String, id As Integer) As String
        Return String.Empty
    End Function
    Public Shared Function Decrypt(text As String, id As Integer) As String
        Return String.Empty
    End Function
End Class

Public NotInheritable Class StringResolver
    Public Shared Function LookupString(id As Integer) As String
        Return String.Empty
    End Function
    Public Shared Function ResolveString(text As String, id As Integer) As String
        Return String.Empty
    End Function
End Class

Public NotInheritable Class ResourceStringLoader
    Public Shared Function DecodeString(text As String, id As Integer) As String
        Return String.Empty
    End Function
End Class

Public NotInheritable Class EmbeddedTextLoader
    Public Shared Function DecodeText(text As String, id As Integer) As String
        Return String.Empty
    End Function
End Class

Public NotInheritable Class StringDecryptor
    Public Shared Function Decrypt(text As String, id As Integer) As String
        Return String.Empty
    End Function
    Public Shared Function DecryptString(text As String, id As Integer) As String
        Return String.Empty
    End Function
End Class

Public NotInheritable Class ConstantLookups
    Public Shared Function GetInt32Constant(id As Integer) As Integer
        Return 0
    End Function
End Class
