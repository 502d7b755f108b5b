' Declares part of a Windows service class that holds per-instance fields for the database
' address, login, template counters and SMTP authentication state, with a constructor that only
' calls InitializeComponent.
Imports ipa_api.sellenex.ipadbconnect
Imports GdPicture14
Imports System.Xml
Imports Newtonsoft
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect.objects
Imports Microsoft.Identity.Client
Imports NLog

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' Shared, so every instance writes through one NLog logger named by nlogName.
    ''' </summary>
    Private Shared ReadOnly Logger As Logger = LogManager.GetLogger(nlogName) 'eventlogger
    Dim loglevel As String = "standard"
    Dim functionToLog As String = ""

    Dim AppPath = AppDomain.CurrentDomain.BaseDirectory
    Dim DB_IP As String = "db.example"
    Dim DB_Port As Integer = 3308
    Dim isCloud As Integer = 0
    Dim _globalAccountSettings As New GlobalAccountSettings
    Dim _ipaApi As New ipa_api.sellenex.ipadbconnect.IPA_API
    Dim Adminlogin As Boolean = False
    Dim username As String = ""
    Dim password As String = ""
    Dim AllTemplateCount As Integer = 0
    Dim AllDocTypeTemplateCount As Integer = 0
    ''' <summary>
    ''' Stays Nothing until a token result is assigned.
    ''' </summary>
    Dim SmtpAuthResult As AuthenticationResult
    Dim SmtpO365OAuth2Object As New ZohoCredentials
    Dim disableBackgroundTemplateProcessing As Boolean = False
    Dim ListForSecondTry As New List(Of Integer)
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Field initializers run before this body, so the settings and API objects already exist when
    ''' InitializeComponent is called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
