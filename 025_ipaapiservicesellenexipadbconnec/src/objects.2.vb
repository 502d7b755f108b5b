Imports System
Imports System.Collections.Generic

''' <summary>
''' Objekt des Workflowroots
''' </summary>
Public Class WorkflowRoot_Object
    ''' <summary>
    ''' Datenbankid des Workflowroots
    ''' </summary>
    Private _ID As Integer
    ''' <summary>
    ''' Name des Workflows
    ''' </summary>
    Private _Name As String
    ''' <summary>
    ''' Held as raw text and never parsed or validated here, so any format is accepted; it reads
    ''' Nothing until assigned, and whatever checks a deadline against it has to interpret the
    ''' text itself.
    ''' </summary>
    Private _MaxTimespan As String
    ''' <summary>
    ''' The comma-separated address list described on the property is stored as one string, and
    ''' nothing here splits, trims or validates it, so readers must split it on commas
    ''' themselves before sending anything.
    ''' </summary>
    Private _AlertEmails As String

    ''' <summary>
    ''' Like every property in these classes, this is a plain get/set over its backing field
    ''' with no checks or side effects; an Integer ID reads 0 until a value is assigned.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property
    ''' <summary>
    ''' Name reads Nothing until assigned; no length, emptiness or uniqueness rule is kept here.
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property
    ''' <summary>
    ''' Geforderte Zeitspanne, in der dieser Workflowroot bearbeitet sein muss 
    ''' </summary>
    Public Property MaxTimespan() As String
        Get
            Return Me._MaxTimespan
        End Get
        Set(ByVal value As String)
            Me._MaxTimespan = value
        End Set
    End Property

    ''' <summary>
    ''' komma getrennte Liste an Email-Adressen, die nach Ablauf der 
    ''' vorgegebenen Zeit benachrichtigt werden
    ''' </summary>
    Public Property AlertEmails() As String
        Get
            Return Me._AlertEmails
        End Get
        Set(ByVal value As String)
            Me._AlertEmails = value
        End Set
    End Property
End Class

''' <summary>
''' Workflowschritt-Objekt
''' </summary>
Public Class WorkflowStep_Object
    ''' <summary>
    ''' Datenbankid des Workflowschritts
    ''' </summary>
    Private _ID As Integer
    ''' <summary>
    ''' Datenbankid des Workflowroots
    ''' </summary>
    Private _WFID As Integer
    ''' <summary>
    ''' Beschreibung des Workflowschritts
    ''' </summary>
    Private _Title As String
    ''' <summary>
    ''' Geforderte Zeitspanne, in der dieser Schritt bearbeitet sein muss 
    ''' </summary>
    Private _MaxTimespan As String
    ''' <summary>
    ''' Zählung der Schritte innerhalb des Workflows
    ''' </summary>
    Private _StepCount As Integer

    ''' <summary>
    ''' The step's own database id per its field comment; 0 until set, with no check against
    ''' other steps.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property
    ''' <summary>
    ''' Per its field comment this holds the owning workflow root's database id, but nothing
    ''' here ties it to a WorkflowRoot_Object instance or checks that such a root exists.
    ''' </summary>
    Public Property WFID() As Integer
        Get
            Return Me._WFID
        End Get
        Set(ByVal value As Integer)
            Me._WFID = value
        End Set
    End Property
    ''' <summary>
    ''' Title is free text with no rule kept here; Nothing until set.
    ''' </summary>
    Public Property Title() As String
        Get
            Return Me._Title
        End Get
        Set(ByVal value As String)
            Me._Title = value
        End Set
    End Property
    ''' <summary>
    ''' Independent of the root's MaxTimespan: both are plain strings, and nothing checks that a
    ''' step's span fits inside its workflow's span.
    ''' </summary>
    Public Property MaxTimespan() As String
        Get
            Return Me._MaxTimespan
        End Get
        Set(ByVal value As String)
            Me._MaxTimespan = value
        End Set
    End Property
    ''' <summary>
    ''' The position of the step within its workflow per its field comment; the code enforces no
    ''' start value, no gaps rule and no uniqueness, so two steps may share a count and both
    ''' read 0 until set.
    ''' </summary>
    Public Property StepCount() As Integer
        Get
            Return Me._StepCount
        End Get
        Set(ByVal value As Integer)
            Me._StepCount = value
        End Set
    End Property
