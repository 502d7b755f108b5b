''' <summary>
''' Holds a single room name as a plain get/set string property with no checks.
''' </summary>
Public Class RoomInformation
    Private _Roomname As String

    Public Property Roomname() As String
        Get
            Return _Roomname
        End Get
        Set(ByVal value As String)
            _Roomname = value
        End Set
    End Property
End Class
