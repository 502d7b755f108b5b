' Plain property bag describing a stored file, with its content held as a string and its size as
' an unsigned 64-bit count.
Namespace sellenex.pdfsignatory.cloudsigning.objects
    Public Class FileObject
        Public Property ID As Integer
        Public Property name As String
        Public Property owner As Integer
        Public Property BinaryString As String
        Public Property IsInUse As String
        Public Property commentary As String
        Public Property FilesizeInBytes As ULong 'UInt64

    End Class
End Namespace
