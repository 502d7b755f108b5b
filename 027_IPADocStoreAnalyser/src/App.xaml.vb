Imports Syncfusion.Licensing

Public Class Application
    Inherits System.Windows.Application

        Public Sub New()
        SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")
    End Sub
    ' Note: For information about lifetime events in WPF applications, see https://go.microsoft.com/fwlink/?LinkId=323476.
End Class
