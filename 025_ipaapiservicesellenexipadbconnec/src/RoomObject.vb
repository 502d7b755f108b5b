Imports Microsoft.VisualBasic
''' <summary>
''' Minimal pair of ID and roomname; a new instance holds ID 0 and roomname Nothing, and both
''' setters store values unchecked, so duplicate or empty names are possible.
''' </summary>
Public Class RoomObject

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _roomname As String
    Public Property roomname As String
        Get
            Return _roomname
        End Get
        Set(value As String)
            _roomname = value
        End Set
    End Property

End Class
