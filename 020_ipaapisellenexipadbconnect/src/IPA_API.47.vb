' Sets one date-like metadata value on a record found by a SQL lookup, and declares plain property
' classes for users, boxes, files, documents, document types, metadata fields, comments and rooms.
' The update method runs three steps in order: a lookup that must return exactly one ID, a scan of
' the document type's metadata definitions for one fixed name, and a write of the new value
' through EditWertForMetadataAndDoc. Each step can end the method with Success False and Result
' "FAIL". The remaining classes hold no logic and only store values through getter and setter
' pairs over private backing fields.
Imports System.Data.SqlClient
Imports System.IO

Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports ipa_api.dao
Imports ipa_api.helper
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports zalratec

Partial Public Class IPA_API

    ''' <summary>
    ''' Result holds the looked-up ID as text on success, or the literal "FAIL" otherwise. For
    ''' example, if the lookup returns one row "42", the metadata field is found and the edit
    ''' succeeds, then Success is True and Result is "42".
    ''' </summary>
    Public Function EVVOZO_UpdateFaelligkeitDatum2(doctypeID As Integer, IPASuiteID As String, MICLAS_Vorgangsnummer As String, ByRef newDate As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        ' -1 is replaced only when the lookup yields exactly one row, so later code never sees it
        ' on the success path.
        Dim roomID As Integer = -1
        ' Each input has every single quote doubled, so O'Brien becomes O''Brien and the value
        ' stays inside a SQL string literal. Both inputs are placed into the query text twice, in
        ' alternating order.
        Dim resGetRoom As OperationalResult(Of String) = ExecuteSqlSelect("" & Replace(IPASuiteID, "'", "''") & "" & Replace(MICLAS_Vorgangsnummer, "'", "''") & "" & Replace(IPASuiteID, "'", "''") & "" & Replace(MICLAS_Vorgangsnummer, "'", "''") & "", 1)

        ' Zero rows or more than one row both end the method here, before any metadata is read or
        ' written. CInt throws if the single returned value cannot be converted to an Integer.
        If resGetRoom.ResultList.Count = 1 Then
            roomID = CInt(resGetRoom.ResultList(0))
        Else
            result.Success = False
            result.Result = "FAIL"
            Return result
        End If


        ' Stays -1 unless a matching definition is found; the check further down requires a value
        ' above zero, so a found ID of 0 is also treated as missing.
        Dim doctypeIDMeta As Integer = -1
        Dim allMeta = GetAllMetadataFromDoctype(doctypeID)
        ' If reading the definitions fails, the loop is skipped, doctypeIDMeta stays -1, and the
        ' method falls through to the final failure return.
        If allMeta.Success = True Then
            For Each metaObject In allMeta.ResultObjectList
                ' The first definition with this exact name wins, and Exit For stops the scan, so
                ' later duplicates are ignored.
                If metaObject.Name = "MICLAS_Next_FaellgkeitsDatum" Then
                    doctypeIDMeta = CInt(metaObject.ID)
                    Exit For
                End If

            Next
        End If

        If doctypeIDMeta > 0 Then
            ' The metadata definition ID comes first and the ID from the lookup second; newDate is
            ' passed through without parsing or reformatting here.
            Dim resEditMeta = EditWertForMetadataAndDoc(doctypeIDMeta, roomID, newDate)
            If resEditMeta.Success = True Then
                ' Only this branch reports success, and it returns the lookup ID rather than
                ' anything from the edit result.
                result.Success = True
                result.Result = CStr(roomID)
                Return result
            End If
        End If


        ' Reached when the field was not found or the edit failed; the caller gets the same "FAIL"
        ' as for a failed lookup and cannot tell the cases apart from Result alone.
        result.Success = False
        result.Result = "FAIL"
        Return result
    End Function



    ''' <summary>
    ''' Private to IPA_API. It groups a version, a document ID, a subfolder, a file name and a
    ''' timestamp into one record.
    ''' </summary>
    Private Class EVVOZOObject
        ''' <summary>
        ''' Declared without an As clause, so the field and its property are typed Object and accept
        ''' a value of any type.
        ''' </summary>
        Private _VersionID
        ''' <summary>
        ''' Integer here, while subfolder below is a String in this class but an Integer in
        ''' DocObject.
        ''' </summary>
        Private _docID As Integer
        Private _subfolder As String
        Private _filename As String
        Private _timestamp As Date

        Public Property VersionID
            Get
                Return _VersionID
            End Get
            Set(value)
                _VersionID = value
            End Set
        End Property

        Public Property docID As Integer
            Get
                Return _docID
            End Get
            Set(value As Integer)
                _docID = value
            End Set
        End Property

        Public Property subfolder As String
            Get
                Return _subfolder
            End Get
            Set(value As String)
                _subfolder = value
            End Set
        End Property

        Public Property filename As String
            Get
                Return _filename
            End Get
            Set(value As String)
                _filename = value
            End Set
        End Property

        Public Property timestamp As Date
            Get
                Return _timestamp
            End Get
            Set(value As Date)
                _timestamp = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Private name, value and type triple; typ is Nullable so a value can exist with no type set.
    ''' </summary>
    Private Class EVVOZOMetadata
        Private _name As String
        Private _wert As String
        ''' <summary>
        ''' Nothing means no type was assigned, which an Integer default of 0 could not express.
        ''' </summary>
        Private _typ As Int32?

        Public Property name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        Public Property wert As String
            Get
                Return _wert
            End Get
            Set(value As String)
                _wert = value
            End Set
        End Property

        Public Property typ As Int32?
            Get
                Return _typ
            End Get
            Set(value As Int32?)
                _typ = value
            End Set
        End Property
    End Class

End Class

Namespace objects
''' <summary>
''' Identity data plus one Boolean flag per document action; every flag starts False on a new
''' instance.
''' </summary>
Public Class UserObject
    Private _ID As Int32
    Private _loginname As String
    Private _email As String
    ''' <summary>
    ''' Kept alongside the permission flags and stored with the same plain getter and setter.
    ''' </summary>
    Private _reset As Boolean
    Private _DeleteDoc As Boolean
    Private _RemoveDocFromBox As Boolean
    Private _MoveDocToIPAServer As Boolean
    Private _ExportDoc As Boolean
    Private _ChangeMetadata As Boolean

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property loginname As String
        Get
            Return _loginname
        End Get
        Set(value As String)
            _loginname = value
        End Set
    End Property

    Public Property email As String
        Get
            Return _email
        End Get
        Set(value As String)
            _email = value
        End Set
    End Property

    Public Property reset As Boolean
        Get
            Return _reset
        End Get
        Set(value As Boolean)
            _reset = value
        End Set
    End Property

    Public Property DeleteDoc As Boolean
        Get
            Return _DeleteDoc
        End Get
        Set(value As Boolean)
            _DeleteDoc = value
        End Set
    End Property

    Public Property RemoveDocFromBox As Boolean
        Get
            Return _RemoveDocFromBox
        End Get
        Set(value As Boolean)
            _RemoveDocFromBox = value
        End Set
    End Property

    Public Property MoveDocToIPAServer As Boolean
        Get
            Return _MoveDocToIPAServer
        End Get
        Set(value As Boolean)
            _MoveDocToIPAServer = value
        End Set
    End Property

    Public Property ExportDoc As Boolean
        Get
            Return _ExportDoc
        End Get
        Set(value As Boolean)
            _ExportDoc = value
        End Set
    End Property

    Public Property ChangeMetadata As Boolean
        Get
            Return _ChangeMetadata
        End Get
        Set(value As Boolean)
            _ChangeMetadata = value
        End Set
    End Property
