''' <summary>
''' Per-box record that combines two path strings with six independent Boolean flags; a default
''' instance has ID 0, boxname and both paths as Nothing, and every flag False.
''' </summary>
Public Class BoxObject

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _boxname As String
    Public Property boxname As String
        Get
            Return _boxname
        End Get
        Set(value As String)
            _boxname = value
        End Set
    End Property

    ''' <summary>
    ''' inputpath and outputpath are stored verbatim, with no trimming, no separator normalisation
    ''' and no check that the folders exist, so any joined file path has to be built by the code
    ''' that reads them.
    ''' </summary>
    Private _inputpath As String
    Public Property inputpath As String
        Get
            Return _inputpath
        End Get
        Set(value As String)
            _inputpath = value
        End Set
    End Property

    Private _outputpath As String
    Public Property outputpath As String
        Get
            Return _outputpath
        End Get
        Set(value As String)
            _outputpath = value
        End Set
    End Property

    ''' <summary>
    ''' The flags from view through createWF are unrelated fields; nothing in this class makes
    ''' editDoc, sendDoc or changeMeta depend on view, so any such rule is not enforced by the
    ''' object itself.
    ''' </summary>
    Private _view As Boolean
    Public Property view As Boolean
        Get
            Return _view
        End Get
        Set(value As Boolean)
            _view = value
        End Set
    End Property

    Private _changeMeta As Boolean
    Public Property changeMeta As Boolean
        Get
            Return _changeMeta
        End Get
        Set(value As Boolean)
            _changeMeta = value
        End Set
    End Property

    Private _editDoc As Boolean
    Public Property editDoc As Boolean
        Get
            Return _editDoc
        End Get
        Set(value As Boolean)
            _editDoc = value
        End Set
    End Property

    Private _sendDoc As Boolean
    Public Property sendDoc As Boolean
        Get
            Return _sendDoc
        End Get
        Set(value As Boolean)
            _sendDoc = value
        End Set
    End Property

    Private _changeDoctyp As Boolean
    Public Property changeDoctyp As Boolean
        Get
            Return _changeDoctyp
        End Get
        Set(value As Boolean)
            _changeDoctyp = value
        End Set
    End Property

    Private _createWF As Boolean
    Public Property createWF As Boolean
        Get
            Return _createWF
        End Get
        Set(value As Boolean)
            _createWF = value
        End Set
    End Property

End Class
