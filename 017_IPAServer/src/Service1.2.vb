' Declares the shared state of a Windows service class that is split across partial files. It
' holds configuration defaults for input watching, OCR, image processing, output targets and
' licensing, plus per-document scratch values that other members of the class fill and read. Every
' member here is an instance field or property, all but three Public and mutable, and all are
' initialized when the Service1 object is constructed, in declaration order, so a field may build
' on one declared above it. The one method, CatchException, logs a license or token failure,
' clears local license storage and ends the process, so a caller must treat it as never returning.
Imports System.Net.Http
Imports System.ServiceProcess
Imports System.Threading
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports zalratecrive.FPV3
Imports it_scom
Imports System.IO.MemoryStream
Imports Newtonsoft.Json
Imports System.Collections.Concurrent
Imports System.Globalization
Imports LicenseSpring

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' These and most string fields below start as "" rather than Nothing, so they can be
    ''' concatenated or have string members called on them before anything assigns them.
    ''' </summary>
    Public ThreadID As String = ""
    Public CloudThreadID As String = ""
    ''' <summary>
    ''' Built once at construction from the executable's folder plus a StringDecoder suffix.
    ''' TempPath on the next line reads this value, so it must stay declared after AppPath;
    ''' otherwise it would see Nothing and concatenate it as an empty string.
    ''' </summary>
    Public AppPath As String = My.Application.Info.DirectoryPath & StringDecoder.DecodeString("", 61038)
    Public TempPath As String = AppPath & StringDecoder.DecodeString("", 58802)
    ''' <summary>
    ''' No initializer, so this is Nothing until a thread object is assigned.
    ''' </summary>
    Public PrintThread As Thread
    ''' <summary>
    ''' One imaging object is created per Service1 instance at construction and is shared by every
    ''' member that uses this field.
    ''' </summary>
    Public oGdPictureImaging As New GdPicture14.GdPictureImaging
    ''' <summary>
    ''' Has no initializer, so unlike its neighbours it is Nothing until assigned. VB's = still
    ''' treats it as equal to "", but calling an instance member such as Length on it throws.
    ''' </summary>
    Public g_offlineFingerprint As String


    ''' <summary>
    ''' Declared without New, so it stays Nothing until some member assigns a dictionary; reading
    ''' from it or adding to it before that raises a NullReferenceException.
    ''' </summary>
    Public oldScriptCopy As Dictionary(Of String, String)
    Public RootPathToWatch As String = ""

    ''' <summary>
    ''' In VB.NET all four names take the trailing As String, and none has an initializer, so each
    ''' starts as Nothing.
    ''' </summary>
    Public MainDbServer, MainDbDB, MainDbUser, MainDbPW As String

    ''' <summary>
    ''' Created empty at construction, so code can iterate it before any configuration is loaded.
    ''' </summary>
    Public ConfigListe As New List(Of ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject)
    ''' <summary>
    ''' Starts as a new, empty object rather than Nothing, so its members can be read before a
    ''' configuration has been chosen.
    ''' </summary>
    Public selectedConfiguration As New ipa_api.sellenex.ipadbconnect.objects.C2PDF_Konfig_AltObject
    Public EmailboxenListe As New List(Of ipa_api.sellenex.ipadbconnect.objects.Email_AltObject)


    ''' <summary>
    ''' A plain Boolean shared through this instance by every loop and thread that reads it; it
    ''' starts False.
    ''' </summary>
    Public EndAllLoops As Boolean = False
    Public RootFolderToWatch As String = ""
    ''' <summary>
    ''' Resolves to the executable folder, a backslash and the product name with ".log"; for
    ''' example, folder C:\Svc and product name Scan give C:\Svc\Scan.log.
    ''' </summary>
    Public Logfile As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".log"

    Public ExcludesFiles As New List(Of String)

    Public smtpConfig As New ipa_api.sellenex.ipadbconnect.objects.SMTPConfig_Object

    ''' <summary>
    ''' Both objects exist from construction, so the token list is empty rather than Nothing when no
    ''' mailbox has added a token.
    ''' </summary>
    Public SmtpO365OAuth2Object As New ObjectContainer.SmtpOffice365_OAuth2
    Public ListOfO365OAuth2TokensToGetEmailsInProcess As New List(Of ObjectContainer.O365OAuth2TokenToGetEmailsForProcess)


    Public batchCounter As Integer = 0
    Public TempFilesToDelete As New List(Of String)
    Public ListOfFolderToWatch As New List(Of String)

    ''' <summary>
    ''' A class-level Dim makes this Private. Any parse or format call that passes it behaves the
    ''' same on every server: "1.5" reads as one and a half, whereas a German culture would treat
    ''' the dot as a group separator and read 15.
    ''' </summary>
    Dim invC As CultureInfo = CultureInfo.InvariantCulture

    Public XST_NetworkUsername As String = ""

    ''' <summary>
    ''' The fifteen metadata slots are auto-implemented properties, each starting empty, while the
    ''' device IP and hostname below are plain fields.
    ''' </summary>
    Public Property _Meta1 As String = ""
    Public Property _Meta2 As String = ""
    Public Property _Meta3 As String = ""
    Public Property _Meta4 As String = ""
    Public Property _Meta5 As String = ""
    Public Property _Meta6 As String = ""
    Public Property _Meta7 As String = ""
    Public Property _Meta8 As String = ""
    Public Property _Meta9 As String = ""
    Public Property _Meta10 As String = ""
    Public Property _Meta11 As String = ""
    Public Property _Meta12 As String = ""
    Public Property _Meta13 As String = ""
    Public Property _Meta14 As String = ""
    Public Property _Meta15 As String = ""
    Public _DeviceIP As String = ""
    Public _DeviceHostname As String = ""


    ''' <summary>
    ''' Seven barcode value slots numbered 1 to 7, the same count as the OCR zone settings and
    ''' job-splitter pairs further down; each starts empty.
    ''' </summary>
    Public BC1Value As String = ""
    Public BC2Value As String = ""
    Public BC3Value As String = ""
    Public BC4Value As String = ""
    Public BC5Value As String = ""
    Public BC6Value As String = ""
    Public BC7Value As String = ""

    ''' <summary>
    ''' The mail-related values start empty, so concatenating them into text never yields Nothing,
    ''' even for a document that did not come from a mailbox.
    ''' </summary>
    Public MailOriginalSender As String = ""
    Public MailOriginalSenderName As String = ""
    Public MailOriginalReceiver As String = ""
    Public MailOriginalSubject As String = ""
    Public MailOriginalSubject2 As String = ""
    Public MailOriginalBody As String = ""

    Public WriteNoMetafile As Boolean = False


    Public LogLastMSG As String = ""
    Public LogSameMessage As Single = 1

    Public xstContent As String = ""
    Public xmlContent As String = ""

    ''' <summary>
    ''' Private field stamped with local time when the service object is constructed, not when the
    ''' service begins running. Because Now is local time, a daylight-saving shift changes any
    ''' interval measured from it.
    ''' </summary>
    Dim lastmsg As Date = Now

    Public ScanToWordType As String = "PDF"

    Public guid As String = ""

    ''' <summary>
    ''' 24 bits per pixel, that is, three 8-bit channels.
    ''' </summary>
    Public colorDepth As Integer = 24

    Public StopProcessForThisFile As Boolean = False


    ''' <summary>
    ''' Three independent status flags, all False at start; this class puts no locking around them.
    ''' </summary>
    Public ReadEmailInProgress As Boolean = False
    Public LadeConfigsNach As Boolean = False
    Public ProzessLaeuft As Boolean = False

    ''' <summary>
    ''' String slots for the elements of a payment QR code, grouped by the prefixes Header, CdtrInf,
    ''' Cdtr, UltmtCdtr, CcyAmt, UltmtDbtr, RmtInf, AddInf and AltPmtInf. Each of the three party
    ''' groups has the same seven fields: AdrTp, Name, two address lines, PstCd, TwnNm and Ctry. The
    ''' amount CcyAmt_Amt is kept as text, so nothing here validates or parses it.
    ''' </summary>
    Public Header_QRType As String = ""
    Public Header_Version As String = ""
    Public Header_Coding As String = ""
    Public CdtrInf_IBAN As String = ""
    Public Cdtr_AdrTp As String = ""
    Public Cdtr_Name As String = ""
    Public Cdtr_StrtNmOrAdrLine1 As String = ""
    Public Cdtr_BldgNbOrAdrLine2 As String = ""
    Public Cdtr_PstCd As String = ""
    Public Cdtr_TwnNm As String = ""
    Public Cdtr_Ctry As String = ""
    Public UltmtCdtr_AdrTp As String = ""
    Public UltmtCdtr_Name As String = ""
    Public UltmtCdtr_StrtNmOrAdrLine1 As String = ""
    Public UltmtCdtr_BldgNbOrAdrLine2 As String = ""
    Public UltmtCdtr_PstCd As String = ""
    Public UltmtCdtr_TwnNm As String = ""
    Public UltmtCdtr_Ctry As String = ""
    Public CcyAmt_Amt As String = ""
    Public CcyAmt_Ccy As String = ""
    Public UltmtDbtr_AdrTp As String = ""
    Public UltmtDbtr_Name As String = ""
    Public UltmtDbtr_StrtNmOrAdrLine1 As String = ""
    Public UltmtDbtr_BldgNbOrAdrLine2 As String = ""
    Public UltmtDbtr_PstCd As String = ""
    Public UltmtDbtr_TwnNm As String = ""
    Public UltmtDbtr_Ctry As String = ""
    Public RmtInf_Tp As String = ""
    Public RmtInf_Ref As String = ""
    Public AddInf_Ustrd As String = ""
    Public AddInf_Trailer As String = ""
    Public AddInf_StrdBkgInf As String = ""
    Public AltPmtInf_AltPmt As String = ""

    ''' <summary>
    ''' Uses the default string comparer, so keys match case-sensitively: "Name" and "name" are
    ''' separate entries.
    ''' </summary>
    Public chatGptVars As New Dictionary(Of String, String)


    ''' <summary>
    ''' An Integer, not a Boolean, starting at 0; it is a separate field from IsCloudLicense further
    ''' down.
    ''' </summary>
    Public isCloud As Integer = 0


    'Datenbank_Verbindung
    Public DB_IP As String = ""
    ''' <summary>
    ''' The port is held as text, so nothing here range-checks it.
    ''' </summary>
    Public DB_Port As String = ""

    Public gas As New ipa_api.sellenex.ipadbconnect.objects.GlobalAccountSettings

    ''' <summary>
    ''' Independent flags, both False by default; this class does not tie them to each other or to
    ''' MasterServerIP.
    ''' </summary>
    Public IsMasterServer As Boolean = False
    Public IsSlaveServer As Boolean = False
    Public MasterServerIP As String = ""


    '----------------------------------------------------------------------------------------
    Sub CatchException(ex)

        ' The parameter has no type, so ex is Object and ex.message is resolved late, at run time.
        ' Select Case True runs the first Case whose expression is True, so the four LicenseSpring
        ' type tests take precedence over the message comparison, and any other exception falls to
        ' Case Else.
        Select Case True

            Case TypeOf ex Is LicenseSpring.LicenseStateException
                ' GetCurrentMethod inside this Sub always yields CatchException, not the method
                ' that caught the exception, so every log entry records the same caller name.
                Logging("CreateLicense->LicenseStateException " & ex.message.ToString, StringDecoder.DecodeString("", 61389), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Case TypeOf ex Is LicenseSpring.LicenseExpiredException
                Logging("CreateLicense->LicenseExpiredException " & ex.message.ToString, StringDecoder.DecodeString("", 61389), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Case TypeOf ex Is LicenseSpring.LicenseServerException
                Logging("CreateLicense->LicenseServerException " & ex.message.ToString, StringDecoder.DecodeString("", 61389), System.Reflection.MethodBase.GetCurrentMethod().Name)

            Case TypeOf ex Is LicenseSpring.LicenseActivationException
                Logging("CreateLicense->LicenseServerException " & ex.message.ToString, StringDecoder.DecodeString("", 61389), System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Reached only when ex is none of the four license exception types above. It compares
            ' the whole message text with VB's string =, whose case handling follows the project's
            ' Option Compare setting.
            Case ex.message = StringDecoder.DecodeString("", 57612)
                Logging("GetProductAccessToken->Exception " & ex.message.ToString, StringDecoder.DecodeString("", 61389), System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Every other exception, including ones unrelated to licensing, is still logged and
            ' still reaches the cleanup and exit below, so calling this Sub with any exception
            ' ends the process.
            Case Else
                Logging("CreateLicense->LicenseServerException " & ex.message.ToString, StringDecoder.DecodeString("", 61389), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Select

        ' Local license data is cleared on every path through the Select; a failure while clearing
        ' is swallowed so that the exit still happens.
        Try
            licenseManager.ClearLocalStorage()
        Catch ex2 As Exception

        End Try

        ' Ends the whole process with exit code 0 instead of returning or stopping through
        ' ServiceBase. Code after a call to CatchException never runs, and Finally blocks
        ' enclosing the caller do not run either.
        Environment.Exit(0)
    End Sub

    Public sleeptime As Integer = 50

    Public IgnorePDFfinishedFlag As Boolean = False

    Public WaitForFilesInUse As Boolean = True
    Public WaitForFilesInUseTime As Integer = 500

    Public ConvertEXml As Boolean = False
    Public ConvertXmlToPDFDeleteXml As Boolean = False


    Public DeleteLogfileDaily As Boolean = True

    Public DailyConfigBackupCreate As Boolean = False
    ''' <summary>
    ''' Declared as Single, so a fractional history value such as 7.5 can be stored; the default is
    ''' 7.
    ''' </summary>
    Public DailyConfigBackupHistory As Single = 7
    Public loglevel As String = StringDecoder.DecodeString("", 62015)
    Public UpdateListFolderWatcherRunning As Boolean = False
    Public ListFolderWatcherRunning As Boolean = False
    Public ListFolderWatcherWebdavRunning As Boolean = False

    Public LDAP_distinguishedName As String = ""
    Public LDAP_cn As String = "" '(2.5.4.3)
    Public LDAP_objectClass As String = "" '(2.5.4.0)
    Public LDAP_givenName As String = "" '(2.5.4.42)
    Public LDAP_sn As String = "" '(2.5.4.4)
    Public LDAP_displayName As String = ""
    Public LDAP_description As String = ""
    Public LDAP_physicalDeliveryOfficeName As String = ""
    Public LDAP_telephoneNumber As String = ""
    Public LDAP_countryCode As String = ""
    Public LDAP_department As String = ""
    Public LDAP_company As String = ""
    Public LDAP_mobile As String = ""
    Public LDAP_sAMAccountName As String = ""

    ''' <summary>
    ''' Both bit-depth conversions are off by default, both JPEG qualities default to 60, and a
    ''' SCALE_FACTOR of 1.0 leaves sizes unchanged wherever it is applied as a multiplier.
    ''' </summary>
    Public CONVERT_1BPP As Boolean = False
    Public CONVERT_8BPP As Boolean = False
    Public SCALE_FACTOR As Single = 1.0
    Public JPEG_QUALITY_COLOUR As Integer = 60
    Public JPEG_QUALITY_GRAY As Integer = 60

    Public TextfieldRotation As Integer = 0

    Public CreateNewFile As Boolean = False

    Public InsertBeforeFirst As Boolean = False
    Public InsertAfterLast As Boolean = False

    ''' <summary>
    ''' Private through its class-level Dim, unlike its Public neighbours; the value comes from
    ''' StringDecoder at construction.
    ''' </summary>
    Dim FolderPriority As String = StringDecoder.DecodeString("", 59338)
    Public ReadXSTPattern As String = ""

    ''' <summary>
    ''' Five LDAP root and server pairs, the first unnumbered and then 2 to 5, all starting empty.
    ''' </summary>
    Public LDAProot As String = ""
    Public LDAPserver As String = ""
    Public LDAProot2 As String = ""
    Public LDAPserver2 As String = ""
    Public LDAProot3 As String = ""
    Public LDAPserver3 As String = ""
    Public LDAProot4 As String = ""
    Public LDAPserver4 As String = ""
    Public LDAProot5 As String = ""
    Public LDAPserver5 As String = ""

    ''' <summary>
    ''' Four additional printer slots numbered 2 to 5; printing all pages and auto-rotation are both
    ''' on by default.
    ''' </summary>
    Public PrintPrinter2 As String = ""
    Public PrintPrinter3 As String = ""
    Public PrintPrinter4 As String = ""
    Public PrintPrinter5 As String = ""
    Public PrintAllPages As Boolean = True
    Public PrintAutorotate As Boolean = True


    Public upfrontToPDF As Boolean = False


    Public StoreFileSecondLocation As String = ""

    Public ocrActive As Boolean = True


    Public DeleteProcessedFileAfterMail As Boolean = False
    Public DeleteProcessedFileAfterPrint As Boolean = False

    Public DeleteEmptyPageIf1Page As Boolean = False

    ''' <summary>
    ''' Numbering is off by default; the size of 10 and the offsets of 10 from the left and 5 from
    ''' the bottom only matter once it is switched on.
    ''' </summary>
    Public pageNumbering As Boolean = False
    Public pageNumberingPre As String = ""
    Public pageNumberingPost As String = ""
    Public pageNumberingMax As Boolean = False
    Public pageNumberingSize As Integer = 10
    Public pageNumberingDistanceLeft As Integer = 10
    Public pageNumberingDistanceBottom As Integer = 5


    Public ImageStamp As Boolean = False
    Public ImageStampFile As String = ""
    ''' <summary>
    ''' A Single defaulting to 100, whereas AddBarcodeStampFaktor further down holds the same
    ''' default as the String "100", so only the barcode factor needs parsing before any arithmetic.
    ''' </summary>
    Public ImageStampFaktor As Single = 100
    Public ImageStampDistanceLeft As Integer = 1
    Public ImageStampDistanceBottom As Integer = 1
    Public AddImageStampEveryPage As Boolean = False


    Public ReadASCII As Boolean = False
    Public ReadASCIIRegEx As String = ""


    ''' <summary>
    ''' These counts are Single values. Converting one with CInt rounds to the nearest integer with
    ''' ties going to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public MaxThreadsToUse As Single = 1
    Public ThreadingForMorePages As Single = 1


    Public Email_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted As Boolean = True

    Public OmrKonfig As String = ""
    Public OmrCsvFilePath As String = ""


    Public FaxDeleteProcessedFileAfterFax As Boolean = False


    Public OverwriteMetadataFileIfExists As Boolean = True
    Public ExtendMetadataFileIfExists As Boolean = False

    Public ChangeEmailSubject As String = ""


    Public TemplateManagementActive As Boolean = False


    Public MainOCRWithWhitelist As String = ""


    Public FolderResponseDelay As Integer = 0


    ''' <summary>
    ''' The master switch and every individual filter default to False. PicBitonalTreshhold and
    ''' HelperBCConvert1bppTreshold further down both start at 100 but are separate fields.
    ''' </summary>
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
    Public PicBitonalTreshhold As Integer = 100


    Public CreateMetafileANSI As Boolean = False


    Public SAPExportfileANSI As Boolean = False


    Public ReadDatamatrixOnLastPage As Boolean = False
    Public ReadDatamatrixOnLastPageRegEx As String = ""


    Public ESMEnabled As Boolean = False
    Public ESMExecuteTime As String = ""
    Public ESMScriptFile As String = ""
    Public ESMScriptFileTempStorePath As String = ""

    Public ExtractTextAsMetafile As Boolean = False
    Public ExtractTextAsMetafilePageSeperator As String = ""

    Public WriteXstCopy As Boolean = False

    Public DPIConvert2TIF As Integer = 200


    Public dataExchangerEnabled As Boolean = True

    Public outputAsJPG As Boolean = False

    Public PickLog As Boolean = False
    Public PickLogPath As String = My.Application.Info.DirectoryPath & StringDecoder.DecodeString("", 62546)

    Public dsDigitalSign As Boolean = False
    Public dsSignaturePassword As String = ""
    Public dsSignatureWithStamp As Boolean = False
    Public dsPfxFile As String = ""
    Public dsImageSignature As String = "" ' Path to the JPG file.
    Public dsReason As String = "Scan mit IT-Scan"
    Public dsLocation As String = ""
    Public dsContactInfo As String = ""
    Public dsSignerName As String = "IT-Scan"
    ''' <summary>
    ''' With the defaults, the signature box has its bottom-left corner at 0,0 and measures 150 by
    ''' 50, so it covers x from 0 to 150 and y from 0 to 50.
    ''' </summary>
    Public dsDestXBottomLeft As Integer = 0 'The left position of signature (in PDF pixels)
    Public dsDestYBottomLeft As Integer = 0 'The bottom position of signature (in PDF pixels)
    Public dsWidth As Integer = 150 'The width of the signature (in PDF pixels)
    Public dsHeight As Integer = 50 ' The height of the signature (in PDF pixels)
    Public dsValidationMark As Boolean = True
    ''' <summary>
    ''' Stored as a string rather than an enum, so a misspelled value is not caught at compile time.
    ''' </summary>
    Public dsCertificationLevel As String = "No_changes_allowed"

    Public ReadSTRING As Boolean = False
    Public ReadSTRINGRegEx As String = ""
    Public ReadSTRINGFileExtension As String = ""

    Public ChangeFileOwner As Boolean = False
    Public ChangeFileOwnerValue As String = ""
    Public ChangeFolderOwner As Boolean = True

    Public WriteMetaDateToPDF As Boolean = False

    Public AddBarcodeStamp As Boolean = False
    Public AddBarcodeStampValue As String = ""
    Public AddBarcodeStampDistLeft As Integer = 1
    Public AddBarcodeStampDistTop As Integer = 1
    Public AddBarcodeStampFaktor As String = "100"
    Public AddBarcodeStampEveryPage As Boolean = False
    Public GetAllBarcodes As Boolean = False

    Public CheckIsAccountDisabled As Boolean = False
    Public EmailCheckAttachmentSize As Boolean = False

    Public waittimeMailRequest As Integer = 10000

    ''' <summary>
    ''' Using the KiloByte unit noted here, 10240 equals 10 MB (10240 / 1024); the split flag on the
    ''' next line starts False.
    ''' </summary>
    Public EmailMaxAttachmentSize As Integer = 10240 'KiloByte
    Public EmailSplitIfAttachmentIsBiggerThenMaxAttachmentSize As Boolean = False

    Public ScriptingModuleHoldScript As Boolean = False


    Public OCRZone1DeleteBlanks As Boolean = False
    Public OCRZone2DeleteBlanks As Boolean = False
    Public OCRZone3DeleteBlanks As Boolean = False
    Public OCRZone4DeleteBlanks As Boolean = False
    Public OCRZone5DeleteBlanks As Boolean = False
    Public OCRZone6DeleteBlanks As Boolean = False
    Public OCRZone7DeleteBlanks As Boolean = False

    ''' <summary>
    ''' All seven zones start from the same StringDecoder argument, and each line decodes it
    ''' separately at construction.
    ''' </summary>
    Public OCRZone1CharacterReplace As String = StringDecoder.DecodeString("", 60333)
    Public OCRZone2CharacterReplace As String = StringDecoder.DecodeString("", 60333)
    Public OCRZone3CharacterReplace As String = StringDecoder.DecodeString("", 60333)
    Public OCRZone4CharacterReplace As String = StringDecoder.DecodeString("", 60333)
    Public OCRZone5CharacterReplace As String = StringDecoder.DecodeString("", 60333)
    Public OCRZone6CharacterReplace As String = StringDecoder.DecodeString("", 60333)
    Public OCRZone7CharacterReplace As String = StringDecoder.DecodeString("", 60333)

    Public lckFolderWaitTime As Integer = 1800

    Public PDF_A_Standard As String = StringDecoder.DecodeString("", 58314)

    Public BlankSpaceDetectorValue As String = StringDecoder.DecodeString("", 57685)

    '-----------GDrive------------
    Public GDrive_Enabled As Boolean = False

    Public GDrive_Username As String = ""
    Public GDrive_ClientID As String = ""
    Public GDrive_Clientkey As String = ""
    Public GDrive_ApplicationName As String = ""
    Public GDrive_foldername As String = ""
    Public GDrive_filename As String = ""
    Public GDrive_RenameFileIfExists As Boolean = False
    Public GDrive_Basefolder As String = ""

    '-----------SharePoint------------
    Public SharePoint_enabled As Boolean = False
    Public SharePoint_Online As Boolean = False
    Public SharePoint_uri As String = ""
    Public SharePoint_Folder As String = ""
    Public SharePoint_useremail As String = ""
    Public SharePoint_userpass As String = ""
    Public SharePoint_tenantId As String = ""
    ''' <summary>
    ''' The overwrite and new-version flags both default to False; the Dropbox and ftp groups below
    ''' carry the same pair.
    ''' </summary>
    Public SharePoint_OverwriteIfExists As Boolean = False
    Public SharePoint_NewVersionIfExists As Boolean = False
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
    Public LDAPHomeDirExchange As String = ""

    Public TheTextInEmailBody As Boolean = False

    '-----------FTP------------
    Public ftp_enabled As Boolean = False
    Public ftp_ServerAddress As String = ""
    Public ftp_Basefolder As String = ""

    Public ftp_username As String = ""
    Public ftp_userpass As String = ""
    Public ftp_OverwriteIfExists As Boolean = False
    Public ftp_NewVersionIfExists As Boolean = False
    Public ftp_UserEncrypted As String = ""
    Public ftp_filename As String = ""
    Public ftp_foldername As String = ""

    Public CloudDeleteFileAfterProcess As Boolean = False


    ''' <summary>
    ''' Three RegEx slots, each with a G-suffixed twin, all starting empty; the master switch above
    ''' them defaults to False.
    ''' </summary>
    Public DeletePagesWithSpecificText As Boolean = False
    Public DeletePagesWithSpecificTextRegEx1 As String = "" 'MainOCR
    Public DeletePagesWithSpecificTextRegEx2 As String = "" 'Translate
    Public DeletePagesWithSpecificTextRegEx3 As String = "" 'Metafield
    Public DeletePagesWithSpecificTextRegEx1G As String = "" 'MainOCR
    Public DeletePagesWithSpecificTextRegEx2G As String = "" 'Translate
    Public DeletePagesWithSpecificTextRegEx3G As String = "" 'Metafield
    Public BlankPageSplitting As Boolean = False


    Public PicFXEdgeEnhance As Boolean = False


    Public mrcCompression As Boolean = False


    Public LoggedInUserFromVar As String = ""


    Public GetAlsoBodyOfEmail As Boolean = False


    '-------------1Q---------------
    Public oneQ_active As Boolean = False
    Public oneQ_ProcessName As String = ""

    Public HelperBCConvert1bppTreshold As Integer = 100

    Public notificationErrorTo As String = ""

    Public EmailSaveAttachmentsInSeperateFolder As Boolean = False
    Public EmailSaveAttachmentsInSeperateFolderName As String = ""

    Public InputMoveFileAfterProcess As Boolean = False
    Public InputMoveFileAfterProcessName As String = ""

    Public FileFormatNotConvertableFolder As String = ""
    Public FileFormatNotConvertableEmail As String = ""
    Public FileFormatNotConvertableAlwaysMail As Boolean = False

    Public AttachMailbodyToFile As Boolean = False

    Public DeleteOrgFilepathAfterProcess As Boolean = False

    Public Zone7IsJobSplitter As Boolean = False
    Public ZE7IsJobSplitterValue As String = ""


    Public EmailImapMoveToFolder As String = ""


    Public JustMoveInputfileToOutputfolder As Boolean = False


    '-----------WebDav------------
    Public Webdav_enabled As Boolean = False
    Public Webdav_FileToUpload As String = ""
    Public Webdav_Url As String = ""
    Public Webdav_Port As String = ""

    Public Webdav_username As String = ""
    Public Webdav_password As String = ""

    ''' <summary>
    ''' Job-splitter pairs for zones 6 down to 1, each a Boolean switch with a ZE value string; zone
    ''' 7's pair is declared earlier, making seven pairs in all.
    ''' </summary>
    Public Zone6IsJobSplitter As Boolean = False
    Public ZE6IsJobSplitterValue As String = ""
    Public Zone5IsJobSplitter As Boolean = False
    Public ZE5IsJobSplitterValue As String = ""
    Public Zone4IsJobSplitter As Boolean = False
    Public ZE4IsJobSplitterValue As String = ""
    Public Zone3IsJobSplitter As Boolean = False
    Public ZE3IsJobSplitterValue As String = ""
    Public Zone2IsJobSplitter As Boolean = False
    Public ZE2IsJobSplitterValue As String = ""
    Public Zone1IsJobSplitter As Boolean = False
    Public ZE1IsJobSplitterValue As String = ""


    '-----------DataAppenderChT------------
    Public DAenabled As Boolean = False
    Public DAPathToDbFolder As String = ""
    Public DATags As String = ""
    ''' <summary>
    ''' Starts as Date.MinValue, the earliest representable Date, so comparing with Date.MinValue
    ''' tells whether any value has been assigned.
    ''' </summary>
    Public DAWv As Date = Date.MinValue

    Public ScaleImageEnabled As Boolean = False
    ''' <summary>
    ''' All scaling thresholds and targets start at 0.0F; the resolution defaults to 92, and the
    ''' interpolation name comes from StringDecoder.
    ''' </summary>
    Public ScaleImageWidthThreshold As Single = 0.0F
    Public ScaleImageHeightThreshold As Single = 0.0F

    Public ScaleImageWidthTarget As Single = 0.0F
    Public ScaleImageHeightTarget As Single = 0.0F

    Public ScaleImageInterpolation As String = StringDecoder.DecodeString("", 62575)
    Public ScaleImageResolution As Single = 92


    Public WriteXmlCopy As Boolean = False


    Public NoSecondMetafileIfScanToExistingPDF As Boolean = False

    Public TemplateManagerNutzen As Boolean = False
    Public TemplateManagerTemplateDB As String = ""
    Public TemplateManagerDoctypeDB As String = ""
    Public TemplateManagerImageDB As String = ""
    ''' <summary>
    ''' An Integer, so a fractional threshold such as 85.5 cannot be stored here.
    ''' </summary>
    Public TemplateManagerMinimumConfidence As Integer = 85
    Public TemplateManagerTrainingspfad As String = ""
    Public TemplateManagerEmail As String = ""

    Public PdfEncryptionEnabled As Boolean = False
    Public PdfEncryptionUserpass As String = ""
    Public PdfEncryptionOwnerPass As String = ""
    ''' <summary>
    ''' All eight permission flags default to True, so turning encryption on without clearing any of
    ''' them still grants every permission.
    ''' </summary>
    Public PdfEncryptionCanPrint As Boolean = True
    Public PdfEncryptionCanCopy As Boolean = True
    Public PdfEncryptionCanModify As Boolean = True
    Public PdfEncryptionCanAddNotes As Boolean = True
    Public PdfEncryptionCanFillFields As Boolean = True
    Public PdfEncryptionCanCopyAccess As Boolean = True
    Public PdfEncryptionCanAssemble As Boolean = True
    Public PdfEncryptionCanPrintFull As Boolean = True

    Public tifCompression As String = StringDecoder.DecodeString("", 61013)


    Public EmbeddFileInPdf As Boolean = False
    Public EmbeddFileExtension As String = StringDecoder.DecodeString("", 59811)
    Public EmbeddFileDeleteAfter As Boolean = False
    Public EmbeddFileEmbeddedFilename As String = ""


    Public ZUGFeRD As Boolean = False
    Public ZUGFeRD_Profil As String = StringDecoder.DecodeString("", 61597)


    Public AddMetafileToEmailAsAttachment As Boolean = False


    Public PdfAdvancedImageCompressionColorDetection As Boolean = True

    Public DataExchangerStr As String = ""

    Public MetaFileText As String = ""
    Public ESMFileText As String = ""

    Public TemplateManagerAltStringDB As String = ""


    Public LDAPField As String = ""

    Public HandwrittenOCR As Boolean = False


    Public ToccoUrl As String = ""
    Public ToccoUser As String = ""
    Public ToccoApiKey As String = ""
    Public ToccoXBusinessHeader As String = ""
    Public ToccoInfoMail As String = ""
    Public ToccoResourcePk As String = ""

    Public VitecUrl As String = ""
    Public VitecUser As String = ""
    Public VitecPassword As String = ""
    Public VitecAdvertise As Boolean = False
    Public VitecInfoMail As String = ""


    Public oneDriveClientID As String = ""
    Public oneDriveClientSecretValue As String = ""
    Public oneDriveMsGraph_json As String = ""
    Public oneDrivePath As String = ""


    Public eGeckoActive As Boolean = False
    Public eGeckoUri As String = ""
    Public eGeckoUsername As String = ""
    Public eGeckoPassword As String = ""
    Public eGeckoOrganisationunit As String = ""


    Public efaliaActive As Boolean = False
    Public efaliaApiUri As String = ""
    Public efaliaApiUser As String = ""
    Public efaliaApiPass As String = ""
    Public efaliaApiKey As String = ""
    Public efaliaApiBanetteId As String = ""
    Public efaliaApiGabaritId As String = ""


    '------------- ChatGPT / AI / Large Language Modell (LLM)
    Public chatGptPrompt As String = ""
    ''' <summary>
    ''' The temperature is held as a decoded string, not a number; the word limit next to it starts
    ''' at 0.
    ''' </summary>
    Public chatGptTemperature As String = StringDecoder.DecodeString("", 62932)
    Public chatGptWordLimit As Integer = 0
    Public chatGptKiModell As String = ""

    Public AiBatchEnabled As Boolean = False
    Public AiBatchSplitStoreFolder As String = ""
    Public AiBatchVariables As String = ""
    Public AiBatchAdditionalPromptInfo As String = ""

    Public AiSplitDocument As Boolean = False
    Public AiAnalyseImage As Boolean = False

    Public AiRecognizeDoctype As Boolean = False


    ''' <summary>
    ''' Built from the current user's application-data folder, which for a service depends on the
    ''' account the service runs under.
    ''' </summary>
    Public UserApplicationData As String = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & StringDecoder.DecodeString("", 58903)

    Public Programmkuerzel As String = StringDecoder.DecodeString("", 63161)
    Public DemozeitraumTage As Integer = 45
    Public Programmversion As String = StringDecoder.DecodeString("", 63224)

    Public IsEnterprise As Boolean = False

    ''' <summary>
    ''' Three separate Booleans, all False; this class does not stop more than one of them from
    ''' being True.
    ''' </summary>
    Public isAI100 As Boolean = False
    Public isAI1000 As Boolean = False
    Public isAI10000 As Boolean = False

    Public AbbyActivate As Boolean = False
    Public AbbyCurrentConsumption As Integer = 0
    Public AbbyMaxConsumption As Integer = 0


    Public IsDemomode As Boolean = False

    Public AllUpgradesIncluded As Boolean = False
    Public WatermarkAlwaysVisible As Boolean = False

    Public IPA_Microservice As String = StringDecoder.DecodeString("", 62581)

    ''' <summary>
    ''' Starts at 20. The flags below default to an online, non-offline-activated, non-cloud license
    ''' with an Internet connection assumed available.
    ''' </summary>
    Public DaysForOnlineCheck As Integer = 20
    Public LicenseIsOfflineActivated As Boolean = False
    Public IsCloudLicense As Boolean = False
    Public InternetConnectionAvailable As Boolean = True

End Class
