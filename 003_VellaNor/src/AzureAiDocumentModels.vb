Imports System

''' <summary>
''' Two plain data holders with no logic: one carries request settings whose defaults come from
''' property initializers, and the other carries the outcome of one call.
''' </summary>
Public Class AzureAiDocumentSettings
    Public Property BaseUri As String
    Public Property ApiKey As String
    Public Property Model As String
    Public Property TimeoutMinutes As Integer = 2
    Public Property MaxOutputTokens As Integer = 10000
    Public Property MaxExtractedTextChars As Integer = 200000
    Public Property SendExtractedTextAlways As Boolean = True
End Class

''' <summary>
''' Every property starts at Nothing, False or zero, so an untouched instance reads as a failure
''' with no error text.
''' </summary>
Public Class AzureAiDocumentResult
    Public Property Success As Boolean
    Public Property AnswerText As String
    Public Property RawResponse As String
    Public Property ErrorMessage As String
    Public Property InputTokens As Integer
    Public Property OutputTokens As Integer
    Public Property TotalTokens As Integer
End Class
