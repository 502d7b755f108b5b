' A small News form shows a web page in an embedded browser and closes through a picture-box OK
' button, and ObjectContainer groups plain property classes with no logic of their own that carry
' integration settings. The caller sets the form's uri before the form loads. On load, the form's
' serial number decides whether the chbDoNot checkbox is offered.
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft

Public Class News
    ''' <summary>
    ''' Load reads this field, so it must be set before the form is shown or the browser gets
    ''' whatever value it holds then.
    ''' </summary>
    Public uri As String
    ''' <summary>
    ''' Despite its name, this runs on Load. Any exception from the serial check or from navigation
    ''' is caught and ignored, so the form still opens with no message.
    ''' </summary>
    Private Sub News_Closing(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' For this exact serial the checkbox is unchecked and hidden, so it can't be ticked.
            ' Any other value only makes it visible and leaves its checked state as it was.
            If My.Forms.Form1.serialnumber = "COPARULES" Then
                chbDoNot.Checked = False
                chbDoNot.Visible = False
            Else
                chbDoNot.Visible = True
            End If

            WebBrowser1.Navigate(uri)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub pbxOK_Click(sender As Object, e As EventArgs) Handles pbxOK.Click
        Try
            ' A failure while closing is ignored, which leaves the form open.
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub

End Class

''' <summary>
''' Each nested class is an independent settings holder, and ObjectContainer only namespaces them.
''' </summary>
Public Class ObjectContainer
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
        Public Property efaliaApiGabaritId As String
    End Class

    Public Class oneDriveObject
        Public Property oneDriveActive As Boolean
        Public Property oneDriveclientID As String
        Public Property oneDriveclientSecretValue As String
        Public Property oneDriveMsGraphAzureAD_json As String
        Public Property oneDrivePath As String
    End Class
    Public Class O365OAuth2TokenToGetEmailsForProcess
        Public Property configID As Integer
        ''' <summary>
        ''' Pairs an MSAL AuthenticationResult with the configuration ID it was obtained for.
        ''' </summary>
        Public Property authresult As Microsoft.Identity.Client.AuthenticationResult

    End Class

    Public Class EmailOut
        Public Property splitAttachment As Boolean
    End Class
    Public Class ChatGptBatchObject
        Public Property AiBatchEnabled As Boolean
        Public Property AiBatchSplitDocument As Boolean
        Public Property AiBatchSplitStoreFolder As String
        Public Property AiBatchHoldVariables As String
        Public Property AiBatchAdditionalPromptInfo As String
    End Class
    Public Class Office365_OAuth2ForSendMail
        Public Property clientID As String
        Public Property token As String
        Public Property username As String
    End Class
    Public Class SharePointObject
        Public Property SharePoint_uri As String
        Public Property SharePoint_Folder As String
        Public Property SharePoint_foldername As String
        Public Property SharePoint_filename As String
        Public Property SharePoint_OverwriteIfExists As Boolean
        Public Property SharePoint_NewVersionIfExists As Boolean
        Public Property SharePoint_clientID As String
        Public Property SharePoint_clientSecret As String
        Public Property SharePoint_tenantID As String
    End Class
End Class
