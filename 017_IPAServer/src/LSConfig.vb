' Declares the class LSConfig, which has no members, and imports the LicenseSpring namespace.
Imports LicenseSpring

Public Class LSConfig

End Class
