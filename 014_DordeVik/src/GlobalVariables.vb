''' <summary>
''' Shared application state: appPath stays Nothing until an instance is constructed, which then
''' sets it to the application directory. The AI quota counts are writable shared defaults, and the
''' licence codes are fixed string constants.
''' </summary>
Public Class GlobalVariables
    Public Shared appPath As String

    Public Sub New()

        appPath = My.Application.Info.DirectoryPath

    End Sub

    Public Shared AI100 As Integer = 7

    Public Shared AI1000 As Integer = 30

    Public Shared AI10000 As Integer = 125

    Public Shared AI_Individual As Integer = 0

    ' Licence feature codes of the AI quotas (100 / 1000 / 10000)
    Public Const LS_AI100_Code As String = "604"
    Public Const LS_AI1000_Code As String = "605"
    Public Const LS_AI10000_Code As String = "606"

End Class