End Class

''' <summary>
''' Workflowbox Object
''' </summary>
Public Class WorkflowBox_Object
    ''' <summary>
    ''' DatenbankID des Objektes
    ''' </summary>
    Private _ID As Integer
    ''' <summary>
    ''' Ausgeschriebener Name
    ''' </summary>
    Private _Name As String
    ''' <summary>
    ''' Only an id and a display name; both default to 0 and Nothing.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property
End Class

''' <summary>
''' Gathers what one expiry notice needs: which level ran out (step, whole workflow or both, as
''' two separate flags), the document concerned, the step and workflow ids it sits in, when it
''' expired, and the recipient string.
''' </summary>
Public Class WorkflowAlertMail_Object
    ''' <summary>
    ''' Step überschritten
    ''' </summary>
    Private _StepExpired As Boolean = False
    ''' <summary>
    ''' Workflow überschritten
    ''' </summary>
    Private _RootExpired As Boolean = False
    ''' <summary>
    ''' WFStep expired for document
    ''' </summary>
    Private _ExpiredDocID As Integer
    ''' <summary>
    ''' Plain Integer ids with no link enforced to WorkflowStep_Object or WorkflowRoot_Object;
    ''' both read 0 until set.
    ''' </summary>
    Private _IsInWFStep As Integer
    Private _IsInWF As Integer
    ''' <summary>
    ''' A Date field that is never assigned reads 1/1/0001 00:00:00 (Date.MinValue), not
    ''' Nothing, so an unset expiry time looks like a very old date rather than a missing one.
    ''' </summary>
    Private _ExpiredOn As Date
    ''' <summary>
    ''' Welche Adressen sind für den Alert eingetragen
    ''' </summary>
    Private _EmailsToAlert As String

    ''' <summary>
    ''' The two flags are independent, so StepExpired and RootExpired may both be True for the
    ''' same document, or both False.
    ''' </summary>
    Public Property StepExpired() As Boolean
        Get
            Return Me._StepExpired
        End Get
        Set(ByVal value As Boolean)
            Me._StepExpired = value
        End Set
    End Property

    Public Property RootExpired() As Boolean
        Get
            Return Me._RootExpired
        End Get
        Set(ByVal value As Boolean)
            Me._RootExpired = value
        End Set
    End Property

    ''' <summary>
    ''' Per the field comment, the id of the document whose step ran out; 0 until set.
    ''' </summary>
    Public Property ExpiredDocID() As Integer
        Get
            Return Me._ExpiredDocID
        End Get
        Set(ByVal value As Integer)
            Me._ExpiredDocID = value
        End Set
    End Property
    Public Property IsInWFStep() As Integer
        Get
            Return Me._IsInWFStep
        End Get
        Set(ByVal value As Integer)
            Me._IsInWFStep = value
        End Set
    End Property
    Public Property IsInWF() As Integer
        Get
            Return Me._IsInWF
        End Get
        Set(ByVal value As Integer)
            Me._IsInWF = value
        End Set
    End Property

    Public Property ExpiredOn() As Date
        Get
            Return Me._ExpiredOn
        End Get
        Set(ByVal value As Date)
            Me._ExpiredOn = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the addresses as a single raw string, in the same form as
    ''' WorkflowRoot_Object.AlertEmails; it is not split or checked here.
    ''' </summary>
    Public Property EmailsToAlert() As String
        Get
            Return Me._EmailsToAlert
        End Get
        Set(ByVal value As String)
            Me._EmailsToAlert = value
        End Set
    End Property

    ''' <summary>
    ''' Together with the field initializers this means every new instance starts with both
    ''' flags False, while the other fields keep their type defaults: ExpiredDocID, IsInWFStep
    ''' and IsInWF are 0, ExpiredOn is Date.MinValue and EmailsToAlert is Nothing.
    ''' </summary>
    Public Sub New()
        Me.StepExpired = False
        Me.RootExpired = False
    End Sub
End Class


