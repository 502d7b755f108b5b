Imports System.ServiceProcess
Imports System.Globalization
Imports GdPicture14
Imports ipa_api.sellenex.ipadbconnect.objects
Imports LicenseSpring


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Service1
    Inherits ServiceBase

    ' Public Declarations

    ''' <summary>
    ''' Only holds a Thread reference, and declaring it starts nothing. A Thread object can be
    ''' started once; calling Start again throws ThreadStateException, so each new run needs a new
    ''' Thread stored here.
    ''' </summary>
    Private trdFindEmailBySAM As System.Threading.Thread

    ''' <summary>
    ''' Starts at 0. VB checks integer overflow by default, so adding past 2,147,483,647 throws
    ''' OverflowException instead of wrapping.
    ''' </summary>
    Private PageCounterInvoice As Integer

    Private username As String
    Private password As String

    Public Licensekey As String

    ''' <summary>
    ''' Shared, so the whole process has one flag, read and written by every Service1 instance and
    ''' thread, unlike the instance fields around it. It starts False and becomes True only when
    ''' code assigns it.
    ''' </summary>
    Public Shared Lizenz_aktiviert As Boolean = False

    ''' <summary>
    ''' An array reference that is Nothing until assigned. Reading Length on Nothing throws, whereas
    ''' an empty array reports Length 0.
    ''' </summary>
    Public FileFilterArray As String()
    ''' <summary>
    ''' These path strings are Public instance fields. Any code holding the same Service1 instance,
    ''' on any thread, reads and writes one shared copy of each.
    ''' </summary>
    Public SourceFileWhenProcessStarts As String
    Public Org_Filename As String
    Public Org_Filepath As String
    Public Org_FilepathLastSubfolder As String
    Public SourceFile As String
    ''' <summary>
    ''' An MSAL AuthenticationResult carries the access token with its ExpiresOn time. A result kept
    ''' in this field stays here unchanged after the token inside it has expired.
    ''' </summary>
    Dim SmtpAuthResult As Microsoft.Identity.Client.AuthenticationResult
    Public FilepathToStoreBack As String
    Public FilenameToStoreBack As String
    ''' <summary>
    ''' DateTime is a value type, so this field is never Nothing. Before assignment it holds
    ''' DateTime.MinValue, not the current time.
    ''' </summary>
    Public ScanDateTime As DateTime


    ''' <summary>
    ''' Both counters start at 0 and change only when assigned.
    ''' </summary>
    Public FileCount As Integer
    Public ProcessedCount As Integer


    ''' <summary>
    ''' ReadOnly allows assignment only in this declaration or in an instance constructor. With no
    ''' initializer it stays Nothing unless a constructor sets it. Only the reference is fixed, so
    ''' the list it points to can still be changed.
    ''' </summary>
    Private ReadOnly _prompts As List(Of KiPrompt)

    ''' <summary>
    ''' Identifiers are held as text, so they are compared as strings, not numbers. "07" and "7" are
    ''' different values.
    ''' </summary>
    Private IPA_doctypeID As String
    Private IPA_roomID As String
    Private IPA_boxID As String
    Private IPA_Metadata As String

    Private fileFilterOCR As String

    Private FolderToWatch As String
    Private subfolders As Boolean

    ''' <summary>
    ''' From here on, the public settings fields have no initializers. Each holds False, 0 or
    ''' Nothing until assigned.
    ''' </summary>
    Public ConfigFileFolder As String
    Public FilterFilename As String
    Public FilterPath As String
    Public DeleteSource As Boolean
    Public CreateBackup As Boolean
    Public BackupPath As String
    Public ocrlanguage As String
    Public PackPDF As Boolean
    Public MakePDFA As Boolean
    Public pdfRotation As Boolean
    ''' <summary>
    ''' The angle is kept as text and must be parsed before use in a calculation.
    ''' </summary>
    Public pdfRotationDegree As String
    Public AddTextfield As Boolean
    Public TextFieldName As String
    Public TextfieldText As String
    Public Fontsize As Integer
    ''' <summary>
    ''' The colour values are Strings, so their format is whatever the code that reads them accepts.
    ''' </summary>
    Public Fontcolor As String
    Public Bordercolor As String
    Public Backgroundcolor As String
    Public DistanceFromBottomLeftMM As Integer
    Public DistanceFromBottomTopMM As Integer
    Public TextFieldWidth As Integer
    Public TextFieldHigh As Integer
    Public AddTextfieldEveryPage As Boolean
    Public AddCircle As Boolean
    Public CircleFill As Boolean
    Public CircleLinecolor As String
    Public CircleFromLeftMM As Integer
    Public CircleFromBottomMM As Integer
    Public CircleRadius As Integer

    Public KeepSourceFile As Boolean
    ''' <summary>
    ''' Slots 2 to 7 each have an enable Boolean (BC2 to BC7). Slot 1 is declared with only type,
    ''' filter and Hold fields.
    ''' </summary>
    Public BC1typ As String
    Public BC1filter As String
    Public BC1Hold As Boolean
    Public BC2 As Boolean
    Public BC2typ As String
    Public BC2filter As String
    Public BC2Hold As Boolean
    Public BC3 As Boolean
    Public BC3typ As String
    Public BC3filter As String
    Public BC3Hold As Boolean
    Public BC4 As Boolean
    Public BC4typ As String
    Public BC4filter As String
    Public BC4Hold As Boolean
    Public BC5 As Boolean
    Public BC5typ As String
    Public BC5filter As String
    Public BC5Hold As Boolean
    Public BC6 As Boolean
    Public BC6typ As String
    Public BC6filter As String
    Public BC6Hold As Boolean
    Public BC7 As Boolean
    Public BC7typ As String
    Public BC7filter As String
    Public BC7Hold As Boolean

    Public BCOrdering As Boolean

    Public BarcodeSplitting As Boolean
    Public BarcodeValue As String
    Public BarcodetypForSplitting As String
    Public DeleteBarcodePage As Boolean
    Public BarcodereadSensitivity As String

    ''' <summary>
    ''' Four independent Booleans. Nothing in these declarations makes them mutually exclusive.
    ''' </summary>
    Public OverwriteExisting As Boolean

    Public FinalStorePath As String
    Public FinalFileName As String

    Public CreateMetafile As Boolean
    Public MetafileExtension As String
    Public MetafileStorepath As String

    Public PageCountFinalPDF As Boolean
    Public DeleteBlankPages As Boolean
    ''' <summary>
    ''' A Single that starts at 0.
    ''' </summary>
    Public BlankPageConfidence As Single
    Public ConvertToBW As Boolean
    Public AutoRotate As Boolean
    Public OutputFormat As String
    Public FixedPageSplitting As Boolean
    ''' <summary>
    ''' Defaults to 0. Integer division (\) or Mod by an unset 0 throws DivideByZeroException,
    ''' whereas / on Double values gives Infinity.
    ''' </summary>
    Public FixedPageSplittingValue As Integer
    Public AddBarcode As Boolean
    Public AddBarcodeType As String
    Public AddBarcodeFactorWidth As Integer
    Public AddBarcodeData As String
    Public AddBarcodeDistanceLeft As Integer
    Public AddBarcodeDistanceTop As Integer

    Public ReadXST As Boolean
    Public readLDAP As Boolean
    Public LDAPsearchFilter As String

    Public SAPExportfile As Boolean

    Public WriteScanlog As Boolean
    Public ScanlogData As String
    Public ScanlogPath As String

    Public folderCounterDigits As Integer
    Public mainCounterDigits As Integer
    Public totalpageCounterDigits As Integer

    Public PDFTitle As String
    Public PDFAuthor As String
    Public PDFSubject As String
    Public PDFKeywords As String

    Public SendEmail As Boolean
    Public EmailFrom As String
    Public EmailTo As String
    Public EmailCC As String
    Public EmailBCC As String
    Public EmailSubject As String
    Public EmailAttachment As Boolean
    Public EmailBody As String

    ''' <summary>
    ''' PrintCopies is held as text, while the page range below uses Single values.
    ''' </summary>
    Public PrintFile As Boolean
    Public PrintPrinter As String
    Public PrintCopies As String
    Public PrintColor As Boolean
    Public PrintDuplex As Boolean
    Public PrintDuplexOrientation As String
    ''' <summary>
    ''' CInt on these Single page numbers rounds half to even, so 2.5 becomes page 2 and 3.5 becomes
    ''' page 4.
    ''' </summary>
    Public PrintFromPage As Single
    Public PrintToPage As Single

    ''' <summary>
    ''' Seven regex slots: an enable flag, a pattern and a group per index. The group is a String.
    ''' If it is passed to Match.Groups, text such as "1" also finds numbered group 1, because .NET
    ''' names numbered groups by their digits.
    ''' </summary>
    Public Regex1 As Boolean
    Public Regex2 As Boolean
    Public Regex3 As Boolean
    Public Regex4 As Boolean
    Public Regex5 As Boolean
    Public Regex6 As Boolean
    Public Regex7 As Boolean
    Public Regex1Pattern As String
    Public Regex2Pattern As String
    Public Regex3Pattern As String
    Public Regex4Pattern As String
    Public Regex5Pattern As String
    Public Regex6Pattern As String
    Public Regex7Pattern As String
    Public Regex1Group As String
    Public Regex2Group As String
    Public Regex3Group As String
    Public Regex4Group As String
    Public Regex5Group As String
    Public Regex6Group As String
    Public Regex7Group As String

    Public OCRZoneContext As String

    ''' <summary>
    ''' Each of the seven OCR zones below uses the same eleven-field layout under its own number.
    ''' Position, size and page are Singles, and pattern, group, language and whitelist are Strings.
    ''' </summary>
    Public OCRZone1 As Boolean
    Public OCRZone1top As Single
    Public OCRZone1left As Single
    Public OCRZone1width As Single
    Public OCRZone1height As Single
    Public OCRZone1Pagenumber As Single
    Public OCRZone1BlankConfidence As Single
    Public OCRZone1Pattern As String
    Public OCRZone1Group As String
    Public OCRZone1Language As String
    Public OCRZone1CharWhitelist As String

    Public OCRZone2 As Boolean
    Public OCRZone2top As Single
    Public OCRZone2left As Single
    Public OCRZone2width As Single
    Public OCRZone2height As Single
    Public OCRZone2Pagenumber As Single
    Public OCRZone2BlankConfidence As Single
    Public OCRZone2Pattern As String
    Public OCRZone2Group As String
    Public OCRZone2Language As String
    Public OCRZone2CharWhitelist As String

    Public OCRZone3 As Boolean
    Public OCRZone3top As Single
    Public OCRZone3left As Single
    Public OCRZone3width As Single
    Public OCRZone3height As Single
    Public OCRZone3Pagenumber As Single
    Public OCRZone3BlankConfidence As Single
    Public OCRZone3Pattern As String
    Public OCRZone3Group As String
    Public OCRZone3Language As String
    Public OCRZone3CharWhitelist As String

    Public OCRZone4 As Boolean
    Public OCRZone4top As Single
    Public OCRZone4left As Single
    Public OCRZone4width As Single
    Public OCRZone4height As Single
    Public OCRZone4Pagenumber As Single
    Public OCRZone4BlankConfidence As Single
    Public OCRZone4Pattern As String
    Public OCRZone4Group As String
    Public OCRZone4Language As String
    Public OCRZone4CharWhitelist As String

    Public OCRZone5 As Boolean
    Public OCRZone5top As Single
    Public OCRZone5left As Single
    Public OCRZone5width As Single
    Public OCRZone5height As Single
    Public OCRZone5Pagenumber As Single
    Public OCRZone5BlankConfidence As Single
    Public OCRZone5Pattern As String
    Public OCRZone5Group As String
    Public OCRZone5Language As String
    Public OCRZone5CharWhitelist As String

    Public OCRZone6 As Boolean
    Public OCRZone6top As Single
    Public OCRZone6left As Single
    Public OCRZone6width As Single
    Public OCRZone6height As Single
    Public OCRZone6Pagenumber As Single
    Public OCRZone6BlankConfidence As Single
    Public OCRZone6Pattern As String
    Public OCRZone6Group As String
    Public OCRZone6Language As String
    Public OCRZone6CharWhitelist As String

    Public OCRZone7 As Boolean
    Public OCRZone7top As Single
    Public OCRZone7left As Single
    Public OCRZone7width As Single
    Public OCRZone7height As Single
    Public OCRZone7Pagenumber As Single
    Public OCRZone7BlankConfidence As Single
    Public OCRZone7Pattern As String
    Public OCRZone7Group As String
    Public OCRZone7Language As String
    Public OCRZone7CharWhitelist As String

    ''' <summary>
    ''' Settings for storing in another system: the URL, user, key and header are all Strings.
    ''' </summary>
    Private ToccoStoreInTocco As Boolean

    ''' <summary>
    ''' The flag, URL, user and password below are held as separate fields.
    ''' </summary>
    Private VitecStoreInVitec As Boolean

    ''' <summary>
    ''' The JSON is held as one String.
    ''' </summary>
    Private oneDriveActive As Boolean

    ''' <summary>
    ''' The field name matches its type name apart from case. VB treats those as the same identifier
    ''' and lets Configuration.X reach either the field's instance members or the type's shared
    ''' members.
    ''' </summary>
    Dim configuration As Configuration
    ''' <summary>
    ''' Shared, like MyLicense below, so one licence manager and one licence object serve every
    ''' Service1 instance and thread in the process.
    ''' </summary>
    Public Shared licenseManager As ILicenseManager
    Public Shared MyLicense As License

    ''' <summary>
    ''' The converter of RTF, DOCX, HTML and text files to PDF (ConvertInputFormatSaut, ProcessWatchfolderFile).
    ''' </summary>
    Dim _pdfConverter As New SautinSoft.PdfMetamorphosis
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Created by the shared field initializer once per application domain, before Service1's
    ''' shared members are first used or its first instance is built. Every instance and thread then
    ''' uses this same object.
    ''' </summary>
    Public Shared IpaApi As New ipa_api.sellenex.ipadbconnect.IPA_API

End Class
