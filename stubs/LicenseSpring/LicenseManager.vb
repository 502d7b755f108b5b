' Stand-in for the licence manager of the LicenseSpring licensing SDK (not served). It stands
' for a licence server that refuses every request: no licence is ever activated or stored, so
' CurrentLicense is always Nothing, and every activation, trial request and product query
' throws. No key, setting, file or date changes that.
Namespace LicenseSpring
    Public Interface ILicenseManager
        Sub Initialize(config As Configuration, Optional storage As Object = Nothing)
        Function CurrentLicense() As License
        Sub ClearLocalStorage()
    End Interface

    Public Class LicenseManager
        Implements ILicenseManager

        Private Shared ReadOnly _instance As New LicenseManager()
        Private _config As Configuration

        Public Shared Function GetInstance() As LicenseManager
            Return _instance
        End Function

        Public Sub Initialize(config As Configuration, Optional storage As Object = Nothing) Implements ILicenseManager.Initialize
            If config Is Nothing Then Throw New ArgumentNullException(NameOf(config))
            _config = config
        End Sub

        Private Sub RequireConfiguration()
            If _config Is Nothing Then Throw New LicenseSpringException("The licence manager is not initialized.")
        End Sub

        ''' <summary>The licence stored on this machine: none, since no activation ever succeeds.</summary>
        Public Function CurrentLicense() As License Implements ILicenseManager.CurrentLicense
            RequireConfiguration()
            Return Nothing
        End Function

        ''' <summary>Nothing is stored locally, so there is nothing to clear.</summary>
        Public Sub ClearLocalStorage() Implements ILicenseManager.ClearLocalStorage
        End Sub

        ''' <summary>The stand-in licence server always answers (and refuses).</summary>
        Public Function IsOnline() As Boolean
            Return True
        End Function

        Public Function GetProductDetails() As ProductDetails
            RequireConfiguration()
            Throw New LicenseServerException("The licence server refused the product query.")
        End Function

        Public Function GetTrialLicense(customer As Customer, licensePolicy As String) As LicenseID
            RequireConfiguration()
            Throw New LicenseServerException("The licence server refused the trial licence.")
        End Function

        Public Function ActivateLicense(licenseId As LicenseID) As License
            RequireConfiguration()
            Throw New LicenseActivationException("The licence server refused the activation.")
        End Function

        Public Function GetOfflineActivationFile(licenseId As LicenseID) As String
            RequireConfiguration()
            Throw New LicenseActivationException("The licence server refused the offline activation request.")
        End Function

        Public Function ActivateLicenseOffline(activationFilePath As String) As License
            RequireConfiguration()
            Throw New ActivationFileException("The activation file was not accepted.")
        End Function
    End Class
End Namespace
