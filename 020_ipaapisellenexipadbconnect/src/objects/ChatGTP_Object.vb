Namespace objects

''' <summary>
''' ChatGTP-Logging Objekt
''' </summary>
Public Class ChatGptLog_Object
    ''' <summary>
    ''' Zeitstempel des Logeintrags
    ''' </summary>
    Public Property timestamp As Date

    ''' <summary>
    ''' The three token counts are stored independently, so nothing here keeps total_tokens equal to
    ''' prompt_tokens plus completion_tokens.
    ''' </summary>
    Public Property inputfilename As String
    Public Property prompt_tokens As Integer
    Public Property completion_tokens As Integer
    Public Property total_tokens As Integer
    Public Property documentCharactersCount As Integer
    Public Property promptCharactersCount As Integer
    Public Property AnzahlSeiten As Integer
    ''' <summary>
    ''' Every summary class also carries the license key string, which is the field they share with
    ''' these per-document records.
    ''' </summary>
    Public Property licensekey As String

End Class

''' <summary>
''' Entspricht der Tabbelle "tb_Log_GPT_min"
''' </summary>
Public Class ChatGPTLogMonthlySummary
    ''' <summary>
    ''' Without an access modifier, these properties are Public, which is the VB default.
    ''' </summary>
    Property QueryDate As Date
    Property FilteredYear As Integer
    Property FilteredMonth As Integer
    Property AccountName As String
    Property AccountMail As String
    ''' <summary>
    ''' As an Integer, the summed token count is capped at 2,147,483,647.
    ''' </summary>
    Property TotalTokens As Integer
    Property TotalPages As Integer
    ''' <summary>
    ''' The list is created at construction, so a new summary starts with an empty user list rather
    ''' than Nothing.
    ''' </summary>
    Property userList As List(Of String) = New List(Of String)
    Property licensekey As String
End Class

''' <summary>
''' Entspricht der Tabbelle "tb_Log_GPT_day"
''' </summary>
Public Class ChatGPTLogDaylySummary
    Property QueryDate As Date
    Property FilteredYear As Integer
    Property FilteredMonth As Integer
    Property AccountName As String
    Property AccountMail As String
    Property TotalTokens As Integer
    Property CompletionTokens As Integer
    Property PromptTokens As Integer
    ''' <summary>
    ''' This uses the same empty-list initializer as the monthly summary.
    ''' </summary>
    Property userList As List(Of String) = New List(Of String)
    Property licensekey As String
End Class

''' <summary>
''' ChatGTP-Logging Objekt, das  Kosten-berechnung berücksichtigt
''' </summary>
Public Class ChatGptCOSTLog_Object
    ''' <summary>
    ''' Zeitstempel des Logeintrags
    ''' </summary>
    Public Property timestamp As Date

    Public Property inputfilename As String
    Public Property model As String
    Public Property prompt_tokens As Integer
    Public Property completion_tokens As Integer
    Public Property total_tokens As Integer
    ''' <summary>
    ''' Cost is a Double, so per-document costs and their sums are binary floating point and can
    ''' carry small rounding differences.
    ''' </summary>
    Public Property documentCost As Double
    Public Property AnzahlSeiten As Integer
    Public Property licensekey As String

End Class

Public Class ChatGPTCOSTLogMonthlySummary
    Property QueryDate As Date
    Property FilteredYear As Integer
    Property FilteredMonth As Integer
    Property AccountName As String
    Property AccountMail As String
    Property TotalCost As Double
    Property TotalPages As Integer
    Property userList As List(Of String) = New List(Of String)
    Property licensekey As String
End Class

End Namespace
