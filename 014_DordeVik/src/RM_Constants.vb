''' <summary>
''' Keys of the texts in the language dictionaries (Language\Lang.DE.xaml, Lang.EN.xaml) that the licence dialog reads
''' through MainWindow.dict.
''' </summary>
Public NotInheritable Class RM_Constants
    Public Const KEY_LicSerialnumber As String = "0"
    Public Const KEY_LicRestTrialDays As String = "13"
    Public Const KEY_LicCountServer As String = "17"
    Public Const KEY_LicTrialUseremail As String = "25"
    Public Const KEY_LicCountClients As String = "47"
    Public Const KEY_LicTrial As String = "59"
    Public Const KEY_LicFunktionen As String = "114"
    Public Const KEY_LicChatGPT As String = "Lic_ChatGPT"
    Public Const KEY_LicChatGPTTokenFor As String = "Lic_ChatGPTTokenFor"
    Public Const KEY_LicChatGPTCostsTokens As String = "Lic_ChatGPTCostsTokens"
End Class

''' <summary>
''' Heading of the tool's message boxes.
''' </summary>
Public NotInheritable Class CurrentLibrary
    Public Const MsgBoxHeading As String = "IPA Admin Tool"
End Class
