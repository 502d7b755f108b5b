''' <summary>
''' Holds three strings for a box (a name, an input path and an output path) as plain get/set
''' properties with no validation, so any value, including Nothing, is stored and returned
''' unchanged.
''' </summary>
Public Class BoxInformation

    Private _Boxname As String
    Private _Inputpath As String
    Private _Outputpath As String

    Public Property Boxname() As String
        Get
            Return _Boxname
        End Get
        Set(ByVal value As String)
            _Boxname = value
        End Set
    End Property
    Public Property Inputpath() As String
        Get
            Return _Inputpath
        End Get
        Set(ByVal value As String)
            _Inputpath = value
        End Set
    End Property
    Public Property Outputpath() As String
        Get
            Return _Outputpath
        End Get
        Set(ByVal value As String)
            _Outputpath = value
        End Set
    End Property
End Class
