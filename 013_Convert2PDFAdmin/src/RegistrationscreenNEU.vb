''' <summary>
''' Holds the instance returned by LicenseSpring's LicenseManager.GetInstance in a private field.
''' </summary>
Public Class RegistrationscreenNEU

    Dim licenseManager = LicenseSpring.LicenseManager.GetInstance()

End Class
