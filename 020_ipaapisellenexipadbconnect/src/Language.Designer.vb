' Strongly typed access to Language.resx (messages IPA_API.44 returns). The sources do not hold the text; it stays empty.
Friend NotInheritable Class Language
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If resourceMan Is Nothing Then
                resourceMan = New Global.System.Resources.ResourceManager("ipa_api.sellenex.ipadbconnect.Language", GetType(Language).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property DocAlreadyBindedException() As String
        Get
            Return ResourceManager.GetString("DocAlreadyBindedException", resourceCulture)
        End Get
    End Property
End Class
