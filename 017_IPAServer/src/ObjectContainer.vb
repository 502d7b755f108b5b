' Groups plain data holders nested in ObjectContainer, each carrying settings or credentials for
' one integration. They have auto-properties only and no logic, so Booleans start False, numbers 0
' and strings Nothing until a caller fills them.
Imports Microsoft.Identity.Client

Public Class ObjectContainer
    Public Class oneDriveObject
        Public Property oneDriveActive As Boolean
        Public Property oneDriveclientID As String
        Public Property oneDriveclientSecretValue As String
        Public Property oneDriveMsGraphAzureAD_json As String
        Public Property oneDrivePath As String
    End Class

    Public Class SmtpOffice365_OAuth2
        Public Property clientID As String
        Public Property token As String
        Public Property username As String
    End Class

    Public Class O365OAuth2TokenToGetEmailsForProcess
        Public Property configID As Integer
        ''' <summary>
        ''' Pairs an MSAL AuthenticationResult with configID, so one token result can be kept per
        ''' configuration. Its ExpiresOn tells when the access token must be obtained again.
        ''' </summary>
        Public Property authresult As Microsoft.Identity.Client.AuthenticationResult
    End Class

    Public Class EmailOut
        Public Property splitAttachment As Boolean
    End Class

    Public Class eGeckoObject
        Public Property eGeckoActive As Boolean
        Public Property eGeckoUri As String
        Public Property eGeckoUsername As String
        Public Property eGeckoPassword As String
        Public Property eGeckoOrganisationunit As String
    End Class

    Public Class EfaliaObject
        Public Property efaliaActive As Boolean
        Public Property efaliaApiUri As String
        Public Property efaliaApiUser As String
        Public Property efaliaApiPass As String
        Public Property efaliaApiKey As String
        Public Property efaliaApiBanetteId As String
    End Class
End Class
