' Obtains and revokes an Office 365 OAuth token for the selected configuration. Both methods use
' the file path appPath\Office365AuthCodeToken plus the configuration ID plus .dbs, so ID 3 gives
' Office365AuthCodeToken3.dbs. Getting a token passes the form's client ID and that path to the
' OAuth helper and shows the access token. Signing out deletes the file and clears the token box.
' Exceptions appear in a message box.
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Security.Cryptography.X509Certificates
Imports iniFileClass.IniFile
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.enums
Imports pelvozo.Database
Imports zalratec
Imports System.Drawing.Printing
Imports LicenseSpring
Imports pelvozo.mail

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Async Sub GetO365OAuthToken()

        Try
            Dim clientId As String = txbGetEmailsInProcessO365OAuthClientId.Text
            Dim id As Integer = selectedConfiguration.ID
            Dim res = Await pelvozo.OAuth.Office365.Connect(clientId, appPath & "\Office365AuthCodeToken" & CStr(id) & ".dbs")

            If Not IsNothing(res) Then
                ' An empty token leaves the text box with its previous text.
                If Not String.IsNullOrEmpty(res.AccessToken.ToString()) Then
                    txbGetEmailsInProcessO365OAuthToken.Text = res.AccessToken.ToString()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Async Sub SignOutO365OAuth(sender As Object, e As EventArgs)


        Try
            Dim res = Await pelvozo.OAuth.Office365.SignOut()

            ' Both branches delete the file and clear the box, so local cleanup happens even when
            ' sign-out reports failure.
            If res.Success Then
                Dim id As Integer = selectedConfiguration.ID
                If File.Exists(appPath & "\Office365AuthCodeToken" & CStr(id) & ".dbs") Then
                    File.Delete(appPath & "\Office365AuthCodeToken" & CStr(id) & ".dbs")
                End If
                txbGetEmailsInProcessO365OAuthToken.Text = ""
            Else
                Dim id As Integer = selectedConfiguration.ID
                If File.Exists(appPath & "\Office365AuthCodeToken" & CStr(id) & ".dbs") Then
                    File.Delete(appPath & "\Office365AuthCodeToken" & CStr(id) & ".dbs")
                End If
                txbGetEmailsInProcessO365OAuthToken.Text = ""
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

End Class
