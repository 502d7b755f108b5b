' Window that creates one database user, or a batch of users from an import file, and mails each
' new user their login details. createUser reads the connection settings from the registry and
' signs in with the stored admin credentials. It creates the user, keeps the admin token in a
' shared field and loads the SMTP settings into fields. It then passes control to SendEmail2 (HTML
' templates, SMTP or Office 365 OAuth2) or to sendEmail (SendGrid templates). Text_changed filters
' every input box as it is typed, and import_btn_Click fills the boxes line by line and calls
' createUser for each line.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.IO
Imports ipa_api
Imports pelvozo
Imports Microsoft.Win32
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Security.Cryptography
Imports MaterialDesignThemes.Wpf
Imports System.Net.Mail
Imports System.Reflection
Imports System.Security
Imports pelvozo.OAuth
Imports pelvozo.encryption
Imports pelvozo.logging
Imports Microsoft.Identity.Client
Imports Newtonsoft.Json

Partial Public Class CreateNewUser
    ''' <summary>
    ''' API client used for authentication, user creation and SMTP lookup; createUser points it at a
    ''' local or cloud database before each use.
    ''' </summary>
    Dim ipa As New ipa_api.sellenex.ipadbconnect.IPA_API
    Dim adminusername As String
    Dim adminpass As String
    Dim dbc As DBConnecter
    Dim accountID As Integer
    ''' <summary>
    ''' Folder for log.txt, db_ip.txt, the mail templates and the sample import file. It ends in a
    ''' backslash, so file names are simply appended.
    ''' </summary>
    Dim appPath As String = AppDomain.CurrentDomain.BaseDirectory & "Resources\"
    ''' <summary>
    ''' Admin token from the latest createUser call; both mail methods put it into the message, so
    ''' it must be set before they run.
    ''' </summary>
    Dim token As String = ""
    Dim DB_IP As String = ""
    Dim DB_Port As String = ""
    Dim isCloud As Integer = 0
    ''' <summary>
    ''' The five str fields and smtpConfig are filled by createUser just before a mail method is
    ''' called and are only read by those methods.
    ''' </summary>
    Dim strServer As String
    Dim strUser As String
    Dim strPass As String
    Dim strssl As String
    Dim strport As String
    Dim smtpConfig As New SMTPConfig_Object

    ''' <summary>
    ''' Keeps the caller's connection and admin credentials for later API calls. The DB IP box is
    ''' prefilled from db_ip.txt, which sendEmail writes after its first run; otherwise the box
    ''' stays empty.
    ''' </summary>
    Public Sub New(ldbc As DBConnecter, accID As Integer, ladminusername As String, ladminpass As String, _DB_IP As String, _DB_Port As String)
        InitializeComponent()
        accountID = accID
        dbc = ldbc
        adminusername = ladminusername
        adminpass = ladminpass
        DB_IP = _DB_IP
        DB_Port = _DB_Port
        If System.IO.File.Exists(appPath & "db_ip.txt") Then
            dbip_txbx.Text = System.IO.File.ReadAllText(appPath & "db_ip.txt")
        End If
        ' The port box shows the caller's port, while createUser later connects with the port from
        ' the registry.
        dbport_txbx.Text = DB_Port
    End Sub

    ''' <summary>
    ''' Also called directly by import_btn_Click with Nothing arguments, once per imported line, so
    ''' nothing here may depend on sender or e.
    ''' </summary>
    Private Sub createUser(sender As Object, e As RoutedEventArgs) Handles create_btn.Click
        Try
            If Not user_txbx.Text = "" And Not email_txbx.Text = "" Then
                ' The new user's password is not typed in; it is whatever dbc.replaceCharacters
                ' returns for the email text.
                Dim password As String = dbc.replaceCharacters(email_txbx.Text)
                Try
                    ' Registry values replace the constructor's DB_IP and DB_Port. Missing values
                    ' fall back to localhost, 3306 and 0, and an is_cloud value of Nothing
                    ' converts to 0.
                    DB_IP = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITS.com\Database Management Software", "DB_IP", "localhost")
                    DB_Port = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITS.com\Database Management Software", "DB_Port", "3306")
                    isCloud = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ITS.com\Database Management Software", "is_cloud", "0")
                    ' Only 0 and 1 select a target; any other is_cloud value leaves ipa pointing
                    ' wherever it pointed before.
                    Select Case isCloud
                        Case 0
                            ipa.SetLocalDB(DB_IP, DB_Port, True)
                        Case 1
                            ipa.SetCloudDB(isCloud)
                    End Select
                    ' The order matters: authenticate first, then request the admin token, then
                    ' create the user. A failed token request stops here with a message box before
                    ' any user is created.
                    ipa.Authenticate(adminusername, adminpass)
                    Dim tokenersteller = ipa.GenerateAdminToken
                    If tokenersteller.Success Then
                        token = tokenersteller.ResultMessage
                    Else
                        MsgBox("Unable to generate Admin Auth Token!")
                        Exit Sub
                    End If
                    ' Date.MinValue is passed as the date argument. A failed result is reported as
                    ' an existing user, whatever the cause.
                    If ipa.CreateUser(user_txbx.Text, password, Date.MinValue).Success = True Then
                        token_txbx.Text = token
                        smtpConfig = ipa.GetSMTP
                        'end get SMTP config  
                        strServer = smtpConfig.Host
                        strUser = smtpConfig.User
                        ' The stored SMTP password is decrypted with the external pelvozo routine,
                        ' not with DecryptString in this class.
                        Dim strPasstemp As String = pelvozo.encryption.StringVerschlusseln.StringEntschluesseln(smtpConfig.Password, "<ENCRYPTION_KEY>")
                        strPass = strPasstemp
                        strssl = smtpConfig.SSL
                        strport = smtpConfig.Port
                        ' Choice of sender: oauth2 with a host, or tls, goes to SendEmail2. oauth2
                        ' without a host, and any other auth type, goes to sendEmail.
                        If smtpConfig.AuthType = "oauth2" Then
                            If Not String.IsNullOrEmpty(strServer) Then
                                ' SendEmail2 is an Async Sub, so control returns here at its first
                                ' Await and the rest of the sending continues after the steps
                                ' below have run.
                                SendEmail2()
                            Else
                                sendEmail()
                            End If
                        Else
                            If smtpConfig.AuthType = "tls" Then
                                SendEmail2()
                            Else
                                sendEmail()
                            End If
                        End If
                        diaHostMessageText.Text = "User " & user_txbx.Text & " wurde erfolgreich angelegt!"
                        diaHostMessage.IsOpen = True
                        ' On success the window closes even during an import, while
                        ' import_btn_Click keeps looping over the remaining lines.
                        Me.Close()
                    Else
                        diaHostMessageText.Text = "User existiert bereits!"
                        diaHostMessage.IsOpen = True
                    End If
                Catch ex As Exception
                    ' Errors from the registry, the API or the SMTP setup are shown to the user;
                    ' the outer Catch only logs, without a trailing newline.
                    MsgBox(ex.Message)
                End Try
            Else
                diaHostMessageText.Text = "Bitte alle Felder ausfüllen!"
                diaHostMessage.IsOpen = True
            End If
        Catch ex As Exception
            File.AppendAllText(appPath & "log.txt", "CreateNewUser.createUser: " & ex.Message)
        End Try
    End Sub

    Private Sub cancel_btn_Click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the HTML welcome mail and tries to send it up to two times by the configured method.
    ''' For tls it makes a third attempt with System.Net.Mail directly. Every outcome is appended to
    ''' log.txt, and exceptions in the OAuth branches are swallowed, leaving opResult as it was.
    ''' </summary>
    Private Async Sub SendEmail2()
        Try
            Dim strBetreff As String = ""
            Dim strBody As String = ""
            ' The radio buttons are checked in the order German, English, French, so the last
            ' checked one sets the template. If none is checked, the body and subject stay empty.
            If rbtDeu.IsChecked = True Then
                strBody = System.IO.File.ReadAllText(appPath & "NEW_USER_EMAIL_DEU.html")
                strBetreff = "Willkommen bei IPA-Cloud Contoso IPA Suite"
            End If
            If rbtEng.IsChecked = True Then
                strBody = System.IO.File.ReadAllText(appPath & "NEW_USER_EMAIL_ENG.html")
                strBetreff = "Welcome to IPA-Cloud Contoso IPA Suite"
            End If
            If rbtFra.IsChecked = True Then
                strBody = System.IO.File.ReadAllText(appPath & "NEW_USER_EMAIL_FRA.html")
                strBetreff = "Bienvenue à IPA-Cloud Contoso IPA Suite"
            End If

            Dim verInfo = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString.Split(".")
            strBody = strBody.Replace("%%VX%%", verInfo(0))
            strBody = strBody.Replace("%%Name%%", txbKlarname.Text)
            strBody = strBody.Replace("%%User%%", user_txbx.Text)
            strBody = strBody.Replace("%%EMail%%", email_txbx.Text)
            strBody = strBody.Replace("%%Token%%", token)
            strBody = strBody.Replace("%%DBIP%%", dbip_txbx.Text)
            strBody = strBody.Replace("%%DBPort%%", dbport_txbx.Text)

            ' For an auth type other than tls or oauth2, no send is attempted and opResult keeps
            ' whatever Success value it was constructed with.
            Dim opResult As New OperationalResult(Of String)
            'hier wird zuerste geprüfft ob basic auth oder smtp function oder oauth tokens verwendet wird
            If smtpConfig.AuthType = "tls" Then
                opResult = OtherFunctions.SendEmail2(strUser, "", email_txbx.Text, strBetreff, strBody, strUser, strPass, strServer, strport, strssl)
            ElseIf smtpConfig.AuthType = "oauth2" Then
                Dim JSONConfig As Object
                ' The OAuth2 setting is a JSON object; its Username is the mail login and its
                ' Token is passed to Office365.Connect to obtain an access token.
                JSONConfig = JsonConvert.DeserializeObject(smtpConfig.OAuth2)
                Dim login As Object
                Try
                    login = JSONConfig("Username")
                    Dim authResult As AuthenticationResult = Await OAuth.Office365.Connect(JSONConfig("Token"), "<CLIENT_ID>")
                    If Not IsNothing(authResult) Then
                        opResult = OtherFunctions.SendEmailO365OAuth2(strUser, "", email_txbx.Text, strBetreff, strBody, login, authResult.AccessToken.ToString, "<CLIENT_SECRET>", 587, False)
                    Else
                        opResult.Success = False
                        opResult.HasError = True
                        opResult.ResultMessage = "OAUTH Token konnten nicht angefordert werden. Bitte versuchen Sie es erneut."
                        MsgBox("OAUTH Token konnten nicht angefordert werden. Bitte versuchen Sie es erneut.")
                    End If
                Catch ex As Exception

                End Try
            End If

            Dim mailWurdeGesendet As Boolean = False

            ' First attempt failed: the full result is logged, then the same method is tried once
            ' more. mailWurdeGesendet marks that the first attempt already succeeded, so success
            ' is not logged twice below.
            If Not opResult.Success Then
                Dim logMessage As String = Now() & ": E-Mail konnte nicht gesendet werden! (" & email_txbx.Text & ")" & vbCrLf &
                    "Success: " & opResult.Success & ", ResultMessage: " & opResult.ResultMessage & ", HasError: " & opResult.HasError & ", HasException: " & opResult.HasException & ", ExceptionMessage: " & opResult.ExceptionMessage & vbCrLf

                File.AppendAllText(appPath & "log.txt", vbCrLf & logMessage)
                If smtpConfig.AuthType = "tls" Then
                    opResult = OtherFunctions.SendEmail2(strUser, "", email_txbx.Text, strBetreff, strBody, strUser, strPass, strServer, strport, strssl)
                ElseIf smtpConfig.AuthType = "oauth2" Then
                    Dim JSONConfig As Object
                    JSONConfig = JsonConvert.DeserializeObject(smtpConfig.OAuth2)
                    Dim login As Object
                    Try
                        login = JSONConfig("Username")
                        Dim authResult As AuthenticationResult = Await OAuth.Office365.Connect(JSONConfig("Token"), "<CLIENT_ID>")
                        If Not IsNothing(authResult) Then
                            opResult = OtherFunctions.SendEmailO365OAuth2(strUser, "", email_txbx.Text, strBetreff, strBody, login, authResult.AccessToken.ToString, "<CLIENT_SECRET>", 587, False)
                        Else
                            opResult.Success = False
                            opResult.HasError = True
                            opResult.ResultMessage = "OAUTH Token konnten nicht angefordert werden. Bitte versuchen Sie es erneut."
                            MsgBox("OAUTH Token konnten nicht angefordert werden. Bitte versuchen Sie es erneut.")
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Else
                'logging dass email geschickt wurde
                Dim logMessage As String = Now() & ": E-Mail wurde erfolgreich versendet!"
                File.AppendAllText(appPath & "log.txt", vbCrLf & logMessage)
                mailWurdeGesendet = True
            End If

            ' After the retry: a tls failure gets a last direct SMTP attempt whose errors are only
            ' logged. An oauth2 failure gets no further log entry. A retry success is logged in
            ' the ElseIf.
            If Not opResult.Success Then
                If smtpConfig.AuthType = "tls" Then
                    Dim logMessage As String = Now() & ": E-Mail konnte nicht gesendet werden! (" & email_txbx.Text & ") - Neuer Versuch per SMTP"
                    File.AppendAllText(appPath & "log.txt", vbCrLf & logMessage)
                    Try
                        Dim strTo As String = email_txbx.Text
                        Dim mail As New MailMessage
                        mail.From = New MailAddress(strUser)
                        mail.To.Add(strTo)
                        mail.Subject = strBetreff
                        mail.IsBodyHtml = True
                        mail.Body = strBody
                        Dim smtp As New SmtpClient(strServer)
                        smtp.Port = strport
                        ' strssl is a string converted to Boolean here, so it must hold a value
                        ' such as True or False; anything else throws into the Catch below.
                        If strssl Then
                            smtp.EnableSsl = True
                        Else
                            smtp.EnableSsl = False
                        End If
                        smtp.Credentials = New System.Net.NetworkCredential(strUser, strPass)
                        smtp.Send(mail)
                    Catch ex As Exception
                        Dim errorMessage As String = Now() & ": E-Mail konnte nicht gesendet werden! (" & email_txbx.Text & ") SMTP-Fehler (" & ex.Message & ")"
                        File.AppendAllText(appPath & "log.txt", vbCrLf & errorMessage)
                    End Try
                End If
            ElseIf Not mailWurdeGesendet Then
                Dim logMessage As String = Now() & ": E-Mail wurde erfolgreich versendet!"
                File.AppendAllText(appPath & "log.txt", vbCrLf & logMessage)
            End If
        Catch ex As Exception
            File.AppendAllText(appPath & "log.txt", vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Derives a 32-byte AES key from the MD5 hash of the ASCII password and decrypts Base64 input
    ''' in ECB mode, returning the ASCII text. Any failure returns an empty string.
    ''' </summary>
    Private Function DecryptString(ByVal input As String, ByVal pass As String) As String
        Dim rijndael As New RijndaelManaged
        Dim hashProvider As New MD5CryptoServiceProvider
        Dim decrypted As String = ""
        Try
            Dim rijndaelKey(31) As Byte
            Dim passHash As Byte() = hashProvider.ComputeHash(System.Text.Encoding.ASCII.GetBytes(pass))
            Array.Copy(passHash, 0, rijndaelKey, 0, 16)
            ' The second copy starts at index 15, not 16: byte 15 is overwritten by hash byte 0,
            ' key bytes 15 to 30 hold the whole hash and byte 31 stays zero.
            Array.Copy(passHash, 0, rijndaelKey, 15, 16)
            rijndael.Key = rijndaelKey
            rijndael.Mode = CipherMode.ECB
            Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor
            Dim buffer As Byte() = Convert.FromBase64String(input)
            decrypted = System.Text.Encoding.ASCII.GetString(decryptor.TransformFinalBlock(buffer, 0, buffer.Length))
        Catch ex As Exception

        End Try
        Return decrypted
    End Function

    ''' <summary>
    ''' SendGrid path: one recipient and one dictionary whose keys match the placeholders used by
    ''' SendEmail2, sent with the template for the selected language. Errors are logged and not
    ''' shown.
    ''' </summary>
    Private Sub sendEmail()
        Try
            Dim t As New List(Of String)
            t.Add(email_txbx.Text)

            Dim verInfo = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString.Split(".")

            Dim data As New List(Of Object)
            Dim d As New Dictionary(Of String, String)
            d.Add("VX", verInfo(0))
            d.Add("Name", txbKlarname.Text)
            d.Add("User", user_txbx.Text)
            d.Add("EMail", email_txbx.Text)
            d.Add("Token", token)
            d.Add("DBIP", dbip_txbx.Text)
            d.Add("DBPort", dbport_txbx.Text)
            data.Add(d)

            If rbtDeu.IsChecked = True Then
                sendgrid.SendGrid(t, "", "", "<SENDGRID_TEMPLATE_ID_DE>", data) 'NEW_USER_EMAIL_DE
            End If
            If rbtEng.IsChecked = True Then
                sendgrid.SendGrid(t, "", "", "<SENDGRID_TEMPLATE_ID_EN>", data) 'NEW_USER_EMAIL
            End If
            If rbtFra.IsChecked = True Then
                sendgrid.SendGrid(t, "", "", "<SENDGRID_TEMPLATE_ID_FR>", data) 'NEW_USER_EMAIL_FR
            End If

            ' Only this path writes db_ip.txt, and only when it is missing. It keeps the first
            ' address sent, which the constructor then uses to prefill the box.
            If Not System.IO.File.Exists(appPath & "db_ip.txt") Then
                System.IO.File.WriteAllText(appPath & "db_ip.txt", dbip_txbx.Text)
            End If

        Catch ex As Exception
            File.AppendAllText(appPath & "log.txt", vbCrLf & ": E-Mail Fehler: " & ex.Message)
        End Try
    End Sub

    Private Sub btnCopyToken_Click(sender As Object, e As RoutedEventArgs) Handles btnCopyToken.Click
        Try
            ' Copies the token shown after a successful create; clipboard errors are ignored.
            Clipboard.SetText(token_txbx.Text, TextDataFormat.Text)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes disallowed characters as the user types and moves the caret to the end. Assigning
    ''' Text raises this event again, but the second pass finds nothing more to remove. For example,
    ''' a user name typed as max.mü becomes maxm.
    ''' </summary>
    Private Sub Text_changed(sender As Object, e As TextChangedEventArgs) Handles email_txbx.TextChanged, user_txbx.TextChanged, dbip_txbx.TextChanged, dbport_txbx.TextChanged, txbKlarname.TextChanged
        Try
            Select Case sender.Name
                Case "user_txbx"
                    Dim re As Regex = New Regex("[^a-zA-Z0-9_]")
                    user_txbx.Text = re.Replace(user_txbx.Text, "")
                    user_txbx.SelectionStart = user_txbx.Text.Length
                Case "email_txbx"
                    Dim re As Regex = New Regex("[^a-zA-Z0-9_@\-.]")
                    email_txbx.Text = re.Replace(email_txbx.Text, "")
                    email_txbx.SelectionStart = email_txbx.Text.Length
                Case "dbip_txbx"
                    ' This uses MainWindow.IsCloud, not the registry value createUser reads. In
                    ' cloud mode the IP and port boxes are forced to fixed text, which also
                    ' replaces values from an import file.
                    If MainWindow.IsCloud = 0 Then
                        Dim re As Regex = New Regex("[^a-zA-Z0-9.]")
                        dbip_txbx.Text = re.Replace(dbip_txbx.Text, "")
                        dbip_txbx.SelectionStart = dbip_txbx.Text.Length
                    ElseIf MainWindow.IsCloud = 1 Then
                        dbip_txbx.Text = "113"
                    End If
                Case "dbport_txbx"
                    If MainWindow.IsCloud = 0 Then
                        Dim re As Regex = New Regex("[^0-9]")
                        dbport_txbx.Text = re.Replace(dbport_txbx.Text, "")
                        dbport_txbx.SelectionStart = dbport_txbx.Text.Length
                    ElseIf MainWindow.IsCloud = 1 Then
                        dbport_txbx.Text = "113cloud"
                    End If
                Case "txbKlarname"
                    Dim re As Regex = New Regex("[^a-zA-Z0-9_ ]")
                    txbKlarname.Text = re.Replace(txbKlarname.Text, "")
                    txbKlarname.SelectionStart = txbKlarname.Text.Length
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub import_btn_Click(sender As Object, e As RoutedEventArgs) Handles import_btn.Click
        Try
            Dim ofg As New OpenFileDialog
            ofg.Filter = "IPA Users|*.ipauser|CSV-File|*.csv"
            ' A cancelled dialog leaves FileName empty, so nothing is imported and the window
            ' stays open.
            ofg.ShowDialog()
            If Not String.IsNullOrEmpty(ofg.FileName) Then
                Me.Cursor = Cursors.Wait
                Dim lines = System.IO.File.ReadAllText(ofg.FileName).Split({vbCrLf}, StringSplitOptions.None)
                For Each line In lines
                    If line.StartsWith("#") Or String.IsNullOrEmpty(line) Then Continue For
                    Dim values = line.Split(";")
                    If values.Length = 1 Or values(0) = "Email" Then Continue For
                    ' The values pass through Text_changed on assignment, so disallowed characters
                    ' are removed before createUser reads them.
                    email_txbx.Text = values(0).Trim
                    user_txbx.Text = values(1).Trim
                    dbip_txbx.Text = values(2).Trim
                    dbport_txbx.Text = values(3).Trim
                    ' A line with two to four fields throws at the first missing index. The outer
                    ' Catch then ends the import silently, leaving the wait cursor set and the
                    ' window open.
                    txbKlarname.Text = values(4).TrimStart.TrimEnd
                    createUser(Nothing, Nothing)
                Next
                ' The boxes are cleared and the window is closed after the last line, whatever the
                ' individual results were.
                email_txbx.Text = ""
                user_txbx.Text = ""
                dbip_txbx.Text = ""
                dbport_txbx.Text = ""
                txbKlarname.Text = ""
                Me.Cursor = Cursors.Arrow
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub import_sample_btn_Click(sender As Object, e As RoutedEventArgs) Handles import_sample_btn.Click
        Try
            ' Opens the sample import file with the program the shell associates with .csv files.
            ' A missing file or missing association is silently ignored.
            Process.Start(appPath & "imports.csv")
        Catch ex As Exception

        End Try
    End Sub
End Class
