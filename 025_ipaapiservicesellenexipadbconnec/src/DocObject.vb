''' <summary>
''' Document record of Integer and String fields with no logic; a new instance has every Integer at
''' 0 and every String as Nothing, so an unset status, isinbox or doctypesID cannot be told apart
''' from an explicit 0.
''' </summary>
Public Class DocObject

    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property


    Private _originalname As String
    Public Property originalname() As String
        Get
            Return _originalname
        End Get
        Set(ByVal value As String)
            _originalname = value
        End Set
    End Property

    ''' <summary>
    ''' createdate is kept as a String rather than a Date, so no parsing or culture conversion
    ''' happens here and any text, including one that is not a valid date, is stored unchanged.
    ''' </summary>
    Private _createdate As String
    Public Property createdate() As String
        Get
            Return _createdate
        End Get
        Set(ByVal value As String)
            _createdate = value
        End Set
    End Property

    ''' <summary>
    ''' status is a bare Integer with no enum or range check in this class, so any value, negatives
    ''' included, is stored as given.
    ''' </summary>
    Private _status As Integer
    Public Property status() As Integer
        Get
            Return _status
        End Get
        Set(ByVal value As Integer)
            _status = value
        End Set
    End Property

    Private _createhash As String
    Public Property createhash() As String
        Get
            Return _createhash
        End Get
        Set(ByVal value As String)
            _createhash = value
        End Set
    End Property

    ''' <summary>
    ''' isinbox, isinworkflow, isinroom and IsInViewDataset are Integers rather than Booleans;
    ''' nothing restricts them to 0 or 1, so a value such as 5 is kept as is.
    ''' </summary>
    Private _isinbox As Integer
    Public Property isinbox() As Integer
        Get
            Return _isinbox
        End Get
        Set(ByVal value As Integer)
            _isinbox = value
        End Set
    End Property

    Private _isinworkflow As Integer
    Public Property isinworkflow() As Integer
        Get
            Return _isinworkflow
        End Get
        Set(ByVal value As Integer)
            _isinworkflow = value
        End Set
    End Property

    ''' <summary>
    ''' doctypesID is a plain Integer; nothing here ties it to an existing DocTypeObject.ID, so a
    ''' value with no matching type is kept without error.
    ''' </summary>
    Private _doctypesID As Integer
    Public Property doctypesID() As Integer
        Get
            Return _doctypesID
        End Get
        Set(ByVal value As Integer)
            _doctypesID = value
        End Set
    End Property

    Private _subfolder As Integer
    Public Property subfolder() As Integer
        Get
            Return _subfolder
        End Get
        Set(ByVal value As Integer)
            _subfolder = value
        End Set
    End Property

    ''' <summary>
    ''' path and thumbnailpath are independent strings: setting one never updates the other, and
    ''' neither is checked for existence or format.
    ''' </summary>
    Private _path As String
    Public Property path() As String
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property

    Private _thumbnailpath As String
    Public Property thumbnailpath() As String
        Get
            Return _thumbnailpath
        End Get
        Set(ByVal value As String)
            _thumbnailpath = value
        End Set
    End Property

    Private _isinroom As Integer
    Public Property isinroom() As Integer
        Get
            Return _isinroom
        End Get
        Set(ByVal value As Integer)
            _isinroom = value
        End Set
    End Property

    Private _TemporaererDokumentenname As String
    Public Property TemporaererDokumentenname() As String
        Get
            Return _TemporaererDokumentenname
        End Get
        Set(ByVal value As String)
            _TemporaererDokumentenname = value
        End Set
    End Property

    Private _IsInViewDataset As Integer
    Public Property IsInViewDataset() As Integer
        Get
            Return _IsInViewDataset
        End Get
        Set(ByVal value As Integer)
            _IsInViewDataset = value
        End Set
    End Property

End Class
