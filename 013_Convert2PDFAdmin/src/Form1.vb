Imports System.IO
Imports System.Net.Mail
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports iniFileClass
Imports zalratec
Imports ipa_api.sellenex.ipadbconnect.config
Imports ipa_api.sellenex.ipadbconnect.jsonHelper
Imports ipa_api.sellenex.ipadbconnect.functions
Imports LicenseSpring
Imports System.ComponentModel
Imports ipa_api.sellenex.ipadbconnect.general
Imports Microsoft.Identity.Client
Imports System.Net.Http
Imports System.ServiceProcess.ServiceController
Imports System.Globalization
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.CompilerServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '------------------------------------------
    '******* DB-AREA

    ''' <summary>
    ''' The As String clause applies to both names in the list, so username and password are both
    ''' String and both Nothing until assigned. Being Dim, they are private and separate from the
    ''' Public tmpUsername and tmpPassword below.
    ''' </summary>
    Dim username, password As String
    ''' <summary>
    ''' These are Public fields, not properties. Any code holding a Form1 reference can read or
    ''' overwrite them directly, with no validation and no change notification, so the last writer
    ''' wins.
    ''' </summary>
    Public tmpUsername As String
    Public tmpPassword As String
    Public tmpCloudserver As String

    ''' <summary>
    ''' An MSAL AuthenticationResult is a snapshot. Its AccessToken stops working after ExpiresOn
    ''' and the object never refreshes itself, so a result kept in this field must be replaced by a
    ''' new acquisition, for example AcquireTokenSilent on the client application, once it expires.
    ''' </summary>
    Dim authResult As Microsoft.Identity.Client.AuthenticationResult

    ''' <summary>
    ''' RootFolder and SelectedFolder are independent strings, and nothing here keeps SelectedFolder
    ''' under RootFolder. A bare StartsWith test would accept "C:\ScanX" as lying under "C:\Scan"
    ''' unless the root is compared with a trailing separator.
    ''' </summary>
    Public RootFolder As String
    ''' <summary>
    ''' A Date defaults to DateTime.MinValue, so an end date that was never set compares earlier
    ''' than any real date. A test such as licenseEndDate &lt; Now is therefore True until the field
    ''' is assigned.
    ''' </summary>
    Public licenseEndDate As Date

    '*** Anzeigesprache


    Public strFileToEncrypt As String
    Public strFileToDecrypt As String
    Public strOutputEncrypt As String
    Public strOutputDecrypt As String
    ''' <summary>
    ''' A FileStream owns an operating-system file handle until Close or Dispose. Kept in Public
    ''' fields, these streams are not tied to a Using block, so whoever opens one must also close
    ''' it. A stream created with New FileStream(path, FileMode.Create) uses FileShare.Read, so
    ''' other writers are blocked until it is disposed.
    ''' </summary>
    Public fsInput As FileStream
    Public fsOutput As FileStream

    'BlankPageSettings

    Public FixedPageSplittingValue As Integer


    Public PrintFromPage As Single
    Public PrintToPage As Single

    ''' <summary>
    ''' Seven regex slots are spread over three parallel field sets (flag, pattern and group),
    ''' matched by their number suffix: Regex1 pairs with Regex1Pattern and Regex1Group.
    ''' </summary>
    Public Regex1 As Boolean
    Public Regex2 As Boolean
    Public Regex3 As Boolean
    Public Regex4 As Boolean
    Public Regex5 As Boolean
    Public Regex6 As Boolean
    Public Regex7 As Boolean
    ''' <summary>
    ''' Patterns are stored without checking. Constructing a Regex from text such as "(" throws
    ''' ArgumentException, so an invalid pattern only surfaces when it is compiled.
    ''' </summary>
    Public Regex1Pattern As String
    Public Regex2Pattern As String
    Public Regex3Pattern As String
    Public Regex4Pattern As String
    Public Regex5Pattern As String
    Public Regex6Pattern As String
    Public Regex7Pattern As String

    ''' <summary>
    ''' A String group can hold a number or a name. GroupCollection accepts the string form of a
    ''' group's number, so Groups("1") and Groups(1) return the same group.
    ''' </summary>
    Public Regex1Group As String
    Public Regex2Group As String
    Public Regex3Group As String
    Public Regex4Group As String
    Public Regex5Group As String
    Public Regex6Group As String
    Public Regex7Group As String

    Public upfrontToPDF As Boolean


    Public _ssl As Boolean
    Public _deletemail As Boolean

    Public pageNumberingPre As String
    Public pageNumberingPost As String
    Public pageNumberingSize As Integer
    Public pageNumberingDistanceLeft As Integer
    Public pageNumberingDistanceBottom As Integer

    Public ImageStampFile As String
    Public ImageStampFaktor As Single
    Public ImageStampDistanceLeft As Integer
    Public ImageStampDistanceBottom As Integer

    Public ReadASCII As Boolean

    ''' <summary>
    ''' Thread limits are typed Single. A whole count like 4 is exact, but 2.5 can also be stored,
    ''' and the implicit conversion to Integer rounds it half-to-even, giving 2.
    ''' </summary>
    Public MaxThreadsToUse As Single
    Public ThreadingForMorePages As Single

    ''' <summary>
    ''' An Integer threshold, capped by its type at 2,147,483,647. Negative values are representable
    ''' and are not rejected here.
    ''' </summary>
    Public EmailAttachmentMinimumSize As Integer

    '---- OCR-ZONEN

    '---- FAX

    '---- Template Management

    '--- OCR Korrekturzeichen

    '---- ESM 

    '---- PICTURE ENHANCEMENT
    ''' <summary>
    ''' Integer threshold that defaults to 0 until set.
    ''' </summary>
    Public PicBitonalTreshhold As Integer


    'ReadString Settings

    'Google Drive

    'Sharepoint

    'Dropbox

    'Ftp

    'General


    'Delete Pages with specific text regex


    'OneQ File Pickup

    'Datei Agent
    Dim DAWv As Date

    ''' <summary>
    ''' ToccoResourcePk is an Integer that defaults to 0, so an unset key and a key of 0 look the
    ''' same.
    ''' </summary>
    Dim ToccoStoreInTocco As Boolean
    Dim ToccoResourcePk As Integer

    Dim VitecStoreInVitec As Boolean

    Dim efaliaStoreInEfalia As Boolean

    ''' <summary>
    ''' LicenseSpring configuration and license references, both Nothing until created. MyLicense is
    ''' Public, so any holder of a Form1 reference can replace it.
    ''' </summary>
    Dim configuration As LicenseSpring.Configuration
    Public MyLicense As LicenseSpring.License


    ''' <summary>
    ''' Private IContainer reference that stays Nothing until a container is assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class
