''' <summary>
''' Describes one metadata field of a document type, linked through DoctypeID; a new instance has
''' Typ Zahlenwert and Aktiv Nichts because both enum members are 0, Required and CheckDuplicate
''' False, and Digits 0.
''' </summary>
Public Class DocTypeMetadataObject

    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Private _DoctypeID As Integer
    Public Property DoctypeID() As Integer
        Get
            Return _DoctypeID
        End Get
        Set(ByVal value As Integer)
            _DoctypeID = value
        End Set
    End Property

    Private _name As String
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Explicit numbering means a stored integer always maps to the same member, for example 3
    ''' converts to Zeichenkette; Datentyp.Liste is 5 and is a different value from Activity.Liste,
    ''' which is 3.
    ''' </summary>
    Public Enum Datentyp
        Zahlenwert = 0
        Waehrung = 1
        Datum = 2
        Zeichenkette = 3
        Checkbox = 4
        Liste = 5
    End Enum

    ''' <summary>
    ''' Dim at class level declares a Private field, so _Typ is as hidden from outside code as the
    ''' other backing fields.
    ''' </summary>
    Dim _Typ As Datentyp
    Public Property Typ() As Datentyp
        Get
            Return _Typ
        End Get
        Set(ByVal value As Datentyp)
            _Typ = value
        End Set
    End Property

    Private _Required As Boolean
    Public Property Required() As Boolean
        Get
            Return _Required
        End Get
        Set(ByVal value As Boolean)
            _Required = value
        End Set
    End Property

    ''' <summary>
    ''' Activity is declared As Integer explicitly, which is the same underlying type Datentyp gets
    ''' by default, so both convert to and from Integer values in the same way.
    ''' </summary>
    Public Enum Activity As Integer
        Nichts = 0
        SQL = 1
        VBCode = 2
        Liste = 3
        Python = 4
        FolderBrowser = 5
    End Enum

    Private _Aktiv As Activity
    Public Property Aktiv() As Activity
        Get
            Return _Aktiv
        End Get
        Set(ByVal value As Activity)
            _Aktiv = value
        End Set
    End Property

    ''' <summary>
    ''' RunCode is held as text only; this class never compiles, runs or checks it against the
    ''' chosen Aktiv value.
    ''' </summary>
    Private _RunCode As String
    Public Property RunCode() As String
        Get
            Return _RunCode
        End Get
        Set(ByVal value As String)
            _RunCode = value
        End Set
    End Property

    Private _Digits As Integer
    Public Property Digits() As Integer
        Get
            Return _Digits
        End Get
        Set(ByVal value As Integer)
            _Digits = value
        End Set
    End Property

    Private _CheckDuplicate As Boolean
    Public Property CheckDuplicate() As Boolean
        Get
            Return _CheckDuplicate
        End Get
        Set(ByVal value As Boolean)
            _CheckDuplicate = value
        End Set
    End Property

    ''' <summary>
    ''' NodeNameFromXML is typed Object, so any value or Nothing can be stored, and a reader has to
    ''' cast it to the type it expects.
    ''' </summary>
    Private _NodeNameFromXML As Object
    Public Property NodeNameFromXML() As Object
        Get
            Return _NodeNameFromXML
        End Get
        Set(ByVal value As Object)
            _NodeNameFromXML = value
        End Set
    End Property

    ''' <summary>
    ''' Wert is always a String whatever Typ says, so a Datum or Zahlenwert value is stored as text
    ''' with no conversion or validation here.
    ''' </summary>
    Private _Wert As String
    Public Property Wert() As String
        Get
            Return _Wert
        End Get
        Set(ByVal value As String)
            _Wert = value
        End Set
    End Property


End Class