''' <summary>
''' Abgelaufener Workflow
''' </summary>
Public Class WFExpired_Object

    ''' <summary>
    ''' Datenbankid des Workflowroots
    ''' </summary>
    Private _ID As Integer
    ''' <summary>
    ''' Defined timespan
    ''' </summary>
    Private _timespan As String

    ''' <summary>
    ''' Liste der Emails(strings)
    ''' </summary>
    Private _mails As String

    ''' <summary>
    ''' Per its field comment, the database id of the workflow root that ran out.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property

    ''' <summary>
    ''' Carries the defined span as text, like MaxTimespan elsewhere; it is not parsed here, so
    ''' comparing it against elapsed time is left to the caller.
    ''' </summary>
    Public Property timespan() As String
        Get
            Return Me._timespan
        End Get
        Set(ByVal value As String)
            Me._timespan = value
        End Set
    End Property

    ''' <summary>
    ''' Despite the list wording on its field comment, this is one String, not a collection; any
    ''' splitting into separate addresses happens outside this class.
    ''' </summary>
    Public Property mails() As String
        Get
            Return Me._mails
        End Get
        Set(ByVal value As String)
            Me._mails = value
        End Set
    End Property


End Class

''' <summary>
''' A named view with an image id, a room flag and an optional document type filter.
''' </summary>
Public Class ViewObject_Object
    Private _ID As Integer
    Private _ImageID As Integer
    Private _Name As String
    ''' <summary>
    ''' An Integer rather than a Boolean, and nothing restricts it to 0 or 1, so any Integer
    ''' value is stored as given.
    ''' </summary>
    Private _IsInRoom As Integer

    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property

    Public Property ImageID() As Integer
        Get
            Return Me._ImageID
        End Get
        Set(ByVal value As Integer)
            Me._ImageID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property

    Public Property IsInRoom() As Integer
        Get
            Return Me._IsInRoom
        End Get
        Set(ByVal value As Integer)
            Me._IsInRoom = value
        End Set
    End Property

    ''' <summary>
    ''' An auto-implemented property with no initializer, so on a new instance it is Nothing,
    ''' unlike userList in the summary classes below; a caller must assign a list before adding
    ''' ids to it.
    ''' </summary>
    Public Property FilteredDoctypeIDs() As List(Of Integer)


End Class

''' <summary>
''' One stored document entry, with its own id, its name, a room flag and two Integer
''' references.
''' </summary>
Public Class ViewDataset_Object
    Private _ID As Integer
    Private _Name As String
    Private _IsInRoom As Integer
    ''' <summary>
    ''' Integer references that default to 0; nothing here checks that they point at an existing
    ''' view or dataset.
    ''' </summary>
    Private _ViewObjectID As Integer
    Private _PrimaryDatasetID As Integer
    ''' <summary>
    ''' Primärschlüssel - ID
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property

    ''' <summary>
    ''' Dokumentname
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property

    ''' <summary>
    ''' Dieses Dokument ist in einem Raum und nicht im Archiv abgelegt
    ''' </summary>
    Public Property IsInRoom() As Integer
        Get
            Return Me._IsInRoom
        End Get
        Set(ByVal value As Integer)
            Me._IsInRoom = value
        End Set
    End Property
    Public Property ViewObjectID() As Integer
        Get
            Return Me._ViewObjectID
        End Get
        Set(ByVal value As Integer)
            Me._ViewObjectID = value
        End Set
    End Property
    Public Property PrimaryDatasetID() As Integer
        Get
            Return Me._PrimaryDatasetID
        End Get
        Set(ByVal value As Integer)
            Me._PrimaryDatasetID = value
        End Set
    End Property
End Class

''' <summary>
''' Logobjekt
''' </summary>
Public Class Log_Object
    ''' <summary>
    ''' Zeitpunkt des Logeintrages
    ''' </summary>
    Private _timestamp As DateTime
    ''' <summary>
    ''' Text
    ''' </summary>
    Private _loginfo As String

    ''' <summary>
    ''' maria version log
    ''' </summary>
    Private _mariaDBver As String


    ''' <summary>
    ''' Zeitpunkt des Logeintrages
    ''' </summary>
    Public Property timestamp() As DateTime
        Get
            ' Reads Date.MinValue until set, because DateTime is a value type.
            Return Me._timestamp
        End Get
        Set(ByVal value As DateTime)
            Me._timestamp = value
        End Set
    End Property

    ''' <summary>
    ''' Text
    ''' </summary>
    Public Property loginfo() As String
        Get
            Return Me._loginfo
        End Get
        Set(ByVal value As String)
            Me._loginfo = value
        End Set
    End Property


    ''' <summary>
    ''' Text
    ''' </summary>
    Public Property mariaDBver() As String
        Get
            Return Me._mariaDBver
        End Get
        Set(ByVal value As String)
            Me._mariaDBver = value
        End Set
    End Property
