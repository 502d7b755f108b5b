Imports Microsoft.VisualBasic
''' <summary>
''' Text record keyed by DocID; text and headertext are separate strings, so setting one never fills
''' or trims the other, and both start as Nothing.
''' </summary>
Public Class DocTextObject

    Private _ID As Integer
    Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' DocID is not checked against any DocObject.ID, and nothing here stops several DocTextObject
    ''' instances from sharing one DocID.
    ''' </summary>
    Private _DocID As Integer
    Property DocID As Integer
        Get
            Return _DocID
        End Get
        Set(value As Integer)
            _DocID = value
        End Set
    End Property

    Private _text As String
    Property text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property

    Private _headertext As String
    Property headertext As String
        Get
            Return _headertext
        End Get
        Set(value As String)
            _headertext = value
        End Set
    End Property


End Class
