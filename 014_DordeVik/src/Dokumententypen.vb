''' <summary>
''' Holds one document type's name, numeric ID and Aufbewahrung text as plain, independently
''' settable properties.
''' </summary>
Class Dokumententypen
    Public Property DokumententypName As String
    Public Property DokumententypID As Integer
    Public Property DokumententypAufbewahrung As String
End Class
