' Holds event handlers of the admin form's settings tabs: signing in to OneDrive through a modal
' OAuth2 dialog, showing and hiding the e-mail extension filter panel, starting and ending the
' Office 365 OAuth session, testing an Efalia connection, and reading %placeholder% names out of a
' ChatGPT prompt. Results are kept in form-level state, namely efaliaApiKey and chatGptVars, and
' in the colour of the OneDrive result text box. Each handler catches its own exceptions and shows
' them in a message box.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Text
Imports System.Text.RegularExpressions
Imports Convert2PDF_Admin.GlobalClass
Imports Convert2PDF_Admin.UtilityClass
Imports GdPicture14
Imports ipa_api
Imports LicenseSpring

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "OneDrive"

    Private Sub OnOneDriveConnectClick(sender As Object, e As EventArgs) Handles btnOneDriveCreateAccessToken.Click

        Try
            'Open auth window

            If (String.IsNullOrEmpty(txbOneDriveClientID.Text) = True) Or String.IsNullOrEmpty(txbOneDriveSecretValue.Text) Then
                ' The message depends on Anzeigesprache, and any value other than "deutsch" or
                ' "englisch" shows no message at all.
                Select Case Anzeigesprache

                    Case "deutsch"
                        MsgBox("Bitte hinterlegen Sie zuerst eine ClientID und einen SecretValue!")
                    Case "englisch"
                        MsgBox("Please save a ClientID and SecretValue first!")
                    Case Else
                End Select

                Exit Sub
            End If

            Select Case Anzeigesprache
                Case "deutsch"
                    MsgBox("Bitte melden Sie sich allen als Rolle verwendeten Accounts an")
                Case "englisch"
                    MsgBox("Please sign in all accounts used as role")
                Case Else
            End Select


            Dim OAuth2Form = New OAuth2(txbOneDriveClientID.Text, txbOneDriveSecretValue.Text)
            ' ShowDialog blocks until the sign-in window closes, so the check below sees the state
            ' after sign-in.
            OAuth2Form.ShowDialog()


            ' The outcome is read back from txbOneDriveMsGraphAzureAdJson: empty text, or text
            ' containing "Rechte", counts as failure.
            If String.IsNullOrEmpty(txbOneDriveMsGraphAzureAdJson.Text) = True Or txbOneDriveMsGraphAzureAdJson.Text.Contains("Rechte") Then
                ' Fore and back colour are set to the same colour, so the text in the box is not
                ' readable, which is why a failure's text is shown in a message box instead.
                txbOneDriveMsGraphAzureAdJson.BackColor = Color.Red
                txbOneDriveMsGraphAzureAdJson.ForeColor = Color.Red
                MsgBox(txbOneDriveMsGraphAzureAdJson.Text)
            Else
                txbOneDriveMsGraphAzureAdJson.ForeColor = Color.Green

                txbOneDriveMsGraphAzureAdJson.BackColor = Color.Green
            End If

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub


#End Region

    Private Sub OnToggleEmailFilterClick(sender As Object, e As EventArgs) Handles chbEmailExtFilter_activ.CheckedChanged
        Try

            ' The panel's visibility is flipped on every change rather than copied from the check
            ' box, so it follows the box only if both start out matching.
            If pnlEmailExtFilter.Visible = True Then
                pnlEmailExtFilter.Visible = False
            Else
                pnlEmailExtFilter.Visible = True
            End If


        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    'E-Mail Scan

    Private Async Function StartOneDriveSetupAsync() As Task
        Try

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Function

    Private Async Sub OnAsyncClickOne(sender As Object, e As EventArgs) Handles btnGetEmailsInProcessO365OAuthConnect.Click
        Try
            ' Sign-in and sign-out are handed to GetO365OAuthToken and SignOutO365OAuth.
            GetO365OAuthToken()

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Async Sub OnAsyncClickTwo(sender As Object, e As EventArgs) Handles btnGetEmailsInProcessO365OAuthSignOut.Click
        Try
            SignOutO365OAuth(sender, e)

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub OnEfaliaConnectClick(sender As Object, e As EventArgs) Handles btnEfaliaTest.Click

        Try
            If chbEfaliaActive.Checked = True Then

                Dim efc As New EfaliaConnector
                Dim rtn As String = efc.GetAPIKey(txbEfaliaUri.Text, txbEfaliaUser.Text, txbEfaliaPass.Text)

                ' The reply length tells the cases apart: under 1500 characters it is shown as a
                ' message, 1500 or more is kept as the API key.
                If rtn.Length < 1500 Then
                    MsgBox(rtn)
                Else
                    ' efaliaApiKey is shared with the rest of the form.
                    efaliaApiKey = rtn

                    MsgBox("Verbindung hergestellt")
                End If

            Else
                MsgBox("Sie müssen die Funktion erst aktivieren")
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' For example, "abc" gives "YWJj". On failure an empty string is returned after the message.
    ''' </summary>
    Function ConvertToBase64(input As String) As String
        Try
            ' Konvertiere den Eingabestring in ein Byte-Array mit UTF8-Encoding
            Dim bytesToEncode As Byte() = System.Text.Encoding.UTF8.GetBytes(input)

            ' Base64-Konvertierung
            Return Convert.ToBase64String(bytesToEncode)

        Catch ex As Exception
            ' Fehlerbehandlung
            MsgBox(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Input that is not valid Base64 shows the error and returns an empty string.
    ''' </summary>
    Function ConvertFromBase64(ByVal base64 As String) As String
        Try
            ' Konvertiere den Base64-String in ein Byte-Array
            Dim bytesToDecode As Byte() = Convert.FromBase64String(base64)

            ' Konvertiere das Byte-Array in einen UTF8-Klartext-String
            Return System.Text.Encoding.UTF8.GetString(bytesToDecode)

        Catch ex As Exception
            MsgBox(ex.Message)
            ' Fehlerbehandlung bei ungültigem Base64-String
            Return ""
        End Try
    End Function
    Private Sub OnChatGptPromptChanged(sender As Object, e As EventArgs) Handles txbChatGptPrompt.TextChanged
        ' Prompt mit Variablen eingeben und extrahieren aslo: %EinheitenNr%
        Try

            If String.IsNullOrEmpty(txbChatGptPrompt.Text) = False Then

                ' chatGptVars is replaced only when the prompt has text, so clearing the prompt
                ' keeps the last extracted list.
                chatGptVars = ExtractChatGptVariables(txbChatGptPrompt.Text)

            End If

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub
    Public Function ExtractChatGptVariables(ByVal input As String) As List(Of String)
        Dim variables As New List(Of String)

        ' The lazy pattern pairs each % with the next one. For example, "a %EinheitenNr% b
        ' %Datum%" gives "EinheitenNr" and "Datum", "%%" gives an empty name, and an unpaired
        ' trailing % is ignored.
        Dim pattern As String = "%(.*?)%" ' Reguläres Muster, um Text zwischen % zu finden

        Try

            Dim matches As MatchCollection = Regex.Matches(input, pattern)

            ' Alle Übereinstimmungen verarbeiten
            For Each regexMatch As Match In matches

                ' Groups(1) holds the text without the % signs, and duplicates are kept in order
                ' of appearance.
                variables.Add(regexMatch.Groups(1).Value)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
        ' On a regex error the list gathered so far is returned, which may be empty.
        Return variables
    End Function

End Class
