' 017 reaches the Dropbox and SharePoint connectors under the names ITSComDropBox and
' ITSComSharepoint (013 under SelleNexDropBox / SelleNexSharepoint): the same classes.
Namespace ITSComDropBox
    ''' <summary>
    ''' The derived class adds no members. Its constructor only forwards the access token, so every
    ''' call on ITSComDropBox.DropBoxService runs the SelleNexDropBox code.
    ''' </summary>
    Public Class DropBoxService
        Inherits SelleNexDropBox.DropBoxService
        Public Sub New(accessToken As String)
            MyBase.New(accessToken)
        End Sub
    End Class
End Namespace

Namespace ITSComSharepoint
    Public Class SharepointService2013
        Inherits SelleNexSharepoint.SharepointService2013
        Public Sub New(userName As String, password As String, domain As String, sharePointStorageFolder As String)
            MyBase.New(userName, password, domain, sharePointStorageFolder)
        End Sub
    End Class

    ''' <summary>
    ''' Both SharePoint classes likewise forward every constructor argument in the same order, so
    ''' that order must keep matching the base constructors.
    ''' </summary>
    Public Class SharePointOnlineOAuth2
        Inherits SelleNexSharepoint.SharePointOnlineOAuth2
        Public Sub New(clientId As String, clientSecret As String, tenantId As String, domain As String, sharePointStorageFolder As String)
            MyBase.New(clientId, clientSecret, tenantId, domain, sharePointStorageFolder)
        End Sub
    End Class
End Namespace
