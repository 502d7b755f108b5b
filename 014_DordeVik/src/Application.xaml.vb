Imports System.Windows
Imports MaterialDesignColors
Imports MaterialDesignThemes.Wpf

Class Application

    ''' <summary>
    ''' Version and folder of the tool's assembly (My.Application.Info).
    ''' </summary>
    Friend ReadOnly Property Info As New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly)

End Class
