' Stand-in for the exceptions of the LicenseSpring licensing SDK (not served). The stand-in
' licence server refuses every request with one of them.
Namespace LicenseSpring
    Public Class LicenseSpringException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LicenseActivationException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LicenseExpiredException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ActivationFileException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LicenseNotFoundException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LicenseServerException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class LicenseStateException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class DeviceNotLicensedException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class UnknownLicenseSpringException
        Inherits LicenseSpringException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
