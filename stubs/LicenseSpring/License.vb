' Stand-in for the licence object of the LicenseSpring licensing SDK (not served). The
' stand-in licence server never activates a licence, so no instance is ever handed out; the
' members still refuse: checks throw, IsValid is False, the dates are long past.
Namespace LicenseSpring
    Public Interface ILicense
        ReadOnly Property Key As String
        ReadOnly Property User As String
        ReadOnly Property [Type] As Integer
        ReadOnly Property Status As String
        ReadOnly Property IsOfflineActivated As Boolean
        ReadOnly Property TransferCount As Integer
        ReadOnly Property TimesActivated As Integer
        ReadOnly Property MaxActivations As Integer
        ReadOnly Property ValidityPeriod As Date
        ReadOnly Property ValidityPeriodUTC As Date
        ReadOnly Property MaintenancePeriod As Date
        ReadOnly Property MaintenancePeriodUTC As Date
        ReadOnly Property LastCheckDate As Date
        ReadOnly Property Owner As Customer
        Function IsValid() As Boolean
        Function IsTrial() As Boolean
        Function DaysRemaining() As Integer
        Function DaysPassedSinceLastCheck() As Integer
        Function Features() As LicenseFeature()
        Function CustomFields() As CustomField()
        Sub LocalCheck()
        Sub Check(Optional options As Object = Nothing)
        Sub Deactivate()
        Function DeactivateOffline() As String
        Sub SyncFeatureConsumption(featureCode As String)
    End Interface

    Public Class License
        Implements ILicense

        Friend Sub New()
        End Sub

        Public ReadOnly Property Key As String = String.Empty Implements ILicense.Key
        Public ReadOnly Property User As String = String.Empty Implements ILicense.User
        Public ReadOnly Property [Type] As Integer Implements ILicense.Type
        Public ReadOnly Property Status As String = "Inactive" Implements ILicense.Status
        Public ReadOnly Property IsOfflineActivated As Boolean Implements ILicense.IsOfflineActivated
        Public ReadOnly Property TransferCount As Integer Implements ILicense.TransferCount
        Public ReadOnly Property TimesActivated As Integer Implements ILicense.TimesActivated
        Public ReadOnly Property MaxActivations As Integer Implements ILicense.MaxActivations
        Public ReadOnly Property ValidityPeriod As Date = Date.MinValue Implements ILicense.ValidityPeriod
        Public ReadOnly Property ValidityPeriodUTC As Date = Date.MinValue Implements ILicense.ValidityPeriodUTC
        Public ReadOnly Property MaintenancePeriod As Date = Date.MinValue Implements ILicense.MaintenancePeriod
        Public ReadOnly Property MaintenancePeriodUTC As Date = Date.MinValue Implements ILicense.MaintenancePeriodUTC
        Public ReadOnly Property LastCheckDate As Date = Date.MinValue Implements ILicense.LastCheckDate
        Public ReadOnly Property Owner As New Customer() Implements ILicense.Owner

        Public Function IsValid() As Boolean Implements ILicense.IsValid
            Return False
        End Function

        Public Function IsTrial() As Boolean Implements ILicense.IsTrial
            Return False
        End Function

        Public Function DaysRemaining() As Integer Implements ILicense.DaysRemaining
            Return 0
        End Function

        Public Function DaysPassedSinceLastCheck() As Integer Implements ILicense.DaysPassedSinceLastCheck
            Return CInt((Date.Now - LastCheckDate).TotalDays)
        End Function

        Public Function Features() As LicenseFeature() Implements ILicense.Features
            Return New LicenseFeature() {}
        End Function

        Public Function CustomFields() As CustomField() Implements ILicense.CustomFields
            Return New CustomField() {}
        End Function

        Public Sub LocalCheck() Implements ILicense.LocalCheck
            Throw New LicenseStateException("The licence is not active.")
        End Sub

        Public Sub Check(Optional options As Object = Nothing) Implements ILicense.Check
            Throw New LicenseServerException("The licence server refused the licence check.")
        End Sub

        Public Sub Deactivate() Implements ILicense.Deactivate
            Throw New LicenseServerException("The licence server refused the deactivation.")
        End Sub

        Public Function DeactivateOffline() As String Implements ILicense.DeactivateOffline
            Throw New LicenseServerException("The licence server refused the offline deactivation.")
        End Function

        Public Sub SyncFeatureConsumption(featureCode As String) Implements ILicense.SyncFeatureConsumption
            Throw New LicenseServerException("The licence server refused the feature sync.")
        End Sub
    End Class
End Namespace
