' Holds the outcome of reading one document: a success flag, the file path and type, the extracted
' text, or an error message.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports GdPicture14
Imports MsgReader

Public Class DocumentTextReadResult
    Public Property Success As Boolean
    Public Property FilePath As String
    Public Property FileType As String
    Public Property ExtractedText As String
    Public Property ErrorMessage As String
End Class
