Namespace SELVOLIO_Konfigurationstool
''' <summary>Start des Konfigurationstools: MainForm ist das Hauptfenster.</summary>
Public Module Program
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New MainForm())
    End Sub
End Module
End Namespace
