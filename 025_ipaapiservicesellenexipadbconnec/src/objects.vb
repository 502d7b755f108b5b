Namespace Global.ipa_api.sellenex.ipadbconnect.objects
''' <summary>
''' Only auto-implemented properties; a new instance holds 0, False, Nothing for strings and
''' DateTime.MinValue for dates until each member is assigned.
''' </summary>
Public Class Email_AltObject

    Public Property ID As Integer
    Public Property folder As String
    Public Property sleeptime As Integer
    ''' <summary>
    ''' Date is a value type, so nextprocess and lastprocess can never be Nothing; an unset
    ''' value reads as DateTime.MinValue rather than as missing.
    ''' </summary>
    Public Property nextprocess As Date
    Public Property lastprocess As Date
    Public Property username As String
    Public Property password As String
    Public Property ssl As Boolean
    Public Property server As String
    Public Property emailtyp As String
    Public Property deletemail As Boolean
    ''' <summary>
    ''' Any Integer fits here, including zero or negative; nothing in the class limits the
    ''' range.
    ''' </summary>
    Public Property MinimumAttachmentSize As Integer
    Public Property Config As String
End Class
''' <summary>
''' The same default rules apply here: Tries starts at 0, ReservedByServer at Nothing and
''' NextTry at DateTime.MinValue on a new instance.
''' </summary>
Public Class File_AltObject
    Public Property ID As Integer
    Public Property OriginalFile As String
    Public Property Processname As String
    Public Property ScanDateTime As Date
    Public Property Tries As Integer
    Public Property NextTry As Date
    Public Property ReservedByServer As String
    Public Property Priority As Integer
End Class
''' <summary>
''' Links to other records only by integer IDs such as doctypeID; no object references are held,
''' so agreement between records rests on whoever sets them.
''' </summary>
Public Class Template_Object
    Public Property ID As Integer
    Public Property Name As String
    Public Property RefHeadertext As String
    Public Property RefFulltext As String
    Public Property anker1 As String
    Public Property anker2 As String
    Public Property active As Boolean
    Public Property doctypeID As Integer
End Class
Public Class TemplateMatch_Object
    Public Property ID As Integer
    Public Property docID As Integer
    Public Property templateID As Integer
    ''' <summary>
    ''' Double with no range check, so any value, including negative, can be stored.
    ''' </summary>
    Public Property confidence As Double
End Class
Public Class TemplateMetadata_Object
    Public Property ID As Integer
    Public Property TemplateID As Integer
    Public Property Name As String
    Public Property Wert As String
    Public Property Typ As String
End Class
''' <summary>
''' Refers back to its metadata record through TemplateMetadataID; nothing here stops several of
''' these pointing at the same record.
''' </summary>
Public Class TemplateMetadataInfo_Object
    Public Property ID As Integer
    Public Property TemplateMetadataID As Integer
    ''' <summary>
    ''' The four zone values are Single, so fractional positions and sizes are kept; the class
    ''' itself fixes no unit for them.
    ''' </summary>
    Public Property X_zone As Single
    Public Property Y_zone As Single
    Public Property W_zone As Single
    Public Property H_zone As Single
    Public Property pattern_regex As String
    Public Property group_regex As String
    Public Property before As String
    Public Property after As String
    Public Property seite As Integer
    ''' <summary>
    ''' Both flags default to False, so a new instance has them off until set.
    ''' </summary>
    Public Property RemoveCrLf As Boolean
    Public Property RemoveBlanks As Boolean
    Public Property OCRLanguage As String
    Public Property WhitelistCharacters As String
    Public Property OCRContext As String
End Class
Public Class DocReport_Object
    Public Property UserID As Integer
    Public Property timestamp As Date
    Public Property editID As Integer
    Public Property additionalinfo As String
End Class
Public Class DocVersion_Object
    Public Property VersionID As Integer
    Public Property docID As Integer
    Public Property subfolder As String
    Public Property filename As String
    ''' <summary>
    ''' timestamp is a String here, unlike the Date in DocCloudVersion_Object, so no date format
    ''' is checked when it is assigned.
    ''' </summary>
    Public Property timestamp As String
End Class
Public Class DocCloudVersion_Object
    Public Property VersionID As Integer
    Public Property timestamp As Date
End Class
Public Class Appointments_Object
    Public Property AppointmentID As Integer
    Public Property docID As Integer
    Public Property Timestamp As Date
    ''' <summary>
    ''' Wiederkehr and Grund are plain Integers with no enumeration attached, so any Integer
    ''' value can be stored.
    ''' </summary>
    Public Property Wiederkehr As Integer
    Public Property Grund As Integer
    Public Property Kommentar As String
    Public Property UserID As Integer
End Class
Public Class Admintoken_Object
    Public Property AdmintokenID As Integer
    Public Property Token As String
    Public Property UserID As Integer
End Class
Public Class GlobalAccountSettings
    Public Property DocStoreInDB As Boolean
    Public Property DeactivateUserNotifications As Boolean
    ''' <summary>
    ''' The explicit initializer gives the same False a Boolean gets by default, so all three
    ''' flags start off.
    ''' </summary>
    Public Property StoreFilesEncrypted As Boolean = False
End Class
Public Class DocTypeTemplates_Object
    Public Property ID As Integer
    Public Property DoctypeID As Integer
    Public Property TemplateID As Integer
    Public Property MetadataID As Integer
    Public Property Before As String
    Public Property After As String
    Public Property RegexDescription As String
    ''' <summary>
    ''' Weight is an Integer with no bounds; an unset instance carries zero.
    ''' </summary>
    Public Property Weight As Integer
End Class
Public Class SMTPConfig_Object
    Public Property Host As String
    ''' <summary>
    ''' Port is kept as a String, so text that is not a number can be stored and any conversion
    ''' has to happen where it is read.
    ''' </summary>
    Public Property Port As String
    Public Property SSL As Boolean
    Public Property User As String
    Public Property Password As String
    Public Property stdEmail As String
    Public Property AuthType As String
    Public Property OAuth2 As String
End Class
End Namespace
Public Class OfflineUser_Object
    Public Property ID As Integer
    ''' <summary>
    ''' LastSeen is a non-nullable DateTime, so an unset instance holds DateTime.MinValue rather
    ''' than Nothing.
    ''' </summary>
    Public Property LastSeen As DateTime
End Class
