' Acquires Microsoft identity tokens for a fixed set of scopes and signs the cached user out.
' Connect stores the client ID and cache path in shared fields, then CreateAuthentication builds
' the shared client through ClientAppHolder and hooks up a file-backed token cache. It tries
' silent acquisition for the first cached account and falls back to an interactive
' account-selection prompt. SignOut uses the client created there, so Connect must run first.
' Token failures come back as Nothing rather than as exceptions.
Imports pelvozo.encryption
Imports system.Threading.Tasks
Imports Microsoft.Identity.Client
Namespace OAuth
Public Class Office365
    ''' <summary>
    ''' The same scopes are requested in both the silent and the interactive calls.
    ''' </summary>
    Private Shared Scopes As Object = {"User.Read", "Sites.ReadWrite.All", "Sites.Read.All", "openid", "profile"}
    Private Shared ClientID As String = ""
    Private Shared MsalCacheFile As String
    Shared Async Function Connect(_clientID As String, Optional _msalcacheFile As String = "C:\it-scom\IPA-Suite\msalcache.bin3") As Task(Of AuthenticationResult)
        ClientID = _clientID
        MsalCacheFile = _msalcacheFile
        Return Await CreateAuthentication()
    End Function
    Shared Async Function SignOut() As Task(Of Logging.OperationalResult(Of String))
        Dim opRes As New Logging.OperationalResult(Of String)
        ' The shared client exists only after Connect has run.
        Dim accounts As IEnumerable(Of IAccount) = Await ClientAppHolder.PublicClientApp.GetAccountsAsync()

        ' With no cached accounts, opRes is returned with Success left unset.
        If accounts.Any Then
            Try
                ' Only the first account is removed, even if several are cached.
                Await ClientAppHolder.PublicClientApp.RemoveAsync(accounts.FirstOrDefault)
                opRes.Success = True
            Catch exc As MsalException
                opRes.HasException = True
                opRes.ExceptionMessage = $"Error signing out user: {exc.Message}"
            End Try
        End If
        Return opRes

    End Function
    Private Shared Async Function CreateAuthentication() As Task(Of AuthenticationResult)
        Dim result As AuthenticationResult = Nothing

        Dim holder As New ClientAppHolder(ClientID)
        Dim ppClt As IPublicClientApplication = ClientAppHolder.PublicClientApp
        Dim cacheHelper As TokenCacheHelper = New TokenCacheHelper()
        cacheHelper.Register(ppClt.UserTokenCache, MsalCacheFile)

        ' let's see if we have a user in our belly already
        Dim accounts As IEnumerable(Of IAccount) = Await ppClt.GetAccountsAsync()
        Dim firstAccount As IAccount = accounts.FirstOrDefault()
        Try
            ' When firstAccount is Nothing, MSAL throws MsalUiRequiredException, which leads to
            ' the interactive path below.
            result = Await ppClt.AcquireTokenSilent(Scopes, firstAccount).ExecuteAsync()
        Catch ex As MsalUiRequiredException
            ' There are no tokens in the cache. Proceed with an interactive acquisition.
        Catch ex As Exception
            ' Any other error returns Nothing without offering an interactive sign-in.
            Return result
        End Try

        If IsNothing(result) Then
            Try
                ' A failed or cancelled interactive sign-in is swallowed, so result stays Nothing.
                result = Await ppClt.AcquireTokenInteractive(Scopes).WithAccount(accounts.FirstOrDefault()).WithPrompt(Prompt.SelectAccount).ExecuteAsync()
            Catch ex As MsalException
            End Try
        End If
        Return result
    End Function

End Class
End Namespace
