' Holds private connection, timing, flag, cryptography and logging settings, each initialized
' once, in declaration order, when the module is first used.
Partial Friend Module AppSettings

#Region "<< Define >>"

    ''' <summary>
    ''' Captured once at initialization, so element 0 is the program path and later arguments
    ''' follow.
    ''' </summary>
    Private _commandLineArgs As String() = System.Environment.GetCommandLineArgs()

    ''' <summary>
    ''' Each string setting comes from StringDecryptor with an empty first argument and a numeric
    ''' second argument.
    ''' </summary>
    Private ServerName As String = StringDecryptor.DecryptString("", 61560)
    Private PortNumber As Integer = ConstantLookups.GetInt32Constant(11)
    Private UserId As String = StringDecryptor.DecryptString("", 57795)
    Private Password As String = StringDecryptor.DecryptString("", 58179)
    Private ExitDelay As Integer = ConstantLookups.GetInt32Constant(1)
    Private InstallDirectory As String = StringDecryptor.DecryptString("", 60434)

    ''' <summary>
    ''' Starts as Nothing, so it must be assigned before any member is called on it.
    ''' </summary>
    Private Connection As DBcfg.DBConnecter

    ''' <summary>
    ''' Each flag is True only when its looked-up constant is nonzero.
    ''' </summary>
    Private _enableFlagOne As Boolean = (ConstantLookups.GetInt32Constant(1) <> 0)
    Private _enableFlagTwo As Boolean = (ConstantLookups.GetInt32Constant(1) <> 0)
    Private _enableFlagThree As Boolean = (ConstantLookups.GetInt32Constant(1) <> 0)
    Private _enableFlagFour As Boolean = (ConstantLookups.GetInt32Constant(1) <> 0)

    ''' <summary>
    ''' Built during module initialization, so an exception in either call surfaces as a
    ''' TypeInitializationException on first module access.
    ''' </summary>
    Private _cryptography As New DBcfg.Cryptography(StringDecryptor.DecryptString("", 58391), StringDecryptor.DecryptString("", 62954))

    Private _emptyTextA As String = ""

    Private _logFolder As Object = ""

    Private _logErrors As Boolean = (ConstantLookups.GetInt32Constant(1) <> 0)

    Private _errorLogPath As String = StringDecryptor.DecryptString("", 58853)

#End Region

End Module
