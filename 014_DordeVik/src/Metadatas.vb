''' <summary>
''' Carries one metadata entry's settings as independent settable properties; nothing keeps Activity
''' and ActivityString consistent with each other.
''' </summary>
Class Metadatas

    Public Property ID As Integer
    Public Property Name As String
    Public Property Typ As Integer
    Public Property Required As Boolean
    Public Property Activity As Integer
    Public Property ActivityString As String
    Public Property CheckDuplicate As Boolean
    Public Property NodeNameFromXML As String

End Class
