' Connects SMTP mailing to Office 365 through OAuth2 when the connect button is clicked. The
' returned token, username and client ID go into the window's o365OAuth2Object, and the form
' controls and smtpConfig.AuthType are updated to match. The file also defines a settings class
' that hands out one shared, synchronized instance. On first access, under the WindowsForms app
' type, that class registers a handler that saves the settings at shutdown.
Imports System.ServiceProcess
Imports System.Net.Mail
Imports System.Configuration
Imports System.Net.Mime
Imports System.Security.Cryptography
Imports System.Windows
Imports pelvozo.Encryption
Imports pelvozo.Validation
Imports pelvozo.GlobalControl
Imports Devart.Data.MySql
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports Newtonsoft.Json.Linq
Imports Integration
Imports pelvozo.QuartzServices

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "SMTP"

    'SMTP-Log Section
    'using Office365 OAuth2
    Private Async Sub SMTPO365ConnectButton_Click(sender As Object, e As RoutedEventArgs)
        ' If an exception occurs, fields and controls keep whatever was set before the failing
        ' step.
        Try
            ' Sign-in is attempted only when a client ID has been entered; an empty box does
            ' nothing.
            If Not String.IsNullOrEmpty(Me.txbSmtpO365ClientId.Text) Then
                Me.authResult = Await pelvozo.OAuth.Office365.Connect(Me.txbSmtpO365ClientId.Text, "")
                If Not IsNothing(Me.authResult) Then
                    Me.o365OAuth2Object.clientID = Me.txbSmtpO365ClientId.Text
                    Me.o365OAuth2Object.token = Me.authResult.AccessToken.ToString
                    Me.o365OAuth2Object.username = Me.authResult.Account.Username
                    Me.txbSmtpO365User.Text = Me.authResult.Account.Username
                    ' Only a non-empty token checks the token box, shows sign-out, switches
                    ' AuthType to "oAuth2" and clears the plain SMTP user box.
                    If Not String.IsNullOrEmpty(Me.authResult.AccessToken.ToString) Then
                        Me.chbSmtpO365Token.IsChecked = True
                        Me.btnSmtpO365SignOut.Visibility = Visibility.Visible
                        smtpConfig.AuthType = "oAuth2"
                        Me.txbSmtpUser.Text = ""
                    Else
                        ' With an empty token, AuthType stays unchanged, although o365OAuth2Object
                        ' was already overwritten above.
                        Me.chbSmtpO365Token.IsChecked = False
                        Me.btnSmtpO365SignOut.Visibility = Visibility.Collapsed
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.6.0.0"),
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' The Synchronized wrapper makes the one shared instance thread-safe for setting access.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Records whether the shutdown save handler has been attached, so it is attached at most once.
    ''' </summary>
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Saves only when the application is set to save settings on exit.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
               ' This is a double-checked lock. The outer test skips locking after registration,
               ' and the inner test stops two racing threads from both adding the handler.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
            ' Every call returns the same instance.
            Return defaultInstance
        End Get
    End Property
End Class
