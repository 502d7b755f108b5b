' Log level names shared by the dialogs (DigitalCertificate): the level Form1.Logging writes errors under.
Friend Module GlobalVariables
    Public Const gLogLevelError As String = "Error"
End Module
