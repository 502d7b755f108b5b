' Holds the state of the main form as public fields. The fields group one configuration's
' settings: input filters, OCR and OCR zones, barcodes, page stamps, PDF output and encryption,
' printing, mail, cloud and FTP uploads, LDAP, and licence and account flags, plus name lists and
' API, mail and connection objects. Many defaults come from EmbeddedTextLoader.DecodeText called
' with a numeric key, so their text is not visible here, and fields built from the same key start
' with equal values. All initializers run top to bottom each time a Form1 is constructed, before
' the constructor calls InitializeComponent, so none of them can use the form's controls.
Imports zalratec.Gdrive
Imports Google.Apis.Drive.v3
Imports Google.Apis.Drive.v3.Data
Imports Newtonsoft.Json
Imports LicenseSpring
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Globalization
Imports System.Net
Imports NativeSDK.Settings
Imports GdPicture14
Imports System.Windows.Forms.DataGridViewComboBoxColumn
Imports Convert2PDF_Admin.O365Oauth
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Read once, when the form is built, from IPGlobalProperties. This gives the local machine's
    ''' host name without a domain suffix, so a later rename of the host is not seen by an open
    ''' form. strHostname below is taken separately from Dns.GetHostName.
    ''' </summary>
    Public licensedHost As String = Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().HostName
    ''' <summary>
    ''' Declared with Dim at class level, so it is Private. Each form gets its own IPA_API instance,
    ''' created before InitializeComponent runs.
    ''' </summary>
    Dim _ipaApi As New ipa_api.sellenex.ipadbconnect.IPA_API()
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so code can enumerate or count it before any
    ''' configurations are loaded without a null check.
    ''' </summary>
    Public ConfigListe As New List(Of ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject)
    ''' <summary>
    ''' Starts as a freshly constructed object rather than Nothing, so its members can be read
    ''' before a configuration has been chosen.
    ''' </summary>
    Public selectedConfiguration As New ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject
    ''' <summary>
    ''' Also starts empty rather than Nothing, like ConfigListe.
    ''' </summary>
    Public EmailboxenListe As New List(Of ipa_api.sellenex.ipadbconnect.objects.Email_AltObject)
    ''' <summary>
    ''' Starts False on every new form. As a plain public Boolean it carries no locking, and any
    ''' code holding the form can set it.
    ''' </summary>
    Public EndAllLoops As Boolean = False

    'MAIL
    'MAIL
    'MAIL
    Public smtpConfig As New ipa_api.sellenex.ipadbconnect.objects.SMTPConfig_Object
    ''' <summary>
    ''' Created at construction, so the container exists before any mail settings are filled in.
    ''' </summary>
    Public o365OAuth2Object As New ObjectContainer.Office365_OAuth2ForSendMail

    'AI-Variables
    'AI-Variables
    'AI-Variables
    Public AiBudget As String = EmbeddedTextLoader.DecodeText("", 60972)
    ''' <summary>
    ''' Both start at 0. They are Integers, not Booleans, so any nonzero value reads as set only if
    ''' the reading code tests for it that way.
    ''' </summary>
    Public isCloud As Integer = 0
    Public newCloud As Integer = 0
    ''' <summary>
    ''' The default host text comes from a decoded key; DB_Port is kept separately, so a full
    ''' address needs both fields.
    ''' </summary>
    Public DB_IP As String = EmbeddedTextLoader.DecodeText("", 58850)
    ''' <summary>
    ''' Declared As String but assigned the Integer literal 3308. VB converts it implicitly to the
    ''' text "3308", which works only while Option Strict is off.
    ''' </summary>
    Public DB_Port As String = 3308
    Public SelectedFolder As String = ""
    ''' <summary>
    ''' The display language starts from a decoded key.
    ''' </summary>
    Public Anzeigesprache As String = EmbeddedTextLoader.DecodeText("", 57604)


    ''' <summary>
    ''' The licence fields start empty or False, so until they are set the form behaves as if no
    ''' licence had been read.
    ''' </summary>
    Public serialnumber As String = ""
    Public LicenseExists As Boolean = False
    Public LicensedVersion As String = ""
    Public supportenddate As String = ""

    ''' <summary>
    ''' The edition flags are independent Booleans. Nothing here stops several being True at once or
    ''' all staying False.
    ''' </summary>
    Public IsEnterpriseLicense As Boolean = False
    Public IsStandardLicense As Boolean = False
    Public IsSelvoLioEdition As Boolean = False
    Public IsAIEdition As Boolean = False
    Public AllUpgradesIncluded As Boolean = False
    ''' <summary>
    ''' These two are strings, not Booleans, although they sit beside the flags of the same names.
    ''' </summary>
    Public IsEnterpriseLicenseMSGBOX As String = ""
    Public AllUpgradesIncludedMSGBOX As String = ""

    ''' <summary>
    ''' My.Application.Info.DirectoryPath returns the executable's folder without a trailing
    ''' separator, so any separator before the file part must come from the decoded suffix.
    ''' </summary>
    Public MailDB As String = My.Application.Info.DirectoryPath & EmbeddedTextLoader.DecodeText("", 61598)
    ''' <summary>
    ''' Built from MailDB when the form is constructed. It works only because MailDB is declared
    ''' above it, and a later change to MailDB does not update this string.
    ''' </summary>
    Public ConnStringMail As String = EmbeddedTextLoader.DecodeText("", 63296) & MailDB & EmbeddedTextLoader.DecodeText("", 59617)

    ''' <summary>
    ''' Declared without As, so a class-level field is typed Object and calls on it are late-bound.
    ''' It still holds CultureInfo.InvariantCulture.
    ''' </summary>
    Public invC = CultureInfo.InvariantCulture

    Public OCRZoneChosenFile As String = ""

    ''' <summary>
    ''' Taken from Dns.GetHostName, while licensedHost above comes from IPGlobalProperties. Both are
    ''' read once, at construction.
    ''' </summary>
    Public strHostname As String = Dns.GetHostName()

    Public RootPathToWatch As String = ""

    ''' <summary>
    ''' Created before InitializeComponent, so it exists but has no items and is not attached to any
    ''' control until other code does that.
    ''' </summary>
    Public FolderContextMenu As New ContextMenuStrip()
    ''' <summary>
    ''' Private and False by default, unlike the public flags around it.
    ''' </summary>
    Dim Version6Enabled As Boolean = False


    ''' <summary>
    ''' Two entries. The first uses key 62651, which is also the first entry of varsEmail, so both
    ''' arrays start with the same name.
    ''' </summary>
    Public varsOther() As String = {EmbeddedTextLoader.DecodeText("", 62651),
                          EmbeddedTextLoader.DecodeText("", 61852)}

    ''' <summary>
    ''' Five entries, in a fixed order. Code indexing into this array depends on that order.
    ''' </summary>
    Public varsEmail() As String = {EmbeddedTextLoader.DecodeText("", 62651),
                       EmbeddedTextLoader.DecodeText("", 58226), EmbeddedTextLoader.DecodeText("", 61383), EmbeddedTextLoader.DecodeText("", 62547), EmbeddedTextLoader.DecodeText("", 62833)}
    ''' <summary>
    ''' Sixteen entries. Each is decoded once when the form is built, and the array stays the same
    ''' length because VB arrays are fixed-size.
    ''' </summary>
    Public varsMeta() As String = {EmbeddedTextLoader.DecodeText("", 57500),
                       EmbeddedTextLoader.DecodeText("", 59226), EmbeddedTextLoader.DecodeText("", 59393), EmbeddedTextLoader.DecodeText("", 61461), EmbeddedTextLoader.DecodeText("", 62982), EmbeddedTextLoader.DecodeText("", 59309),
                       EmbeddedTextLoader.DecodeText("", 57856), EmbeddedTextLoader.DecodeText("", 63520), EmbeddedTextLoader.DecodeText("", 60829), EmbeddedTextLoader.DecodeText("", 59137),
                       EmbeddedTextLoader.DecodeText("", 58799), EmbeddedTextLoader.DecodeText("", 57697), EmbeddedTextLoader.DecodeText("", 58786), EmbeddedTextLoader.DecodeText("", 58182), EmbeddedTextLoader.DecodeText("", 62488),
                       EmbeddedTextLoader.DecodeText("", 59872)}
    ''' <summary>
    ''' Seven entries, decoded at construction.
    ''' </summary>
    Public varsBarcode() As String = {EmbeddedTextLoader.DecodeText("", 61513),
                          EmbeddedTextLoader.DecodeText("", 59892), EmbeddedTextLoader.DecodeText("", 59682), EmbeddedTextLoader.DecodeText("", 58191), EmbeddedTextLoader.DecodeText("", 62966), EmbeddedTextLoader.DecodeText("", 60640),
                          EmbeddedTextLoader.DecodeText("", 58838)}
    ''' <summary>
    ''' Seven entries, decoded at construction.
    ''' </summary>
    Public varsTextVar() As String = {EmbeddedTextLoader.DecodeText("", 57890),
        EmbeddedTextLoader.DecodeText("", 62396), EmbeddedTextLoader.DecodeText("", 60086), EmbeddedTextLoader.DecodeText("", 58989), EmbeddedTextLoader.DecodeText("", 60634),
                          EmbeddedTextLoader.DecodeText("", 60731), EmbeddedTextLoader.DecodeText("", 63511)}
    ''' <summary>
    ''' Seven entries, decoded at construction.
    ''' </summary>
    Public varsTextExtractZone() As String = {EmbeddedTextLoader.DecodeText("", 60690),
        EmbeddedTextLoader.DecodeText("", 63673), EmbeddedTextLoader.DecodeText("", 61407),
                          EmbeddedTextLoader.DecodeText("", 59725), EmbeddedTextLoader.DecodeText("", 61421), EmbeddedTextLoader.DecodeText("", 60238), EmbeddedTextLoader.DecodeText("", 60278)}
    ''' <summary>
    ''' Ten entries, decoded at construction.
    ''' </summary>
    Public varsTM() As String = {EmbeddedTextLoader.DecodeText("", 59470),
                          EmbeddedTextLoader.DecodeText("", 62434), EmbeddedTextLoader.DecodeText("", 58222), EmbeddedTextLoader.DecodeText("", 63036), EmbeddedTextLoader.DecodeText("", 62010),
                          EmbeddedTextLoader.DecodeText("", 61904), EmbeddedTextLoader.DecodeText("", 60490), EmbeddedTextLoader.DecodeText("", 59324), EmbeddedTextLoader.DecodeText("", 58785),
                          EmbeddedTextLoader.DecodeText("", 60860)}
    ''' <summary>
    ''' Seventeen entries, the longest of these arrays.
    ''' </summary>
    Public varsLDAP() As String = {EmbeddedTextLoader.DecodeText("", 57849),
                          EmbeddedTextLoader.DecodeText("", 59183), EmbeddedTextLoader.DecodeText("", 58556), EmbeddedTextLoader.DecodeText("", 61694), EmbeddedTextLoader.DecodeText("", 57585),
                          EmbeddedTextLoader.DecodeText("", 57722), EmbeddedTextLoader.DecodeText("", 57506), EmbeddedTextLoader.DecodeText("", 62220), EmbeddedTextLoader.DecodeText("", 57575), EmbeddedTextLoader.DecodeText("", 62077), EmbeddedTextLoader.DecodeText("", 57429),
                          EmbeddedTextLoader.DecodeText("", 58214), EmbeddedTextLoader.DecodeText("", 59191), EmbeddedTextLoader.DecodeText("", 60792), EmbeddedTextLoader.DecodeText("", 61712), EmbeddedTextLoader.DecodeText("", 61962), EmbeddedTextLoader.DecodeText("", 63402)}

    ''' <summary>
    ''' These lists start empty. Unlike the arrays above they can grow, so entries can be added at
    ''' run time.
    ''' </summary>
    Public varlstBasic As New List(Of String)
    Public varlst As New List(Of String)
    Public varsOmr As New List(Of String)
    Public chatGptVars As New List(Of String)
    ''' <summary>
    ''' Starts True. It is the only option in this group that starts enabled.
    ''' </summary>
    Public NumbersFormater As Boolean = True

    Public FolderToWatch As String = "" 'Konfigname
    ''' <summary>
    ''' Key 61062 also sets BarcodereadSensitivity, so both start with the same text.
    ''' </summary>
    Public loglevel As String = EmbeddedTextLoader.DecodeText("", 61062)
    Public fileFilterOCR As String = ""
    Public FilterFilename As String = ""
    Public FilterPath As String = ""
    ''' <summary>
    ''' Starts True, so removing the source file is on by default.
    ''' </summary>
    Public DeleteSource As Boolean = True
    ''' <summary>
    ''' Key 62490 also sets OCRZone1Language through OCRZone7Language, so every zone starts with the
    ''' same language text as the main OCR.
    ''' </summary>
    Public ocrlanguage As String = EmbeddedTextLoader.DecodeText("", 62490) 'Konfigname
    Public subfolders As Boolean = True 'Konfigname
    Public PackPDF As Boolean = False
    Public CONVERT_1BPP As Boolean = False 'Konfigname
    Public CONVERT_8BPP As Boolean = False 'Konfigname
    ''' <summary>
    ''' Declared Single with 1 as its starting value.
    ''' </summary>
    Public SCALE_FACTOR As Single = 1
    ''' <summary>
    ''' Both quality values start at 60.
    ''' </summary>
    Public JPEG_QUALITY_COLOUR As Integer = 60 'in percent
    Public JPEG_QUALITY_GRAY As Integer = 60 'in percent
    Public MakePDFA As Boolean = False 'Konfigname

    'NEU VERSION 5.0
    Public AutoRotate As Boolean = False
    ''' <summary>
    ''' The rotation flag is a Boolean, while its degree is kept as decoded text rather than a
    ''' number. The same key 60972 also sets AiBudget.
    ''' </summary>
    Public pdfRotation As Boolean = False
    Public pdfRotationDegree As String = EmbeddedTextLoader.DecodeText("", 60972)
    Public AddTextfield As Boolean = False
    ''' <summary>
    ''' The text field settings start as a box 50 wide and 20 high at 5 and 5 from the reference
    ''' corner, with font size 8. The units are millimetres where the names end in MM.
    ''' </summary>
    Public TextFieldName As String = EmbeddedTextLoader.DecodeText("", 58589)
    Public TextfieldText As String = ""
    Public Fontsize As Integer = 8
    ''' <summary>
    ''' Key 62821 is shared with CircleLinecolor, so the text font and circle line start with the
    ''' same colour text.
    ''' </summary>
    Public Fontcolor As String = EmbeddedTextLoader.DecodeText("", 62821)
    Public Bordercolor As String = EmbeddedTextLoader.DecodeText("", 60417)
    Public Backgroundcolor As String = EmbeddedTextLoader.DecodeText("", 58247)
    Public DistanceFromBottomLeftMM As Integer = 5
    Public DistanceFromBottomTopMM As Integer = 5
    Public TextFieldWidth As Integer = 50
    Public TextFieldHigh As Integer = 20
    Public AddTextfieldEveryPage As Boolean = False

    Public AddCircle As Boolean = False
    Public CircleFill As Boolean = True
    Public CircleLinecolor As String = EmbeddedTextLoader.DecodeText("", 62821)
    ''' <summary>
    ''' Val reads the leading number of the decoded text as a Double and yields 0 if the text does
    ''' not start with digits. Assigning it to an Integer then rounds, so for example 2.5 becomes 2
    ''' and 3.5 becomes 4.
    ''' </summary>
    Public CircleFromLeftMM As Integer = Val(EmbeddedTextLoader.DecodeText("", 62081))
    Public CircleFromBottomMM As Integer = Val(EmbeddedTextLoader.DecodeText("", 58768))
    ''' <summary>
    ''' Uses key 62081 like CircleFromLeftMM, so the radius and left offset start equal.
    ''' </summary>
    Public CircleRadius As Integer = Val(EmbeddedTextLoader.DecodeText("", 62081))

    ''' <summary>
    ''' BC1 to BC7 form seven parallel slots of four fields each: an enable flag, a type, a filter
    ''' and a hold flag. Every Hold flag starts True and every enable flag starts False.
    ''' </summary>
    Public BC1 As Boolean = False 'Konfigname
    Public BC1typ As String = "" 'Konfigname
    Public BC1filter As String = "" 'Konfigname
    Public BC1Hold As Boolean = True 'Konfigname
    Public BC2 As Boolean = False 'Konfigname
    Public BC2typ As String = "" 'Konfigname
    Public BC2filter As String = "" 'Konfigname
    Public BC2Hold As Boolean = True 'Konfigname
    Public BC3 As Boolean = False 'Konfigname
    Public BC3typ As String = "" 'Konfigname
    Public BC3filter As String = "" 'Konfigname
    Public BC3Hold As Boolean = True 'Konfigname
    Public BC4 As Boolean = False 'Konfigname
    Public BC4typ As String = "" 'Konfigname
    Public BC4filter As String = "" 'Konfigname
    Public BC4Hold As Boolean = True 'Konfigname
    Public BC5 As Boolean = False 'Konfigname
    Public BC5typ As String = "" 'Konfigname
    Public BC5filter As String = "" 'Konfigname
    Public BC5Hold As Boolean = True 'Konfigname
    Public BC6 As Boolean = False 'Konfigname
    Public BC6typ As String = "" 'Konfigname
    Public BC6filter As String = "" 'Konfigname
    Public BC6Hold As Boolean = True 'Konfigname
    Public BC7 As Boolean = False 'Konfigname
    Public BC7typ As String = "" 'Konfigname
    Public BC7filter As String = "" 'Konfigname
    Public BC7Hold As Boolean = True 'Konfigname
    ''' <summary>
    ''' Starts False. It is one flag covering all seven barcode slots.
    ''' </summary>
    Public BCOrdering As Boolean = False 'Konfigname

    Public BarcodeSplitting As Boolean = False 'Konfigname
    ''' <summary>
    ''' The split value starts from a decoded key, while the barcode type for splitting starts
    ''' empty.
    ''' </summary>
    Public BarcodeValue As String = EmbeddedTextLoader.DecodeText("", 61020) 'Konfigname
    Public BarcodetypForSplitting As String = "" 'Konfigname

    Public DeleteBarcodePage As Boolean = False 'Konfigname
    Public BarcodereadSensitivity As String = EmbeddedTextLoader.DecodeText("", 61062) 'Konfigname
    ''' <summary>
    ''' OverwriteExisting starts True, and the other three insert and create options start False.
    ''' </summary>
    Public OverwriteExisting As Boolean = True 'Konfigname
    Public CreateNewFile As Boolean = False 'Konfigname
    Public InsertBeforeFirst As Boolean = False 'Konfigname
    Public InsertAfterLast As Boolean = False 'Konfigname
    Public FinalStorePath As String = "" 'Final storepath
    Public FinalFileName As String = "" 'Final filename
    Public CreateMetafile As Boolean = False
    Public MetafileText As String = ""
    Public MetafileExtension As String = EmbeddedTextLoader.DecodeText("", 60511)
    Public MetafileStorepath As String = ""
    Public PageCountFinalPDF As Boolean = False
    Public DeleteBlankPages As Boolean = False 'Konfigname
    ''' <summary>
    ''' A Single starting at 99.0.
    ''' </summary>
    Public BlankPageConfidence As Single = 99.0 'Konfigname
    Public DeleteEmptyPageIf1Page As Boolean = False 'Konfigname
    Public ConvertToBW As Boolean = False
    Public OutputFormat As String = ""
    ''' <summary>
    ''' Starts False, like BlankPageSplitting further down.
    ''' </summary>
    Public FixedPageSplitting As Boolean = False 'Konfigname
    Public ReadXST As Boolean = False 'Konfigname
    Public ReadXSTPattern As String = "" 'Konfigname
    Public readLDAP As Boolean = False 'Konfigname
    ''' <summary>
    ''' The LDAP root and server pairs are numbered 1 to 5 with no suffix on the first pair, so the
    ''' first pair is LDAProot and LDAPserver.
    ''' </summary>
    Public ExtendedLDAP As Boolean = False
    Public LDAProot As String = "" 'Konfigname
    Public LDAPserver As String = "" 'Konfigname
    Public LDAProot2 As String = "" 'Konfigname
    Public LDAPserver2 As String = "" 'Konfigname
    Public LDAProot3 As String = "" 'Konfigname
    Public LDAPserver3 As String = "" 'Konfigname
    Public LDAProot4 As String = "" 'Konfigname
    Public LDAPserver4 As String = "" 'Konfigname
    Public LDAProot5 As String = "" 'Konfigname
    Public LDAPserver5 As String = "" 'Konfigname
    Public LDAPsearchFilter As String = "" 'Konfigname
    Public AddBarcode As Boolean = False 'Konfigname()
    Public AddBarcodeType As String = "" 'Konfigname()
    ''' <summary>
    ''' Key 57873 also sets folderCounterDigits, mainCounterDigits, totalpageCounterDigits and
    ''' AddBarcodeStampFaktor, so all five start with the same text, kept as strings rather than
    ''' numbers.
    ''' </summary>
    Public AddBarcodeFactorWidth As String = EmbeddedTextLoader.DecodeText("", 57873) 'Konfigname()
    Public AddBarcodeData As String = "" 'Konfigname()
    ''' <summary>
    ''' Both distances are Integers starting at 1, like AddBarcodeStampDistLeft and
    ''' AddBarcodeStampDistTop below.
    ''' </summary>
    Public AddBarcodeDistanceLeft As Integer = 1 'Konfigname()
    Public AddBarcodeDistanceTop As Integer = 1 'Konfigname()
    Public SAPExportfile As Boolean = False 'Konfigname
    Public WriteScanlog As Boolean = False 'Konfigname
    Public ScanlogData As String = "" 'Konfigname
    Public ScanlogPath As String = "" 'Konfigname
    Public CreateBackup As Boolean = False 'Konfigname
    Public BackupPath As String = "" 'Konfigname
    Public folderCounterDigits As String = EmbeddedTextLoader.DecodeText("", 57873) 'Konfigname
    Public mainCounterDigits As String = EmbeddedTextLoader.DecodeText("", 57873) 'Konfigname()
    Public totalpageCounterDigits As String = EmbeddedTextLoader.DecodeText("", 57873) 'Konfigname

    Public PDFTitle As String = "" 'Konfigname
    Public PDFAuthor As String = "" 'Konfigname
    Public PDFSubject As String = "" 'Konfigname
    Public PDFKeywords As String = "" 'Konfigname
    Public FolderPriority As String = "" 'Konfigname

    Public SendEmail As Boolean = False 'Konfigname
    Public EmailFrom As String = "" 'Konfigname
    Public EmailTo As String = "" 'Konfigname
    Public EmailCC As String = "" 'Konfigname
    Public EmailBCC As String = "" 'Konfigname
    Public EmailSubject As String = "" 'Konfigname
    Public EmailAttachment As Boolean = False 'Konfigname
    Public EmailBody As String = "" 'Konfigname
    Public DeleteProcessedFileAfterMail As Boolean = False 'Konfigname
    Public PrintFile As Boolean = False 'Konfigname
    ''' <summary>
    ''' PrintPrinter to PrintPrinter5 give five printer names with no suffix on the first.
    ''' MorePrinters is not tagged 'Konfigname like its neighbours.
    ''' </summary>
    Public MorePrinters As Boolean = False
    Public PrintPrinter As String = "" 'Konfigname
    Public PrintPrinter2 As String = "" 'Konfigname
    Public PrintPrinter3 As String = "" 'Konfigname
    Public PrintPrinter4 As String = "" 'Konfigname
    Public PrintPrinter5 As String = "" 'Konfigname
    ''' <summary>
    ''' Declared As String but given the Integer 1. It becomes "1" by implicit conversion, which
    ''' needs Option Strict off.
    ''' </summary>
    Public PrintCopies As String = 1
    Public PrintColor As Boolean = False
    Public PrintDuplex As Boolean = False
    ''' <summary>
    ''' The duplex orientation starts from decoded text. PrintAllPages and PrintAutorotate start
    ''' True, while colour and duplex start False.
    ''' </summary>
    Public PrintDuplexOrientation As String = EmbeddedTextLoader.DecodeText("", 60723)
    Public PrintAllPages As Boolean = True
    Public PrintAutorotate As Boolean = True
    Public DeleteProcessedFileAfterPrint As Boolean = False 'Konfigname
    Public StoreFileSecondLocation As String = "" 'Konfigname
    ''' <summary>
    ''' These fields have underscore names but are Public, so any code with the form can change
    ''' them. All start empty, including _waittime, which is a string.
    ''' </summary>
    Public _folder As String = ""
    Public _username As String = ""
    Public _password As String = ""
    Public _server As String = ""
    Public _emailtyp As String = ""
    Public _waittime As String = ""
    ''' <summary>
    ''' Starts True, so main OCR is on by default.
    ''' </summary>
    Public ocrActive As Boolean = True 'Konfigname
    Public pageNumbering As Boolean = False 'Konfigname()
    Public pageNumberingMax As Boolean = False 'Konfigname()
    Public ImageStamp As Boolean = False 'Konfigname()
    Public AddImageStampEveryPage As Boolean = False 'Konfigname()

    Public ReadASCIIRegEx As String = ""
    ''' <summary>
    ''' Starts True, unlike most options in this file.
    ''' </summary>
    Public Email_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted As Boolean = True

    ''' <summary>
    ''' OCR zones 1 to 7 repeat six fields each: a flag, coordinates, a language, a regex, a regex
    ''' group and a whitelist. The coordinates and regex group are kept as strings, so any parsing
    ''' is left to the code that reads them.
    ''' </summary>
    Public OCRZone1 As Boolean = False
    Public OCRZone1Coordinates As String = ""
    Public OCRZone1Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone1RegEx As String = ""
    Public OCRZone1RegExGroup As String = ""
    Public OCRZone1CharWhitelist As String = ""

    Public OCRZone2 As Boolean = False
    Public OCRZone2Coordinates As String = ""
    Public OCRZone2Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone2RegEx As String = ""
    Public OCRZone2RegExGroup As String = ""
    Public OCRZone2CharWhitelist As String = ""

    Public OCRZone3 As Boolean = False
    Public OCRZone3Coordinates As String = ""
    Public OCRZone3Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone3RegEx As String = ""
    Public OCRZone3RegExGroup As String = ""
    Public OCRZone3CharWhitelist As String = ""

    Public OCRZone4 As Boolean = False
    Public OCRZone4Coordinates As String = ""
    Public OCRZone4Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone4RegEx As String = ""
    Public OCRZone4RegExGroup As String = ""
    Public OCRZone4CharWhitelist As String = ""

    Public OCRZone5 As Boolean = False
    Public OCRZone5Coordinates As String = ""
    Public OCRZone5Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone5RegEx As String = ""
    Public OCRZone5RegExGroup As String = ""
    Public OCRZone5CharWhitelist As String = ""

    Public OCRZone6 As Boolean = False
    Public OCRZone6Coordinates As String = ""
    Public OCRZone6Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone6RegEx As String = ""
    Public OCRZone6RegExGroup As String = ""
    Public OCRZone6CharWhitelist As String = ""

    Public OCRZone7 As Boolean = False
    Public OCRZone7Coordinates As String = ""
    Public OCRZone7Language As String = EmbeddedTextLoader.DecodeText("", 62490)
    Public OCRZone7RegEx As String = ""
    Public OCRZone7RegExGroup As String = ""
    Public OCRZone7CharWhitelist As String = ""
    ''' <summary>
    ''' Starts True.
    ''' </summary>
    Public FaxDocument As Boolean = True
    Public OmrKonfig As String = ""


    Public OmrCsvFilePath As String = ""
    Public FaxDeleteProcessedFileAfterFax As Boolean = False
    Public FaxEmailAfterFax As Boolean = False
    Public FaxMailaddress As String = ""


    Public TemplateManagementActive As Boolean = False
    Public MainOCRWithWhitelist As String = ""

    Public ESMEnabled As Boolean = False
    Public ESMExecuteTime As String = ""
    Public ESMScriptFile As String = ""

    Public PictureEnhancement As Boolean = False
    Public PicConvertTo8BppGrayScaleAdv As Boolean = False
    Public PicRemoveRedComponent As Boolean = False
    Public PicRemoveGreenComponent As Boolean = False
    Public PicRemoveBlueComponent As Boolean = False
    Public PicDelate4Directions As Boolean = False

    Public PicDelate8Directions As Boolean = False
    Public PicFxBitonalErode8 As Boolean = False
    Public PicDespeckle As Boolean = False
    Public PicDespeckleMore As Boolean = False
    Public PicBitonalRemoveIsolatedDots2x2 As Boolean = False
    Public PicAutoDeskew As Boolean = False
    Public PicRemoveHolePunch As Boolean = False
    Public PicRemoveLinesHorizontal As Boolean = False
    Public PicRemoveLinesVertical As Boolean = False

    Public ExtractTextAsMetafile As Boolean = False
    Public ExtractTextAsMetafilePageSeperator As String = ""
    Public outputAsJPG As Boolean = False
    ''' <summary>
    ''' Starts True.
    ''' </summary>
    Public LoopSecurity As Boolean = True
    ''' <summary>
    ''' The DPI value is kept as decoded text rather than a number.
    ''' </summary>
    Public DPIConvert2TIF As String = EmbeddedTextLoader.DecodeText("", 57380)
    ''' <summary>
    ''' DeleteLogfileDaily and CheckForUpdates start True, and FolderResponseDelay starts at 0.
    ''' </summary>
    Public DeleteLogfileDaily As Boolean = True
    Public PickLog As Boolean = False
    Public PickLogPath As String = ""
    Public FolderResponseDelay As Integer = 0
    Public CheckForUpdates As Boolean = True

    ''' <summary>
    ''' Master and slave are two independent Booleans, so nothing here stops both being set.
    ''' </summary>
    Public IsMasterServer As Boolean = False
    Public IsSlaveServer As Boolean = False
    Public MasterServerIP As String = ""

    Public dsDigitalSign As Boolean = False
    Public CertificateExists As Boolean = False

    Public ChangeFileOwner As Boolean = False
    Public ChangeFileOwnerValue As String = ""
    Public ReadString As Boolean = False
    Public ReadSTRINGRegEx As String = ""
    Public ReadSTRINGFileExtension As String = ""

    Public AddBarcodeStamp As Boolean = False
    Public AddBarcodeStampValue As String = ""
    Public AddBarcodeStampDistLeft As Integer = 1
    Public AddBarcodeStampDistTop As Integer = 1
    Public AddBarcodeStampFaktor As String = EmbeddedTextLoader.DecodeText("", 57873)
    Public AddBarcodeStampEveryPage As Boolean = False

    Public EmailCheckAttachmentSize As Boolean = False
    ''' <summary>
    ''' An Integer starting at 10240. Its unit is not stated in this file.
    ''' </summary>
    Public EmailMaxAttachmentSize As Integer = 10240

    Public EmptyTheRootDirectoryWhenStart As Boolean = False

    ''' <summary>
    ''' There is one DeleteBlanks flag per OCR zone, matching the seven zone blocks above.
    ''' </summary>
    Public OCRZone1DeleteBlanks As Boolean = False
    Public OCRZone2DeleteBlanks As Boolean = False
    Public OCRZone3DeleteBlanks As Boolean = False
    Public OCRZone4DeleteBlanks As Boolean = False
    Public OCRZone5DeleteBlanks As Boolean = False
    Public OCRZone6DeleteBlanks As Boolean = False
    Public OCRZone7DeleteBlanks As Boolean = False
    ''' <summary>
    ''' All seven zones use key 60549, so every zone starts with the same replacement text.
    ''' </summary>
    Public OCRZone1CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)
    Public OCRZone2CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)
    Public OCRZone3CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)
    Public OCRZone4CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)
    Public OCRZone5CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)
    Public OCRZone6CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)
    Public OCRZone7CharacterReplace As String = EmbeddedTextLoader.DecodeText("", 60549)

    Public PDF_A_Standard As String = ""

    ''' <summary>
    ''' The threshold is kept as decoded text, not as a number.
    ''' </summary>
    Public BlankSpaceDetectorValue As String = EmbeddedTextLoader.DecodeText("", 58047)

    ''' <summary>
    ''' Each upload target has its own enable flag and naming fields. None is enabled by default.
    ''' </summary>
    Public GDrive_enabled As Boolean = False
    Public GDrive_Basefolder As String = ""
    Public GDrive_Foldername As String = ""
    Public GDrive_Filename As String = ""
    Public GDrive_RenameFileIfExists As Boolean = False

    Public SharePoint_enabled As Boolean = False
    Public SharePoint_Online As Boolean = False
    Public SharePoint_uri As String = ""
    Public SharePoint_Folder As String = ""
    Public SharePoint_useremail As String = ""
    Public SharePoint_userpass As String = ""
    Public SharePoint_OverwriteIfExists As Boolean = False
    Public SharePoint_NewVersionIfExists As Boolean = False
    ''' <summary>
    ''' Held alongside SharePoint_userpass. Both start empty.
    ''' </summary>
    Public SharePoint_UserEncrypted As String = ""
    Public SharePoint_filename As String = ""
    Public SharePoint_foldername As String = ""

    Public Dropbox_enabled As Boolean = False
    Public Dropbox_AccessToken As String = ""
    Public Dropbox_filename As String = ""
    Public Dropbox_foldername As String = ""
    Public Dropbox_OverwriteIfExists As Boolean = False
    Public Dropbox_NewVersionIfExists As Boolean = False
    Public AttachMetadataFileToPDF As Boolean = False

    Public Ftp_enabled As Boolean = False
    Public Ftp_ServerAddress As String = ""
    Public Ftp_Basefolder As String = ""
    Public Ftp_username As String = ""
    Public Ftp_userpass As String = ""
    Public Ftp_OverwriteIfExists As Boolean = False
    Public Ftp_NewVersionIfExists As Boolean = False
    ''' <summary>
    ''' Held alongside Ftp_userpass. Both start empty.
    ''' </summary>
    Public Ftp_UserpassEncrypted As String = ""
    Public Ftp_filename As String = ""
    Public Ftp_foldername As String = ""

    Public CloudDeleteFileAfterProcess As Boolean = False
    Public DeletePagesWithSpecificText As Boolean = False

    ''' <summary>
    ''' The three regex fields pair with the three fields ending in G by their number.
    ''' </summary>
    Public DeletePagesWithSpecificTextRegEx1 As String = ""
    Public DeletePagesWithSpecificTextRegEx2 As String = ""
    Public DeletePagesWithSpecificTextRegEx3 As String = ""

    Public DeletePagesWithSpecificTextRegEx1G As String = ""
    Public DeletePagesWithSpecificTextRegEx2G As String = ""
    Public DeletePagesWithSpecificTextRegEx3G As String = ""

    Public BlankPageSplitting As Boolean = False

    Public DailyConfigBackupCreate As Boolean = False
    ''' <summary>
    ''' A Single starting at 7.
    ''' </summary>
    Public DailyConfigBackupHistory As Single = 7

    Public PicFXEdgeEnhance As Boolean = False
    Public mrcCompression As Boolean = False

    Public GetAlsoBodyOfEmail As Boolean = False

    Public LoggedInUserFromVar As String = ""

    Public oneQ_active As Boolean = False
    Public oneQ_ProcessName As String = ""

    Public EmailSaveAttachmentsInSeperateFolder As Boolean = False
    Public EmailSaveAttachmentsInSeperateFolderName As String = ""
    Public InputMoveFileAfterProcess As Boolean = False
    Public InputMoveFileAfterProcessName As String = ""
    Public FileFormatNotConvertableFolder As String = ""
    Public FileFormatNotConvertableEmail As String = ""

    Public FileFormatNotConvertableAlwaysMail As Boolean = False
    Public AttachMailbodyToFile As Boolean = False
    ''' <summary>
    ''' Starts True, while ChangeFileOwner above starts False.
    ''' </summary>
    Public ChangeFolderOwner As Boolean = True

    Public ZE7IsJobSplitter As Boolean = False
    Public ZE7IsJobSplitterValue As String = ""
    Public EmailImapMoveToFolder As String = ""


    Public XeroxEmbActive As Boolean = False
    Public XeroxEmbProcessname As String = ""
    Public XeroxEmbDescription As String = ""
    Public XeroxEmbVorlagenaufdruck As String = ""
    Public XeroxEmbAusgabefarbe As String = ""
    Public XeroxEmbAuflösung As String = ""
    Public XeroxEmbVorlagenformat As String = ""
    Public XeroxEmbXst As String = ""
    Public XeroxEmbAusgabeformat As String = ""
    Public JustMoveInputfileToOutputfolder As Boolean = False

    Public Webdav_enabled As Boolean = False
    Public Webdav_Url As String = ""
    Public Webdav_Port As String = ""
    Public Webdav_username As String = ""
    Public Webdav_password As String = ""

    Public DAenabled As Boolean = False

    Public DAPathToDbFolder As String = ""
    Public DATags As String = ""


    Public ScaleImageEnabled As Boolean = False
    ''' <summary>
    ''' All four thresholds and targets start at 0.
    ''' </summary>
    Public ScaleImageWidthThreshold As Single = 0
    Public ScaleImageHeightThreshold As Single = 0
    Public ScaleImageWidthTarget As Single = 0
    Public ScaleImageHeightTarget As Single = 0
    ''' <summary>
    ''' Interpolation starts from decoded text, and resolution starts at 92 as a Single.
    ''' </summary>
    Public ScaleImageInterpolation As String = EmbeddedTextLoader.DecodeText("", 61283)
    Public ScaleImageResolution As Single = 92


    Public TemplateManagerNutzen As Boolean = False
    Public TemplateManagerTemplateDB As String = ""
    Public TemplateManagerDoctypeDB As String = ""
    Public TemplateManagerImageDB As String = ""
    ''' <summary>
    ''' An Integer starting at 85.
    ''' </summary>
    Public TemplateManagerMinimumConfidence As Integer = 85
    Public TemplateManagerTrainingspfad As String = ""
    Public TemplateManagerEmail As String = ""


    ''' <summary>
    ''' Encryption starts off with empty passwords, and all eight permission flags start True.
    ''' </summary>
    Public PdfEncryptionEnabled As Boolean = False
    Public PdfEncryptionUserpass As String = ""
    Public PdfEncryptionOwnerPass As String = ""
    Public PdfEncryptionCanPrint As Boolean = True
    Public PdfEncryptionCanCopy As Boolean = True
    Public PdfEncryptionCanModify As Boolean = True
    Public PdfEncryptionCanAddNotes As Boolean = True
    Public PdfEncryptionCanFillFields As Boolean = True
    Public PdfEncryptionCanCopyAccess As Boolean = True
    Public PdfEncryptionCanAssemble As Boolean = True
    Public PdfEncryptionCanPrintFull As Boolean = True

    ''' <summary>
    ''' Compression is kept as decoded text.
    ''' </summary>
    Public tifCompression As String = EmbeddedTextLoader.DecodeText("", 62645)

    Public AddMetafileToEmailAsAttachment As Boolean = False

    ''' <summary>
    ''' Starts True.
    ''' </summary>
    Public PdfAdvancedImageCompressionColorDetection As Boolean = True

    Public ToccoUrl As String = ""
    Public ToccoUser As String = ""
    Public ToccoApiKey As String = ""
    Public ToccoXBusinessHeader As String = ""
    Public ToccoInfoMail As String = ""

    Public VitecUrl As String = ""
    Public VitecUser As String = ""
    Public VitecPassword As String = ""
    Public VitecAdvertise As Boolean = False
    Public VitecInfoMail As String = ""


    Public efaliaApiUri As String = ""
    Public efaliaApiUser As String = ""
    Public efaliaApiPass As String = ""
    Public efaliaApiKey As String = ""
    Public efaliaApiBanetteId As String = ""

    Public chatGptPrompt As String = ""
    ''' <summary>
    ''' Both batch flags start True, while the folder, variables and prompt text start empty.
    ''' </summary>
    Public AiBatchEnabled As Boolean = True
    Public AiBatchSplitDocument As Boolean = True
    Public AiBatchSplitStoreFolder As String = ""
    Public AiBatchVariables As String = ""
    Public AiBatchAdditionalPromptInfo As String = ""

    'ACCOUNT INFOS
    Public AbbyActivate As Boolean = False
    ''' <summary>
    ''' Both consumption counters start at 0.
    ''' </summary>
    Public AbbyCurrentConsumption As Integer = 0
    Public AbbyMaxConsumption As Integer = 0

    ''' <summary>
    ''' Starts at -1 rather than 0, so it cannot be mistaken for the first zero-based index.
    ''' </summary>
    Public selectedObjectID As Integer = -1


    ''' <summary>
    ''' Starts as an empty list rather than Nothing.
    ''' </summary>
    Public ListOfO365OAuth2TokensToGetEmailsInProcess As New List(Of ObjectContainer.O365OAuth2TokenToGetEmailsForProcess)


    ''' <summary>
    ''' VB runs every field initializer above after the base constructor and before
    ''' InitializeComponent. A decoded default or object created there therefore cannot reach a
    ''' control, and controls cannot read these fields until this call returns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub
End Class
