Namespace Global.ipa_api.sellenex.ipadbconnect.objects
''' <summary>
''' Holds the settings of one processing job as plain values. Every member is a private field behind
''' a public property whose Get returns the field and whose Set stores the value unchanged. Nothing
''' here validates, parses, trims, raises change events or locks, so any range or format rule is up
''' to the code that reads the settings. A new instance starts from the field initializers. Text,
''' Integer and Single are mixed for values that look numeric, so each reader converts the value
''' itself.
''' </summary>
Public Class C2PDF_Konfig_AltObject

    ''' <summary>
    ''' Empty, yet VB still runs every field initializer below when New is called, ahead of this
    ''' body. That is how the defaults get onto a fresh instance. Deleting it changes nothing,
    ''' because the compiler then supplies an equal parameterless constructor. Adding a constructor
    ''' with parameters would remove that implicit one, and any code creating the object with a bare
    ''' New would stop compiling.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Has no initializer, so it holds 0 until assigned. No member of this class ever sets it, so
    ''' any other value has to come from outside code.
    ''' </summary>
    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    ''' <summary>
    ''' The class doesn't fix the unit of 50, and the setter accepts any Integer, including 0 and
    ''' negatives. If the value ever reaches Thread.Sleep, -1 means wait forever and anything below
    ''' -1 throws ArgumentOutOfRangeException.
    ''' </summary>
    Private _Sleeptime As Integer = 50
    Public Property Sleeptime() As Integer
        Get
            Return _Sleeptime
        End Get
        Set(value As Integer)
            _Sleeptime = value
        End Set
    End Property

    Private _IgnorePDFfinishedFlag As Boolean = False
    Public Property IgnorePDFfinishedFlag() As Boolean
        Get
            Return _IgnorePDFfinishedFlag
        End Get
        Set(value As Boolean)
            _IgnorePDFfinishedFlag = value
        End Set
    End Property

    ''' <summary>
    ''' The property name is public surface. Code and stored field mappings that refer to it by name
    ''' need this exact spelling, including the single t, because VB names ignore case but not
    ''' letters.
    ''' </summary>
    Private _NumbersFormater As Boolean = True
    Public Property NumbersFormater() As Boolean
        Get
            Return _NumbersFormater
        End Get
        Set(value As Boolean)
            _NumbersFormater = value
        End Set
    End Property

    ''' <summary>
    ''' With no initializer this is Nothing, not an empty string. In VB, FolderToWatch = "" is True
    ''' for Nothing because string comparison treats Nothing as empty. FolderToWatch.Length throws
    ''' NullReferenceException, Path.Combine(FolderToWatch, "a") throws ArgumentNullException, and
    ''' Directory.Exists(FolderToWatch) returns False. The same applies to every String field below
    ''' that has no initializer.
    ''' </summary>
    Private _FolderToWatch As String
    Public Property FolderToWatch() As String
        Get
            Return _FolderToWatch
        End Get
        Set(value As String)
            _FolderToWatch = value
        End Set
    End Property

    ''' <summary>
    ''' "normal" is also the default of BarcodereadSensitivity, but the two fields are independent,
    ''' so changing one literal leaves the other alone. With the default Option Compare Binary,
    ''' loglevel = "Normal" is False against this default, because VB string equality is
    ''' case-sensitive there.
    ''' </summary>
    Private _loglevel As String = "normal"
    Public Property loglevel() As String
        Get
            Return _loglevel
        End Get
        Set(value As String)
            _loglevel = value
        End Set
    End Property

    ''' <summary>
    ''' This filter, FilterFilename and FilterPath all start as Nothing. If any of them is used as a
    ''' Regex pattern while unset, New Regex(Nothing) throws ArgumentNullException. An empty pattern
    ''' "" matches every input, so Regex.IsMatch("scan.pdf", "") is True.
    ''' </summary>
    Private _fileFilterOCR As String
    Public Property fileFilterOCR() As String
        Get
            Return _fileFilterOCR
        End Get
        Set(value As String)
            _fileFilterOCR = value
        End Set
    End Property

    Private _FilterFilename As String
    Public Property FilterFilename() As String
        Get
            Return _FilterFilename
        End Get
        Set(value As String)
            _FilterFilename = value
        End Set
    End Property

    Private _FilterPath As String
    Public Property FilterPath() As String
        Get
            Return _FilterPath
        End Get
        Set(value As String)
            _FilterPath = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as True. An instance built with New and filled only partly keeps this flag set, so
    ''' source deletion stays on unless the loading code assigns False explicitly. Leaving the value
    ''' out has the opposite effect of an explicit False.
    ''' </summary>
    Private _DeleteSource As Boolean = True
    Public Property DeleteSource() As Boolean
        Get
            Return _DeleteSource
        End Get
        Set(value As Boolean)
            _DeleteSource = value
        End Set
    End Property

    ''' <summary>
    ''' "deu" is repeated as a separate literal in each of the seven OCRZone*Language initializers.
    ''' Changing this default doesn't change the zone defaults, and the zone defaults don't follow
    ''' later assignments to this property.
    ''' </summary>
    Private _ocrlanguage As String = "deu"
    Public Property ocrlanguage() As String
        Get
            Return _ocrlanguage
        End Get
        Set(value As String)
            _ocrlanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as True. As with the other True-initialized flags, a setting that is never loaded or
    ''' assigned keeps this value rather than False.
    ''' </summary>
    Private _subfolders As Boolean = True
    Public Property subfolders() As Boolean
        Get
            Return _subfolders
        End Get
        Set(value As Boolean)
            _subfolders = value
        End Set
    End Property

    Private _PackPDF As Boolean = False
    Public Property PackPDF() As Boolean
        Get
            Return _PackPDF
        End Get
        Set(value As Boolean)
            _PackPDF = value
        End Set
    End Property

    ''' <summary>
    ''' This flag and CONVERT_8BPP are independent Booleans. Nothing here stops both from being True
    ''' at once, so whichever code reads them decides the precedence.
    ''' </summary>
    Private _CONVERT_1BPP As Boolean = False
    Public Property CONVERT_1BPP() As Boolean
        Get
            Return _CONVERT_1BPP
        End Get
        Set(value As Boolean)
            _CONVERT_1BPP = value
        End Set
    End Property

    Private _CONVERT_8BPP As Boolean = False
    Public Property CONVERT_8BPP() As Boolean
        Get
            Return _CONVERT_8BPP
        End Get
        Set(value As Boolean)
            _CONVERT_8BPP = value
        End Set
    End Property

    ''' <summary>
    ''' A Single of 1, so fractional factors such as 0.5 or 1.25 can be stored. A Single holds about
    ''' seven significant digits: 0.1 is stored as 0.100000001490116 when widened to Double, so an
    ''' equality test against a Double literal 0.1 is False.
    ''' </summary>
    Private _SCALE_FACTOR As Single = 1
    Public Property SCALE_FACTOR() As Single
        Get
            Return _SCALE_FACTOR
        End Get
        Set(value As Single)
            _SCALE_FACTOR = value
        End Set
    End Property

    ''' <summary>
    ''' The colour and gray qualities are separate fields that both start at 60. The setter takes
    ''' any Integer without clamping, so 0, negative numbers and very large values are stored as
    ''' given.
    ''' </summary>
    Private _JPEG_QUALITY_COLOUR As Integer = 60
    Public Property JPEG_QUALITY_COLOUR() As Integer
        Get
            Return _JPEG_QUALITY_COLOUR
        End Get
        Set(value As Integer)
            _JPEG_QUALITY_COLOUR = value
        End Set
    End Property

    Private _JPEG_QUALITY_GRAY As Integer = 60
    Public Property JPEG_QUALITY_GRAY() As Integer
        Get
            Return _JPEG_QUALITY_GRAY
        End Get
        Set(value As Integer)
            _JPEG_QUALITY_GRAY = value
        End Set
    End Property

    ''' <summary>
    ''' This flag works apart from PDF_A_Standard, which is a separate String with no default.
    ''' Setting MakePDFA leaves the standard as Nothing unless it is assigned too.
    ''' </summary>
    Private _MakePDFA As Boolean = False
    Public Property MakePDFA() As Boolean
        Get
            Return _MakePDFA
        End Get
        Set(value As Boolean)
            _MakePDFA = value
        End Set
    End Property

    Private _AutoRotate As Boolean = False
    Public Property AutoRotate() As Boolean
        Get
            Return _AutoRotate
        End Get
        Set(value As Boolean)
            _AutoRotate = value
        End Set
    End Property

    ''' <summary>
    ''' The on/off flag and the degree value are kept apart. pdfRotationDegree starts at "0" while
    ''' this flag starts at False, so enabling rotation without setting the degree leaves the text
    ''' "0" in place.
    ''' </summary>
    Private _pdfRotation As Boolean = False
    Public Property pdfRotation() As Boolean
        Get
            Return _pdfRotation
        End Get
        Set(value As Boolean)
            _pdfRotation = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, so readers convert it. CInt("90") gives 90, CInt("") throws
    ''' InvalidCastException, and CInt("abc") throws InvalidCastException too. Nothing here
    ''' restricts the value to multiples of 90.
    ''' </summary>
    Private _pdfRotationDegree As String = "0"
    Public Property pdfRotationDegree() As String
        Get
            Return _pdfRotationDegree
        End Get
        Set(value As String)
            _pdfRotationDegree = value
        End Set
    End Property

    ''' <summary>
    ''' Starts the stamp text-field group, which runs through AddTextfieldEveryPage: name, text,
    ''' font size, three colours, two distances, width and height. Only TextfieldText has no
    ''' initializer, so enabling the field without text leaves it Nothing while every other setting
    ''' has a value.
    ''' </summary>
    Private _AddTextfield As Boolean = False
    Public Property AddTextfield() As Boolean
        Get
            Return _AddTextfield
        End Get
        Set(value As Boolean)
            _AddTextfield = value
        End Set
    End Property

    ''' <summary>
    ''' The default is a fixed literal. Renaming or translating it changes the value a fresh
    ''' instance carries, but not values already assigned from stored settings.
    ''' </summary>
    Private _TextFieldName As String = "Convert2PDF Stamp"
    Public Property TextFieldName() As String
        Get
            Return _TextFieldName
        End Get
        Set(value As String)
            _TextFieldName = value
        End Set
    End Property

    Private _TextfieldText As String
    Public Property TextfieldText() As String
        Get
            Return _TextfieldText
        End Get
        Set(value As String)
            _TextfieldText = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer, so fractional point sizes such as 8.5 can't be stored. Assigning 8.5 under
    ''' Option Strict Off rounds to 8, because VB uses banker's rounding: 8.5 goes to the even 8 and
    ''' 9.5 to 10.
    ''' </summary>
    Private _Fontsize As Integer = 8
    Public Property Fontsize() As Integer
        Get
            Return _Fontsize
        End Get
        Set(value As Integer)
            _Fontsize = value
        End Set
    End Property

    ''' <summary>
    ''' Colours are text of three comma-separated numbers, not a Color value. "255,0,0".Split(","c)
    ''' gives three parts, but a value typed with semicolons, such as "255;0;0", splits into a
    ''' single part. Nothing here checks the count or the range of the parts.
    ''' </summary>
    Private _Fontcolor As String = "255,0,0"
    Public Property Fontcolor() As String
        Get
            Return _Fontcolor
        End Get
        Set(value As String)
            _Fontcolor = value
        End Set
    End Property

    ''' <summary>
    ''' The border default has three parts equal to 255 and the background default has three zeros.
    ''' Like the font colour, both are plain text that readers split and convert.
    ''' </summary>
    Private _Bordercolor As String = "255,255,255"
    Public Property Bordercolor() As String
        Get
            Return _Bordercolor
        End Get
        Set(value As String)
            _Bordercolor = value
        End Set
    End Property

    Private _Backgroundcolor As String = "0,0,0"
    Public Property Backgroundcolor() As String
        Get
            Return _Backgroundcolor
        End Get
        Set(value As String)
            _Backgroundcolor = value
        End Set
    End Property

    ''' <summary>
    ''' Both stamp distances are Integers named in MM, so half-millimetre steps can't be stored.
    ''' Assigning 2.5 under Option Strict Off gives 2 by banker's rounding, and 3.5 gives 4.
    ''' </summary>
    Private _DistanceFromBottomLeftMM As Integer = 5
    Public Property DistanceFromBottomLeftMM() As Integer
        Get
            Return _DistanceFromBottomLeftMM
        End Get
        Set(value As Integer)
            _DistanceFromBottomLeftMM = value
        End Set
    End Property

    Private _DistanceFromBottomTopMM As Integer = 5
    Public Property DistanceFromBottomTopMM() As Integer
        Get
            Return _DistanceFromBottomTopMM
        End Get
        Set(value As Integer)
            _DistanceFromBottomTopMM = value
        End Set
    End Property

    ''' <summary>
    ''' Width and height start at 50 and 20. The setters accept 0 and negatives, so a zero-sized or
    ''' inverted field can be stored.
    ''' </summary>
    Private _TextFieldWidth As Integer = 50
    Public Property TextFieldWidth() As Integer
        Get
            Return _TextFieldWidth
        End Get
        Set(value As Integer)
            _TextFieldWidth = value
        End Set
    End Property

    Private _TextFieldHigh As Integer = 20
    Public Property TextFieldHigh() As Integer
        Get
            Return _TextFieldHigh
        End Get
        Set(value As Integer)
            _TextFieldHigh = value
        End Set
    End Property

    ''' <summary>
    ''' With the default False, the stamp settings describe one placement. This flag alone turns
    ''' them into a per-page setting, and no other stamp field changes with it.
    ''' </summary>
    Private _AddTextfieldEveryPage As Boolean = False
    Public Property AddTextfieldEveryPage() As Boolean
        Get
            Return _AddTextfieldEveryPage
        End Get
        Set(value As Boolean)
            _AddTextfieldEveryPage = value
        End Set
    End Property

    ''' <summary>
    ''' Starts the circle-mark group. CircleFill is True, so turning on AddCircle without touching
    ''' the other fields gives a filled circle with the default line colour, radius and position.
    ''' </summary>
    Private _AddCircle As Boolean = False
    Public Property AddCircle() As Boolean
        Get
            Return _AddCircle
        End Get
        Set(value As Boolean)
            _AddCircle = value
        End Set
    End Property

    Private _CircleFill As Boolean = True
    Public Property CircleFill() As Boolean
        Get
            Return _CircleFill
        End Get
        Set(value As Boolean)
            _CircleFill = value
        End Set
    End Property

    ''' <summary>
    ''' Same default text as Fontcolor but a separate literal, so the two colours drift apart once
    ''' either default or either assignment changes.
    ''' </summary>
    Private _CircleLinecolor As String = "255,0,0"
    Public Property CircleLinecolor() As String
        Get
            Return _CircleLinecolor
        End Get
        Set(value As String)
            _CircleLinecolor = value
        End Set
    End Property

    Private _CircleFromLeftMM As Integer = 5
    Public Property CircleFromLeftMM() As Integer
        Get
            Return _CircleFromLeftMM
        End Get
        Set(value As Integer)
            _CircleFromLeftMM = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 290 while CircleFromLeftMM starts at 5. The two offsets are measured from
    ''' different edges, as their names show, so changing only one moves the mark along one axis.
    ''' </summary>
    Private _CircleFromBottomMM As Integer = 290
    Public Property CircleFromBottomMM() As Integer
        Get
            Return _CircleFromBottomMM
        End Get
        Set(value As Integer)
            _CircleFromBottomMM = value
        End Set
    End Property

    Private _CircleRadius As Integer = 5
    Public Property CircleRadius() As Integer
        Get
            Return _CircleRadius
        End Get
        Set(value As Integer)
            _CircleRadius = value
        End Set
    End Property

    ''' <summary>
    ''' Starts the first of seven identical BC slots, numbered 1 to 7. Each slot has an on flag, a
    ''' typ string, a filter string and a Hold flag that starts True. Each slot also has an
    ''' IsJobSplitter flag and value near the end of the class. Adding or removing a slot means
    ''' editing both places, or the numbering falls out of step.
    ''' </summary>
    Private _BC1 As Boolean = False
    Public Property BC1() As Boolean
        Get
            Return _BC1
        End Get
        Set(value As Boolean)
            _BC1 = value
        End Set
    End Property

    ''' <summary>
    ''' Typ and filter start as Nothing in every slot. Enabling a slot by its flag alone leaves both
    ''' unset, so any reader has to handle Nothing here.
    ''' </summary>
    Private _BC1typ As String
    Public Property BC1typ() As String
        Get
            Return _BC1typ
        End Get
        Set(value As String)
            _BC1typ = value
        End Set
    End Property

    Private _BC1filter As String
    Public Property BC1filter() As String
        Get
            Return _BC1filter
        End Get
        Set(value As String)
            _BC1filter = value
        End Set
    End Property

    ''' <summary>
    ''' Hold starts True in all seven slots, unlike the slot flags, which start False. A slot that
    ''' is switched on without an explicit Hold value therefore carries True.
    ''' </summary>
    Private _BC1Hold As Boolean = True
    Public Property BC1Hold() As Boolean
        Get
            Return _BC1Hold
        End Get
        Set(value As Boolean)
            _BC1Hold = value
        End Set
    End Property

    ''' <summary>
    ''' Second BC slot, the same shape as the first, with its own independent fields. Nothing ties
    ''' its values to slot 1.
    ''' </summary>
    Private _BC2 As Boolean = False
    Public Property BC2() As Boolean
        Get
            Return _BC2
        End Get
        Set(value As Boolean)
            _BC2 = value
        End Set
    End Property

    Private _BC2typ As String
    Public Property BC2typ() As String
        Get
            Return _BC2typ
        End Get
        Set(value As String)
            _BC2typ = value
        End Set
    End Property

    Private _BC2filter As String
    Public Property BC2filter() As String
        Get
            Return _BC2filter
        End Get
        Set(value As String)
            _BC2filter = value
        End Set
    End Property

    Private _BC2Hold As Boolean = True
    Public Property BC2Hold() As Boolean
        Get
            Return _BC2Hold
        End Get
        Set(value As Boolean)
            _BC2Hold = value
        End Set
    End Property

    ''' <summary>
    ''' Third slot. Its fields are copies of slot 1 in structure only and share no state.
    ''' </summary>
    Private _BC3 As Boolean = False
    Public Property BC3() As Boolean
        Get
            Return _BC3
        End Get
        Set(value As Boolean)
            _BC3 = value
        End Set
    End Property

    Private _BC3typ As String
    Public Property BC3typ() As String
        Get
            Return _BC3typ
        End Get
        Set(value As String)
            _BC3typ = value
        End Set
    End Property

    Private _BC3filter As String
    Public Property BC3filter() As String
        Get
            Return _BC3filter
        End Get
        Set(value As String)
            _BC3filter = value
        End Set
    End Property

    Private _BC3Hold As Boolean = True
    Public Property BC3Hold() As Boolean
        Get
            Return _BC3Hold
        End Get
        Set(value As Boolean)
            _BC3Hold = value
        End Set
    End Property

    ''' <summary>
    ''' Fourth slot. Hold again starts True, typ and filter start as Nothing.
    ''' </summary>
    Private _BC4 As Boolean = False
    Public Property BC4() As Boolean
        Get
            Return _BC4
        End Get
        Set(value As Boolean)
            _BC4 = value
        End Set
    End Property

    Private _BC4typ As String
    Public Property BC4typ() As String
        Get
            Return _BC4typ
        End Get
        Set(value As String)
            _BC4typ = value
        End Set
    End Property

    Private _BC4filter As String
    Public Property BC4filter() As String
        Get
            Return _BC4filter
        End Get
        Set(value As String)
            _BC4filter = value
        End Set
    End Property

    Private _BC4Hold As Boolean = True
    Public Property BC4Hold() As Boolean
        Get
            Return _BC4Hold
        End Get
        Set(value As Boolean)
            _BC4Hold = value
        End Set
    End Property

    ''' <summary>
    ''' Fifth slot. The fields follow the same pattern, so a change to one slot's defaults has to be
    ''' repeated by hand in the others to keep them alike.
    ''' </summary>
    Private _BC5 As Boolean = False
    Public Property BC5() As Boolean
        Get
            Return _BC5
        End Get
        Set(value As Boolean)
            _BC5 = value
        End Set
    End Property

    Private _BC5typ As String
    Public Property BC5typ() As String
        Get
            Return _BC5typ
        End Get
        Set(value As String)
            _BC5typ = value
        End Set
    End Property

    Private _BC5filter As String
    Public Property BC5filter() As String
        Get
            Return _BC5filter
        End Get
        Set(value As String)
            _BC5filter = value
        End Set
    End Property

    Private _BC5Hold As Boolean = True
    Public Property BC5Hold() As Boolean
        Get
            Return _BC5Hold
        End Get
        Set(value As Boolean)
            _BC5Hold = value
        End Set
    End Property

    ''' <summary>
    ''' Sixth slot, structured like the rest.
    ''' </summary>
    Private _BC6 As Boolean = False
    Public Property BC6() As Boolean
        Get
            Return _BC6
        End Get
        Set(value As Boolean)
            _BC6 = value
        End Set
    End Property

    Private _BC6typ As String
    Public Property BC6typ() As String
        Get
            Return _BC6typ
        End Get
        Set(value As String)
            _BC6typ = value
        End Set
    End Property

    Private _BC6filter As String
    Public Property BC6filter() As String
        Get
            Return _BC6filter
        End Get
        Set(value As String)
            _BC6filter = value
        End Set
    End Property

    Private _BC6Hold As Boolean = True
    Public Property BC6Hold() As Boolean
        Get
            Return _BC6Hold
        End Get
        Set(value As Boolean)
            _BC6Hold = value
        End Set
    End Property

    ''' <summary>
    ''' Seventh slot. Its IsJobSplitter pair sits apart from those of slots 1 to 6 and, unlike them,
    ''' has an explicit False initializer. An explicit False and no initializer give the same
    ''' starting value.
    ''' </summary>
    Private _BC7 As Boolean = False
    Public Property BC7() As Boolean
        Get
            Return _BC7
        End Get
        Set(value As Boolean)
            _BC7 = value
        End Set
    End Property

    Private _BC7typ As String
    Public Property BC7typ() As String
        Get
            Return _BC7typ
        End Get
        Set(value As String)
            _BC7typ = value
        End Set
    End Property

    Private _BC7filter As String
    Public Property BC7filter() As String
        Get
            Return _BC7filter
        End Get
        Set(value As String)
            _BC7filter = value
        End Set
    End Property

    Private _BC7Hold As Boolean = True
    Public Property BC7Hold() As Boolean
        Get
            Return _BC7Hold
        End Get
        Set(value As Boolean)
            _BC7Hold = value
        End Set
    End Property

    ''' <summary>
    ''' A single flag for all seven slots, not one per slot.
    ''' </summary>
    Private _BCOrdering As Boolean = False
    Public Property BCOrdering() As Boolean
        Get
            Return _BCOrdering
        End Get
        Set(value As Boolean)
            _BCOrdering = value
        End Set
    End Property

    ''' <summary>
    ''' Splitting on a value is separate from the seven slots. It has its own flag, value text, type
    ''' string and a flag for dropping the separating page.
    ''' </summary>
    Private _BarcodeSplitting As Boolean = False
    Public Property BarcodeSplitting() As Boolean
        Get
            Return _BarcodeSplitting
        End Get
        Set(value As Boolean)
            _BarcodeSplitting = value
        End Set
    End Property

    ''' <summary>
    ''' The default is a literal text. Under the default Option Compare Binary an equality test with
    ''' = is case-sensitive, so a read value differing only in letter case is not equal to it.
    ''' </summary>
    Private _BarcodeValue As String = "##split##"
    Public Property BarcodeValue() As String
        Get
            Return _BarcodeValue
        End Get
        Set(value As String)
            _BarcodeValue = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing even though BarcodeValue has a default. Enabling splitting without
    ''' assigning a type leaves the type unset.
    ''' </summary>
    Private _BarcodetypForSplitting As String
    Public Property BarcodetypForSplitting() As String
        Get
            Return _BarcodetypForSplitting
        End Get
        Set(value As String)
            _BarcodetypForSplitting = value
        End Set
    End Property

    Private _DeleteBarcodePage As Boolean = False
    Public Property DeleteBarcodePage() As Boolean
        Get
            Return _DeleteBarcodePage
        End Get
        Set(value As Boolean)
            _DeleteBarcodePage = value
        End Set
    End Property

    Private _BarcodereadSensitivity As String = "normal"
    Public Property BarcodereadSensitivity() As String
        Get
            Return _BarcodereadSensitivity
        End Get
        Set(value As String)
            _BarcodereadSensitivity = value
        End Set
    End Property

    ''' <summary>
    ''' OverwriteExisting starts True and the next three placement flags start False. None of the
    ''' four excludes the others here, so several can be True together, and the reading code decides
    ''' which wins.
    ''' </summary>
    Private _OverwriteExisting As Boolean = True
    Public Property OverwriteExisting() As Boolean
        Get
            Return _OverwriteExisting
        End Get
        Set(value As Boolean)
            _OverwriteExisting = value
        End Set
    End Property

    Private _CreateNewFile As Boolean = False
    Public Property CreateNewFile() As Boolean
        Get
            Return _CreateNewFile
        End Get
        Set(value As Boolean)
            _CreateNewFile = value
        End Set
    End Property

    Private _InsertBeforeFirst As Boolean = False
    Public Property InsertBeforeFirst() As Boolean
        Get
            Return _InsertBeforeFirst
        End Get
        Set(value As Boolean)
            _InsertBeforeFirst = value
        End Set
    End Property

    Private _InsertAfterLast As Boolean = False
    Public Property InsertAfterLast() As Boolean
        Get
            Return _InsertAfterLast
        End Get
        Set(value As Boolean)
            _InsertAfterLast = value
        End Set
    End Property

    ''' <summary>
    ''' Both the final path and the file name start as Nothing. Path.Combine(FinalStorePath,
    ''' FinalFileName) throws ArgumentNullException until both are assigned.
    ''' </summary>
    Private _FinalStorePath As String
    Public Property FinalStorePath() As String
        Get
            Return _FinalStorePath
        End Get
        Set(value As String)
            _FinalStorePath = value
        End Set
    End Property

    Private _FinalFileName As String
    Public Property FinalFileName() As String
        Get
            Return _FinalFileName
        End Get
        Set(value As String)
            _FinalFileName = value
        End Set
    End Property

    ''' <summary>
    ''' The metadata-file group has its own text, extension and path, and a separate ANSI flag and
    ''' an attach-to-PDF flag further down. Nothing here keeps them consistent with one another.
    ''' </summary>
    Private _CreateMetafile As Boolean = False
    Public Property CreateMetafile() As Boolean
        Get
            Return _CreateMetafile
        End Get
        Set(value As Boolean)
            _CreateMetafile = value
        End Set
    End Property

    Private _MetafileText As String
    Public Property MetafileText() As String
        Get
            Return _MetafileText
        End Get
        Set(value As String)
            _MetafileText = value
        End Set
    End Property

    ''' <summary>
    ''' The default keeps the leading dot. Joining "scan001" &amp; ".txt" gives "scan001.txt", while
    ''' a value stored without the dot, such as "txt", gives "scan001txt". Path.ChangeExtension
    ''' accepts either form.
    ''' </summary>
    Private _MetafileExtension As String = ".txt"
    Public Property MetafileExtension() As String
        Get
            Return _MetafileExtension
        End Get
        Set(value As String)
            _MetafileExtension = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until set. Directory.Exists(Nothing) returns False and Path.Combine throws
    ''' ArgumentNullException, so an unset store path fails differently depending on how it is used.
    ''' </summary>
    Private _MetafileStorepath As String
    Public Property MetafileStorepath() As String
        Get
            Return _MetafileStorepath
        End Get
        Set(value As String)
            _MetafileStorepath = value
        End Set
    End Property

    Private _PageCountFinalPDF As Boolean = False
    Public Property PageCountFinalPDF() As Boolean
        Get
            Return _PageCountFinalPDF
        End Get
        Set(value As Boolean)
            _PageCountFinalPDF = value
        End Set
    End Property

    Private _DeleteBlankPages As Boolean = False
    Public Property DeleteBlankPages() As Boolean
        Get
            Return _DeleteBlankPages
        End Get
        Set(value As Boolean)
            _DeleteBlankPages = value
        End Set
    End Property

    ''' <summary>
    ''' A Single of 99, while TemplateManagerMinimumConfidence is an Integer of 85. Only this one
    ''' can hold fractions such as 99.5. Converting 99.5 with CInt gives 100, and 98.5 gives 98, by
    ''' banker's rounding.
    ''' </summary>
    Private _BlankPageConfidence As Single = 99
    Public Property BlankPageConfidence() As Single
        Get
            Return _BlankPageConfidence
        End Get
        Set(value As Single)
            _BlankPageConfidence = value
        End Set
    End Property

    ''' <summary>
    ''' A separate switch from DeleteBlankPages. Setting one doesn't set the other.
    ''' </summary>
    Private _DeleteEmptyPageIf1Page As Boolean = False
    Public Property DeleteEmptyPageIf1Page() As Boolean
        Get
            Return _DeleteEmptyPageIf1Page
        End Get
        Set(value As Boolean)
            _DeleteEmptyPageIf1Page = value
        End Set
    End Property

    Private _ConvertToBW As Boolean = False
    Public Property ConvertToBW() As Boolean
        Get
            Return _ConvertToBW
        End Get
        Set(value As Boolean)
            _ConvertToBW = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned. Because it is free text, an equality test in the reading code
    ''' depends on exact spelling and, under Option Compare Binary, on letter case.
    ''' </summary>
    Private _OutputFormat As String
    Public Property OutputFormat() As String
        Get
            Return _OutputFormat
        End Get
        Set(value As String)
            _OutputFormat = value
        End Set
    End Property

    ''' <summary>
    ''' The count starts at 0 while the flag starts False. Turning on the flag without a count
    ''' leaves 0, and an Integer division such as 10 \ FixedPageSplittingValue throws
    ''' DivideByZeroException while the value is 0.
    ''' </summary>
    Private _FixedPageSplitting As Boolean = False
    Public Property FixedPageSplitting() As Boolean
        Get
            Return _FixedPageSplitting
        End Get
        Set(value As Boolean)
            _FixedPageSplitting = value
        End Set
    End Property

    Private _FixedPageSplittingValue As Integer
    Public Property FixedPageSplittingValue() As Integer
        Get
            Return _FixedPageSplittingValue
        End Get
        Set(value As Integer)
            _FixedPageSplittingValue = value
        End Set
    End Property

    Private _ReadXST As Boolean = False
    Public Property ReadXST() As Boolean
        Get
            Return _ReadXST
        End Get
        Set(value As Boolean)
            _ReadXST = value
        End Set
    End Property

    ''' <summary>
    ''' A pattern string kept separate from its ReadXST flag. It stays Nothing until assigned, even
    ''' when the flag is True.
    ''' </summary>
    Private _ReadXSTPattern As String
    Public Property ReadXSTPattern() As String
        Get
            Return _ReadXSTPattern
        End Get
        Set(value As String)
            _ReadXSTPattern = value
        End Set
    End Property

    ''' <summary>
    ''' readLDAP and ExtendedLDAP are two independent flags. Either can be True without the other.
    ''' </summary>
    Private _readLDAP As Boolean = False
    Public Property readLDAP() As Boolean
        Get
            Return _readLDAP
        End Get
        Set(value As Boolean)
            _readLDAP = value
        End Set
    End Property

    Private _ExtendedLDAP As Boolean = False
    Public Property ExtendedLDAP() As Boolean
        Get
            Return _ExtendedLDAP
        End Get
        Set(value As Boolean)
            _ExtendedLDAP = value
        End Set
    End Property

    ''' <summary>
    ''' Five root-and-server pairs follow: the first without a suffix, then 2 to 5. All start as
    ''' Nothing. A lookup that walks the pairs in order has to skip unset ones itself, because
    ''' nothing here compacts them.
    ''' </summary>
    Private _LDAProot As String
    Public Property LDAProot() As String
        Get
            Return _LDAProot
        End Get
        Set(value As String)
            _LDAProot = value
        End Set
    End Property

    Private _LDAPserver As String
    Public Property LDAPserver() As String
        Get
            Return _LDAPserver
        End Get
        Set(value As String)
            _LDAPserver = value
        End Set
    End Property

    Private _LDAProot2 As String
    Public Property LDAProot2() As String
        Get
            Return _LDAProot2
        End Get
        Set(value As String)
            _LDAProot2 = value
        End Set
    End Property

    Private _LDAPserver2 As String
    Public Property LDAPserver2() As String
        Get
            Return _LDAPserver2
        End Get
        Set(value As String)
            _LDAPserver2 = value
        End Set
    End Property

    Private _LDAProot3 As String
    Public Property LDAProot3() As String
        Get
            Return _LDAProot3
        End Get
        Set(value As String)
            _LDAProot3 = value
        End Set
    End Property

    Private _LDAPserver3 As String
    Public Property LDAPserver3() As String
        Get
            Return _LDAPserver3
        End Get
        Set(value As String)
            _LDAPserver3 = value
        End Set
    End Property

    Private _LDAProot4 As String
    Public Property LDAProot4() As String
        Get
            Return _LDAProot4
        End Get
        Set(value As String)
            _LDAProot4 = value
        End Set
    End Property

    Private _LDAPserver4 As String
    Public Property LDAPserver4() As String
        Get
            Return _LDAPserver4
        End Get
        Set(value As String)
            _LDAPserver4 = value
        End Set
    End Property

    Private _LDAProot5 As String
    Public Property LDAProot5() As String
        Get
            Return _LDAProot5
        End Get
        Set(value As String)
            _LDAProot5 = value
        End Set
    End Property

    Private _LDAPserver5 As String
    Public Property LDAPserver5() As String
        Get
            Return _LDAPserver5
        End Get
        Set(value As String)
            _LDAPserver5 = value
        End Set
    End Property

    ''' <summary>
    ''' A single search filter shared across all five server pairs; there is no per-pair filter.
    ''' </summary>
    Private _LDAPsearchFilter As String
    Public Property LDAPsearchFilter() As String
        Get
            Return _LDAPsearchFilter
        End Get
        Set(value As String)
            _LDAPsearchFilter = value
        End Set
    End Property

    ''' <summary>
    ''' The added-barcode group holds the type, a width factor, the data and two distances. The
    ''' width factor is text starting at "1", while the distances are Integers starting at 1, so
    ''' readers convert them differently.
    ''' </summary>
    Private _AddBarcode As Boolean = False
    Public Property AddBarcode() As Boolean
        Get
            Return _AddBarcode
        End Get
        Set(value As Boolean)
            _AddBarcode = value
        End Set
    End Property

    Private _AddBarcodeType As String
    Public Property AddBarcodeType() As String
        Get
            Return _AddBarcodeType
        End Get
        Set(value As String)
            _AddBarcodeType = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, so CInt("1") or CSng("1") gives 1. An empty string assigned here makes both
    ''' conversions throw InvalidCastException.
    ''' </summary>
    Private _AddBarcodeFactorWidth As String = "1"
    Public Property AddBarcodeFactorWidth() As String
        Get
            Return _AddBarcodeFactorWidth
        End Get
        Set(value As String)
            _AddBarcodeFactorWidth = value
        End Set
    End Property

    Private _AddBarcodeData As String
    Public Property AddBarcodeData() As String
        Get
            Return _AddBarcodeData
        End Get
        Set(value As String)
            _AddBarcodeData = value
        End Set
    End Property

    Private _AddBarcodeDistanceLeft As Integer = 1
    Public Property AddBarcodeDistanceLeft() As Integer
        Get
            Return _AddBarcodeDistanceLeft
        End Get
        Set(value As Integer)
            _AddBarcodeDistanceLeft = value
        End Set
    End Property

    Private _AddBarcodeDistanceTop As Integer = 1
    Public Property AddBarcodeDistanceTop() As Integer
        Get
            Return _AddBarcodeDistanceTop
        End Get
        Set(value As Integer)
            _AddBarcodeDistanceTop = value
        End Set
    End Property

    ''' <summary>
    ''' An export flag with a separate ANSI counterpart, SAPExportfileANSI, declared near the end of
    ''' the class without an initializer. The two are not linked, so setting one leaves the other as
    ''' it was.
    ''' </summary>
    Private _SAPExportfile As Boolean = False
    Public Property SAPExportfile() As Boolean
        Get
            Return _SAPExportfile
        End Get
        Set(value As Boolean)
            _SAPExportfile = value
        End Set
    End Property

    ''' <summary>
    ''' The log flag, data and path are independent. Data and path start as Nothing even after the
    ''' flag is set to True.
    ''' </summary>
    Private _WriteScanlog As Boolean = False
    Public Property WriteScanlog() As Boolean
        Get
            Return _WriteScanlog
        End Get
        Set(value As Boolean)
            _WriteScanlog = value
        End Set
    End Property

    Private _ScanlogData As String
    Public Property ScanlogData() As String
        Get
            Return _ScanlogData
        End Get
        Set(value As String)
            _ScanlogData = value
        End Set
    End Property

    Private _ScanlogPath As String
    Public Property ScanlogPath() As String
        Get
            Return _ScanlogPath
        End Get
        Set(value As String)
            _ScanlogPath = value
        End Set
    End Property

    ''' <summary>
    ''' The backup flag and path are separate. BackupPath stays Nothing unless assigned, whatever
    ''' the flag holds.
    ''' </summary>
    Private _CreateBackup As Boolean = False
    Public Property CreateBackup() As Boolean
        Get
            Return _CreateBackup
        End Get
        Set(value As Boolean)
            _CreateBackup = value
        End Set
    End Property

    Private _BackupPath As String
    Public Property BackupPath() As String
        Get
            Return _BackupPath
        End Get
        Set(value As String)
            _BackupPath = value
        End Set
    End Property

    ''' <summary>
    ''' Three counter-digit settings, each stored as text "1". A reader converts them with CInt: "3"
    ''' becomes 3, and "" or Nothing-derived empty text raises InvalidCastException from CInt("").
    ''' They are not Integers, so no numeric range applies on assignment.
    ''' </summary>
    Private _folderCounterDigits As String = "1"
    Public Property folderCounterDigits() As String
        Get
            Return _folderCounterDigits
        End Get
        Set(value As String)
            _folderCounterDigits = value
        End Set
    End Property

    Private _mainCounterDigits As String = "1"
    Public Property mainCounterDigits() As String
        Get
            Return _mainCounterDigits
        End Get
        Set(value As String)
            _mainCounterDigits = value
        End Set
    End Property

    Private _totalpageCounterDigits As String = "1"
    Public Property totalpageCounterDigits() As String
        Get
            Return _totalpageCounterDigits
        End Get
        Set(value As String)
            _totalpageCounterDigits = value
        End Set
    End Property

    ''' <summary>
    ''' Title, author, subject and keywords start as Nothing. Readers that copy them somewhere else
    ''' decide whether Nothing is skipped or written as empty.
    ''' </summary>
    Private _PDFTitle As String
    Public Property PDFTitle() As String
        Get
            Return _PDFTitle
        End Get
        Set(value As String)
            _PDFTitle = value
        End Set
    End Property

    Private _PDFAuthor As String
    Public Property PDFAuthor() As String
        Get
            Return _PDFAuthor
        End Get
        Set(value As String)
            _PDFAuthor = value
        End Set
    End Property

    Private _PDFSubject As String
    Public Property PDFSubject() As String
        Get
            Return _PDFSubject
        End Get
        Set(value As String)
            _PDFSubject = value
        End Set
    End Property

    Private _PDFKeywords As String
    Public Property PDFKeywords() As String
        Get
            Return _PDFKeywords
        End Get
        Set(value As String)
            _PDFKeywords = value
        End Set
    End Property

    ''' <summary>
    ''' A free-form text value with no default. Ordering by it compares strings, so "10" sorts
    ''' before "9" under ordinal comparison.
    ''' </summary>
    Private _FolderPriority As String
    Public Property FolderPriority() As String
        Get
            Return _FolderPriority
        End Get
        Set(value As String)
            _FolderPriority = value
        End Set
    End Property

    ''' <summary>
    ''' The outgoing-mail group runs through DeleteProcessedFileAfterMail. Every address and text
    ''' field starts as Nothing. New System.Net.Mail.MailAddress(Nothing) throws
    ''' ArgumentNullException and New MailAddress("") throws ArgumentException, so turning on
    ''' SendEmail alone leaves no valid sender.
    ''' </summary>
    Private _SendEmail As Boolean = False
    Public Property SendEmail() As Boolean
        Get
            Return _SendEmail
        End Get
        Set(value As Boolean)
            _SendEmail = value
        End Set
    End Property

    Private _EmailFrom As String
    Public Property EmailFrom() As String
        Get
            Return _EmailFrom
        End Get
        Set(value As String)
            _EmailFrom = value
        End Set
    End Property

    Private _EmailTo As String
    Public Property EmailTo() As String
        Get
            Return _EmailTo
        End Get
        Set(value As String)
            _EmailTo = value
        End Set
    End Property

    Private _EmailCC As String
    Public Property EmailCC() As String
        Get
            Return _EmailCC
        End Get
        Set(value As String)
            _EmailCC = value
        End Set
    End Property

    Private _EmailBCC As String
    Public Property EmailBCC() As String
        Get
            Return _EmailBCC
        End Get
        Set(value As String)
            _EmailBCC = value
        End Set
    End Property

    Private _EmailSubject As String
    Public Property EmailSubject() As String
        Get
            Return _EmailSubject
        End Get
        Set(value As String)
            _EmailSubject = value
        End Set
    End Property

    ''' <summary>
    ''' Attaching is a separate flag from sending. Both start False, and either can be True on its
    ''' own.
    ''' </summary>
    Private _EmailAttachment As Boolean = False
    Public Property EmailAttachment() As Boolean
        Get
            Return _EmailAttachment
        End Get
        Set(value As Boolean)
            _EmailAttachment = value
        End Set
    End Property

    Private _EmailBody As String
    Public Property EmailBody() As String
        Get
            Return _EmailBody
        End Get
        Set(value As String)
            _EmailBody = value
        End Set
    End Property

    Private _DeleteProcessedFileAfterMail As Boolean = False
    Public Property DeleteProcessedFileAfterMail() As Boolean
        Get
            Return _DeleteProcessedFileAfterMail
        End Get
        Set(value As Boolean)
            _DeleteProcessedFileAfterMail = value
        End Set
    End Property

    ''' <summary>
    ''' The print group has five printer names: the first unsuffixed, then 2 to 5, with MorePrinters
    ''' as the switch for the extra ones. All names start as Nothing.
    ''' </summary>
    Private _PrintFile As Boolean = False
    Public Property PrintFile() As Boolean
        Get
            Return _PrintFile
        End Get
        Set(value As Boolean)
            _PrintFile = value
        End Set
    End Property

    Private _MorePrinters As Boolean = False
    Public Property MorePrinters() As Boolean
        Get
            Return _MorePrinters
        End Get
        Set(value As Boolean)
            _MorePrinters = value
        End Set
    End Property

    Private _PrintPrinter As String
    Public Property PrintPrinter() As String
        Get
            Return _PrintPrinter
        End Get
        Set(value As String)
            _PrintPrinter = value
        End Set
    End Property

    Private _PrintPrinter2 As String
    Public Property PrintPrinter2() As String
        Get
            Return _PrintPrinter2
        End Get
        Set(value As String)
            _PrintPrinter2 = value
        End Set
    End Property

    Private _PrintPrinter3 As String
    Public Property PrintPrinter3() As String
        Get
            Return _PrintPrinter3
        End Get
        Set(value As String)
            _PrintPrinter3 = value
        End Set
    End Property

    Private _PrintPrinter4 As String
    Public Property PrintPrinter4() As String
        Get
            Return _PrintPrinter4
        End Get
        Set(value As String)
            _PrintPrinter4 = value
        End Set
    End Property

    Private _PrintPrinter5 As String
    Public Property PrintPrinter5() As String
        Get
            Return _PrintPrinter5
        End Get
        Set(value As String)
            _PrintPrinter5 = value
        End Set
    End Property

    ''' <summary>
    ''' Copies are text, not a number. CInt("1") is 1, CInt("2") is 2, and a value such as "two"
    ''' throws InvalidCastException when converted.
    ''' </summary>
    Private _PrintCopies As String = "1"
    Public Property PrintCopies() As String
        Get
            Return _PrintCopies
        End Get
        Set(value As String)
            _PrintCopies = value
        End Set
    End Property

    Private _PrintColor As Boolean = False
    Public Property PrintColor() As Boolean
        Get
            Return _PrintColor
        End Get
        Set(value As Boolean)
            _PrintColor = value
        End Set
    End Property

    Private _PrintDuplex As Boolean = False
    Public Property PrintDuplex() As Boolean
        Get
            Return _PrintDuplex
        End Get
        Set(value As Boolean)
            _PrintDuplex = value
        End Set
    End Property

    ''' <summary>
    ''' The default is a fixed non-English literal. Under Option Compare Binary, a value that
    ''' differs only in letter case or spacing is not equal to it, so readers comparing against this
    ''' text need the exact form.
    ''' </summary>
    Private _PrintDuplexOrientation As String = "Lange Seite"
    Public Property PrintDuplexOrientation() As String
        Get
            Return _PrintDuplexOrientation
        End Get
        Set(value As String)
            _PrintDuplexOrientation = value
        End Set
    End Property

    ''' <summary>
    ''' PrintAllPages starts True and the page bounds start at 0. The bounds matter only when the
    ''' reader checks this flag, and 0 means "unset" only by convention, not by anything enforced
    ''' here.
    ''' </summary>
    Private _PrintAllPages As Boolean = True
    Public Property PrintAllPages() As Boolean
        Get
            Return _PrintAllPages
        End Get
        Set(value As Boolean)
            _PrintAllPages = value
        End Set
    End Property

    ''' <summary>
    ''' Page bounds are Singles, so fractions can be stored. Converting with CInt rounds to even:
    ''' 2.5 gives 2 and 3.5 gives 4. Nothing here requires the start page to be at most the end
    ''' page.
    ''' </summary>
    Private _PrintFromPage As Single
    Public Property PrintFromPage() As Single
        Get
            Return _PrintFromPage
        End Get
        Set(value As Single)
            _PrintFromPage = value
        End Set
    End Property

    Private _PrintToPage As Single
    Public Property PrintToPage() As Single
        Get
            Return _PrintToPage
        End Get
        Set(value As Single)
            _PrintToPage = value
        End Set
    End Property

    Private _PrintAutorotate As Boolean = True
    Public Property PrintAutorotate() As Boolean
        Get
            Return _PrintAutorotate
        End Get
        Set(value As Boolean)
            _PrintAutorotate = value
        End Set
    End Property

    Private _DeleteProcessedFileAfterPrint As Boolean = False
    Public Property DeleteProcessedFileAfterPrint() As Boolean
        Get
            Return _DeleteProcessedFileAfterPrint
        End Get
        Set(value As Boolean)
            _DeleteProcessedFileAfterPrint = value
        End Set
    End Property

    ''' <summary>
    ''' Seven numbered regex rules are spread over three parallel groups: flags, patterns, then
    ''' group selectors. Each rule's three parts share a number but sit apart, so adding a rule
    ''' means adding one member to each group.
    ''' </summary>
    Private _Regex1 As Boolean
    Public Property Regex1() As Boolean
        Get
            Return _Regex1
        End Get
        Set(value As Boolean)
            _Regex1 = value
        End Set
    End Property

    Private _Regex2 As Boolean
    Public Property Regex2() As Boolean
        Get
            Return _Regex2
        End Get
        Set(value As Boolean)
            _Regex2 = value
        End Set
    End Property

    Private _Regex3 As Boolean
    Public Property Regex3() As Boolean
        Get
            Return _Regex3
        End Get
        Set(value As Boolean)
            _Regex3 = value
        End Set
    End Property

    Private _Regex4 As Boolean
    Public Property Regex4() As Boolean
        Get
            Return _Regex4
        End Get
        Set(value As Boolean)
            _Regex4 = value
        End Set
    End Property

    Private _Regex5 As Boolean
    Public Property Regex5() As Boolean
        Get
            Return _Regex5
        End Get
        Set(value As Boolean)
            _Regex5 = value
        End Set
    End Property

    Private _Regex6 As Boolean
    Public Property Regex6() As Boolean
        Get
            Return _Regex6
        End Get
        Set(value As Boolean)
            _Regex6 = value
        End Set
    End Property

    Private _Regex7 As Boolean
    Public Property Regex7() As Boolean
        Get
            Return _Regex7
        End Get
        Set(value As Boolean)
            _Regex7 = value
        End Set
    End Property

    ''' <summary>
    ''' Patterns start as Nothing. New Regex(Nothing) throws ArgumentNullException, while an empty
    ''' pattern matches everything, so Regex.IsMatch("abc", "") is True.
    ''' </summary>
    Private _Regex1Pattern As String
    Public Property Regex1Pattern() As String
        Get
            Return _Regex1Pattern
        End Get
        Set(value As String)
            _Regex1Pattern = value
        End Set
    End Property

    Private _Regex2Pattern As String
    Public Property Regex2Pattern() As String
        Get
            Return _Regex2Pattern
        End Get
        Set(value As String)
            _Regex2Pattern = value
        End Set
    End Property

    Private _Regex3Pattern As String
    Public Property Regex3Pattern() As String
        Get
            Return _Regex3Pattern
        End Get
        Set(value As String)
            _Regex3Pattern = value
        End Set
    End Property

    Private _Regex4Pattern As String
    Public Property Regex4Pattern() As String
        Get
            Return _Regex4Pattern
        End Get
        Set(value As String)
            _Regex4Pattern = value
        End Set
    End Property

    Private _Regex5Pattern As String
    Public Property Regex5Pattern() As String
        Get
            Return _Regex5Pattern
        End Get
        Set(value As String)
            _Regex5Pattern = value
        End Set
    End Property

    Private _Regex6Pattern As String
    Public Property Regex6Pattern() As String
        Get
            Return _Regex6Pattern
        End Get
        Set(value As String)
            _Regex6Pattern = value
        End Set
    End Property

    Private _Regex7Pattern As String
    Public Property Regex7Pattern() As String
        Get
            Return _Regex7Pattern
        End Get
        Set(value As String)
            _Regex7Pattern = value
        End Set
    End Property

    ''' <summary>
    ''' Group selectors are text, so one value can name a group or give its number. For a Match m,
    ''' m.Groups("2") returns the same group as m.Groups(2), and a name that doesn't exist returns
    ''' an unsuccessful group rather than throwing.
    ''' </summary>
    Private _Regex1Group As String
    Public Property Regex1Group() As String
        Get
            Return _Regex1Group
        End Get
        Set(value As String)
            _Regex1Group = value
        End Set
    End Property

    Private _Regex2Group As String
    Public Property Regex2Group() As String
        Get
            Return _Regex2Group
        End Get
        Set(value As String)
            _Regex2Group = value
        End Set
    End Property

    Private _Regex3Group As String
    Public Property Regex3Group() As String
        Get
            Return _Regex3Group
        End Get
        Set(value As String)
            _Regex3Group = value
        End Set
    End Property

    Private _Regex4Group As String
    Public Property Regex4Group() As String
        Get
            Return _Regex4Group
        End Get
        Set(value As String)
            _Regex4Group = value
        End Set
    End Property

    Private _Regex5Group As String
    Public Property Regex5Group() As String
        Get
            Return _Regex5Group
        End Get
        Set(value As String)
            _Regex5Group = value
        End Set
    End Property

    Private _Regex6Group As String
    Public Property Regex6Group() As String
        Get
            Return _Regex6Group
        End Get
        Set(value As String)
            _Regex6Group = value
        End Set
    End Property

    Private _Regex7Group As String
    Public Property Regex7Group() As String
        Get
            Return _Regex7Group
        End Get
        Set(value As String)
            _Regex7Group = value
        End Set
    End Property

    ''' <summary>
    ''' No initializer, so False. That is the same as an explicit False on the other flags, so the
    ''' two styles in this class are interchangeable.
    ''' </summary>
    Private _upfrontToPDF As Boolean
    Public Property upfrontToPDF() As Boolean
        Get
            Return _upfrontToPDF
        End Get
        Set(value As Boolean)
            _upfrontToPDF = value
        End Set
    End Property

    ''' <summary>
    ''' A second store location kept as text, starting as Nothing, with no flag of its own. A reader
    ''' can only tell it is unused by checking for Nothing or empty.
    ''' </summary>
    Private _StoreFileSecondLocation As String
    Public Property StoreFileSecondLocation() As String
        Get
            Return _StoreFileSecondLocation
        End Get
        Set(value As String)
            _StoreFileSecondLocation = value
        End Set
    End Property

    ''' <summary>
    ''' These nine properties have names that start with an underscore, so their backing fields use
    ''' two. VB identifiers ignore case, so a new property named, say, Folder could not take _folder
    ''' as its backing field: that name is already this property.
    ''' </summary>
    Private __folder As String
    Public Property _folder() As String
        Get
            Return __folder
        End Get
        Set(value As String)
            __folder = value
        End Set
    End Property

    Private __username As String
    Public Property _username() As String
        Get
            Return __username
        End Get
        Set(value As String)
            __username = value
        End Set
    End Property

    ''' <summary>
    ''' Held as plain text in memory like every other string here. No member of the class transforms
    ''' it on get or set.
    ''' </summary>
    Private __password As String
    Public Property _password() As String
        Get
            Return __password
        End Get
        Set(value As String)
            __password = value
        End Set
    End Property

    Private __ssl As Boolean
    Public Property _ssl() As Boolean
        Get
            Return __ssl
        End Get
        Set(value As Boolean)
            __ssl = value
        End Set
    End Property

    ''' <summary>
    ''' The port is text, not an Integer. CInt("993") gives 993, and an empty string throws
    ''' InvalidCastException on conversion.
    ''' </summary>
    Private __port As String
    Public Property _port() As String
        Get
            Return __port
        End Get
        Set(value As String)
            __port = value
        End Set
    End Property

    Private __server As String
    Public Property _server() As String
        Get
            Return __server
        End Get
        Set(value As String)
            __server = value
        End Set
    End Property

    Private __emailtyp As String
    Public Property _emailtyp() As String
        Get
            Return __emailtyp
        End Get
        Set(value As String)
            __emailtyp = value
        End Set
    End Property

    ''' <summary>
    ''' A wait time held as text with no default. The unit isn't fixed in this class, and conversion
    ''' is left to the reader.
    ''' </summary>
    Private __waittime As String
    Public Property _waittime() As String
        Get
            Return __waittime
        End Get
        Set(value As String)
            __waittime = value
        End Set
    End Property

    Private __deletemail As Boolean
    Public Property _deletemail() As Boolean
        Get
            Return __deletemail
        End Get
        Set(value As Boolean)
            __deletemail = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True, so a fresh instance has this flag on, unlike most feature flags here, which
    ''' start False.
    ''' </summary>
    Private _ocrActive As Boolean = True
    Public Property ocrActive() As Boolean
        Get
            Return _ocrActive
        End Get
        Set(value As Boolean)
            _ocrActive = value
        End Set
    End Property

    ''' <summary>
    ''' Page numbering holds a prefix, a suffix, a max flag, a size and two distances. The numeric
    ''' ones are Integers without initializers, so enabling the feature alone leaves size and
    ''' distances at 0.
    ''' </summary>
    Private _pageNumbering As Boolean = False
    Public Property pageNumbering() As Boolean
        Get
            Return _pageNumbering
        End Get
        Set(value As Boolean)
            _pageNumbering = value
        End Set
    End Property

    ''' <summary>
    ''' Prefix and suffix start as Nothing. In VB, "S. " &amp; Nothing &amp; "1" gives "S. 1",
    ''' because concatenation treats Nothing as empty, but String.Concat on a Nothing element also
    ''' treats it as empty. Only member access like .Length throws.
    ''' </summary>
    Private _pageNumberingPre As String
    Public Property pageNumberingPre() As String
        Get
            Return _pageNumberingPre
        End Get
        Set(value As String)
            _pageNumberingPre = value
        End Set
    End Property

    Private _pageNumberingPost As String
    Public Property pageNumberingPost() As String
        Get
            Return _pageNumberingPost
        End Get
        Set(value As String)
            _pageNumberingPost = value
        End Set
    End Property

    Private _pageNumberingMax As Boolean = False
    Public Property pageNumberingMax() As Boolean
        Get
            Return _pageNumberingMax
        End Get
        Set(value As Boolean)
            _pageNumberingMax = value
        End Set
    End Property

    Private _pageNumberingSize As Integer
    Public Property pageNumberingSize() As Integer
        Get
            Return _pageNumberingSize
        End Get
        Set(value As Integer)
            _pageNumberingSize = value
        End Set
    End Property

    Private _pageNumberingDistanceLeft As Integer
    Public Property pageNumberingDistanceLeft() As Integer
        Get
            Return _pageNumberingDistanceLeft
        End Get
        Set(value As Integer)
            _pageNumberingDistanceLeft = value
        End Set
    End Property

    Private _pageNumberingDistanceBottom As Integer
    Public Property pageNumberingDistanceBottom() As Integer
        Get
            Return _pageNumberingDistanceBottom
        End Get
        Set(value As Integer)
            _pageNumberingDistanceBottom = value
        End Set
    End Property

    ''' <summary>
    ''' The image-stamp group starts with the stamp file Nothing and a Single factor of 0. The
    ''' added-barcode and barcode-stamp factors start at "1", so this factor alone starts at zero.
    ''' </summary>
    Private _ImageStamp As Boolean = False
    Public Property ImageStamp() As Boolean
        Get
            Return _ImageStamp
        End Get
        Set(value As Boolean)
            _ImageStamp = value
        End Set
    End Property

    Private _ImageStampFile As String
    Public Property ImageStampFile() As String
        Get
            Return _ImageStampFile
        End Get
        Set(value As String)
            _ImageStampFile = value
        End Set
    End Property

    Private _ImageStampFaktor As Single
    Public Property ImageStampFaktor() As Single
        Get
            Return _ImageStampFaktor
        End Get
        Set(value As Single)
            _ImageStampFaktor = value
        End Set
    End Property

    ''' <summary>
    ''' Distances are Integers starting at 0, measured from the left and bottom as the names state.
    ''' </summary>
    Private _ImageStampDistanceLeft As Integer
    Public Property ImageStampDistanceLeft() As Integer
        Get
            Return _ImageStampDistanceLeft
        End Get
        Set(value As Integer)
            _ImageStampDistanceLeft = value
        End Set
    End Property

    Private _ImageStampDistanceBottom As Integer
    Public Property ImageStampDistanceBottom() As Integer
        Get
            Return _ImageStampDistanceBottom
        End Get
        Set(value As Integer)
            _ImageStampDistanceBottom = value
        End Set
    End Property

    Private _AddImageStampEveryPage As Boolean = False
    Public Property AddImageStampEveryPage() As Boolean
        Get
            Return _AddImageStampEveryPage
        End Get
        Set(value As Boolean)
            _AddImageStampEveryPage = value
        End Set
    End Property

    ''' <summary>
    ''' The ASCII-read flag and its pattern are separate. The pattern stays Nothing until assigned.
    ''' </summary>
    Private _ReadASCII As Boolean
    Public Property ReadASCII() As Boolean
        Get
            Return _ReadASCII
        End Get
        Set(value As Boolean)
            _ReadASCII = value
        End Set
    End Property

    Private _ReadASCIIRegEx As String
    Public Property ReadASCIIRegEx() As String
        Get
            Return _ReadASCIIRegEx
        End Get
        Set(value As String)
            _ReadASCIIRegEx = value
        End Set
    End Property

    ''' <summary>
    ''' Both threading settings are Singles starting at 0. Turning them into counts needs a
    ''' conversion: CInt(2.5) is 2 and CInt(3.5) is 4, by rounding to even. Integer(0) workers or a
    ''' threshold of 0 has to be handled by the reader.
    ''' </summary>
    Private _MaxThreadsToUse As Single
    Public Property MaxThreadsToUse() As Single
        Get
            Return _MaxThreadsToUse
        End Get
        Set(value As Single)
            _MaxThreadsToUse = value
        End Set
    End Property

    Private _ThreadingForMorePages As Single
    Public Property ThreadingForMorePages() As Single
        Get
            Return _ThreadingForMorePages
        End Get
        Set(value As Single)
            _ThreadingForMorePages = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer starting at 0, with no unit defined here. Its counterpart EmailMaxAttachmentSize,
    ''' declared further down, starts at 10240, and nothing here requires the minimum to stay below
    ''' the maximum.
    ''' </summary>
    Private _EmailAttachmentMinimumSize As Integer
    Public Property EmailAttachmentMinimumSize() As Integer
        Get
            Return _EmailAttachmentMinimumSize
        End Get
        Set(value As Integer)
            _EmailAttachmentMinimumSize = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True, so a fresh instance has this input type enabled without any setting.
    ''' </summary>
    Private _ProcessJPG As Boolean = True
    Public Property ProcessJPG() As Boolean
        Get
            Return _ProcessJPG
        End Get
        Set(value As Boolean)
            _ProcessJPG = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 1 of seven OCR zones, each with a flag, coordinates, language, pattern, group and
    ''' character whitelist. Each zone also has a DeleteBlanks flag and a CharacterReplace text
    ''' declared much later in the class. So one zone's settings sit in three places, and changing
    ''' the zone count means editing all three.
    ''' </summary>
    Private _OCRZone1 As Boolean = False
    Public Property OCRZone1() As Boolean
        Get
            Return _OCRZone1
        End Get
        Set(value As Boolean)
            _OCRZone1 = value
        End Set
    End Property

    ''' <summary>
    ''' Coordinates are one string. The class defines no format or separator, so whatever splits it
    ''' into numbers relies on the text as stored.
    ''' </summary>
    Private _OCRZone1Coordinates As String
    Public Property OCRZone1Coordinates() As String
        Get
            Return _OCRZone1Coordinates
        End Get
        Set(value As String)
            _OCRZone1Coordinates = value
        End Set
    End Property

    ''' <summary>
    ''' Each zone's language starts at its own copy of the literal used for ocrlanguage. The zones
    ''' don't inherit from ocrlanguage at runtime.
    ''' </summary>
    Private _OCRZone1Language As String = "deu"
    Public Property OCRZone1Language() As String
        Get
            Return _OCRZone1Language
        End Get
        Set(value As String)
            _OCRZone1Language = value
        End Set
    End Property

    Private _OCRZone1RegEx As String
    Public Property OCRZone1RegEx() As String
        Get
            Return _OCRZone1RegEx
        End Get
        Set(value As String)
            _OCRZone1RegEx = value
        End Set
    End Property

    ''' <summary>
    ''' As with the numbered regex rules, the group selector is text. A Match's Groups("1") returns
    ''' numbered group 1, so a digit string and a group name both work as lookup keys.
    ''' </summary>
    Private _OCRZone1RegExGroup As String
    Public Property OCRZone1RegExGroup() As String
        Get
            Return _OCRZone1RegExGroup
        End Get
        Set(value As String)
            _OCRZone1RegExGroup = value
        End Set
    End Property

    Private _OCRZone1CharWhitelist As String
    Public Property OCRZone1CharWhitelist() As String
        Get
            Return _OCRZone1CharWhitelist
        End Get
        Set(value As String)
            _OCRZone1CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 2 repeats zone 1's fields with its own values. No field is shared between zones.
    ''' </summary>
    Private _OCRZone2 As Boolean = False
    Public Property OCRZone2() As Boolean
        Get
            Return _OCRZone2
        End Get
        Set(value As Boolean)
            _OCRZone2 = value
        End Set
    End Property

    Private _OCRZone2Coordinates As String
    Public Property OCRZone2Coordinates() As String
        Get
            Return _OCRZone2Coordinates
        End Get
        Set(value As String)
            _OCRZone2Coordinates = value
        End Set
    End Property

    Private _OCRZone2Language As String = "deu"
    Public Property OCRZone2Language() As String
        Get
            Return _OCRZone2Language
        End Get
        Set(value As String)
            _OCRZone2Language = value
        End Set
    End Property

    Private _OCRZone2RegEx As String
    Public Property OCRZone2RegEx() As String
        Get
            Return _OCRZone2RegEx
        End Get
        Set(value As String)
            _OCRZone2RegEx = value
        End Set
    End Property

    Private _OCRZone2RegExGroup As String
    Public Property OCRZone2RegExGroup() As String
        Get
            Return _OCRZone2RegExGroup
        End Get
        Set(value As String)
            _OCRZone2RegExGroup = value
        End Set
    End Property

    Private _OCRZone2CharWhitelist As String
    Public Property OCRZone2CharWhitelist() As String
        Get
            Return _OCRZone2CharWhitelist
        End Get
        Set(value As String)
            _OCRZone2CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 3, same structure. Its language default is again a separate literal.
    ''' </summary>
    Private _OCRZone3 As Boolean = False
    Public Property OCRZone3() As Boolean
        Get
            Return _OCRZone3
        End Get
        Set(value As Boolean)
            _OCRZone3 = value
        End Set
    End Property

    Private _OCRZone3Coordinates As String
    Public Property OCRZone3Coordinates() As String
        Get
            Return _OCRZone3Coordinates
        End Get
        Set(value As String)
            _OCRZone3Coordinates = value
        End Set
    End Property

    Private _OCRZone3Language As String = "deu"
    Public Property OCRZone3Language() As String
        Get
            Return _OCRZone3Language
        End Get
        Set(value As String)
            _OCRZone3Language = value
        End Set
    End Property

    Private _OCRZone3RegEx As String
    Public Property OCRZone3RegEx() As String
        Get
            Return _OCRZone3RegEx
        End Get
        Set(value As String)
            _OCRZone3RegEx = value
        End Set
    End Property

    Private _OCRZone3RegExGroup As String
    Public Property OCRZone3RegExGroup() As String
        Get
            Return _OCRZone3RegExGroup
        End Get
        Set(value As String)
            _OCRZone3RegExGroup = value
        End Set
    End Property

    Private _OCRZone3CharWhitelist As String
    Public Property OCRZone3CharWhitelist() As String
        Get
            Return _OCRZone3CharWhitelist
        End Get
        Set(value As String)
            _OCRZone3CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 4, same structure and independent state.
    ''' </summary>
    Private _OCRZone4 As Boolean = False
    Public Property OCRZone4() As Boolean
        Get
            Return _OCRZone4
        End Get
        Set(value As Boolean)
            _OCRZone4 = value
        End Set
    End Property

    Private _OCRZone4Coordinates As String
    Public Property OCRZone4Coordinates() As String
        Get
            Return _OCRZone4Coordinates
        End Get
        Set(value As String)
            _OCRZone4Coordinates = value
        End Set
    End Property

    Private _OCRZone4Language As String = "deu"
    Public Property OCRZone4Language() As String
        Get
            Return _OCRZone4Language
        End Get
        Set(value As String)
            _OCRZone4Language = value
        End Set
    End Property

    Private _OCRZone4RegEx As String
    Public Property OCRZone4RegEx() As String
        Get
            Return _OCRZone4RegEx
        End Get
        Set(value As String)
            _OCRZone4RegEx = value
        End Set
    End Property

    Private _OCRZone4RegExGroup As String
    Public Property OCRZone4RegExGroup() As String
        Get
            Return _OCRZone4RegExGroup
        End Get
        Set(value As String)
            _OCRZone4RegExGroup = value
        End Set
    End Property

    Private _OCRZone4CharWhitelist As String
    Public Property OCRZone4CharWhitelist() As String
        Get
            Return _OCRZone4CharWhitelist
        End Get
        Set(value As String)
            _OCRZone4CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 5, same structure.
    ''' </summary>
    Private _OCRZone5 As Boolean = False
    Public Property OCRZone5() As Boolean
        Get
            Return _OCRZone5
        End Get
        Set(value As Boolean)
            _OCRZone5 = value
        End Set
    End Property

    Private _OCRZone5Coordinates As String
    Public Property OCRZone5Coordinates() As String
        Get
            Return _OCRZone5Coordinates
        End Get
        Set(value As String)
            _OCRZone5Coordinates = value
        End Set
    End Property

    Private _OCRZone5Language As String = "deu"
    Public Property OCRZone5Language() As String
        Get
            Return _OCRZone5Language
        End Get
        Set(value As String)
            _OCRZone5Language = value
        End Set
    End Property

    Private _OCRZone5RegEx As String
    Public Property OCRZone5RegEx() As String
        Get
            Return _OCRZone5RegEx
        End Get
        Set(value As String)
            _OCRZone5RegEx = value
        End Set
    End Property

    Private _OCRZone5RegExGroup As String
    Public Property OCRZone5RegExGroup() As String
        Get
            Return _OCRZone5RegExGroup
        End Get
        Set(value As String)
            _OCRZone5RegExGroup = value
        End Set
    End Property

    Private _OCRZone5CharWhitelist As String
    Public Property OCRZone5CharWhitelist() As String
        Get
            Return _OCRZone5CharWhitelist
        End Get
        Set(value As String)
            _OCRZone5CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 6, same structure.
    ''' </summary>
    Private _OCRZone6 As Boolean = False
    Public Property OCRZone6() As Boolean
        Get
            Return _OCRZone6
        End Get
        Set(value As Boolean)
            _OCRZone6 = value
        End Set
    End Property

    Private _OCRZone6Coordinates As String
    Public Property OCRZone6Coordinates() As String
        Get
            Return _OCRZone6Coordinates
        End Get
        Set(value As String)
            _OCRZone6Coordinates = value
        End Set
    End Property

    Private _OCRZone6Language As String = "deu"
    Public Property OCRZone6Language() As String
        Get
            Return _OCRZone6Language
        End Get
        Set(value As String)
            _OCRZone6Language = value
        End Set
    End Property

    Private _OCRZone6RegEx As String
    Public Property OCRZone6RegEx() As String
        Get
            Return _OCRZone6RegEx
        End Get
        Set(value As String)
            _OCRZone6RegEx = value
        End Set
    End Property

    Private _OCRZone6RegExGroup As String
    Public Property OCRZone6RegExGroup() As String
        Get
            Return _OCRZone6RegExGroup
        End Get
        Set(value As String)
            _OCRZone6RegExGroup = value
        End Set
    End Property

    Private _OCRZone6CharWhitelist As String
    Public Property OCRZone6CharWhitelist() As String
        Get
            Return _OCRZone6CharWhitelist
        End Get
        Set(value As String)
            _OCRZone6CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 7, the last zone. Its DeleteBlanks and CharacterReplace parts also come last in their
    ''' groups.
    ''' </summary>
    Private _OCRZone7 As Boolean = False
    Public Property OCRZone7() As Boolean
        Get
            Return _OCRZone7
        End Get
        Set(value As Boolean)
            _OCRZone7 = value
        End Set
    End Property

    Private _OCRZone7Coordinates As String
    Public Property OCRZone7Coordinates() As String
        Get
            Return _OCRZone7Coordinates
        End Get
        Set(value As String)
            _OCRZone7Coordinates = value
        End Set
    End Property

    Private _OCRZone7Language As String = "deu"
    Public Property OCRZone7Language() As String
        Get
            Return _OCRZone7Language
        End Get
        Set(value As String)
            _OCRZone7Language = value
        End Set
    End Property

    Private _OCRZone7RegEx As String
    Public Property OCRZone7RegEx() As String
        Get
            Return _OCRZone7RegEx
        End Get
        Set(value As String)
            _OCRZone7RegEx = value
        End Set
    End Property

    Private _OCRZone7RegExGroup As String
    Public Property OCRZone7RegExGroup() As String
        Get
            Return _OCRZone7RegExGroup
        End Get
        Set(value As String)
            _OCRZone7RegExGroup = value
        End Set
    End Property

    Private _OCRZone7CharWhitelist As String
    Public Property OCRZone7CharWhitelist() As String
        Get
            Return _OCRZone7CharWhitelist
        End Get
        Set(value As String)
            _OCRZone7CharWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True while FaxNumber and FaxIP start as Nothing. A fresh instance therefore has the
    ''' flag set with no destination.
    ''' </summary>
    Private _FaxDocument As Boolean = True
    Public Property FaxDocument() As Boolean
        Get
            Return _FaxDocument
        End Get
        Set(value As Boolean)
            _FaxDocument = value
        End Set
    End Property

    Private _FaxNumber As String
    Public Property FaxNumber() As String
        Get
            Return _FaxNumber
        End Get
        Set(value As String)
            _FaxNumber = value
        End Set
    End Property

    Private _FaxIP As String
    Public Property FaxIP() As String
        Get
            Return _FaxIP
        End Get
        Set(value As String)
            _FaxIP = value
        End Set
    End Property

    ''' <summary>
    ''' Deleting after fax and mailing after fax are independent flags. FaxMailaddress stays Nothing
    ''' unless assigned, even when the mail flag is True.
    ''' </summary>
    Private _FaxDeleteProcessedFileAfterFax As Boolean = False
    Public Property FaxDeleteProcessedFileAfterFax() As Boolean
        Get
            Return _FaxDeleteProcessedFileAfterFax
        End Get
        Set(value As Boolean)
            _FaxDeleteProcessedFileAfterFax = value
        End Set
    End Property

    Private _FaxEmailAfterFax As Boolean = False
    Public Property FaxEmailAfterFax() As Boolean
        Get
            Return _FaxEmailAfterFax
        End Get
        Set(value As Boolean)
            _FaxEmailAfterFax = value
        End Set
    End Property

    Private _FaxMailaddress As String
    Public Property FaxMailaddress() As String
        Get
            Return _FaxMailaddress
        End Get
        Set(value As String)
            _FaxMailaddress = value
        End Set
    End Property

    ''' <summary>
    ''' A separate flag from TemplateManagerNutzen further down. Nothing here links the two, so each
    ''' can be True while the other is False.
    ''' </summary>
    Private _TemplateManagementActive As Boolean = False
    Public Property TemplateManagementActive() As Boolean
        Get
            Return _TemplateManagementActive
        End Get
        Set(value As Boolean)
            _TemplateManagementActive = value
        End Set
    End Property

    ''' <summary>
    ''' A String, not a Boolean, despite the With in its name. An unset value is Nothing, and a
    ''' reader testing it as a flag has to convert the text.
    ''' </summary>
    Private _MainOCRWithWhitelist As String
    Public Property MainOCRWithWhitelist() As String
        Get
            Return _MainOCRWithWhitelist
        End Get
        Set(value As String)
            _MainOCRWithWhitelist = value
        End Set
    End Property

    ''' <summary>
    ''' The ESM group is split: enable flag, execute time and script file are here, while
    ''' ESMScriptFileTempStorePath and ESMFile are declared near the end. All strings start as
    ''' Nothing.
    ''' </summary>
    Private _ESMEnabled As Boolean = False
    Public Property ESMEnabled() As Boolean
        Get
            Return _ESMEnabled
        End Get
        Set(value As Boolean)
            _ESMEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' The execute time is free text. Parsing it with Date.Parse or TimeSpan.Parse depends on the
    ''' text and, for Date.Parse, on the current culture.
    ''' </summary>
    Private _ESMExecuteTime As String
    Public Property ESMExecuteTime() As String
        Get
            Return _ESMExecuteTime
        End Get
        Set(value As String)
            _ESMExecuteTime = value
        End Set
    End Property

    Private _ESMScriptFile As String
    Public Property ESMScriptFile() As String
        Get
            Return _ESMScriptFile
        End Get
        Set(value As String)
            _ESMScriptFile = value
        End Set
    End Property

    ''' <summary>
    ''' One master flag followed by many independent filter flags, all starting False. The master
    ''' flag doesn't reset or gate them here, so their stored values stay as set whatever the master
    ''' flag holds.
    ''' </summary>
    Private _PictureEnhancement As Boolean = False
    Public Property PictureEnhancement() As Boolean
        Get
            Return _PictureEnhancement
        End Get
        Set(value As Boolean)
            _PictureEnhancement = value
        End Set
    End Property

    Private _PicConvertTo8BppGrayScaleAdv As Boolean = False
    Public Property PicConvertTo8BppGrayScaleAdv() As Boolean
        Get
            Return _PicConvertTo8BppGrayScaleAdv
        End Get
        Set(value As Boolean)
            _PicConvertTo8BppGrayScaleAdv = value
        End Set
    End Property

    ''' <summary>
    ''' Red, green and blue removal are three separate flags. All three can be True at once.
    ''' </summary>
    Private _PicRemoveRedComponent As Boolean = False
    Public Property PicRemoveRedComponent() As Boolean
        Get
            Return _PicRemoveRedComponent
        End Get
        Set(value As Boolean)
            _PicRemoveRedComponent = value
        End Set
    End Property

    Private _PicRemoveGreenComponent As Boolean = False
    Public Property PicRemoveGreenComponent() As Boolean
        Get
            Return _PicRemoveGreenComponent
        End Get
        Set(value As Boolean)
            _PicRemoveGreenComponent = value
        End Set
    End Property

    Private _PicRemoveBlueComponent As Boolean = False
    Public Property PicRemoveBlueComponent() As Boolean
        Get
            Return _PicRemoveBlueComponent
        End Get
        Set(value As Boolean)
            _PicRemoveBlueComponent = value
        End Set
    End Property

    ''' <summary>
    ''' The four-direction and eight-direction variants are independent flags that can both be True.
    ''' Which one applies, or whether both do, is left to the reader.
    ''' </summary>
    Private _PicDelate4Directions As Boolean = False
    Public Property PicDelate4Directions() As Boolean
        Get
            Return _PicDelate4Directions
        End Get
        Set(value As Boolean)
            _PicDelate4Directions = value
        End Set
    End Property

    Private _PicDelate8Directions As Boolean = False
    Public Property PicDelate8Directions() As Boolean
        Get
            Return _PicDelate8Directions
        End Get
        Set(value As Boolean)
            _PicDelate8Directions = value
        End Set
    End Property

    Private _PicFxBitonalErode8 As Boolean = False
    Public Property PicFxBitonalErode8() As Boolean
        Get
            Return _PicFxBitonalErode8
        End Get
        Set(value As Boolean)
            _PicFxBitonalErode8 = value
        End Set
    End Property

    ''' <summary>
    ''' PicDespeckle and PicDespeckleMore are separate flags. Setting the stronger one doesn't clear
    ''' or set the other.
    ''' </summary>
    Private _PicDespeckle As Boolean = False
    Public Property PicDespeckle() As Boolean
        Get
            Return _PicDespeckle
        End Get
        Set(value As Boolean)
            _PicDespeckle = value
        End Set
    End Property

    Private _PicDespeckleMore As Boolean = False
    Public Property PicDespeckleMore() As Boolean
        Get
            Return _PicDespeckleMore
        End Get
        Set(value As Boolean)
            _PicDespeckleMore = value
        End Set
    End Property

    Private _PicBitonalRemoveIsolatedDots2x2 As Boolean = False
    Public Property PicBitonalRemoveIsolatedDots2x2() As Boolean
        Get
            Return _PicBitonalRemoveIsolatedDots2x2
        End Get
        Set(value As Boolean)
            _PicBitonalRemoveIsolatedDots2x2 = value
        End Set
    End Property

    Private _PicAutoDeskew As Boolean = False
    Public Property PicAutoDeskew() As Boolean
        Get
            Return _PicAutoDeskew
        End Get
        Set(value As Boolean)
            _PicAutoDeskew = value
        End Set
    End Property

    Private _PicRemoveHolePunch As Boolean = False
    Public Property PicRemoveHolePunch() As Boolean
        Get
            Return _PicRemoveHolePunch
        End Get
        Set(value As Boolean)
            _PicRemoveHolePunch = value
        End Set
    End Property

    Private _PicRemoveLinesHorizontal As Boolean = False
    Public Property PicRemoveLinesHorizontal() As Boolean
        Get
            Return _PicRemoveLinesHorizontal
        End Get
        Set(value As Boolean)
            _PicRemoveLinesHorizontal = value
        End Set
    End Property

    Private _PicRemoveLinesVertical As Boolean = False
    Public Property PicRemoveLinesVertical() As Boolean
        Get
            Return _PicRemoveLinesVertical
        End Get
        Set(value As Boolean)
            _PicRemoveLinesVertical = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer threshold with no initializer, so 0. A second threshold,
    ''' HelperBCConvert1bppTreshold, appears near the end with a different spelling. The two are
    ''' unrelated fields, and each name must be used exactly as written.
    ''' </summary>
    Private _PicBitonalTreshhold As Integer
    Public Property PicBitonalTreshhold() As Integer
        Get
            Return _PicBitonalTreshhold
        End Get
        Set(value As Integer)
            _PicBitonalTreshhold = value
        End Set
    End Property

    ''' <summary>
    ''' The page separator starts as Nothing. Joining page texts with String.Join(Nothing, pages)
    ''' joins them with no separator, because String.Join treats a Nothing separator as empty.
    ''' </summary>
    Private _ExtractTextAsMetafile As Boolean = False
    Public Property ExtractTextAsMetafile() As Boolean
        Get
            Return _ExtractTextAsMetafile
        End Get
        Set(value As Boolean)
            _ExtractTextAsMetafile = value
        End Set
    End Property

    Private _ExtractTextAsMetafilePageSeperator As String
    Public Property ExtractTextAsMetafilePageSeperator() As String
        Get
            Return _ExtractTextAsMetafilePageSeperator
        End Get
        Set(value As String)
            _ExtractTextAsMetafilePageSeperator = value
        End Set
    End Property

    Private _outputAsJPG As Boolean = False
    Public Property outputAsJPG() As Boolean
        Get
            Return _outputAsJPG
        End Get
        Set(value As Boolean)
            _outputAsJPG = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True, like the other protective or cleanup flags set on by default:
    ''' DeleteLogfileDaily and CheckForUpdates further down.
    ''' </summary>
    Private _LoopSecurity As Boolean = True
    Public Property LoopSecurity() As Boolean
        Get
            Return _LoopSecurity
        End Get
        Set(value As Boolean)
            _LoopSecurity = value
        End Set
    End Property

    ''' <summary>
    ''' The DPI is text "200". CInt("200") gives 200, and CInt("200dpi") throws
    ''' InvalidCastException, so any unit suffix stored here breaks the conversion.
    ''' </summary>
    Private _DPIConvert2TIF As String = "200"
    Public Property DPIConvert2TIF() As String
        Get
            Return _DPIConvert2TIF
        End Get
        Set(value As String)
            _DPIConvert2TIF = value
        End Set
    End Property

    Private _DeleteLogfileDaily As Boolean = True
    Public Property DeleteLogfileDaily() As Boolean
        Get
            Return _DeleteLogfileDaily
        End Get
        Set(value As Boolean)
            _DeleteLogfileDaily = value
        End Set
    End Property

    ''' <summary>
    ''' The log flag and log path are independent. The path stays Nothing until assigned.
    ''' </summary>
    Private _PickLog As Boolean = False
    Public Property PickLog() As Boolean
        Get
            Return _PickLog
        End Get
        Set(value As Boolean)
            _PickLog = value
        End Set
    End Property

    Private _PickLogPath As String
    Public Property PickLogPath() As String
        Get
            Return _PickLogPath
        End Get
        Set(value As String)
            _PickLogPath = value
        End Set
    End Property

    ''' <summary>
    ''' The explicit 0 gives the same value as no initializer. The unit of the delay isn't set here.
    ''' </summary>
    Private _FolderResponseDelay As Integer = 0
    Public Property FolderResponseDelay() As Integer
        Get
            Return _FolderResponseDelay
        End Get
        Set(value As Integer)
            _FolderResponseDelay = value
        End Set
    End Property

    Private _CheckForUpdates As Boolean = True
    Public Property CheckForUpdates() As Boolean
        Get
            Return _CheckForUpdates
        End Get
        Set(value As Boolean)
            _CheckForUpdates = value
        End Set
    End Property

    ''' <summary>
    ''' Master and slave are two independent flags, not one choice. Both can be True or both False.
    ''' MasterServerIP starts as Nothing either way.
    ''' </summary>
    Private _IsMasterServer As Boolean = False
    Public Property IsMasterServer() As Boolean
        Get
            Return _IsMasterServer
        End Get
        Set(value As Boolean)
            _IsMasterServer = value
        End Set
    End Property

    Private _IsSlaveServer As Boolean = False
    Public Property IsSlaveServer() As Boolean
        Get
            Return _IsSlaveServer
        End Get
        Set(value As Boolean)
            _IsSlaveServer = value
        End Set
    End Property

    Private _MasterServerIP As String
    Public Property MasterServerIP() As String
        Get
            Return _MasterServerIP
        End Get
        Set(value As String)
            _MasterServerIP = value
        End Set
    End Property

    Private _dsDigitalSign As Boolean = False
    Public Property dsDigitalSign() As Boolean
        Get
            Return _dsDigitalSign
        End Get
        Set(value As Boolean)
            _dsDigitalSign = value
        End Set
    End Property

    ''' <summary>
    ''' A stored flag only. No member here looks for a certificate, so its value reflects whatever
    ''' was assigned, not the state of any file or store.
    ''' </summary>
    Private _CertificateExists As Boolean = False
    Public Property CertificateExists() As Boolean
        Get
            Return _CertificateExists
        End Get
        Set(value As Boolean)
            _CertificateExists = value
        End Set
    End Property

    ''' <summary>
    ''' The file-owner change starts False and its value text starts as Nothing, while
    ''' ChangeFolderOwner further down starts True. File and folder ownership settings are unrelated
    ''' fields.
    ''' </summary>
    Private _ChangeFileOwner As Boolean = False
    Public Property ChangeFileOwner() As Boolean
        Get
            Return _ChangeFileOwner
        End Get
        Set(value As Boolean)
            _ChangeFileOwner = value
        End Set
    End Property

    Private _ChangeFileOwnerValue As String
    Public Property ChangeFileOwnerValue() As String
        Get
            Return _ChangeFileOwnerValue
        End Get
        Set(value As String)
            _ChangeFileOwnerValue = value
        End Set
    End Property

    ''' <summary>
    ''' The flag, pattern and file extension for this read are independent. Pattern and extension
    ''' start as Nothing.
    ''' </summary>
    Private _ReadString As Boolean = False
    Public Property ReadString() As Boolean
        Get
            Return _ReadString
        End Get
        Set(value As Boolean)
            _ReadString = value
        End Set
    End Property

    Private _ReadSTRINGRegEx As String
    Public Property ReadSTRINGRegEx() As String
        Get
            Return _ReadSTRINGRegEx
        End Get
        Set(value As String)
            _ReadSTRINGRegEx = value
        End Set
    End Property

    Private _ReadSTRINGFileExtension As String
    Public Property ReadSTRINGFileExtension() As String
        Get
            Return _ReadSTRINGFileExtension
        End Get
        Set(value As String)
            _ReadSTRINGFileExtension = value
        End Set
    End Property

    ''' <summary>
    ''' The barcode-stamp group has a value, two Integer distances starting at 1, a text factor
    ''' starting at "1" and an every-page flag. It is separate from the added-barcode group, whose
    ''' fields have similar defaults but belong to a different feature.
    ''' </summary>
    Private _AddBarcodeStamp As Boolean = False
    Public Property AddBarcodeStamp() As Boolean
        Get
            Return _AddBarcodeStamp
        End Get
        Set(value As Boolean)
            _AddBarcodeStamp = value
        End Set
    End Property

    Private _AddBarcodeStampValue As String
    Public Property AddBarcodeStampValue() As String
        Get
            Return _AddBarcodeStampValue
        End Get
        Set(value As String)
            _AddBarcodeStampValue = value
        End Set
    End Property

    Private _AddBarcodeStampDistLeft As Integer = 1
    Public Property AddBarcodeStampDistLeft() As Integer
        Get
            Return _AddBarcodeStampDistLeft
        End Get
        Set(value As Integer)
            _AddBarcodeStampDistLeft = value
        End Set
    End Property

    Private _AddBarcodeStampDistTop As Integer = 1
    Public Property AddBarcodeStampDistTop() As Integer
        Get
            Return _AddBarcodeStampDistTop
        End Get
        Set(value As Integer)
            _AddBarcodeStampDistTop = value
        End Set
    End Property

    ''' <summary>
    ''' Text, not a Single. CSng("1") gives 1. A value written with a decimal comma, such as "1,5",
    ''' is read according to the current culture when converted by CSng or Single.Parse.
    ''' </summary>
    Private _AddBarcodeStampFaktor As String = "1"
    Public Property AddBarcodeStampFaktor() As String
        Get
            Return _AddBarcodeStampFaktor
        End Get
        Set(value As String)
            _AddBarcodeStampFaktor = value
        End Set
    End Property

    Private _AddBarcodeStampEveryPage As Boolean = False
    Public Property AddBarcodeStampEveryPage() As Boolean
        Get
            Return _AddBarcodeStampEveryPage
        End Get
        Set(value As Boolean)
            _AddBarcodeStampEveryPage = value
        End Set
    End Property

    ''' <summary>
    ''' The size check is off by default while the limit starts at 10240. The limit is stored
    ''' whatever the flag holds, and the class gives it no unit.
    ''' </summary>
    Private _EmailCheckAttachmentSize As Boolean = False
    Public Property EmailCheckAttachmentSize() As Boolean
        Get
            Return _EmailCheckAttachmentSize
        End Get
        Set(value As Boolean)
            _EmailCheckAttachmentSize = value
        End Set
    End Property

    Private _EmailMaxAttachmentSize As Integer = 10240
    Public Property EmailMaxAttachmentSize() As Integer
        Get
            Return _EmailMaxAttachmentSize
        End Get
        Set(value As Integer)
            _EmailMaxAttachmentSize = value
        End Set
    End Property

    ''' <summary>
    ''' A flag only. The class touches no directory itself.
    ''' </summary>
    Private _EmptyTheRootDirectoryWhenStart As Boolean = False
    Public Property EmptyTheRootDirectoryWhenStart() As Boolean
        Get
            Return _EmptyTheRootDirectoryWhenStart
        End Get
        Set(value As Boolean)
            _EmptyTheRootDirectoryWhenStart = value
        End Set
    End Property

    ''' <summary>
    ''' DeleteBlanks flags for OCR zones 1 to 7. They belong to the zones declared earlier by number
    ''' and sit apart from them, so zone 3 uses OCRZone3DeleteBlanks even though it is declared far
    ''' away.
    ''' </summary>
    Private _OCRZone1DeleteBlanks As Boolean = False
    Public Property OCRZone1DeleteBlanks() As Boolean
        Get
            Return _OCRZone1DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone1DeleteBlanks = value
        End Set
    End Property

    Private _OCRZone2DeleteBlanks As Boolean = False
    Public Property OCRZone2DeleteBlanks() As Boolean
        Get
            Return _OCRZone2DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone2DeleteBlanks = value
        End Set
    End Property

    Private _OCRZone3DeleteBlanks As Boolean = False
    Public Property OCRZone3DeleteBlanks() As Boolean
        Get
            Return _OCRZone3DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone3DeleteBlanks = value
        End Set
    End Property

    Private _OCRZone4DeleteBlanks As Boolean = False
    Public Property OCRZone4DeleteBlanks() As Boolean
        Get
            Return _OCRZone4DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone4DeleteBlanks = value
        End Set
    End Property

    Private _OCRZone5DeleteBlanks As Boolean = False
    Public Property OCRZone5DeleteBlanks() As Boolean
        Get
            Return _OCRZone5DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone5DeleteBlanks = value
        End Set
    End Property

    Private _OCRZone6DeleteBlanks As Boolean = False
    Public Property OCRZone6DeleteBlanks() As Boolean
        Get
            Return _OCRZone6DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone6DeleteBlanks = value
        End Set
    End Property

    Private _OCRZone7DeleteBlanks As Boolean = False
    Public Property OCRZone7DeleteBlanks() As Boolean
        Get
            Return _OCRZone7DeleteBlanks
        End Get
        Set(value As Boolean)
            _OCRZone7DeleteBlanks = value
        End Set
    End Property

    ''' <summary>
    ''' CharacterReplace text for zones 1 to 7, every default the same non-ASCII literal. Because
    ''' the literal contains a character outside ASCII, the source file's encoding must be kept when
    ''' saving, or the compiled default changes.
    ''' </summary>
    Private _OCRZone1CharacterReplace As String = "—<-"
    Public Property OCRZone1CharacterReplace() As String
        Get
            Return _OCRZone1CharacterReplace
        End Get
        Set(value As String)
            _OCRZone1CharacterReplace = value
        End Set
    End Property

    ''' <summary>
    ''' Zone 2's copy of the same literal. The seven defaults are separate string literals, so
    ''' editing one leaves the other six unchanged.
    ''' </summary>
    Private _OCRZone2CharacterReplace As String = "—<-"
    Public Property OCRZone2CharacterReplace() As String
        Get
            Return _OCRZone2CharacterReplace
        End Get
        Set(value As String)
            _OCRZone2CharacterReplace = value
        End Set
    End Property

    Private _OCRZone3CharacterReplace As String = "—<-"
    Public Property OCRZone3CharacterReplace() As String
        Get
            Return _OCRZone3CharacterReplace
        End Get
        Set(value As String)
            _OCRZone3CharacterReplace = value
        End Set
    End Property

    Private _OCRZone4CharacterReplace As String = "—<-"
    Public Property OCRZone4CharacterReplace() As String
        Get
            Return _OCRZone4CharacterReplace
        End Get
        Set(value As String)
            _OCRZone4CharacterReplace = value
        End Set
    End Property

    Private _OCRZone5CharacterReplace As String = "—<-"
    Public Property OCRZone5CharacterReplace() As String
        Get
            Return _OCRZone5CharacterReplace
        End Get
        Set(value As String)
            _OCRZone5CharacterReplace = value
        End Set
    End Property

    Private _OCRZone6CharacterReplace As String = "—<-"
    Public Property OCRZone6CharacterReplace() As String
        Get
            Return _OCRZone6CharacterReplace
        End Get
        Set(value As String)
            _OCRZone6CharacterReplace = value
        End Set
    End Property

    Private _OCRZone7CharacterReplace As String = "—<-"
    Public Property OCRZone7CharacterReplace() As String
        Get
            Return _OCRZone7CharacterReplace
        End Get
        Set(value As String)
            _OCRZone7CharacterReplace = value
        End Set
    End Property

    ''' <summary>
    ''' The PDF/A standard is a free-text value starting as Nothing. It exists apart from MakePDFA,
    ''' and neither field sets the other.
    ''' </summary>
    Private _PDF_A_Standard As String
    Public Property PDF_A_Standard() As String
        Get
            Return _PDF_A_Standard
        End Get
        Set(value As String)
            _PDF_A_Standard = value
        End Set
    End Property

    ''' <summary>
    ''' A number held as text. Single.Parse("0.8") under a culture whose group separator is a dot,
    ''' such as de-DE, reads it as 8, while CultureInfo.InvariantCulture gives 0.8. The stored text
    ''' itself never changes.
    ''' </summary>
    Private _BlankSpaceDetectorValue As String = "0.8"
    Public Property BlankSpaceDetectorValue() As String
        Get
            Return _BlankSpaceDetectorValue
        End Get
        Set(value As String)
            _BlankSpaceDetectorValue = value
        End Set
    End Property

    ''' <summary>
    ''' Google Drive settings. The enable flag has no initializer while Dropbox_enabled says =
    ''' False; both start False. Base folder, folder name and file name start as Nothing.
    ''' </summary>
    Private _GDrive_enabled As Boolean
    Public Property GDrive_enabled() As Boolean
        Get
            Return _GDrive_enabled
        End Get
        Set(value As Boolean)
            _GDrive_enabled = value
        End Set
    End Property

    Private _GDrive_Basefolder As String
    Public Property GDrive_Basefolder() As String
        Get
            Return _GDrive_Basefolder
        End Get
        Set(value As String)
            _GDrive_Basefolder = value
        End Set
    End Property

    Private _GDrive_Foldername As String
    Public Property GDrive_Foldername() As String
        Get
            Return _GDrive_Foldername
        End Get
        Set(value As String)
            _GDrive_Foldername = value
        End Set
    End Property

    Private _GDrive_Filename As String
    Public Property GDrive_Filename() As String
        Get
            Return _GDrive_Filename
        End Get
        Set(value As String)
            _GDrive_Filename = value
        End Set
    End Property

    ''' <summary>
    ''' Renaming on conflict is a flag of this target only. The other targets keep their own
    ''' overwrite and new-version flags.
    ''' </summary>
    Private _GDrive_RenameFileIfExists As Boolean = False
    Public Property GDrive_RenameFileIfExists() As Boolean
        Get
            Return _GDrive_RenameFileIfExists
        End Get
        Set(value As Boolean)
            _GDrive_RenameFileIfExists = value
        End Set
    End Property

    ''' <summary>
    ''' SharePoint settings: enable and online flags, URI, folder, credentials, two conflict flags
    ''' and name fields. The URI starts as Nothing, and New Uri(Nothing) throws
    ''' ArgumentNullException.
    ''' </summary>
    Private _SharePoint_enabled As Boolean
    Public Property SharePoint_enabled() As Boolean
        Get
            Return _SharePoint_enabled
        End Get
        Set(value As Boolean)
            _SharePoint_enabled = value
        End Set
    End Property

    Private _SharePoint_Online As Boolean = False
    Public Property SharePoint_Online() As Boolean
        Get
            Return _SharePoint_Online
        End Get
        Set(value As Boolean)
            _SharePoint_Online = value
        End Set
    End Property

    Private _SharePoint_uri As String
    Public Property SharePoint_uri() As String
        Get
            Return _SharePoint_uri
        End Get
        Set(value As String)
            _SharePoint_uri = value
        End Set
    End Property

    Private _SharePoint_Folder As String
    Public Property SharePoint_Folder() As String
        Get
            Return _SharePoint_Folder
        End Get
        Set(value As String)
            _SharePoint_Folder = value
        End Set
    End Property

    Private _SharePoint_useremail As String
    Public Property SharePoint_useremail() As String
        Get
            Return _SharePoint_useremail
        End Get
        Set(value As String)
            _SharePoint_useremail = value
        End Set
    End Property

    ''' <summary>
    ''' A plain password field and, further on, SharePoint_UserEncrypted are separate Strings.
    ''' Assigning one doesn't update the other, so a reader decides which one is used.
    ''' </summary>
    Private _SharePoint_userpass As String
    Public Property SharePoint_userpass() As String
        Get
            Return _SharePoint_userpass
        End Get
        Set(value As String)
            _SharePoint_userpass = value
        End Set
    End Property

    ''' <summary>
    ''' Overwrite and new version are two independent flags. Both can be True together, and the
    ''' precedence is left to the reader.
    ''' </summary>
    Private _SharePoint_OverwriteIfExists As Boolean = False
    Public Property SharePoint_OverwriteIfExists() As Boolean
        Get
            Return _SharePoint_OverwriteIfExists
        End Get
        Set(value As Boolean)
            _SharePoint_OverwriteIfExists = value
        End Set
    End Property

    Private _SharePoint_NewVersionIfExists As Boolean = False
    Public Property SharePoint_NewVersionIfExists() As Boolean
        Get
            Return _SharePoint_NewVersionIfExists
        End Get
        Set(value As Boolean)
            _SharePoint_NewVersionIfExists = value
        End Set
    End Property

    Private _SharePoint_UserEncrypted As String
    Public Property SharePoint_UserEncrypted() As String
        Get
            Return _SharePoint_UserEncrypted
        End Get
        Set(value As String)
            _SharePoint_UserEncrypted = value
        End Set
    End Property

    ''' <summary>
    ''' SharePoint_filename and SharePoint_foldername are separate from SharePoint_Folder declared
    ''' above. Since VB names ignore case, a new member named sharepoint_folder would clash with
    ''' SharePoint_Folder, not with SharePoint_foldername.
    ''' </summary>
    Private _SharePoint_filename As String
    Public Property SharePoint_filename() As String
        Get
            Return _SharePoint_filename
        End Get
        Set(value As String)
            _SharePoint_filename = value
        End Set
    End Property

    Private _SharePoint_foldername As String
    Public Property SharePoint_foldername() As String
        Get
            Return _SharePoint_foldername
        End Get
        Set(value As String)
            _SharePoint_foldername = value
        End Set
    End Property

    ''' <summary>
    ''' Dropbox settings: enable flag, access token, file and folder names and two conflict flags.
    ''' The token starts as Nothing and is held as plain text like every other string here.
    ''' </summary>
    Private _Dropbox_enabled As Boolean = False
    Public Property Dropbox_enabled() As Boolean
        Get
            Return _Dropbox_enabled
        End Get
        Set(value As Boolean)
            _Dropbox_enabled = value
        End Set
    End Property

    Private _Dropbox_AccessToken As String
    Public Property Dropbox_AccessToken() As String
        Get
            Return _Dropbox_AccessToken
        End Get
        Set(value As String)
            _Dropbox_AccessToken = value
        End Set
    End Property

    Private _Dropbox_filename As String
    Public Property Dropbox_filename() As String
        Get
            Return _Dropbox_filename
        End Get
        Set(value As String)
            _Dropbox_filename = value
        End Set
    End Property

    Private _Dropbox_foldername As String
    Public Property Dropbox_foldername() As String
        Get
            Return _Dropbox_foldername
        End Get
        Set(value As String)
            _Dropbox_foldername = value
        End Set
    End Property

    ''' <summary>
    ''' As with the other cloud targets, overwrite and new version are independent. Both start
    ''' False, and both can be set.
    ''' </summary>
    Private _Dropbox_OverwriteIfExists As Boolean = False
    Public Property Dropbox_OverwriteIfExists() As Boolean
        Get
            Return _Dropbox_OverwriteIfExists
        End Get
        Set(value As Boolean)
            _Dropbox_OverwriteIfExists = value
        End Set
    End Property

    Private _Dropbox_NewVersionIfExists As Boolean = False
    Public Property Dropbox_NewVersionIfExists() As Boolean
        Get
            Return _Dropbox_NewVersionIfExists
        End Get
        Set(value As Boolean)
            _Dropbox_NewVersionIfExists = value
        End Set
    End Property

    ''' <summary>
    ''' Attaching the metadata file is independent of CreateMetafile. This flag can be True while no
    ''' metadata file is configured.
    ''' </summary>
    Private _AttachMetadataFileToPDF As Boolean = False
    Public Property AttachMetadataFileToPDF() As Boolean
        Get
            Return _AttachMetadataFileToPDF
        End Get
        Set(value As Boolean)
            _AttachMetadataFileToPDF = value
        End Set
    End Property

    ''' <summary>
    ''' FTP settings: server address, base folder, user, password, an encrypted password, conflict
    ''' flags and name fields, all strings starting as Nothing except the flags.
    ''' </summary>
    Private _Ftp_enabled As Boolean = False
    Public Property Ftp_enabled() As Boolean
        Get
            Return _Ftp_enabled
        End Get
        Set(value As Boolean)
            _Ftp_enabled = value
        End Set
    End Property

    Private _Ftp_ServerAddress As String
    Public Property Ftp_ServerAddress() As String
        Get
            Return _Ftp_ServerAddress
        End Get
        Set(value As String)
            _Ftp_ServerAddress = value
        End Set
    End Property

    Private _Ftp_Basefolder As String
    Public Property Ftp_Basefolder() As String
        Get
            Return _Ftp_Basefolder
        End Get
        Set(value As String)
            _Ftp_Basefolder = value
        End Set
    End Property

    Private _Ftp_username As String
    Public Property Ftp_username() As String
        Get
            Return _Ftp_username
        End Get
        Set(value As String)
            _Ftp_username = value
        End Set
    End Property

    ''' <summary>
    ''' Ftp_userpass and Ftp_UserpassEncrypted are two separate fields, so setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Private _Ftp_userpass As String
    Public Property Ftp_userpass() As String
        Get
            Return _Ftp_userpass
        End Get
        Set(value As String)
            _Ftp_userpass = value
        End Set
    End Property

    Private _Ftp_OverwriteIfExists As Boolean = False
    Public Property Ftp_OverwriteIfExists() As Boolean
        Get
            Return _Ftp_OverwriteIfExists
        End Get
        Set(value As Boolean)
            _Ftp_OverwriteIfExists = value
        End Set
    End Property

    Private _Ftp_NewVersionIfExists As Boolean = False
    Public Property Ftp_NewVersionIfExists() As Boolean
        Get
            Return _Ftp_NewVersionIfExists
        End Get
        Set(value As Boolean)
            _Ftp_NewVersionIfExists = value
        End Set
    End Property

    Private _Ftp_UserpassEncrypted As String
    Public Property Ftp_UserpassEncrypted() As String
        Get
            Return _Ftp_UserpassEncrypted
        End Get
        Set(value As String)
            _Ftp_UserpassEncrypted = value
        End Set
    End Property

    Private _Ftp_filename As String
    Public Property Ftp_filename() As String
        Get
            Return _Ftp_filename
        End Get
        Set(value As String)
            _Ftp_filename = value
        End Set
    End Property

    Private _Ftp_foldername As String
    Public Property Ftp_foldername() As String
        Get
            Return _Ftp_foldername
        End Get
        Set(value As String)
            _Ftp_foldername = value
        End Set
    End Property

    ''' <summary>
    ''' One flag shared by all upload targets rather than one per target. Changing it affects every
    ''' target that reads it.
    ''' </summary>
    Private _CloudDeleteFileAfterProcess As Boolean = False
    Public Property CloudDeleteFileAfterProcess() As Boolean
        Get
            Return _CloudDeleteFileAfterProcess
        End Get
        Set(value As Boolean)
            _CloudDeleteFileAfterProcess = value
        End Set
    End Property

    ''' <summary>
    ''' Three delete-page patterns, each with its own group selector, the G-suffixed field. A
    ''' pattern left Nothing throws ArgumentNullException if passed to New Regex. An empty pattern
    ''' matches every page text, since Regex.IsMatch(text, "") is True.
    ''' </summary>
    Private _DeletePagesWithSpecificText As Boolean = False
    Public Property DeletePagesWithSpecificText() As Boolean
        Get
            Return _DeletePagesWithSpecificText
        End Get
        Set(value As Boolean)
            _DeletePagesWithSpecificText = value
        End Set
    End Property

    Private _DeletePagesWithSpecificTextRegEx1 As String
    Public Property DeletePagesWithSpecificTextRegEx1() As String
        Get
            Return _DeletePagesWithSpecificTextRegEx1
        End Get
        Set(value As String)
            _DeletePagesWithSpecificTextRegEx1 = value
        End Set
    End Property

    Private _DeletePagesWithSpecificTextRegEx2 As String
    Public Property DeletePagesWithSpecificTextRegEx2() As String
        Get
            Return _DeletePagesWithSpecificTextRegEx2
        End Get
        Set(value As String)
            _DeletePagesWithSpecificTextRegEx2 = value
        End Set
    End Property

    Private _DeletePagesWithSpecificTextRegEx3 As String
    Public Property DeletePagesWithSpecificTextRegEx3() As String
        Get
            Return _DeletePagesWithSpecificTextRegEx3
        End Get
        Set(value As String)
            _DeletePagesWithSpecificTextRegEx3 = value
        End Set
    End Property

    ''' <summary>
    ''' Group selectors are text like the other regex groups here. Groups("1") and Groups(1) on a
    ''' Match return the same group.
    ''' </summary>
    Private _DeletePagesWithSpecificTextRegEx1G As String
    Public Property DeletePagesWithSpecificTextRegEx1G() As String
        Get
            Return _DeletePagesWithSpecificTextRegEx1G
        End Get
        Set(value As String)
            _DeletePagesWithSpecificTextRegEx1G = value
        End Set
    End Property

    Private _DeletePagesWithSpecificTextRegEx2G As String
    Public Property DeletePagesWithSpecificTextRegEx2G() As String
        Get
            Return _DeletePagesWithSpecificTextRegEx2G
        End Get
        Set(value As String)
            _DeletePagesWithSpecificTextRegEx2G = value
        End Set
    End Property

    Private _DeletePagesWithSpecificTextRegEx3G As String
    Public Property DeletePagesWithSpecificTextRegEx3G() As String
        Get
            Return _DeletePagesWithSpecificTextRegEx3G
        End Get
        Set(value As String)
            _DeletePagesWithSpecificTextRegEx3G = value
        End Set
    End Property

    ''' <summary>
    ''' A separate splitting switch from barcode splitting and fixed-count splitting. All three are
    ''' independent flags and can be True together.
    ''' </summary>
    Private _BlankPageSplitting As Boolean = False
    Public Property BlankPageSplitting() As Boolean
        Get
            Return _BlankPageSplitting
        End Get
        Set(value As Boolean)
            _BlankPageSplitting = value
        End Set
    End Property

    Private _DailyConfigBackupCreate As Boolean = False
    Public Property DailyConfigBackupCreate() As Boolean
        Get
            Return _DailyConfigBackupCreate
        End Get
        Set(value As Boolean)
            _DailyConfigBackupCreate = value
        End Set
    End Property

    ''' <summary>
    ''' A Single of 7. Fractional counts such as 7.5 can be stored, and CInt(7.5) gives 8 by
    ''' rounding to even.
    ''' </summary>
    Private _DailyConfigBackupHistory As Single = 7
    Public Property DailyConfigBackupHistory() As Single
        Get
            Return _DailyConfigBackupHistory
        End Get
        Set(value As Single)
            _DailyConfigBackupHistory = value
        End Set
    End Property

    Private _PicFXEdgeEnhance As Boolean = False
    Public Property PicFXEdgeEnhance() As Boolean
        Get
            Return _PicFXEdgeEnhance
        End Get
        Set(value As Boolean)
            _PicFXEdgeEnhance = value
        End Set
    End Property

    Private _mrcCompression As Boolean = False
    Public Property mrcCompression() As Boolean
        Get
            Return _mrcCompression
        End Get
        Set(value As Boolean)
            _mrcCompression = value
        End Set
    End Property

    ''' <summary>
    ''' The mail-body flag is separate from AttachMailbodyToFile further down. The two can be set
    ''' independently.
    ''' </summary>
    Private _GetAlsoBodyOfEmail As Boolean = False
    Public Property GetAlsoBodyOfEmail() As Boolean
        Get
            Return _GetAlsoBodyOfEmail
        End Get
        Set(value As Boolean)
            _GetAlsoBodyOfEmail = value
        End Set
    End Property

    Private _LoggedInUserFromVar As String
    Public Property LoggedInUserFromVar() As String
        Get
            Return _LoggedInUserFromVar
        End Get
        Set(value As String)
            _LoggedInUserFromVar = value
        End Set
    End Property

    ''' <summary>
    ''' A flag and a process name that starts as Nothing. The odd name is kept as written; it is
    ''' public and matched exactly by name.
    ''' </summary>
    Private _oneQ_active As Boolean = False
    Public Property oneQ_active() As Boolean
        Get
            Return _oneQ_active
        End Get
        Set(value As Boolean)
            _oneQ_active = value
        End Set
    End Property

    Private _oneQ_ProcessName As String
    Public Property oneQ_ProcessName() As String
        Get
            Return _oneQ_ProcessName
        End Get
        Set(value As String)
            _oneQ_ProcessName = value
        End Set
    End Property

    ''' <summary>
    ''' Saving attachments to a separate folder is a flag plus a folder name. The name stays Nothing
    ''' until assigned.
    ''' </summary>
    Private _EmailSaveAttachmentsInSeperateFolder As Boolean = False
    Public Property EmailSaveAttachmentsInSeperateFolder() As Boolean
        Get
            Return _EmailSaveAttachmentsInSeperateFolder
        End Get
        Set(value As Boolean)
            _EmailSaveAttachmentsInSeperateFolder = value
        End Set
    End Property

    Private _EmailSaveAttachmentsInSeperateFolderName As String
    Public Property EmailSaveAttachmentsInSeperateFolderName() As String
        Get
            Return _EmailSaveAttachmentsInSeperateFolderName
        End Get
        Set(value As String)
            _EmailSaveAttachmentsInSeperateFolderName = value
        End Set
    End Property

    ''' <summary>
    ''' Moving the input file after processing is a flag plus a target name. It is unrelated to
    ''' DeleteSource, which starts True, so both can be set at once.
    ''' </summary>
    Private _InputMoveFileAfterProcess As Boolean = False
    Public Property InputMoveFileAfterProcess() As Boolean
        Get
            Return _InputMoveFileAfterProcess
        End Get
        Set(value As Boolean)
            _InputMoveFileAfterProcess = value
        End Set
    End Property

    Private _InputMoveFileAfterProcessName As String
    Public Property InputMoveFileAfterProcessName() As String
        Get
            Return _InputMoveFileAfterProcessName
        End Get
        Set(value As String)
            _InputMoveFileAfterProcessName = value
        End Set
    End Property

    ''' <summary>
    ''' The folder and mail address for files that can't be converted start as Nothing. The
    ''' always-mail flag starts False and doesn't depend on whether the address is set.
    ''' </summary>
    Private _FileFormatNotConvertableFolder As String
    Public Property FileFormatNotConvertableFolder() As String
        Get
            Return _FileFormatNotConvertableFolder
        End Get
        Set(value As String)
            _FileFormatNotConvertableFolder = value
        End Set
    End Property

    Private _FileFormatNotConvertableEmail As String
    Public Property FileFormatNotConvertableEmail() As String
        Get
            Return _FileFormatNotConvertableEmail
        End Get
        Set(value As String)
            _FileFormatNotConvertableEmail = value
        End Set
    End Property

    Private _FileFormatNotConvertableAlwaysMail As Boolean = False
    Public Property FileFormatNotConvertableAlwaysMail() As Boolean
        Get
            Return _FileFormatNotConvertableAlwaysMail
        End Get
        Set(value As Boolean)
            _FileFormatNotConvertableAlwaysMail = value
        End Set
    End Property

    Private _AttachMailbodyToFile As Boolean = False
    Public Property AttachMailbodyToFile() As Boolean
        Get
            Return _AttachMailbodyToFile
        End Get
        Set(value As Boolean)
            _AttachMailbodyToFile = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True while ChangeFileOwner starts False. A fresh instance therefore has only the
    ''' folder-owner change enabled.
    ''' </summary>
    Private _ChangeFolderOwner As Boolean = True
    Public Property ChangeFolderOwner() As Boolean
        Get
            Return _ChangeFolderOwner
        End Get
        Set(value As Boolean)
            _ChangeFolderOwner = value
        End Set
    End Property

    ''' <summary>
    ''' Slot 7's job-split flag and value. The same pair for slots 6 down to 1 is declared near the
    ''' end of the class in reverse order and without initializers, giving the same False and
    ''' Nothing starts.
    ''' </summary>
    Private _BC7IsJobSplitter As Boolean = False
    Public Property BC7IsJobSplitter() As Boolean
        Get
            Return _BC7IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC7IsJobSplitter = value
        End Set
    End Property

    Private _BC7IsJobSplitterValue As String
    Public Property BC7IsJobSplitterValue() As String
        Get
            Return _BC7IsJobSplitterValue
        End Get
        Set(value As String)
            _BC7IsJobSplitterValue = value
        End Set
    End Property

    ''' <summary>
    ''' An IMAP folder name as free text, starting as Nothing.
    ''' </summary>
    Private _EmailImapMoveToFolder As String
    Public Property EmailImapMoveToFolder() As String
        Get
            Return _EmailImapMoveToFolder
        End Get
        Set(value As String)
            _EmailImapMoveToFolder = value
        End Set
    End Property

    ''' <summary>
    ''' A group of nine settings sharing one prefix: an enable flag and eight strings, some with
    ''' non-English names. One name contains ö, so the source file's encoding has to be preserved
    ''' for the identifier to compile the same way.
    ''' </summary>
    Private _XeroxEmbActive As Boolean = False
    Public Property XeroxEmbActive() As Boolean
        Get
            Return _XeroxEmbActive
        End Get
        Set(value As Boolean)
            _XeroxEmbActive = value
        End Set
    End Property

    Private _XeroxEmbProcessname As String
    Public Property XeroxEmbProcessname() As String
        Get
            Return _XeroxEmbProcessname
        End Get
        Set(value As String)
            _XeroxEmbProcessname = value
        End Set
    End Property

    Private _XeroxEmbDescription As String
    Public Property XeroxEmbDescription() As String
        Get
            Return _XeroxEmbDescription
        End Get
        Set(value As String)
            _XeroxEmbDescription = value
        End Set
    End Property

    Private _XeroxEmbVorlagenaufdruck As String
    Public Property XeroxEmbVorlagenaufdruck() As String
        Get
            Return _XeroxEmbVorlagenaufdruck
        End Get
        Set(value As String)
            _XeroxEmbVorlagenaufdruck = value
        End Set
    End Property

    Private _XeroxEmbAusgabefarbe As String
    Public Property XeroxEmbAusgabefarbe() As String
        Get
            Return _XeroxEmbAusgabefarbe
        End Get
        Set(value As String)
            _XeroxEmbAusgabefarbe = value
        End Set
    End Property

    ''' <summary>
    ''' Keep the non-ASCII letter in this property name exactly as written. Code elsewhere refers to
    ''' the member by this exact identifier, and name-based mappings depend on it.
    ''' </summary>
    Private _XeroxEmbAuflösung As String
    Public Property XeroxEmbAuflösung() As String
        Get
            Return _XeroxEmbAuflösung
        End Get
        Set(value As String)
            _XeroxEmbAuflösung = value
        End Set
    End Property

    Private _XeroxEmbVorlagenformat As String
    Public Property XeroxEmbVorlagenformat() As String
        Get
            Return _XeroxEmbVorlagenformat
        End Get
        Set(value As String)
            _XeroxEmbVorlagenformat = value
        End Set
    End Property

    Private _XeroxEmbXst As String
    Public Property XeroxEmbXst() As String
        Get
            Return _XeroxEmbXst
        End Get
        Set(value As String)
            _XeroxEmbXst = value
        End Set
    End Property

    Private _XeroxEmbAusgabeformat As String
    Public Property XeroxEmbAusgabeformat() As String
        Get
            Return _XeroxEmbAusgabeformat
        End Get
        Set(value As String)
            _XeroxEmbAusgabeformat = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False. When set, it sits beside the other processing switches; nothing in this class
    ''' turns those off.
    ''' </summary>
    Private _JustMoveInputfileToOutputfolder As Boolean = False
    Public Property JustMoveInputfileToOutputfolder() As Boolean
        Get
            Return _JustMoveInputfileToOutputfolder
        End Get
        Set(value As Boolean)
            _JustMoveInputfileToOutputfolder = value
        End Set
    End Property

    ''' <summary>
    ''' WebDAV settings: enable flag, URL, port as text, and user and password. The URL starts as
    ''' Nothing, and New Uri(Nothing) throws ArgumentNullException. CInt on the port text "443"
    ''' gives 443.
    ''' </summary>
    Private _Webdav_enabled As Boolean = False
    Public Property Webdav_enabled() As Boolean
        Get
            Return _Webdav_enabled
        End Get
        Set(value As Boolean)
            _Webdav_enabled = value
        End Set
    End Property

    Private _Webdav_Url As String
    Public Property Webdav_Url() As String
        Get
            Return _Webdav_Url
        End Get
        Set(value As String)
            _Webdav_Url = value
        End Set
    End Property

    Private _Webdav_Port As String
    Public Property Webdav_Port() As String
        Get
            Return _Webdav_Port
        End Get
        Set(value As String)
            _Webdav_Port = value
        End Set
    End Property

    Private _Webdav_username As String
    Public Property Webdav_username() As String
        Get
            Return _Webdav_username
        End Get
        Set(value As String)
            _Webdav_username = value
        End Set
    End Property

    Private _Webdav_password As String
    Public Property Webdav_password() As String
        Get
            Return _Webdav_password
        End Get
        Set(value As String)
            _Webdav_password = value
        End Set
    End Property

    ''' <summary>
    ''' The DA group has an enable flag, a database folder path, tags text and a Date. The
    ''' two-letter prefix is kept as it stands.
    ''' </summary>
    Private _DAenabled As Boolean = False
    Public Property DAenabled() As Boolean
        Get
            Return _DAenabled
        End Get
        Set(value As Boolean)
            _DAenabled = value
        End Set
    End Property

    Private _DAPathToDbFolder As String
    Public Property DAPathToDbFolder() As String
        Get
            Return _DAPathToDbFolder
        End Get
        Set(value As String)
            _DAPathToDbFolder = value
        End Set
    End Property

    Private _DATags As String
    Public Property DATags() As String
        Get
            Return _DATags
        End Get
        Set(value As String)
            _DATags = value
        End Set
    End Property

    ''' <summary>
    ''' = Nothing on a Date gives Date.MinValue, not a null. DAWv = Nothing stays True until a real
    ''' date is assigned, DAWv.Year is 1, and IsNothing(DAWv) returns False, because a Date is a
    ''' value type.
    ''' </summary>
    Private _DAWv As Date = Nothing
    Public Property DAWv() As Date
        Get
            Return _DAWv
        End Get
        Set(value As Date)
            _DAWv = value
        End Set
    End Property

    ''' <summary>
    ''' The image-scaling group has a flag, four Single thresholds and targets, an interpolation
    ''' name and a resolution.
    ''' </summary>
    Private _ScaleImageEnabled As Boolean = False
    Public Property ScaleImageEnabled() As Boolean
        Get
            Return _ScaleImageEnabled
        End Get
        Set(value As Boolean)
            _ScaleImageEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' = Nothing on a Single gives 0, not a missing value. An unset threshold therefore equals 0,
    ''' and the property can't tell "unset" from an assigned 0.
    ''' </summary>
    Private _ScaleImageWidthThreshold As Single = Nothing
    Public Property ScaleImageWidthThreshold() As Single
        Get
            Return _ScaleImageWidthThreshold
        End Get
        Set(value As Single)
            _ScaleImageWidthThreshold = value
        End Set
    End Property

    Private _ScaleImageHeightThreshold As Single = Nothing
    Public Property ScaleImageHeightThreshold() As Single
        Get
            Return _ScaleImageHeightThreshold
        End Get
        Set(value As Single)
            _ScaleImageHeightThreshold = value
        End Set
    End Property

    ''' <summary>
    ''' The targets also start at 0. The ratio of target to threshold is undefined while the
    ''' threshold is 0: as Singles, 0 / 0 gives NaN and 5 / 0 gives positive infinity, without
    ''' throwing.
    ''' </summary>
    Private _ScaleImageWidthTarget As Single = Nothing
    Public Property ScaleImageWidthTarget() As Single
        Get
            Return _ScaleImageWidthTarget
        End Get
        Set(value As Single)
            _ScaleImageWidthTarget = value
        End Set
    End Property

    Private _ScaleImageHeightTarget As Single = Nothing
    Public Property ScaleImageHeightTarget() As Single
        Get
            Return _ScaleImageHeightTarget
        End Get
        Set(value As Single)
            _ScaleImageHeightTarget = value
        End Set
    End Property

    ''' <summary>
    ''' The default is a literal with a space. Under Option Compare Binary, "High Quality" doesn't
    ''' equal it.
    ''' </summary>
    Private _ScaleImageInterpolation As String = "high quality"
    Public Property ScaleImageInterpolation() As String
        Get
            Return _ScaleImageInterpolation
        End Get
        Set(value As String)
            _ScaleImageInterpolation = value
        End Set
    End Property

    ''' <summary>
    ''' A Single of 92, independent of DPIConvert2TIF, which is text "200". The two resolution
    ''' settings share neither type nor value.
    ''' </summary>
    Private _ScaleImageResolution As Single = 92
    Public Property ScaleImageResolution() As Single
        Get
            Return _ScaleImageResolution
        End Get
        Set(value As Single)
            _ScaleImageResolution = value
        End Set
    End Property

    ''' <summary>
    ''' The template-manager group has three database strings, a confidence Integer of 85, a
    ''' training path and a mail address. Its use flag is separate from TemplateManagementActive
    ''' declared earlier.
    ''' </summary>
    Private _TemplateManagerNutzen As Boolean = False
    Public Property TemplateManagerNutzen() As Boolean
        Get
            Return _TemplateManagerNutzen
        End Get
        Set(value As Boolean)
            _TemplateManagerNutzen = value
        End Set
    End Property

    Private _TemplateManagerTemplateDB As String
    Public Property TemplateManagerTemplateDB() As String
        Get
            Return _TemplateManagerTemplateDB
        End Get
        Set(value As String)
            _TemplateManagerTemplateDB = value
        End Set
    End Property

    Private _TemplateManagerDoctypeDB As String
    Public Property TemplateManagerDoctypeDB() As String
        Get
            Return _TemplateManagerDoctypeDB
        End Get
        Set(value As String)
            _TemplateManagerDoctypeDB = value
        End Set
    End Property

    Private _TemplateManagerImageDB As String
    Public Property TemplateManagerImageDB() As String
        Get
            Return _TemplateManagerImageDB
        End Get
        Set(value As String)
            _TemplateManagerImageDB = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer, so 85.5 can't be kept. Under Option Strict Off, assigning 85.5 gives 86 and 84.5
    ''' gives 84, by rounding to even.
    ''' </summary>
    Private _TemplateManagerMinimumConfidence As Integer = 85
    Public Property TemplateManagerMinimumConfidence() As Integer
        Get
            Return _TemplateManagerMinimumConfidence
        End Get
        Set(value As Integer)
            _TemplateManagerMinimumConfidence = value
        End Set
    End Property

    Private _TemplateManagerTrainingspfad As String
    Public Property TemplateManagerTrainingspfad() As String
        Get
            Return _TemplateManagerTrainingspfad
        End Get
        Set(value As String)
            _TemplateManagerTrainingspfad = value
        End Set
    End Property

    Private _TemplateManagerEmail As String
    Public Property TemplateManagerEmail() As String
        Get
            Return _TemplateManagerEmail
        End Get
        Set(value As String)
            _TemplateManagerEmail = value
        End Set
    End Property

    ''' <summary>
    ''' PDF encryption settings. Both passwords start as Nothing while every permission flag starts
    ''' True. Turning on encryption without changing the flags keeps all permissions allowed.
    ''' </summary>
    Private _PdfEncryptionEnabled As Boolean = False
    Public Property PdfEncryptionEnabled() As Boolean
        Get
            Return _PdfEncryptionEnabled
        End Get
        Set(value As Boolean)
            _PdfEncryptionEnabled = value
        End Set
    End Property

    Private _PdfEncryptionUserpass As String
    Public Property PdfEncryptionUserpass() As String
        Get
            Return _PdfEncryptionUserpass
        End Get
        Set(value As String)
            _PdfEncryptionUserpass = value
        End Set
    End Property

    Private _PdfEncryptionOwnerPass As String
    Public Property PdfEncryptionOwnerPass() As String
        Get
            Return _PdfEncryptionOwnerPass
        End Get
        Set(value As String)
            _PdfEncryptionOwnerPass = value
        End Set
    End Property

    ''' <summary>
    ''' Print and PrintFull, like Copy and CopyAccess, are separate pairs of flags. Clearing one of
    ''' a pair leaves the other True.
    ''' </summary>
    Private _PdfEncryptionCanPrint As Boolean = True
    Public Property PdfEncryptionCanPrint() As Boolean
        Get
            Return _PdfEncryptionCanPrint
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanPrint = value
        End Set
    End Property

    Private _PdfEncryptionCanCopy As Boolean = True
    Public Property PdfEncryptionCanCopy() As Boolean
        Get
            Return _PdfEncryptionCanCopy
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanCopy = value
        End Set
    End Property

    Private _PdfEncryptionCanModify As Boolean = True
    Public Property PdfEncryptionCanModify() As Boolean
        Get
            Return _PdfEncryptionCanModify
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanModify = value
        End Set
    End Property

    Private _PdfEncryptionCanAddNotes As Boolean = True
    Public Property PdfEncryptionCanAddNotes() As Boolean
        Get
            Return _PdfEncryptionCanAddNotes
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanAddNotes = value
        End Set
    End Property

    Private _PdfEncryptionCanFillFields As Boolean = True
    Public Property PdfEncryptionCanFillFields() As Boolean
        Get
            Return _PdfEncryptionCanFillFields
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanFillFields = value
        End Set
    End Property

    Private _PdfEncryptionCanCopyAccess As Boolean = True
    Public Property PdfEncryptionCanCopyAccess() As Boolean
        Get
            Return _PdfEncryptionCanCopyAccess
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanCopyAccess = value
        End Set
    End Property

    Private _PdfEncryptionCanAssemble As Boolean = True
    Public Property PdfEncryptionCanAssemble() As Boolean
        Get
            Return _PdfEncryptionCanAssemble
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanAssemble = value
        End Set
    End Property

    Private _PdfEncryptionCanPrintFull As Boolean = True
    Public Property PdfEncryptionCanPrintFull() As Boolean
        Get
            Return _PdfEncryptionCanPrintFull
        End Get
        Set(value As Boolean)
            _PdfEncryptionCanPrintFull = value
        End Set
    End Property

    ''' <summary>
    ''' Uppercase text. Under Option Compare Binary, "auto" doesn't equal "AUTO".
    ''' </summary>
    Private _tifCompression As String = "AUTO"
    Public Property tifCompression() As String
        Get
            Return _tifCompression
        End Get
        Set(value As String)
            _tifCompression = value
        End Set
    End Property

    ''' <summary>
    ''' Attaching the metadata file to mail is a separate flag from AttachMetadataFileToPDF. Each
    ''' covers a different destination and neither sets the other.
    ''' </summary>
    Private _AddMetafileToEmailAsAttachment As Boolean = False
    Public Property AddMetafileToEmailAsAttachment() As Boolean
        Get
            Return _AddMetafileToEmailAsAttachment
        End Get
        Set(value As Boolean)
            _AddMetafileToEmailAsAttachment = value
        End Set
    End Property

    ''' <summary>
    ''' The XST copy flag is independent of WriteXmlCopy further down. The two can both be True.
    ''' </summary>
    Private _WriteXstCopy As Boolean = False
    Public Property WriteXstCopy() As Boolean
        Get
            Return _WriteXstCopy
        End Get
        Set(value As Boolean)
            _WriteXstCopy = value
        End Set
    End Property

    ''' <summary>
    ''' The temp path for the ESM script file sits apart from ESMScriptFile above and ESMFile below.
    ''' All three start as Nothing.
    ''' </summary>
    Private _ESMScriptFileTempStorePath As String
    Public Property ESMScriptFileTempStorePath() As String
        Get
            Return _ESMScriptFileTempStorePath
        End Get
        Set(value As String)
            _ESMScriptFileTempStorePath = value
        End Set
    End Property

    ''' <summary>
    ''' The ANSI variant of metadata output is a separate flag from CreateMetafile and doesn't turn
    ''' it on.
    ''' </summary>
    Private _CreateMetafileANSI As Boolean = False
    Public Property CreateMetafileANSI() As Boolean
        Get
            Return _CreateMetafileANSI
        End Get
        Set(value As Boolean)
            _CreateMetafileANSI = value
        End Set
    End Property

    ''' <summary>
    ''' Despite RegEx in its name this holds only a Boolean. No pattern field belongs to it in this
    ''' class. ReadDatamatrixOnLastPage further down is a second, unrelated flag.
    ''' </summary>
    Private _ReadDatamatrixOnLastPageRegEx As Boolean = False
    Public Property ReadDatamatrixOnLastPageRegEx() As Boolean
        Get
            Return _ReadDatamatrixOnLastPageRegEx
        End Get
        Set(value As Boolean)
            _ReadDatamatrixOnLastPageRegEx = value
        End Set
    End Property

    Private _GetAllBarcodes As Boolean = False
    Public Property GetAllBarcodes() As Boolean
        Get
            Return _GetAllBarcodes
        End Get
        Set(value As Boolean)
            _GetAllBarcodes = value
        End Set
    End Property

    Private _CheckIsAccountDisabled As Boolean = False
    Public Property CheckIsAccountDisabled() As Boolean
        Get
            Return _CheckIsAccountDisabled
        End Get
        Set(value As Boolean)
            _CheckIsAccountDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' The wait flag and its count are separate. The count starts at 3 even while the flag is
    ''' False, and the class gives no unit.
    ''' </summary>
    Private _WaitForFilesInUse As Boolean = False
    Public Property WaitForFilesInUse() As Boolean
        Get
            Return _WaitForFilesInUse
        End Get
        Set(value As Boolean)
            _WaitForFilesInUse = value
        End Set
    End Property

    Private _WaitForFilesInUseTime As Integer = 3
    Public Property WaitForFilesInUseTime() As Integer
        Get
            Return _WaitForFilesInUseTime
        End Get
        Set(value As Integer)
            _WaitForFilesInUseTime = value
        End Set
    End Property

    ''' <summary>
    ''' No initializer, so 0. The class doesn't say what 0 means for this wait time.
    ''' </summary>
    Private _lckFolderWaitTime As Integer
    Public Property lckFolderWaitTime() As Integer
        Get
            Return _lckFolderWaitTime
        End Get
        Set(value As Integer)
            _lckFolderWaitTime = value
        End Set
    End Property

    Private _ScriptingModuleHoldScript As Boolean = False
    Public Property ScriptingModuleHoldScript() As Boolean
        Get
            Return _ScriptingModuleHoldScript
        End Get
        Set(value As Boolean)
            _ScriptingModuleHoldScript = value
        End Set
    End Property

    ''' <summary>
    ''' No initializer, so False, like the other flags added without a default.
    ''' </summary>
    Private _PdfAdvancedImageCompressionColorDetection As Boolean
    Public Property PdfAdvancedImageCompressionColorDetection() As Boolean
        Get
            Return _PdfAdvancedImageCompressionColorDetection
        End Get
        Set(value As Boolean)
            _PdfAdvancedImageCompressionColorDetection = value
        End Set
    End Property

    ''' <summary>
    ''' A String property with no default, so Nothing until assigned.
    ''' </summary>
    Private _tm As String
    Public Property tm() As String
        Get
            Return _tm
        End Get
        Set(value As String)
            _tm = value
        End Set
    End Property

    ''' <summary>
    ''' Free text starting as Nothing.
    ''' </summary>
    Private _DataExchanger As String
    Public Property DataExchanger() As String
        Get
            Return _DataExchanger
        End Get
        Set(value As String)
            _DataExchanger = value
        End Set
    End Property

    Private _ESMFile As String
    Public Property ESMFile() As String
        Get
            Return _ESMFile
        End Get
        Set(value As String)
            _ESMFile = value
        End Set
    End Property

    ''' <summary>
    ''' No initializer, so False. It is not tied to SAPExportfile, and the export flag keeps its own
    ''' value.
    ''' </summary>
    Private _SAPExportfileANSI As Boolean
    Public Property SAPExportfileANSI() As Boolean
        Get
            Return _SAPExportfileANSI
        End Get
        Set(value As Boolean)
            _SAPExportfileANSI = value
        End Set
    End Property

    Private _ReadDatamatrixOnLastPage As Boolean
    Public Property ReadDatamatrixOnLastPage() As Boolean
        Get
            Return _ReadDatamatrixOnLastPage
        End Get
        Set(value As Boolean)
            _ReadDatamatrixOnLastPage = value
        End Set
    End Property

    ''' <summary>
    ''' A Boolean despite the Date-like spelling of its name. It holds no date value.
    ''' </summary>
    Private _WriteMetaDateToPDF As Boolean
    Public Property WriteMetaDateToPDF() As Boolean
        Get
            Return _WriteMetaDateToPDF
        End Get
        Set(value As Boolean)
            _WriteMetaDateToPDF = value
        End Set
    End Property

    ''' <summary>
    ''' Free text starting as Nothing, separate from the LDAP roots, servers and filter.
    ''' </summary>
    Private _LDAPHomeDirExchange As String
    Public Property LDAPHomeDirExchange() As String
        Get
            Return _LDAPHomeDirExchange
        End Get
        Set(value As String)
            _LDAPHomeDirExchange = value
        End Set
    End Property

    Private _TheTextInEmailBody As Boolean
    Public Property TheTextInEmailBody() As Boolean
        Get
            Return _TheTextInEmailBody
        End Get
        Set(value As Boolean)
            _TheTextInEmailBody = value
        End Set
    End Property
    ''' <summary>
    ''' No initializer, so 0. It is unrelated to PicBitonalTreshhold, and the two names differ in
    ''' spelling, so each must be used exactly as written.
    ''' </summary>
    Private _HelperBCConvert1bppTreshold As Integer
    Public Property HelperBCConvert1bppTreshold() As Integer
        Get
            Return _HelperBCConvert1bppTreshold
        End Get
        Set(value As Integer)
            _HelperBCConvert1bppTreshold = value
        End Set
    End Property

    ''' <summary>
    ''' No initializer, so False. It is independent of DeleteSource, which starts True.
    ''' </summary>
    Private _DeleteOrgFilepathAfterProcess As Boolean
    Public Property DeleteOrgFilepathAfterProcess() As Boolean
        Get
            Return _DeleteOrgFilepathAfterProcess
        End Get
        Set(value As Boolean)
            _DeleteOrgFilepathAfterProcess = value
        End Set
    End Property

    ''' <summary>
    ''' The job-split pairs for slots 6 down to 1 follow in reverse order. Each flag starts False
    ''' and each value Nothing, matching slot 7's pair declared earlier.
    ''' </summary>
    Private _BC6IsJobSplitter As Boolean
    Public Property BC6IsJobSplitter() As Boolean
        Get
            Return _BC6IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC6IsJobSplitter = value
        End Set
    End Property

    ''' <summary>
    ''' The split value is text and starts as Nothing, even when its flag is set True.
    ''' </summary>
    Private _BC6IsJobSplitterValue As String
    Public Property BC6IsJobSplitterValue() As String
        Get
            Return _BC6IsJobSplitterValue
        End Get
        Set(value As String)
            _BC6IsJobSplitterValue = value
        End Set
    End Property

    Private _BC5IsJobSplitter As Boolean
    Public Property BC5IsJobSplitter() As Boolean
        Get
            Return _BC5IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC5IsJobSplitter = value
        End Set
    End Property

    Private _BC5IsJobSplitterValue As String
    Public Property BC5IsJobSplitterValue() As String
        Get
            Return _BC5IsJobSplitterValue
        End Get
        Set(value As String)
            _BC5IsJobSplitterValue = value
        End Set
    End Property

    Private _BC4IsJobSplitter As Boolean
    Public Property BC4IsJobSplitter() As Boolean
        Get
            Return _BC4IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC4IsJobSplitter = value
        End Set
    End Property

    Private _BC4IsJobSplitterValue As String
    Public Property BC4IsJobSplitterValue() As String
        Get
            Return _BC4IsJobSplitterValue
        End Get
        Set(value As String)
            _BC4IsJobSplitterValue = value
        End Set
    End Property

    Private _BC3IsJobSplitter As Boolean
    Public Property BC3IsJobSplitter() As Boolean
        Get
            Return _BC3IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC3IsJobSplitter = value
        End Set
    End Property

    Private _BC3IsJobSplitterValue As String
    Public Property BC3IsJobSplitterValue() As String
        Get
            Return _BC3IsJobSplitterValue
        End Get
        Set(value As String)
            _BC3IsJobSplitterValue = value
        End Set
    End Property

    Private _BC2IsJobSplitter As Boolean
    Public Property BC2IsJobSplitter() As Boolean
        Get
            Return _BC2IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC2IsJobSplitter = value
        End Set
    End Property

    Private _BC2IsJobSplitterValue As String
    Public Property BC2IsJobSplitterValue() As String
        Get
            Return _BC2IsJobSplitterValue
        End Get
        Set(value As String)
            _BC2IsJobSplitterValue = value
        End Set
    End Property

    Private _BC1IsJobSplitter As Boolean
    Public Property BC1IsJobSplitter() As Boolean
        Get
            Return _BC1IsJobSplitter
        End Get
        Set(value As Boolean)
            _BC1IsJobSplitter = value
        End Set
    End Property

    Private _BC1IsJobSplitterValue As String
    Public Property BC1IsJobSplitterValue() As String
        Get
            Return _BC1IsJobSplitterValue
        End Get
        Set(value As String)
            _BC1IsJobSplitterValue = value
        End Set
    End Property

    ''' <summary>
    ''' An XML copy flag separate from the XST copy flag. Both start False.
    ''' </summary>
    Private _WriteXmlCopy As Boolean
    Public Property WriteXmlCopy() As Boolean
        Get
            Return _WriteXmlCopy
        End Get
        Set(value As Boolean)
            _WriteXmlCopy = value
        End Set
    End Property

    ''' <summary>
    ''' A flag only, separate from CreateMetafile. It changes nothing in this class.
    ''' </summary>
    Private _NoSecondMetafileIfScanToExistingPDF As Boolean
    Public Property NoSecondMetafileIfScanToExistingPDF() As Boolean
        Get
            Return _NoSecondMetafileIfScanToExistingPDF
        End Get
        Set(value As Boolean)
            _NoSecondMetafileIfScanToExistingPDF = value
        End Set
    End Property

    ''' <summary>
    ''' Converting XML and deleting the XML afterwards are two independent flags. The delete flag
    ''' can be True while conversion is off.
    ''' </summary>
    Private _ConvertXmlToPDF As Boolean
    Public Property ConvertXmlToPDF() As Boolean
        Get
            Return _ConvertXmlToPDF
        End Get
        Set(value As Boolean)
            _ConvertXmlToPDF = value
        End Set
    End Property

    Private _ConvertXmlToPDFDeleteXml As Boolean
    Public Property ConvertXmlToPDFDeleteXml() As Boolean
        Get
            Return _ConvertXmlToPDFDeleteXml
        End Get
        Set(value As Boolean)
            _ConvertXmlToPDFDeleteXml = value
        End Set
    End Property

    ''' <summary>
    ''' The embed-file group has a flag, an extension, a delete-after flag and the embedded name.
    ''' Extension and name start as Nothing. An extension written with or without a leading dot is
    ''' stored as given, with no normalizing.
    ''' </summary>
    Private _EmbeddFileInPdf As Boolean
    Public Property EmbeddFileInPdf() As Boolean
        Get
            Return _EmbeddFileInPdf
        End Get
        Set(value As Boolean)
            _EmbeddFileInPdf = value
        End Set
    End Property

    Private _EmbeddFileExtension As String
    Public Property EmbeddFileExtension() As String
        Get
            Return _EmbeddFileExtension
        End Get
        Set(value As String)
            _EmbeddFileExtension = value
        End Set
    End Property

    Private _EmbeddFileDeleteAfter As Boolean
    Public Property EmbeddFileDeleteAfter() As Boolean
        Get
            Return _EmbeddFileDeleteAfter
        End Get
        Set(value As Boolean)
            _EmbeddFileDeleteAfter = value
        End Set
    End Property

    Private _EmbeddFileEmbeddedFilename As String
    Public Property EmbeddFileEmbeddedFilename() As String
        Get
            Return _EmbeddFileEmbeddedFilename
        End Get
        Set(value As String)
            _EmbeddFileEmbeddedFilename = value
        End Set
    End Property

    ''' <summary>
    ''' A flag and a profile text. The profile starts as Nothing and isn't checked against any list
    ''' here.
    ''' </summary>
    Private _ZUGFeRD As Boolean
    Public Property ZUGFeRD() As Boolean
        Get
            Return _ZUGFeRD
        End Get
        Set(value As Boolean)
            _ZUGFeRD = value
        End Set
    End Property

    Private _ZUGFeRD_Profil As String
    Public Property ZUGFeRD_Profil() As String
        Get
            Return _ZUGFeRD_Profil
        End Get
        Set(value As String)
            _ZUGFeRD_Profil = value
        End Set
    End Property

    Private _HandwrittenOCR As Boolean
    Public Property HandwrittenOCR() As Boolean
        Get
            Return _HandwrittenOCR
        End Get
        Set(value As Boolean)
            _HandwrittenOCR = value
        End Set
    End Property

    ''' <summary>
    ''' A field name as free text, starting as Nothing.
    ''' </summary>
    Private _LDAP_Field As String
    Public Property LDAP_Field() As String
        Get
            Return _LDAP_Field
        End Get
        Set(value As String)
            _LDAP_Field = value
        End Set
    End Property

    ''' <summary>
    ''' An external-connection group of URL, user, key, business header and a resource key, all text
    ''' starting as Nothing. The resource key comes after the next group but belongs to this prefix.
    ''' </summary>
    Private _toccoURL As String
    Public Property toccoURL() As String
        Get
            Return _toccoURL
        End Get
        Set(value As String)
            _toccoURL = value
        End Set
    End Property

    Private _toccoUser As String
    Public Property toccoUser() As String
        Get
            Return _toccoUser
        End Get
        Set(value As String)
            _toccoUser = value
        End Set
    End Property

    Private _toccoAPIKey As String
    Public Property toccoAPIKey() As String
        Get
            Return _toccoAPIKey
        End Get
        Set(value As String)
            _toccoAPIKey = value
        End Set
    End Property

    Private _toccoXBusinessHeader As String
    Public Property toccoXBusinessHeader() As String
        Get
            Return _toccoXBusinessHeader
        End Get
        Set(value As String)
            _toccoXBusinessHeader = value
        End Set
    End Property

    Private _processInformationEmail As String
    Public Property processInformationEmail() As String
        Get
            Return _processInformationEmail
        End Get
        Set(value As String)
            _processInformationEmail = value
        End Set
    End Property

    ''' <summary>
    ''' A second external-connection group of URL, user, password and an advertise flag. The strings
    ''' start as Nothing and the flag False.
    ''' </summary>
    Private _vitecUrl As String
    Public Property vitecUrl() As String
        Get
            Return _vitecUrl
        End Get
        Set(value As String)
            _vitecUrl = value
        End Set
    End Property

    Private _vitecUser As String
    Public Property vitecUser() As String
        Get
            Return _vitecUser
        End Get
        Set(value As String)
            _vitecUser = value
        End Set
    End Property

    Private _vitecPassword As String
    Public Property vitecPassword() As String
        Get
            Return _vitecPassword
        End Get
        Set(value As String)
            _vitecPassword = value
        End Set
    End Property

    Private _vitecAdvertise As Boolean
    Public Property vitecAdvertise() As Boolean
        Get
            Return _vitecAdvertise
        End Get
        Set(value As Boolean)
            _vitecAdvertise = value
        End Set
    End Property

    Private _toccoResourcePK As String
    Public Property toccoResourcePK() As String
        Get
            Return _toccoResourcePK
        End Get
        Set(value As String)
            _toccoResourcePK = value
        End Set
    End Property

    ''' <summary>
    ''' Raw JSON text. Nothing here parses it, so invalid JSON is stored and returned unchanged, and
    ''' an error shows only where it is deserialized.
    ''' </summary>
    Private _OneDriveJSON As String
    Public Property OneDriveJSON() As String
        Get
            Return _OneDriveJSON
        End Get
        Set(value As String)
            _OneDriveJSON = value
        End Set
    End Property

    ''' <summary>
    ''' Also raw JSON text starting as Nothing, separate from the outgoing-mail fields above.
    ''' Neither source updates the other.
    ''' </summary>
    Private _emailOutJSON As String
    Public Property emailOutJSON() As String
        Get
            Return _emailOutJSON
        End Get
        Set(value As String)
            _emailOutJSON = value
        End Set
    End Property

    ''' <summary>
    ''' Two configuration strings held whole, starting as Nothing. Their inner format isn't defined
    ''' in this class.
    ''' </summary>
    Private _eGeckoConfig As String
    Public Property eGeckoConfig() As String
        Get
            Return _eGeckoConfig
        End Get
        Set(value As String)
            _eGeckoConfig = value
        End Set
    End Property

    Private _EfaliaConfig As String
    Public Property EfaliaConfig() As String
        Get
            Return _EfaliaConfig
        End Get
        Set(value As String)
            _EfaliaConfig = value
        End Set
    End Property


    ''' <summary>
    ''' The prompt group has a prompt, a temperature as text, a word limit, a model name and batch
    ''' JSON. All text fields start as Nothing.
    ''' </summary>
    Private _chatGPT_prompt As String
    Public Property chatGPT_prompt() As String
        Get
            Return _chatGPT_prompt
        End Get
        Set(value As String)
            _chatGPT_prompt = value
        End Set
    End Property

    ''' <summary>
    ''' A number stored as text. Single.Parse("0.7") under a culture using a dot as group separator,
    ''' such as de-DE, reads 7, while the invariant culture reads 0.7.
    ''' </summary>
    Private _chatGPT_temperature As String
    Public Property chatGPT_temperature() As String
        Get
            Return _chatGPT_temperature
        End Get
        Set(value As String)
            _chatGPT_temperature = value
        End Set
    End Property

    ''' <summary>
    ''' The explicit 0 equals the implicit default. The class gives no meaning to 0; any test for
    ''' "no limit" is left to the reader.
    ''' </summary>
    Private _chatGPT_WordLimit As Integer = 0
    Public Property chatGPT_WordLimit() As Integer
        Get
            Return _chatGPT_WordLimit
        End Get
        Set(value As Integer)
            _chatGPT_WordLimit = value
        End Set
    End Property

    Private _chatGPT_KiModell As String
    Public Property chatGPT_KiModell() As String
        Get
            Return _chatGPT_KiModell
        End Get
        Set(value As String)
            _chatGPT_KiModell = value
        End Set
    End Property

    ''' <summary>
    ''' Raw JSON text, stored and returned without parsing.
    ''' </summary>
    Private _chatGptBatchJSON As String
    Public Property chatGptBatchJSON() As String
        Get
            Return _chatGptBatchJSON
        End Get
        Set(value As String)
            _chatGptBatchJSON = value
        End Set
    End Property
End Class
End Namespace
