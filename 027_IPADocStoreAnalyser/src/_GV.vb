' Holds process-wide settings in shared fields and logs a user into the IPA database. The
' IpaDbService constructor must run first: it creates the shared API client and fills the database
' host, port and admin credentials from the current user's registry key, writing defaults back
' when values are missing. Login then probes the host with a TCP connect, points the shared client
' at the database and authenticates, collecting step messages in an OperationalResult.
Imports System.Data.Common
Imports pelvozo.logging
Imports pelvozo.encryption
Imports System.Threading
Imports System.Net.Sockets
Imports Syncfusion.SfSkinManager

Public Class GlobalValues
    ''' <summary>
    ''' An Integer flag read elsewhere; no code in this file changes it.
    ''' </summary>
    Public Shared isCloud As Integer = 0

    Public Shared DB_IP As String = ""
    Public Shared DB_Port As Integer = 0

    Public Shared AccountSettings As New Global.ipa_api.sellenex.ipadbconnect.objects.GlobalAccountSettings
    ''' <summary>
    ''' Account welcher den DocStore anlegt (service_ipa_admin)
    ''' </summary>
    Public Shared usernameAdmin As String = ""
    ''' <summary>
    ''' Passwort des Accounts (service_ipa_admin) welcher den DocStore anlegt
    ''' </summary>
    Public Shared passwordAdmin As String = ""

    ''' <summary>
    ''' Set to True only by a successful Login and never reset in this file.
    ''' </summary>
    Public Shared userLoggedIn As Boolean = False

    Public Shared IPA_Docs As _IPA_Docs = New _IPA_Docs

End Class

Public Class _IPA_Docs
    Public Property docs As Documents_ViewModel
End Class

Public Class IpaDbService
    Dim ipa_api As New Global.ipa_api.sellenex.ipadbconnect.IPA_API
    ''' <summary>
    ''' Shared across all instances: every new IpaDbService replaces it, so Login always talks
    ''' through the client of the most recently constructed instance.
    ''' </summary>
    Public Shared SharedApiClient As Global.ipa_api.sellenex.ipadbconnect.IPA_API
    Public resDbAvailable As Boolean
    Public Sub New()
        SharedApiClient = New Global.ipa_api.sellenex.ipadbconnect.IPA_API
        ' GetValue yields Nothing when the key or value is absent, which triggers the default
        ' below.
        GlobalValues.DB_IP = MyServices.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser", "IPADSADB_IP", Nothing)
        If IsNothing(GlobalValues.DB_IP) Then
            MyServices.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser", "IPADSADB_IP", "127.0.0.1")
            GlobalValues.DB_IP = "127.0.0.1"
        End If

        ' A missing value returns the default 0; for example, on a first run 0 comes back, the
        ' default port is written as a string and the same port is used now.
        GlobalValues.DB_Port = MyServices.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser", "IPADSADB_Port", 0)
        If GlobalValues.DB_Port = 0 Then
            MyServices.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser", "IPADSADB_Port", "3308")
            GlobalValues.DB_Port = 3308
        End If

        Dim regUser = MyServices.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser", "IPADSAUserAdmin", Nothing)
        Dim regPass = MyServices.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser", "IPADSAPassAdmin", Nothing)

        ' Both stored values must be present to be decrypted; if either one is missing, both fall
        ' back to the built-in admin account.
        If Not IsNothing(regUser) AndAlso Not IsNothing(regPass) Then
            GlobalValues.usernameAdmin = StringVerschlusseln.StringEntschluesseln(regUser, "<user-decryption-key>")
            GlobalValues.passwordAdmin = StringVerschlusseln.StringEntschluesseln(regPass, "<password-decryption-key>")
        Else
            GlobalValues.usernameAdmin = "service_ipa_admin"
            GlobalValues.passwordAdmin = "<admin-password>"
        End If
    End Sub

    Public Function Login(_username As String, _pass As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try


            ' An unreachable host is recorded as an error but does not stop the attempt to set the
            ' database below.
            Me.resDbAvailable = CBool(isServerOnline(GlobalValues.DB_IP, GlobalValues.DB_Port, 1000))
            If Me.resDbAvailable = False Then
                result.HasError = True
                result.ResultMessage = "Local IPADB is not accessible. " & GlobalValues.DB_IP & ":" & GlobalValues.DB_Port
            Else
                result.ResultMessages.Add("Local IPADB is accessible: " & GlobalValues.DB_IP & ":" & GlobalValues.DB_Port)
            End If

            Dim resSetDB As Boolean = IpaDbService.SharedApiClient.SetLocalDB(GlobalValues.DB_IP, GlobalValues.DB_Port, True)
            If resSetDB = False Then
                result.HasError = True
                ' If the probe also failed, this overwrites its message, so the SetLocalDB failure
                ' is the one reported.
                result.ResultMessage = "IPADB could not be accessed."
            Else
                result.ResultMessages.Add("IPADB was accessed.")
            End If

            If resSetDB = True Then
                ' Authentication is only attempted after SetLocalDB succeeds; Success stays at its
                ' default otherwise.
                If IpaDbService.SharedApiClient.Authenticate(_username, _pass) Then
                    GlobalValues.userLoggedIn = True
                    result.ResultMessages.Add("Login erfolgreich")
                    result.Success = True
                Else
                    result.ResultMessages.Add("Login nicht erfolgreich")
                    result.Success = False
                End If
            End If
        Catch ex As Exception
            ' Exceptions from any step, including a bad host string in the probe, end up here
            ' instead of propagating.
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    Private Function isServerOnline(ip As String, port As Integer, Optional timeout As Integer = 5000) As Object
        Dim result As Object
        Dim socket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        ' Waits up to timeout milliseconds (1000 from Login) for the asynchronous connect; if the
        ' wait expires, the socket is closed and the result is a boxed False.
        If Not socket.BeginConnect(ip, port, Nothing, Nothing).AsyncWaitHandle.WaitOne(timeout, True) Then
            socket.Close()
            result = False
        Else
            result = True
        End If
        Return result
    End Function

End Class
