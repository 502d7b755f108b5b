' The add-in's start, in place of the class the Office add-in tooling generates: the host hands in its
' application, and the add-in stands as Globals.ThisAddIn for its forms.
Public Class ThisAddIn

    ''' <summary>The host application the add-in runs in.</summary>
    Public ReadOnly Property Application As Microsoft.Office.Interop.Excel.Application

    ''' <summary>The add-in's log: IPA_ExcelAddIn.log in the user's temp folder.</summary>
    Public Shared ReadOnly Property LogFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "IPA_ExcelAddIn.log")

    Private Shared ReadOnly LogLock As New Object

    Public Sub New(application As Microsoft.Office.Interop.Excel.Application)
        Me.Application = application
        Globals.ThisAddIn = Me
    End Sub

    ''' <summary>Writes a line with time and kind (error or info) to the log file and to the trace.</summary>
    Public Shared Sub Log(message As String, isError As Boolean)
        Dim line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & If(isError, " FEHLER ", " INFO ") & message
        Trace.WriteLine(line)
        SyncLock LogLock
            IO.File.AppendAllText(LogFile, line & Environment.NewLine)
        End SyncLock
    End Sub

End Class
