' Strongly typed access to My Project/IPA_API.resx (the texts IPA_API.24 reads as My.Resources.IPA_API). Texts that the sources do not hold stay empty.
Namespace My.Resources
    Friend NotInheritable Class IPA_API
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ipa_api.sellenex.ipadbconnect.IPA_API", GetType(IPA_API).Assembly)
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

        Friend Shared ReadOnly Property commadelimiter() As String
            Get
                Return ResourceManager.GetString("commadelimiter", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property pngext() As String
            Get
                Return ResourceManager.GetString("pngext", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property divider1() As String
            Get
                Return ResourceManager.GetString("divider1", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property divider2() As String
            Get
                Return ResourceManager.GetString("divider2", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property divider3() As String
            Get
                Return ResourceManager.GetString("divider3", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property fixtimestamp() As String
            Get
                Return ResourceManager.GetString("fixtimestamp", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property fixtimestampold() As String
            Get
                Return ResourceManager.GetString("fixtimestampold", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property guidstring2() As String
            Get
                Return ResourceManager.GetString("guidstring2", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property insert2() As String
            Get
                Return ResourceManager.GetString("insert2", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property insert3() As String
            Get
                Return ResourceManager.GetString("insert3", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property pagenumberdelimiter() As String
            Get
                Return ResourceManager.GetString("pagenumberdelimiter", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property salt2() As String
            Get
                Return ResourceManager.GetString("salt2", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql1() As String
            Get
                Return ResourceManager.GetString("sql1", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql10() As String
            Get
                Return ResourceManager.GetString("sql10", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql10b() As String
            Get
                Return ResourceManager.GetString("sql10b", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql4() As String
            Get
                Return ResourceManager.GetString("sql4", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql4b() As String
            Get
                Return ResourceManager.GetString("sql4b", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql7() As String
            Get
                Return ResourceManager.GetString("sql7", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql7b() As String
            Get
                Return ResourceManager.GetString("sql7b", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql8() As String
            Get
                Return ResourceManager.GetString("sql8", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql8b() As String
            Get
                Return ResourceManager.GetString("sql8b", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql9() As String
            Get
                Return ResourceManager.GetString("sql9", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property sql9b() As String
            Get
                Return ResourceManager.GetString("sql9b", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property timeformating() As String
            Get
                Return ResourceManager.GetString("timeformating", resourceCulture)
            End Get
        End Property
        Friend Shared ReadOnly Property updateversion() As String
            Get
                Return ResourceManager.GetString("updateversion", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
