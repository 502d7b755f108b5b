''' <summary>
''' Holds one user's details and permission flags as plain get/set properties, with no validation
''' and no link between any two of them. Identity data is the user name, e-mail, numeric ID and a
''' last-seen value. The flags DeleteDoc, RemoveDocFromBox, MoveDocToIPAServer, ExportDoc and
''' ChangeMetadata, like isEnabled and isOnline, are Booleans that start as False until set.
''' </summary>
Public Class UserInformation

    Private _Username As String
    Private _Email As String
    Private _isEnabled As Boolean
    ''' <summary>
    ''' Starts at 0 when never assigned.
    ''' </summary>
    Private _userID As Integer
    Private _isOnline As Boolean
    ''' <summary>
    ''' Kept as text rather than a date, so no parsing happens here and any format the caller
    ''' supplies comes back exactly as given.
    ''' </summary>
    Private _lastSeen As String
    Private _DeleteDoc As Boolean
    Private _RemoveDocFromBox As Boolean
    Private _MoveDocToIPAServer As Boolean
    Private _ExportDoc As Boolean
    Private _ChangeMetadata As Boolean
    ''' <summary>
    ''' Free text; nothing here restricts it to a fixed set of values.
    ''' </summary>
    Private _UserDockStateName As String

    Public Property Username() As String
        Get
            Return _Username
        End Get
        Set(ByVal value As String)
            _Username = value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property
    Public Property isEnabled() As Boolean
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            _isEnabled = value
        End Set
    End Property
    Public Property userID() As Integer
        Get
            Return _userID
        End Get
        Set(ByVal value As Integer)
            _userID = value
        End Set
    End Property
    Public Property isOnline() As Boolean
        Get
            Return _isOnline
        End Get
        Set(ByVal value As Boolean)
            _isOnline = value
        End Set
    End Property
    Public Property lastSeen() As String
        Get
            Return _lastSeen
        End Get
        Set(ByVal value As String)
            _lastSeen = value
        End Set
    End Property
    Public Property DeleteDoc() As Boolean
        Get
            Return _DeleteDoc
        End Get
        Set(ByVal value As Boolean)
            _DeleteDoc = value
        End Set
    End Property
    Public Property RemoveDocFromBox() As Boolean
        Get
            Return _RemoveDocFromBox
        End Get
        Set(ByVal value As Boolean)
            _RemoveDocFromBox = value
        End Set
    End Property
    Public Property MoveDocToIPAServer() As Boolean
        Get
            Return _MoveDocToIPAServer
        End Get
        Set(ByVal value As Boolean)
            _MoveDocToIPAServer = value
        End Set
    End Property
    Public Property ExportDoc() As Boolean
        Get
            Return _ExportDoc
        End Get
        Set(ByVal value As Boolean)
            _ExportDoc = value
        End Set
    End Property
    Public Property ChangeMetadata() As Boolean
        Get
            Return _ChangeMetadata
        End Get
        Set(ByVal value As Boolean)
            _ChangeMetadata = value
        End Set
    End Property
    Public Property UserDockStateName() As String
        Get
            Return _UserDockStateName
        End Get
        Set(ByVal value As String)
            _UserDockStateName = value
        End Set
    End Property
End Class
