' Builds one shared MSAL public client application for a fixed Azure public-cloud tenant and
' exposes it through a shared read-only property.
Imports Microsoft.Identity.Client

Friend Class ClientAppHolder
    Private Shared _publicClientApp As IPublicClientApplication
    Private Shared TenantId As String = "c68c6c29-c85f-442a-9650-c21e06325264"

    ''' <summary>
    ''' Each construction replaces the shared instance, so PublicClientApp stays Nothing until a
    ''' holder is first created.
    ''' </summary>
    Public Sub New(_clientID As String)
        _publicClientApp = PublicClientApplicationBuilder.Create(_clientID).WithAuthority(AzureCloudInstance.AzurePublic, TenantId, True).WithDefaultRedirectUri.Build()
    End Sub
    Public Shared ReadOnly Property PublicClientApp As IPublicClientApplication
        Get
            Return _publicClientApp
        End Get
    End Property


End Class