End Class

''' <summary>
''' One usage record per processed input: when it ran, the input file name, three token counts,
''' two character counts, a page count and a licence key, all plain fields with no calculation
''' between them.
''' </summary>
Public Class ChatGptLog_Object
    ''' <summary>
    ''' Zeitpunkt des Logeintrages
    ''' </summary>
    Private _timestamp As DateTime

    ''' <summary>
    ''' Text
    ''' </summary>
    Private _inputfilename As String

    ''' <summary>
    ''' A DateTime value, so it reads Date.MinValue rather than Nothing when never assigned.
    ''' </summary>
    Public Property timestamp() As DateTime
        Get
            Return Me._timestamp
        End Get
        Set(ByVal value As DateTime)
            Me._timestamp = value
        End Set
    End Property

    ''' <summary>
    ''' Text
    ''' </summary>
    Public Property inputfilename() As String
        Get
            Return Me._inputfilename
        End Get
        Set(ByVal value As String)
            Me._inputfilename = value
        End Set
    End Property

    Private _prompt_tokens As Integer
    ''' <summary>
    ''' Tokens counted on the request side; 0 until set, and the class does not check for
    ''' negative values.
    ''' </summary>
    Public Property prompt_tokens() As Integer
        Get
            Return Me._prompt_tokens
        End Get
        Set(ByVal value As Integer)
            Me._prompt_tokens = value
        End Set
    End Property

    'tokens , used for completion response 
    Private _completion_tokens As Integer

    ''' <summary>
    ''' Tokens from Answer(the response)
    ''' </summary>
    Public Property completion_tokens() As Integer
        Get
            Return Me._completion_tokens
        End Get
        Set(ByVal value As Integer)
            Me._completion_tokens = value
        End Set
    End Property

    ''' <summary>
    ''' The entire amount of processed tokens
    ''' </summary>
    Private _total_tokens As Integer
    ''' <summary>
    ''' Stored independently and never calculated from the other two counts: with prompt_tokens
    ''' 120 and completion_tokens 30, total_tokens stays 0 unless a caller assigns 150, and
    ''' nothing keeps the three consistent.
    ''' </summary>
    Public Property total_tokens() As Integer
        Get
            Return Me._total_tokens
        End Get
        Set(ByVal value As Integer)
            Me._total_tokens = value
        End Set
    End Property

    ''' <summary>
    ''' The amount of characters of the original CSV-Document which has been uploaded for processing
    ''' </summary>
    Private _documentCharactersCount As Integer
    ''' <summary>
    ''' An Integer, so it can hold at most 2,147,483,647 characters; assigning a larger Long
    ''' throws an OverflowException when it is narrowed.
    ''' </summary>
    Public Property documentCharactersCount() As Integer
        Get
            Return Me._documentCharactersCount
        End Get
        Set(ByVal value As Integer)
            Me._documentCharactersCount = value
        End Set
    End Property

    ''' <summary>
    ''' The amount of characters of promptmessage+prompt+document
    ''' </summary>
    Private _promptCharactersCount As Integer
    ''' <summary>
    ''' Its field comment says this count includes the document, so it would normally be at
    ''' least documentCharactersCount, but that relation is not enforced.
    ''' </summary>
    Public Property promptCharactersCount() As Integer
        Get
            Return Me._promptCharactersCount
        End Get
        Set(ByVal value As Integer)
            Me._promptCharactersCount = value
        End Set
    End Property

    Private _AnzahlSeiten As Integer
    ''' <summary>
    ''' Page count for this record; it reads 0 until set, and this class does no counting
    ''' itself.
    ''' </summary>
    Public Property AnzahlSeiten() As Integer
        Get
            Return Me._AnzahlSeiten
        End Get
        Set(ByVal value As Integer)
            Me._AnzahlSeiten = value
        End Set
    End Property

    Private _licensekey As String
    ''' <summary>
    ''' Held as a plain string exactly as given, with no format or validity check.
    ''' </summary>
    Public Property licensekey() As String
        Get
            Return Me._licensekey
        End Get
        Set(ByVal value As String)
            Me._licensekey = value
        End Set
    End Property
End Class


''' <summary>
''' A usage total for one year and month filter and one account: when the query ran, token and
''' page sums, the users seen and a licence key; it stores the figures but does not add them up
''' itself.
''' </summary>
Public Class ChatGPTLogMonthlySummary
    ''' <summary>
    ''' Zeitpunkt des Zugriffes auf die Logdatei
    ''' </summary>
    Private _QueryDate As DateTime
    Public Property QueryDate() As DateTime
        Get
            Return Me._QueryDate
        End Get
        Set(ByVal value As DateTime)
            Me._QueryDate = value
        End Set
    End Property

    ''' <summary>
    ''' Year and month default to 0 and carry no range check, so a month of 0 or 13 is stored
    ''' without complaint.
    ''' </summary>
    Private _FilteredYear As Integer
    Public Property FilteredYear() As Integer
        Get
            Return Me._FilteredYear
        End Get
        Set(ByVal value As Integer)
            Me._FilteredYear = value
        End Set
    End Property
    Private _FilteredMonth As Integer
    Public Property FilteredMonth() As Integer
        Get
            Return Me._FilteredMonth
        End Get
        Set(ByVal value As Integer)
            Me._FilteredMonth = value
        End Set
    End Property

    ''' <summary>
    ''' Bearbeiter Name
    ''' </summary>
    Private _AccountName As String
    Public Property AccountName() As String
        Get
            Return Me._AccountName
        End Get
        Set(ByVal value As String)
            Me._AccountName = value
        End Set
    End Property

    ''' <summary>
    ''' Bearbeiter-Mail
    ''' </summary>
    Private _AccountMail As String
    Public Property AccountMail() As String
        Get
            Return Me._AccountMail
        End Get
        Set(ByVal value As String)
            Me._AccountMail = value
        End Set
    End Property
    ''' <summary>
    ''' The entire amount of processed tokens 
    ''' </summary>
    Private _TotalTokens As Integer
    ''' <summary>
    ''' Token sums across many records can exceed Integer.MaxValue; with Visual Basic's default
    ''' overflow checking, adding past that limit throws an OverflowException instead of
    ''' wrapping round.
    ''' </summary>
    Public Property TotalTokens() As Integer
        Get
            Return Me._TotalTokens
        End Get
        Set(ByVal value As Integer)
            Me._TotalTokens = value
        End Set
    End Property

    ''' <summary>
    ''' The entire amount of processed pages
    ''' </summary>
    Private _TotalPages As Integer
    ''' <summary>
    ''' Page total for the filtered month; 0 until set.
    ''' </summary>
    Public Property TotalPages() As Integer
        Get
            Return Me._TotalPages
        End Get
        Set(ByVal value As Integer)
            Me._TotalPages = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, and the getter returns that same instance, so calling Add on it
    ''' through the getter changes this summary directly; nothing removes duplicates, so a user
    ''' added twice appears twice.
    ''' </summary>
    Private _userList As New List(Of String)
    Public Property userList() As List(Of String)
        Get
            Return Me._userList
        End Get
        Set(ByVal value As List(Of String))
            ' Stores the caller's list reference instead of a copy, so later changes to that
            ' list show up here; assigning Nothing makes the getter return Nothing.
            Me._userList = value
        End Set
    End Property

    Private _licensekey As String
    Public Property licensekey() As String
        Get
            Return Me._licensekey
        End Get
        Set(ByVal value As String)
            Me._licensekey = value
        End Set
    End Property


