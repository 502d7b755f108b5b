''' <summary>
''' Each property is a plain String that stays Nothing until set.
''' </summary>
Public Class KiPrompt
    Public Property role As String
    Public Property content As String
    Public Property image_url As String

End Class
