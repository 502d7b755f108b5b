' Stand-in for Chilkat.Global, the unlock of the Chilkat component bundle (not served).
' It unlocks nothing: UnlockBundle always returns False and UnlockStatus stays 0.
' The other stand-in classes work the same whether or not an unlock was tried.
Namespace Chilkat
    Public Class [Global]
        Public ReadOnly Property UnlockStatus As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function UnlockBundle(unlockCode As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
