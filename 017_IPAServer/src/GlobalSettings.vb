''' <summary>
''' Keeps process-wide settings as Shared fields, so every caller reads and writes the same values
''' without an instance. They cover notification and licence strings, webhook and chat endpoint
''' values taken from ip members, AI quota numbers, and a list of temporary document paths. The
''' nested LogType holds the level texts.
''' </summary>
Public Class GlobalSettings
    Public Shared AiBudget As Int32
    ''' <summary>
    ''' One List instance for the whole process. List(Of T) does not lock, so callers that add paths
    ''' from several threads must synchronise.
    ''' </summary>
    Public Shared AllTempDocsToDeleteAfterProgramEnd As New List(Of String)
    Public Shared notificationErrorTo As String = ""
    Public Shared LicensekeyString As String = ""
    Public Shared LicenseLicensedUserEmail As String = ""
    Public Shared BudgetWebhookNotifierJson As String = ip.x01507
    Public Shared webhookUrl As String = ip.x01548
    Public Shared LizenzsperrUrl As String = ip.x01549
    Public Shared webhookUrl_WarningAiOverlimit As String = ip.x01509
    Public Shared ChatApiKey3und4 As String = ip.x01510
    Public Shared ChatRequestBaseUri3und4 As String = ip.x01511
    Public Shared ChatApiKey5Sweden As String = ip.x01512
    Public Shared ChatRequestBaseUri5Sweden As String = ip.x01513
    Public Shared ChatApiKey5France As String = ip.x01514
    Public Shared ChatRequestBaseUri5France As String = ip.x01515
    ''' <summary>
    ''' These are plain fields, not constants, so they can be changed at run time. Defaults: trial
    ''' and 100 are both 7, 1000 is 30, 10000 is 125.
    ''' </summary>
    Public Shared AITrial As Integer = 7
    Public Shared AI100 As Integer = 7
    Public Shared AI1000 As Integer = 30
    Public Shared AI10000 As Integer = 125
    Public Shared csIpasuite01 As String = ip.x01516
    ' Endpoint formats ({0} model, {1} deployment) and the end marker of an AI answer block: their
    ' texts are not in the sources.
    Public Shared ChatBaseUriEndpoint As String = ""
    Public Shared ChatBaseUri2ImagesEndpoint As String = ""
    Public Shared ApiAiEndBlock As String = ""

    ''' <summary>Levels that Service1.Logging knows.</summary>
    Public NotInheritable Class LogType
        ''' <summary>
        ''' The Exception level is written as the text error, not exception.
        ''' </summary>
        Public Const Exception As String = "error"
        Public Const Info As String = "info"
        Public Const Debug As String = "debug"
    End Class

End Class
