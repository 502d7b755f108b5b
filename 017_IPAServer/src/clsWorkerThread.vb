''' <summary>
''' State the OCR worker threads share: the files handed to them and the lock under which the parts
''' they write are merged (CleanUpThreads). OnStop clears the list.
''' </summary>
Public Class clsWorkerThread
    Public Shared ReadOnly SyncLockObj As New Object()
    Public Shared ReadOnly files As New List(Of String)
End Class
