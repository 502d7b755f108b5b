' Item of the JSON metadata-value lists that the search fragments IPA_API.39 and .40 read; it stood nowhere.
''' <summary>
''' One entry of the JSON list of metadata values a search row carries (name, type 0/1 number, 2 date, value).
''' </summary>
Public Class RoomItemValue
    Public Property name As String
    Public Property typ As Integer
    Public Property wert As Object
End Class
