' Path of the log file that Form1.Logging writes (next to the program, <ProductName>.log), as LoggingView reads it.
Friend NotInheritable Class SMTP
    Public Shared ReadOnly Const_logPath As String = "\" & My.Application.Info.ProductName & ".log"
End Class
