Imports System.Diagnostics
Imports Chilkat

Namespace Lexware
    Public Class Lexware
        Sub New()
            ' Dieser Code unlockt Chilkat für 1 Trial.
            ' Kostenpflicht nur für den Server in der Cloud erforderlich.

            Dim glob As New [Global]
            ' Unlock the component using a 30-day trial.
            ' Note: The 30-day trial is for *all* Chilkat users for all Chilkat components (i.e. it is counted per machine, rather than per person or per component.)  
            ' If you use the same key simultaneously on multiple machines to unlock Chilkat, only 1 trial will be deducted (and not counted per machine or per process.)
            Dim success As Boolean = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
            If success Then
                Dim unlockStatus

                unlockStatus = glob.UnlockStatus
                Debug.WriteLine(unlockStatus)

            End If

        End Sub

        Public Function OAuth2Lexware(AuthEndpoint As String, TokenEndpoint As String, clientid As String, clientsecret As String) As String


            Dim oauth2 As New Chilkat.OAuth2

            ' Set the OAuth2 endpoints..
            oauth2.AuthorizationEndpoint = AuthEndpoint
            oauth2.TokenEndpoint = TokenEndpoint

            ' Client ID and secret of the registered app.
            oauth2.ClientId = clientid
            oauth2.ClientSecret = clientsecret

            ' Callback URL to which the SSO provider redirects the browser.
            oauth2.AppCallbackUrl = "https://auth.example/app_auth.php"

            ' Use a code challenge (PKCE) for the authorization request.
            oauth2.CodeChallenge = True

            ' Turn on this property with to request the OpenID Connect "Nonce" claim used for replay prevention.
            oauth2.IncludeNonce = True

            ' Begin the OAuth2 three-legged flow.
            ' This automatically launches the system's default browser.
            ' The web browser will begin by navigating to the authorization endpoint.
            ' The user will login and be prompted for consent.
            oauth2.StartAuth()

            ' The application can check LastMethodSuccess to find out
            ' if StartAuth succeeded.
            If (oauth2.LastMethodSuccess <> True) Then
                Return "Fehler bei Anmeldung am Lexware-Server: " & oauth2.LastErrorText
            End If
            Dim code As String

            code = "<ACCESS_CODE>"

            Process.Start("https://api.lexware.io/v1/contacts" & "?client_id=" & clientid & "&code=" & code & "&customer=True")

            Return "Anmeldung abgeschlossen."
        End Function

    End Class
End Namespace
