''' <summary>
''' Three-field record; DeleteAfter is a String, so whatever form it carries is stored unparsed, and
''' an unset instance holds Nothing in it rather than 0.
''' </summary>
Public Class DocTypeObject

    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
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

    Private _DeleteAfter As String
    Public Property DeleteAfter() As String
        Get
            Return _DeleteAfter
        End Get
        Set(ByVal value As String)
            _DeleteAfter = value
        End Set
    End Property

End Class
