''' <summary>
''' The log categories and message prefixes that the steps of the service pass to Service1.Logging,
''' under the many names they use. Logging knows three levels: "error", "info" and "debug"; each
''' name maps to the level its name and uses give. Message prefixes whose texts are not in the
''' sources are empty.
''' </summary>
Friend Module LogNames
    ' error
    Public Const LogIPAErrorDatei As String = "error"
    Public Const normalerrorlog As String = "error"
    Public Const lp_err As String = "error"
    Public Const lp_derr As String = "error"
    Public Const ErrorLogFilePath As String = "error"
    Public Const conErrorsOnly As String = "error"
    Public Const itS_logging_error As String = "error"
    Public Const sErrorLog As String = "error"
    Public Const ToLogEventLog As String = "error"
    Public Const ProcessError As String = "error"
    Public Const LVerror As String = "error"
    Public Const ERR_ERROR_ As String = "error"
    Public Const sCleanUpErrorLog As String = "error"
    Public Const MyErrorStatus As String = "error"
    Public Const LogFilePath2 As String = "error"
    Public Const ERROR_LOG As String = "error"
    Public Const CurrentClassError As String = "error"
    Public Const LogLevel_Production As String = "error"
    ' info
    Public Const LogIPADatei As String = "info"
    Public Const itS_logging_main As String = "info"
    Public Const LogFilePath As String = "info"
    Public Const ToLogFile As String = "info"
    Public Const ProcessFile As String = "info"
    Public Const LogLevel_DocumentProcessingsTracing As String = "info"
    ' debug
    Public Const sLogFile As String = "debug"
    Public Const CurrentStatusName As String = "debug"
    Public Const conSub As String = "debug"
    Public Const normaldebuglog As String = "debug"
    Public Const CLASS_NAME As String = "debug"
    Public Const LVprocedure As String = "debug"
    Public Const lp_dom As String = "debug"
    Public Const SubNameString As String = "debug"
    Public Const LogLevel_DocumentProcessingsDeepTracing As String = "debug"
    Public Const CurrentClassLastUpdated As String = "debug"
    Public Const SUB_NAME As String = "debug"

    Public NotInheritable Class LogLevels
        Public Const Debug As String = "debug"
        Public Const Warn As String = "info"
    End Class
    Public NotInheritable Class enmLogCategory
        Public Const Debug As String = "debug"
        Public Const Fehler As String = "error"
    End Class
    Public NotInheritable Class Severity
        Public Const DBG_ As String = "debug"
        Public Const INFO_ As String = "info"
        Public Const INF_ As String = "info"
        Public Const ERR_ As String = "error"
    End Class
    Public NotInheritable Class LogSeverity
        Public Const INFO As String = "info"
        Public Const ERR As String = "error"
        Public Const [Error] As String = "error"
    End Class
    Public NotInheritable Class Enums
        Public NotInheritable Class LogSeverity
            Public Const INFO As String = "info"
            Public Const ERR As String = "error"
        End Class
    End Class
    Public NotInheritable Class ILogLevel
        Public Const LogLevelAdmin As String = "info"
        Public Const LogLevelDefault As String = "info"
        Public Const LogLevelWarning As String = "info"
        Public Const LogLevelDebug As String = "debug"
    End Class
    Public NotInheritable Class ptLogLevel
        Public Const ll_error As String = "error"
        Public Const ll_InfoDebug As String = "debug"
    End Class
    Public NotInheritable Class ProtokollLevel
        Public Const info As String = "info"
        Public Const warn As String = "info"
    End Class
    Public NotInheritable Class Logtypes
        Public Const Debug As String = "debug"
    End Class
    ''' <summary>Module names passed where Logging takes the caller's name.</summary>
    Public NotInheritable Class ptModules
        Public Const Document_splitting As String = "Document_splitting"
    End Class

    ' Event log of the service (WriteToEventLog): source and log name.
    Public Const EventLogDisplayName As String = "IPA-Server"
    Public Const EventLogProtokoll As String = "Application"

    ' Names of the conversion threads (ThreadID) that ConvertToPdfA tells apart.
    Public Const itS_threaded_main_gd_convert_to_pdfa As String = "gd_convert_to_pdfa"
    Public Const itS_threaded_main_gd_convert_to_pdfa_news_line As String = "gd_convert_to_pdfa_news_line"
    Public Const itS_threaded_main_gd_convert_to_pdfa_via_config As String = "gd_convert_to_pdfa_via_config"
    Public Const itS_threaded_main_gd_convert_to_pdfa_via_api As String = "gd_convert_to_pdfa_via_api"
    Public Const c_thread_Converting_to_PDF As String = "Converting_to_PDF"

    ''' <summary>File-name marker of the parts the text page splitting writes (parts are not split again).</summary>
    Public Const conSkipOdf As String = "_skip"

    ' Message prefixes: texts not in the sources.
    Public Const MY_LeftText As String = ""
    Public Const IfStringContains_2 As String = ""
    Public Const TextExtraction_1 As String = ""
    Public Const TextExtraction_2 As String = ""
    Public Const TextExtraction_3 As String = ""
    Public Const TextExtraction_4 As String = ""
    Public Const SearchALL_3 As String = ""
    Public Const RegexMatch_1 As String = ""
    Public Const RegexMatch_2 As String = ""
    Public Const PrintPDF_1 As String = ""
    Public Const PrintPDF_2 As String = ""
    Public Const PrintPDF_3 As String = ""
    Public Const PrintPDF_4 As String = ""
    Public Const PrintPDF_5 As String = ""
    Public Const PrintPDF_6 As String = ""
    Public Const PrintPDF_7 As String = ""
    Public Const PrintPDF_8 As String = ""
    Public Const AES_Decrypt_1 As String = ""
    Public Const EmailAlternativeTextAttachmentTooLarge1 As String = ""
    Public Const EmailAlternativeTextAttachmentTooLarge2 As String = ""
    Public Const EmailAlternativeTextAttachmentTooLarge3 As String = ""

    ''' <summary>Passphrase of the SMTP password in the database: not in the sources.</summary>
    Public Const MY_AES_Passphraseh As String = ""
End Module

''' <summary>Logging levels by number ([Enum].GetName(GetType(LogLevel), n) gives the level name).</summary>
Friend Enum LogLevel
    none = 0
    [error] = 1
    warn = 2
    info = 3
    debug = 4
End Enum

Namespace Global.SELLENEX
    Friend NotInheritable Class GlobalVars
        Public Const Application_Name As String = "IPA-Server"
    End Class
End Namespace

''' <summary>My.Computer under the name some steps use.</summary>
Friend NotInheritable Class ComputerAccess
    Public Shared ReadOnly Property Computer As Microsoft.VisualBasic.Devices.ServerComputer
        Get
            Return My.Computer
        End Get
    End Property
End Class
