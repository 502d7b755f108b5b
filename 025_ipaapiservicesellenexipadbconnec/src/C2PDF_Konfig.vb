''' <summary>
''' Plain holder with no validation: every setter stores its value as given, and a new instance
''' starts with ID and AccID at 0 and UeberwachterOrdner as Nothing.
''' </summary>
Public Class C2PDF_Konfig
    Private _ID As Integer
    ''' <summary>
    ''' These properties carry no access modifier, so Visual Basic makes them Public, the same as in
    ''' the classes that spell it out.
    ''' </summary>
    Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _AccID As Integer
    Property AccID As Integer
        Get
            Return _AccID
        End Get
        Set(value As Integer)
            _AccID = value
        End Set
    End Property

    Private _UeberwachterOrdner As String
    Property UeberwachterOrdner As String
        Get
            Return _UeberwachterOrdner
        End Get
        Set(value As String)
            _UeberwachterOrdner = value
        End Set
    End Property


End Class
