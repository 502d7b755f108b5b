' Strongly typed access to resEN_UTF8.resx (SQL texts IPA_API.25 formats). The sources do not hold the texts; they stay empty.
Friend NotInheritable Class resEN_UTF8
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If resourceMan Is Nothing Then
                resourceMan = New Global.System.Resources.ResourceManager("ipa_api.sellenex.ipadbconnect.resEN_UTF8", GetType(resEN_UTF8).Assembly)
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

    Friend Shared ReadOnly Property SQL_get_account_renameoncopy_folders() As String
        Get
            Return ResourceManager.GetString("SQL_get_account_renameoncopy_folders", resourceCulture)
        End Get
    End Property
    Friend Shared ReadOnly Property SQL_update_account_renameoncopy_folders() As String
        Get
            Return ResourceManager.GetString("SQL_update_account_renameoncopy_folders", resourceCulture)
        End Get
    End Property
End Class