End Class

''' <summary>
''' Has the same shape as the monthly summary, but it splits tokens into prompt and completion
''' counts and carries no page total.
''' </summary>
Public Class ChatGPTLogDaylySummary
    ''' <summary>
    ''' Zeitpunkt des Zugriffes auf die Logdatei
    ''' </summary>
    Private _QueryDate As DateTime
    Public Property QueryDate() As DateTime
        Get
            Return Me._QueryDate
        End Get
        Set(ByVal value As DateTime)
            Me._QueryDate = value
        End Set
    End Property

    Private _FilteredYear As Integer
    Public Property FilteredYear() As Integer
        Get
            Return Me._FilteredYear
        End Get
        Set(ByVal value As Integer)
            Me._FilteredYear = value
        End Set
    End Property
    Private _FilteredMonth As Integer
    Public Property FilteredMonth() As Integer
        Get
            Return Me._FilteredMonth
        End Get
        Set(ByVal value As Integer)
            Me._FilteredMonth = value
        End Set
    End Property

    ''' <summary>
    ''' Bearbeiter Name
    ''' </summary>
    Private _AccountName As String
    Public Property AccountName() As String
        Get
            Return Me._AccountName
        End Get
        Set(ByVal value As String)
            Me._AccountName = value
        End Set
    End Property

    ''' <summary>
    ''' Bearbeiter-Mail
    ''' </summary>
    Private _AccountMail As String
    Public Property AccountMail() As String
        Get
            Return Me._AccountMail
        End Get
        Set(ByVal value As String)
            Me._AccountMail = value
        End Set
    End Property
    ''' <summary>
    ''' The entire amount of processed tokens 
    ''' </summary>
    Private _TotalTokens As Integer
    Public Property TotalTokens() As Integer
        Get
            Return Me._TotalTokens
        End Get
        Set(ByVal value As Integer)
            Me._TotalTokens = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from TotalTokens: setting CompletionTokens 30 and PromptTokens 120 leaves
    ''' TotalTokens at 0 unless 150 is assigned to it.
    ''' </summary>
    Private _CompletionTokens As Integer
    Public Property CompletionTokens() As Integer
        Get
            Return Me._CompletionTokens
        End Get
        Set(ByVal value As Integer)
            Me._CompletionTokens = value
        End Set
    End Property
    Private _PromptTokens As Integer
    Public Property PromptTokens() As Integer
        Get
            Return Me._PromptTokens
        End Get
        Set(ByVal value As Integer)
            Me._PromptTokens = value
        End Set
    End Property

    ''' <summary>
    ''' Behaves like the monthly userList: the getter returns one shared instance that starts
    ''' empty, and the setter replaces it by reference.
    ''' </summary>
    Private _userList As New List(Of String)
    Public Property userList() As List(Of String)
        Get
            Return Me._userList
        End Get
        Set(ByVal value As List(Of String))
            Me._userList = value
        End Set
    End Property

    Private _licensekey As String
    Public Property licensekey() As String
        Get
            Return Me._licensekey
        End Get
        Set(ByVal value As String)
            Me._licensekey = value
        End Set
    End Property

