' Builds LicenseSpring configuration objects for this application. Both public factories call one
' private builder that combines the product's API key, product code and the running assembly's
' name and version with the access key passed in. Every call builds new extended options whose
' hardware ID comes from the machine and domain names, each replaced by a decoded constant if
' reading it throws.
Imports System.Reflection
Imports Microsoft.VisualBasic


Public Class LSConfig

    Private Shared ReadOnly ApiKey As String = EmbeddedTextLoader.DecodeText("", 59257)
    Private Shared ReadOnly SharedKey As String = EmbeddedTextLoader.DecodeText("", 63649)
    Private Shared ReadOnly ProductCode As String = EmbeddedTextLoader.DecodeText("", 60284)
    ''' <summary>
    ''' Name and version are read from the executing assembly, so licensing reports whichever build
    ''' is actually running.
    ''' </summary>
    Private Shared ReadOnly AppName As String = Assembly.GetExecutingAssembly().GetName().Name.ToString()
    Private Shared ReadOnly AppVersion As String = Assembly.GetExecutingAssembly().GetName().Version.ToString()

    Private Shared ReadOnly ManagementAPIKey = ""

    Public Shared Function CreateConfiguration() As LicenseSpring.Configuration
        Return CreateLicensingConfiguration(SharedKey)
    End Function

    Public Shared Function CreateManagementConfiguration() As LicenseSpring.Configuration
        Return CreateLicensingConfiguration(ManagementAPIKey)
    End Function

    ''' <summary>
    ''' The two public factories differ only in the access key handed to this method.
    ''' </summary>
    Private Shared Function CreateLicensingConfiguration(ByVal accessKey As String) As LicenseSpring.Configuration
        Dim extendedOptions As LicenseSpring.ExtendedOptions = CreateExtendedOptions()
        Return New LicenseSpring.Configuration(ApiKey, accessKey, ProductCode, AppName, AppVersion, extendedOptions)
    End Function

    Private Shared Function CreateExtendedOptions() As LicenseSpring.ExtendedOptions
        Dim domainName, machineName As String
        Try
            domainName = Environment.UserDomainName
        Catch ex As Exception
            domainName = EmbeddedTextLoader.DecodeText("", 62418)
        End Try

        Try
            machineName = Environment.MachineName
        Catch ex As Exception
            machineName = EmbeddedTextLoader.DecodeText("", 59547)
        End Try

        ' The ID is the Base64 of the UTF-8 bytes of a decoded prefix, the machine name, a decoded
        ' separator and the domain name, so one machine and domain always give the same ID.
        Dim hardwareID As String = GetBase64String(EmbeddedTextLoader.DecodeText("", 63019) & machineName & EmbeddedTextLoader.DecodeText("", 60528) & domainName)

        Dim extendedOptions As New LicenseSpring.ExtendedOptions()
        extendedOptions.CollectNetworkInfo = True
        extendedOptions.LicenseFilePath = EmbeddedTextLoader.DecodeText("", 62515)
        extendedOptions.HardwareID = ""
        extendedOptions.HardwareID = hardwareID
        extendedOptions.EnableVMDetection = False
        extendedOptions.EnableLogging = False
        Return extendedOptions
    End Function

    Private Shared Function GetBase64String(ByVal actualString As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(actualString))
    End Function

End Class
