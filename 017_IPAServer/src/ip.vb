' Stand-in for the obfuscator's table of hidden strings (ip.xNNNNN): the texts are not part of the
' sources, so every entry is empty (the same as stubs/HiddenStrings).
Friend NotInheritable Class ip
    Public Shared ReadOnly x00827 As String = String.Empty
    Public Shared ReadOnly x01056 As String = String.Empty
    Public Shared ReadOnly x01057 As String = String.Empty
    Public Shared ReadOnly x01151 As String = String.Empty
    Public Shared ReadOnly x01458 As String = String.Empty
    Public Shared ReadOnly x01507 As String = String.Empty
    Public Shared ReadOnly x01509 As String = String.Empty
    Public Shared ReadOnly x01510 As String = String.Empty
    Public Shared ReadOnly x01511 As String = String.Empty
    Public Shared ReadOnly x01512 As String = String.Empty
    Public Shared ReadOnly x01513 As String = String.Empty
    Public Shared ReadOnly x01514 As String = String.Empty
    Public Shared ReadOnly x01515 As String = String.Empty
    Public Shared ReadOnly x01516 As String = String.Empty
    Public Shared ReadOnly x01548 As String = String.Empty
    Public Shared ReadOnly x01549 As String = String.Empty
End Class