End Class

''' <summary>
''' A box with a name, an input path, an output path and Boolean flags for viewing, metadata
''' changes, editing, sending, document-type changes and workflow creation.
''' </summary>
Public Class BoxObject
    Private _ID As Int32
    Private _boxname As String
    Private _inputpath As String
    ''' <summary>
    ''' Stored as a plain String; nothing here checks that the path exists or is well-formed.
    ''' </summary>
    Private _outputpath As String
    Private _view As Boolean
    Private _changeMeta As Boolean
    Private _editDoc As Boolean
    Private _sendDoc As Boolean
    Private _changeDoctyp As Boolean
    Private _createWF As Boolean

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property boxname As String
        Get
            Return _boxname
        End Get
        Set(value As String)
            _boxname = value
        End Set
    End Property

    Public Property inputpath As String
        Get
            Return _inputpath
        End Get
        Set(value As String)
            _inputpath = value
        End Set
    End Property

    Public Property outputpath As String
        Get
            Return _outputpath
        End Get
        Set(value As String)
            _outputpath = value
        End Set
    End Property

    Public Property view As Boolean
        Get
            Return _view
        End Get
        Set(value As Boolean)
            _view = value
        End Set
    End Property

    Public Property changeMeta As Boolean
        Get
            Return _changeMeta
        End Get
        Set(value As Boolean)
            _changeMeta = value
        End Set
    End Property

    Public Property editDoc As Boolean
        Get
            Return _editDoc
        End Get
        Set(value As Boolean)
            _editDoc = value
        End Set
    End Property

    Public Property sendDoc As Boolean
        Get
            Return _sendDoc
        End Get
        Set(value As Boolean)
            _sendDoc = value
        End Set
    End Property

    Public Property changeDoctyp As Boolean
        Get
            Return _changeDoctyp
        End Get
        Set(value As Boolean)
            _changeDoctyp = value
        End Set
    End Property

    Public Property createWF As Boolean
        Get
            Return _createWF
        End Get
        Set(value As Boolean)
            _createWF = value
        End Set
    End Property
End Class

Partial Public Class AkteObject
    ''' <summary>
    ''' Partial class, so more members can be added in another declaration of AkteObject.
    ''' </summary>
    Private _ID As Int32
    Private _OwnerID As Int32
    Private _Name As String
    Private _Kommentar As String
    ''' <summary>
    ''' An Integer holding an ID-like value, not a Boolean, despite the Is prefix.
    ''' </summary>
    Private _IsInRoom As Integer
    Private _Zugriff As Accessmode
    Private _ParentID As Integer

    ''' <summary>
    ''' Underlying values follow declaration order: RoomOnly 0, RoomAndUser 1, UserOnly 2. RoomOnly
    ''' is therefore the default for a new instance.
    ''' </summary>
    Public Enum Accessmode
        RoomOnly
        RoomAndUser
        UserOnly
    End Enum

    ''' <summary>
    ''' Sets ParentID to -1 instead of the Integer default 0, so a fresh instance reports -1 until a
    ''' parent is assigned. ID and OwnerID still start at 0.
    ''' </summary>
    Public Sub New()
        ParentID = -1
    End Sub

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property OwnerID As Integer
        Get
            Return _OwnerID
        End Get
        Set(value As Integer)
            _OwnerID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property Kommentar As String
        Get
            Return _Kommentar
        End Get
        Set(value As String)
            _Kommentar = value
        End Set
    End Property

    Public Property IsInRoom As Integer
        Get
            Return _IsInRoom
        End Get
        Set(value As Integer)
            _IsInRoom = value
        End Set
    End Property

    Public Property Zugriff As Accessmode
        Get
            Return _Zugriff
        End Get
        Set(value As Accessmode)
            _Zugriff = value
        End Set
    End Property

    Public Property ParentID As Integer
        Get
            Return _ParentID
        End Get
        Set(value As Integer)
            _ParentID = value
        End Set
    End Property
End Class

''' <summary>
''' Mirrors one document with its name, status, hash, paths and several Integer location and state
''' fields.
''' </summary>
Public Class DocObject
    Private _ID As Int32
    Private _originalname As String
    ''' <summary>
    ''' Kept as a String, so no date parsing or validation happens when it is set.
    ''' </summary>
    Private _createdate As String
    Private _status As Int32
    Private _createhash As String
    ''' <summary>
    ''' Integer rather than Boolean, matching isinworkflow, isinroom and IsInViewDataset, so values
    ''' other than 0 and 1 can be stored.
    ''' </summary>
    Private _isinbox As Int32
    Private _isinworkflow As Int32
    Private _doctypesID As Int32
    Private _subfolder As Int32
    Private _path As String
    Private _thumbnailpath As String
    Private _isinroom As Int32
    Private _TemporaererDokumentenname As String
    Private _IsInViewDataset As Int32

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property originalname As String
        Get
            Return _originalname
        End Get
        Set(value As String)
            _originalname = value
        End Set
    End Property

    Public Property createdate As String
        Get
            Return _createdate
        End Get
        Set(value As String)
            _createdate = value
        End Set
    End Property

    Public Property status As Integer
        Get
            Return _status
        End Get
        Set(value As Integer)
            _status = value
        End Set
    End Property

    Public Property createhash As String
        Get
            Return _createhash
        End Get
        Set(value As String)
            _createhash = value
        End Set
    End Property

    Public Property isinbox As Integer
        Get
            Return _isinbox
        End Get
        Set(value As Integer)
            _isinbox = value
        End Set
    End Property

    Public Property isinworkflow As Integer
        Get
            Return _isinworkflow
        End Get
        Set(value As Integer)
            _isinworkflow = value
        End Set
    End Property

    Public Property doctypesID As Integer
        Get
            Return _doctypesID
        End Get
        Set(value As Integer)
            _doctypesID = value
        End Set
    End Property

    Public Property subfolder As Integer
        Get
            Return _subfolder
        End Get
        Set(value As Integer)
            _subfolder = value
        End Set
    End Property

    Public Property path As String
        Get
            Return _path
        End Get
        Set(value As String)
            _path = value
        End Set
    End Property

    Public Property thumbnailpath As String
        Get
            Return _thumbnailpath
        End Get
        Set(value As String)
            _thumbnailpath = value
        End Set
    End Property

    Public Property isinroom As Integer
        Get
            Return _isinroom
        End Get
        Set(value As Integer)
            _isinroom = value
        End Set
    End Property

    Public Property TemporaererDokumentenname As String
        Get
            Return _TemporaererDokumentenname
        End Get
        Set(value As String)
            _TemporaererDokumentenname = value
        End Set
    End Property

    Public Property IsInViewDataset As Integer
        Get
            Return _IsInViewDataset
        End Get
        Set(value As Integer)
            _IsInViewDataset = value
        End Set
    End Property
