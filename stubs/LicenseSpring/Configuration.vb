' Stand-in for the configuration types of the LicenseSpring licensing SDK (not served).
' They only carry what the callers set; nothing in them can make a licence valid.
Namespace LicenseSpring
    Public Class ExtendedOptions
        Public Property CollectNetworkInfo As Boolean
        Public Property EnableVMDetection As Boolean
        Public Property EnableLogging As Boolean
        Public Property HardwareID As String = String.Empty
        Public Property LicenseFilePath As String = String.Empty
    End Class

    Public Class Configuration
        Public ReadOnly Property ApiKey As String
        Public ReadOnly Property SharedKey As String
        Public ReadOnly Property ProductCode As String
        Public ReadOnly Property AppName As String
        Public ReadOnly Property AppVersion As String
        Public ReadOnly Property ExtendedOptions As ExtendedOptions

        Public Sub New(apiKey As String, sharedKey As String, productCode As String, appName As String, appVersion As String, extendedOptions As ExtendedOptions)
            Me.ApiKey = apiKey
            Me.SharedKey = sharedKey
            Me.ProductCode = productCode
            Me.AppName = appName
            Me.AppVersion = appVersion
            Me.ExtendedOptions = If(extendedOptions, New ExtendedOptions())
        End Sub

        ''' <summary>Version of this stand-in.</summary>
        Public ReadOnly Property SdkVersion As String
            Get
                Return GetType(Configuration).Assembly.GetName().Version.ToString()
            End Get
        End Property

        ''' <summary>The stand-in speaks to no licence API.</summary>
        Public ReadOnly Property LicenseSpringAPIVersion As String
            Get
                Return "none (stand-in)"
            End Get
        End Property

        Public ReadOnly Property OSVersion As String
            Get
                Return Environment.OSVersion.ToString()
            End Get
        End Property
    End Class

    Public Class Customer
        Public Property FirstName As String = String.Empty
        Public Property LastName As String = String.Empty
        Public Property Email As String = String.Empty
    End Class

    Public Class LicenseID
        Public ReadOnly Property Key As String

        Private Sub New(key As String)
            Me.Key = If(key, String.Empty).Trim()
        End Sub

        Public Shared Function FromKey(key As String) As LicenseID
            Return New LicenseID(key)
        End Function

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Key.Length = 0
            End Get
        End Property
    End Class

    Public Class ProductDetails
        Public Property ProductName As String = String.Empty
        Public Property IsTrialAllowed As Boolean
        Public Property TrialPeriod As Integer
    End Class

    Public Class LicenseFeature
        Public Property Code As String = String.Empty
        Public Property Name As String = String.Empty
        Public Property TotalConsumption As Integer
        Public Property MaxConsumption As Integer

        Public Overrides Function ToString() As String
            Return Code
        End Function
    End Class

    Public Class CustomField
        Public Property Name As String = String.Empty
        Public Property Value As String = String.Empty
    End Class
End Namespace
