' Stand-in for Chilkat.FileAccess and Chilkat.BinData (not served): block-wise reading of a
' local file into a byte buffer.
Namespace Chilkat
    Public Class BinData
        Friend ReadOnly Buffer As New MemoryStream()

        Public Function Clear() As Boolean
            Buffer.SetLength(0)
            Return True
        End Function

        Friend Function GetBytes() As Byte()
            Return Buffer.ToArray()
        End Function
    End Class

    Public Class FileAccess
        Private _stream As FileStream

        Public Property LastErrorText As String = String.Empty

        Public Function OpenForRead(path As String) As Boolean
            Try
                FileClose()
                _stream = New FileStream(path, FileMode.Open, IO.FileAccess.Read, FileShare.Read)
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Number of blocks of blockSize bytes in the open file (the last one may be short).</summary>
        Public Function GetNumBlocks(blockSize As Integer) As Integer
            If _stream Is Nothing OrElse blockSize <= 0 Then Return -1
            Return CInt((_stream.Length + blockSize - 1) \ blockSize)
        End Function

        ''' <summary>Appends block number blockIndex (of blockSize bytes) of the open file to bd.</summary>
        Public Function ReadBlockBd(blockIndex As Integer, blockSize As Integer, bd As BinData) As Boolean
            Try
                _stream.Position = CLng(blockIndex) * blockSize
                Dim block(blockSize - 1) As Byte
                Dim total As Integer = 0
                Dim count As Integer = _stream.Read(block, 0, blockSize)
                While count > 0
                    total += count
                    If total = blockSize Then Exit While
                    count = _stream.Read(block, total, blockSize - total)
                End While
                bd.Buffer.Write(block, 0, total)
                Return True
            Catch ex As Exception
                LastErrorText = ex.Message
                Return False
            End Try
        End Function

        Public Sub FileClose()
            _stream?.Dispose()
            _stream = Nothing
        End Sub

        ''' <summary>Size of the file in bytes, or -1 where it cannot be read.</summary>
        Public Function FileSize(path As String) As Integer
            Try
                Return CInt(New FileInfo(path).Length)
            Catch ex As Exception
                LastErrorText = ex.Message
                Return -1
            End Try
        End Function
    End Class
End Namespace