End Class

''' <summary>
''' Document type with an ID, a name and a DeleteAfter value held as an unparsed String.
''' </summary>
Public Class DocTypeObject
    Private _ID As Int32
    Private _Name As String
    Private _DeleteAfter As String

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property DeleteAfter As String
        Get
            Return _DeleteAfter
        End Get
        Set(value As String)
            _DeleteAfter = value
        End Set
    End Property
End Class

''' <summary>
''' Definition of one metadata field of a document type: its data type, whether it is required, how
''' its value is produced (Aktiv plus RunCode), digit count, a duplicate check flag and the current
''' value.
''' </summary>
Public Class DocTypeMetadataObject
    Private _ID As Int32
    Private _DoctypeID As Int32
    Private _name As String
    Private _Typ As Datentyp
    Private _Required As Boolean
    Private _Aktiv As Activity
    Private _RunCode As String
    Private _Digits As Integer
    Private _CheckDuplicate As Boolean
    ''' <summary>
    ''' No As clause, so this field and the NodeNameFromXML property are typed Object.
    ''' </summary>
    Private _NodeNameFromXML
    Private _Wert As String

    ''' <summary>
    ''' Values run 0 to 10 in declaration order, so Nichts is the default for a new instance and
    ''' Auswertung is 10.
    ''' </summary>
    Public Enum Activity
        Nichts
        SQL
        VBCode
        Liste
        Python
        FolderBrowser
        YEAR
        CONCAT_YYMM
        CONCAT_YY_COUNTER
        CONCAT_YYMM_COUNTER
        Auswertung
    End Enum

    ''' <summary>
    ''' [STRUCTURE] is bracketed because Structure is a reserved Visual Basic keyword. Zahlenwert is
    ''' value 0 and thus the default Typ.
    ''' </summary>
    Public Enum Datentyp
        Zahlenwert
        Waehrung
        Datum
        Zeichenkette
        Checkbox
        Liste
        [STRUCTURE]
        Wert
        DATE_WITHOUT_CHECK
        Submit
        FilledCombobox
    End Enum

    ''' <summary>
    ''' The definition's own ID, distinct from DoctypeID, which names the owning document type.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property DoctypeID As Integer
        Get
            Return _DoctypeID
        End Get
        Set(value As Integer)
            _DoctypeID = value
        End Set
    End Property

    Public Property name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Public Property Typ As Datentyp
        Get
            Return _Typ
        End Get
        Set(value As Datentyp)
            _Typ = value
        End Set
    End Property

    Public Property Required As Boolean
        Get
            Return _Required
        End Get
        Set(value As Boolean)
            _Required = value
        End Set
    End Property

    Public Property Aktiv As Activity
        Get
            Return _Aktiv
        End Get
        Set(value As Activity)
            _Aktiv = value
        End Set
    End Property

    Public Property RunCode As String
        Get
            Return _RunCode
        End Get
        Set(value As String)
            _RunCode = value
        End Set
    End Property

    Public Property Digits As Integer
        Get
            Return _Digits
        End Get
        Set(value As Integer)
            _Digits = value
        End Set
    End Property

    Public Property CheckDuplicate As Boolean
        Get
            Return _CheckDuplicate
        End Get
        Set(value As Boolean)
            _CheckDuplicate = value
        End Set
    End Property

    Public Property NodeNameFromXML
        Get
            Return _NodeNameFromXML
        End Get
        Set(value)
            _NodeNameFromXML = value
        End Set
    End Property

    Public Property Wert As String
        Get
            Return _Wert
        End Get
        Set(value As String)
            _Wert = value
        End Set
    End Property
End Class

''' <summary>
''' One comment text tied to a user and a document by their Integer IDs, plus a Date timestamp.
''' </summary>
Public Class DocCommentaryObject
    Private _ID As Int32
    Private _Commentary As String
    Private _UserID As Int32
    ''' <summary>
    ''' Defaults to Date.MinValue until it is set.
    ''' </summary>
    Private _Timestamp As Date
    Private _DocID As Int32

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property Commentary As String
        Get
            Return _Commentary
        End Get
        Set(value As String)
            _Commentary = value
        End Set
    End Property

    Public Property UserID As Integer
        Get
            Return _UserID
        End Get
        Set(value As Integer)
            _UserID = value
        End Set
    End Property

    Public Property Timestamp As Date
        Get
            Return _Timestamp
        End Get
        Set(value As Date)
            _Timestamp = value
        End Set
    End Property

    Public Property DocID As Integer
        Get
            Return _DocID
        End Get
        Set(value As Integer)
            _DocID = value
        End Set
    End Property
End Class

''' <summary>
''' Only an ID and a room name; an ID of this kind is what the lookup in
''' EVVOZO_UpdateFaelligkeitDatum2 converts with CInt.
''' </summary>
Public Class RoomObject
    Private _ID As Integer
    Private _roomname As String

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Public Property roomname As String
        Get
            Return _roomname
        End Get
        Set(value As String)
            _roomname = value
        End Set
    End Property
End Class
End Namespace