End Class

''' <summary>
''' A named anchor pointing at one document record, stored as a row id, the label an editor gave
''' it and the linked id.
''' </summary>
Public Class AnkerLink_Object
    ''' <summary>
    ''' Die eindeutige ID des Links(in der Tabelle)
    ''' </summary>
    Private _AnkerLinkID As Integer
    Public Property AnkerLinkID() As Integer
        Get
            Return Me._AnkerLinkID
        End Get
        Set(ByVal value As Integer)
            Me._AnkerLinkID = value
        End Set
    End Property

    ''' <summary>
    ''' der vom Bearbeiter vergebene Ankername
    ''' </summary>
    Private _Anker As String
    ''' <summary>
    ''' No uniqueness or emptiness rule is kept here, so several links may carry the same anchor
    ''' name.
    ''' </summary>
    Public Property Anker() As String
        Get
            Return Me._Anker
        End Get
        Set(ByVal value As String)
            Me._Anker = value
        End Set
    End Property

    ''' <summary>
    ''' Die ID des verknüpften Primärdokumentes in Our Dataset Table
    ''' </summary>
    Private _linked_viewdatasetID As Integer
    ''' <summary>
    ''' Per its field comment, the id of the linked primary document in the dataset table; it is
    ''' 0 until set and is not checked against ViewDataset_Object ids.
    ''' </summary>
    Public Property linked_viewdatasetID() As Integer
        Get
            Return Me._linked_viewdatasetID
        End Get
        Set(ByVal value As Integer)
            Me._linked_viewdatasetID = value
        End Set
    End Property
End Class
