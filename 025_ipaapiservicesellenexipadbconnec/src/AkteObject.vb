''' <summary>
''' Record in which ParentID is the only field with a non-default start value; ID, OwnerID and
''' IsInRoom begin at 0, Name and Kommentar as Nothing, and Zugriff as RoomOnly because that enum
''' member is 0.
''' </summary>
Public Class AkteObject

    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Private _OwnerID As Integer
    Public Property OwnerID() As Integer
        Get
            Return _OwnerID
        End Get
        Set(ByVal value As Integer)
            _OwnerID = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Kommentar As String
    Public Property Kommentar() As String
        Get
            Return _Kommentar
        End Get
        Set(ByVal value As String)
            _Kommentar = value
        End Set
    End Property

    Private _IsInRoom As Integer
    Public Property IsInRoom() As Integer
        Get
            Return _IsInRoom
        End Get
        Set(ByVal value As Integer)
            _IsInRoom = value
        End Set
    End Property

    Private _Zugriff As Accessmode
    Public Property Zugriff() As Accessmode
        Get
            Return _Zugriff
        End Get
        Set(ByVal value As Accessmode)
            _Zugriff = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor sets ParentID to -1, so a ParentID that was never assigned reads as -1
    ''' instead of 0, and 0 stays usable as an ordinary ID value.
    ''' </summary>
    Private _ParentID As Integer
    Public Property ParentID() As Integer
        Get
            Return _ParentID
        End Get
        Set(ByVal value As Integer)
            _ParentID = value
        End Set
    End Property

    ''' <summary>
    ''' Values are numbered explicitly, so converting an Integer such as 2 with CType gives
    ''' UserOnly; an out-of-range number like 7 is still accepted by Zugriff because Visual Basic
    ''' enums are not range-checked.
    ''' </summary>
    Public Enum Accessmode
        RoomOnly = 0
        RoomAndUser = 1
        UserOnly = 2
    End Enum

    ''' <summary>
    ''' The constructor runs before any object-initializer assignments, so New AkteObject With
    ''' {.ParentID = 5} ends with 5, not -1.
    ''' </summary>
    Public Sub New()

        ParentID = -1

    End Sub
End Class
