Imports Microsoft.VisualBasic
''' <summary>
''' Comment record that ties Commentary text to a UserID and a DocID; neither ID is checked against
''' any other record, and both start at 0.
''' </summary>
Public Class DocCommentaryObject

    Private _ID As Integer
    Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _Commentary As String
    Property Commentary As String
        Get
            Return _Commentary
        End Get
        Set(value As String)
            _Commentary = value
        End Set
    End Property

    Private _UserID As Integer
    Property UserID As Integer
        Get
            Return _UserID
        End Get
        Set(value As Integer)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' Timestamp is a Date, a value type, so an unset instance holds Date.MinValue rather than
    ''' Nothing, and the Kind of an assigned value is kept as given.
    ''' </summary>
    Private _Timestamp As Date
    Property Timestamp As Date
        Get
            Return _Timestamp
        End Get
        Set(value As Date)
            _Timestamp = value
        End Set
    End Property

    Private _DocID As Integer
    Property DocID As Integer
        Get
            Return _DocID
        End Get
        Set(value As Integer)
            _DocID = value
        End Set
    End Property


End Class
