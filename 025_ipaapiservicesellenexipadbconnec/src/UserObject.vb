''' <summary>
''' Flat record of one user's settings with no logic of its own; a new instance starts with ID 0,
''' loginname and email as Nothing and every Boolean False, so each flag stays off until a setter
''' turns it on.
''' </summary>
Public Class UserObject

    ''' <summary>
    ''' Setters store whatever they receive; nothing here checks that ID is positive or unique, or
    ''' that loginname and email are non-empty or well formed.
    ''' </summary>
    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property


    Private _loginname As String
    Public Property loginname As String
        Get
            Return _loginname
        End Get
        Set(value As String)
            _loginname = value
        End Set
    End Property

    Private _email As String
    Public Property email As String
        Get
            Return _email
        End Get
        Set(value As String)
            _email = value
        End Set
    End Property

    ''' <summary>
    ''' Each Boolean is an independent field: setting one flag never changes another, so
    ''' combinations such as DeleteDoc True with RemoveDocFromBox False are kept exactly as given.
    ''' </summary>
    Private _reset As Boolean
    Public Property reset As Boolean
        Get
            Return _reset
        End Get
        Set(value As Boolean)
            _reset = value
        End Set
    End Property

    Private _DeleteDoc As Boolean
    Public Property DeleteDoc As Boolean
        Get
            Return _DeleteDoc
        End Get
        Set(value As Boolean)
            _DeleteDoc = value
        End Set
    End Property

    Private _RemoveDocFromBox As Boolean
    Public Property RemoveDocFromBox As Boolean
        Get
            Return _RemoveDocFromBox
        End Get
        Set(value As Boolean)
            _RemoveDocFromBox = value
        End Set
    End Property

    Private _MoveDocToIPAServer As Boolean
    Public Property MoveDocToIPAServer As Boolean
        Get
            Return _MoveDocToIPAServer
        End Get
        Set(value As Boolean)
            _MoveDocToIPAServer = value
        End Set
    End Property

    Private _ExportDoc As Boolean
    Public Property ExportDoc As Boolean
        Get
            Return _ExportDoc
        End Get
        Set(value As Boolean)
            _ExportDoc = value
        End Set
    End Property


    Private _ChangeMetadata As Boolean
    Public Property ChangeMetadata As Boolean
        Get
            Return _ChangeMetadata
        End Get
        Set(value As Boolean)
            _ChangeMetadata = value
        End Set
    End Property

End Class
