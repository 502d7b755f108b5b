' Stand-in for the Syncfusion.Licensing package (paid, not served). The callers register a key and use
' no Syncfusion control, so RegisterLicense only keeps the key; it checks nothing and unlocks nothing.
Namespace Syncfusion.Licensing
    Public NotInheritable Class SyncfusionLicenseProvider
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property RegisteredKey As String

        Public Shared Sub RegisterLicense(licenseKey As String)
            _RegisteredKey = licenseKey
        End Sub
    End Class
End Namespace
