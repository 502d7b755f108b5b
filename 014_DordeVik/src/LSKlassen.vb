' Holds a product's license state and builds the LicenseSpring client configuration. IPA_Lizenz is
' a plain data holder: its own flags (edition, counts, validity) sit alongside LS_-prefixed values
' typed after LicenseSpring, such as LicenseFeature and CustomField arrays. LSConfig turns its
' shared keys, the executing assembly's name and version, and extended options into a
' LicenseSpring Configuration. Those options include a hardware ID built from the machine name and
' user domain.
Imports LicenseSpring
Public Class IPA_Lizenz
    ''' <summary>
    ''' With these defaults, a new instance reads as no license stored, an empty key and not valid
    ''' until something sets them.
    ''' </summary>
    Public Property LizenzInDb As Boolean = False
    Public Property Lizenzschluessel As String = ""
    Public Property IstGueltig As Boolean = False
    Public Property IstTrial As Boolean

    Public Property AnzahlLizenzierteServer As Integer
    Public Property AnzahlLizenzierteClients As Integer
    Public Property IstEnterpriseEdition As Boolean
    Public Property IstStandardEdition As Boolean
    Public Property IstSelvoLioEdition As Boolean
    Public Property Funktionen As String

    'LicenseSpring Properties
    Public Property licensedUserEmail As String
    Public Property LS_SdkVersion As String
    Public Property LS_ApiVersion As String
    Public Property LS_DeterminedOSVersion As String
    Public Property LS_ProductName As String
    Public Property LS_IsTrialAllowed As Boolean
    Public Property LS_RestTrialTage As Integer
    Public Property LS_Type As String
    Public Property LS_Status As String
    Public Property LS_IstOfflineAktiviert As Boolean
    Public Property LS_TransferCount As Integer
    Public Property LS_AnzahlAktivierungen As Integer
    Public Property LS_MaximaleAktivierungen As Integer
    Public Property LS_ValidityPeriod As DateTime
    Public Property LS_ValidityPeriodUTC As DateTime
    Public Property LS_MaintenancePeriod As DateTime
    Public Property LS_MaintenancePeriodUTC As DateTime
    Public Property LS_LastOnlineCheckDate As DateTime
    Public Property LS_LastOnlineCheckPassedDays As Integer
    Public Property LS_Features As LicenseFeature()
    Public Property LS_CustomFields As CustomField()
    Public Property ExceptionMessage As String
    ''' <summary>
    ''' An Integer defaulting to 0, not a Boolean, so callers compare numbers rather than
    ''' True/False.
    ''' </summary>
    Public Property isCloud As Integer = 0
    Public Property licensedUserFirstName As String
    Public Property licensedUserLastName As String
End Class

Public Class LSConfig
    ''' <summary>
    ''' Shared ReadOnly values are computed once, through StringDecryptor.Decrypt, when LSConfig is
    ''' first touched, so they are ready before CreateConfiguration reads them.
    ''' </summary>
    Private Shared ReadOnly ApiKey As String = StringDecryptor.Decrypt("*¿0", 62743)
    Private Shared ReadOnly SharedKey As String = StringDecryptor.Decrypt("*º^", 60493)
    Private Shared ReadOnly ProductCode As String = StringDecryptor.Decrypt("*Æ¾", 61550)
    Private Shared ReadOnly appPath As String = StringDecryptor.Decrypt("*Âð", 60698)
    ' Create configuration
    Public Shared Function CreateConfiguration() As Configuration
        ' Extended options and configuration
        Dim extendedOptions = GenerateExtendedOptions()
        ' Name and version come from the assembly that contains LSConfig, so renaming or
        ' re-versioning that assembly changes what is reported.
        Return New Configuration(ApiKey, SharedKey, ProductCode, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name.ToString(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(), extendedOptions)
    End Function

    Private Shared Function GenerateExtendedOptions() As ExtendedOptions
        Dim userDomain As String
        Dim machineName As String
        ' Environment.UserDomainName can throw, for example on unsupported platforms, and the
        ' fallback keeps the hardware ID buildable.
        Try
            userDomain = Environment.UserDomainName
        Catch ex As Exception
            userDomain = StringDecryptor.Decrypt("*þ¡", 63593)
        End Try
        Try
            machineName = Environment.MachineName
        Catch ex As Exception
            machineName = StringDecryptor.Decrypt("*À§", 62201)
        End Try
        ' The ID depends on both values, so renaming a machine from PC1 to PC2, or changing its
        ' domain, yields a different hardware ID.
        Dim machineNameConcat As String = GetBase64Encoding(StringDecryptor.Decrypt("GLÊ¾", 60378) & machineName & StringDecryptor.Decrypt("G ¿j", 57418) & userDomain)

        Return New ExtendedOptions() With {
            .CollectNetworkInfo = True,
            .HardwareID = machineNameConcat,
        .EnableVMDetection = true,
        .LicenseFilePath = appPath & StringDecryptor.Decrypt("JÊî¿Z ¸rZ±", 58995)
        }
    End Function
    ''' <summary>
    ''' UTF-8 then base64 makes any name ASCII-only. Output length is 4 per started group of 3
    ''' bytes, so 5 bytes give 8 characters.
    ''' </summary>
    Private Shared Function GetBase64Encoding(input As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(input))
    End Function
End Class
