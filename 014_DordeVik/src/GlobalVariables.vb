Public Class GlobalVariables
    Public Shared appPath As String

    Public Sub New()

        appPath = My.Application.Info.DirectoryPath

    End Sub

    Public Shared AI100 As Integer = 7

    Public Shared AI1000 As Integer = 30

    Public Shared AI10000 As Integer = 125

    Public Shared AI_Individual As Integer = 0

End Class
