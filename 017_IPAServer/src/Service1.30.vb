' Looks up a directory account by its SAM account name and returns its mail address or another
' configured attribute, or an empty string when no account matches, the account counts as
' disabled, or any step throws. Bind credentials are read from encrypted .conf files under AppPath
' and decrypted with one Simple3Des instance, and ldapNr picks which user/password pair opens the
' DirectoryEntry. The shared settings LDAPsearchFilter, LDAPHomeDirExchange and
' CheckIsAccountDisabled decide the search filter, the attribute returned and whether
' IsAccountDisabled is asked before answering.
Imports System.Data.SqlClient
Imports System.Text.Encoding
Imports System.IO
Imports GdPicture14
Imports System.Drawing.Imaging
Imports Mail
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceProcess
Imports Microsoft.SharePoint.Client
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Reflection
Imports System.DirectoryServices

Partial Public Class Service1
    Inherits ServiceBase

    ''' <summary>
    ''' usrname is the SAM account name, strLDAP the directory path to bind to, and ldapNr a value
    ''' from 1 to 5 choosing the credential pair; the result is a string, empty when nothing is
    ''' found.
    ''' </summary>
    Function FindHomeDirBySAM(ByVal usrname As String, ByVal strLDAP As String, ByVal ldapNr As Single)
        Try
            Logging("Starte find UserName: " + strLDAP, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim Domain = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
            Dim LDAPUserCN As String = ""
            Dim LDAPPassCN As String = ""
            Dim LDAPUserSP5 As String = ""
            Dim LDAPUserSP3 As String = ""
            Dim LDAPUserZalnevik As String = ""
            Dim LDAPUserCNPass As String = ""
            Dim LDAPPassSP5Pass As String = ""
            Dim LDAPPassSP3Pass As String = ""
            Dim LDAPPassZalnevikPass As String = ""
            Dim LDAPPassCNPass As String = ""
            ' One decryptor serves every .conf file, so all of them must have been encrypted with
            ' the same key.
            Dim enc As New Simple3Des("Dieser Text ist leer!")
            ' A missing file leaves its value empty; each file is read whole and decrypted
            ' separately.
            If IO.File.Exists(AppPath & "LDAPUserCN.conf") Then
                LDAPUserCN = IO.File.ReadAllText(AppPath & "LDAPUserCN.conf")
                LDAPUserCN = enc.DecryptData(LDAPUserCN)
            End If
            If IO.File.Exists(AppPath & "LDAPPassCN.conf") Then
                LDAPPassCN = IO.File.ReadAllText(AppPath & "LDAPPassCN.conf")
                LDAPPassCN = enc.DecryptData(LDAPPassCN)
            End If
            If IO.File.Exists(AppPath & "LDAPUserSP5.conf") Then
                LDAPUserSP5 = IO.File.ReadAllText(AppPath & "LDAPUserSP5.conf")
                LDAPUserSP5 = enc.DecryptData(LDAPUserSP5)
            End If
            If IO.File.Exists(AppPath & "LDAPUserSP3.conf") Then
                LDAPUserSP3 = IO.File.ReadAllText(AppPath & "LDAPUserSP3.conf")
                LDAPUserSP3 = enc.DecryptData(LDAPUserSP3)
            End If
            If IO.File.Exists(AppPath & "LDAPUserZalnevik.conf") Then
                LDAPUserZalnevik = IO.File.ReadAllText(AppPath & "LDAPUserZalnevik.conf")
                LDAPUserZalnevik = enc.DecryptData(LDAPUserZalnevik)
            End If
            If IO.File.Exists(AppPath & "LDAPUserPasswordCN.conf") Then
                LDAPUserCNPass = IO.File.ReadAllText(AppPath & "LDAPUserPasswordCN.conf")
                LDAPUserCNPass = enc.DecryptData(LDAPUserCNPass)
            End If
            If IO.File.Exists(AppPath & "LDAPPassSP5.conf") Then
                LDAPPassSP5Pass = IO.File.ReadAllText(AppPath & "LDAPPassSP5.conf")
                LDAPPassSP5Pass = enc.DecryptData(LDAPPassSP5Pass)
            End If
            If IO.File.Exists(AppPath & "LDAPPassSP3.conf") Then
                LDAPPassSP3Pass = IO.File.ReadAllText(AppPath & "LDAPPassSP3.conf")
                LDAPPassSP3Pass = enc.DecryptData(LDAPPassSP3Pass)
            End If
            If IO.File.Exists(AppPath & "LDAPPassZalnevik.conf") Then
                LDAPPassZalnevikPass = IO.File.ReadAllText(AppPath & "LDAPPassZalnevik.conf")
                LDAPPassZalnevikPass = enc.DecryptData(LDAPPassZalnevikPass)
            End If
            If IO.File.Exists(AppPath & "LDAPPassPasswordCN.conf") Then
                LDAPPassCNPass = IO.File.ReadAllText(AppPath & "LDAPPassPasswordCN.conf")
                LDAPPassCNPass = enc.DecryptData(LDAPPassCNPass)
            End If

            Dim deoTrainer As DirectoryEntry
            ' Credentials are used as soon as any of these five user values is non-empty;
            ' otherwise the bind falls back to the service's own security context.
            If LDAPUserCN <> "" Or LDAPUserSP5 <> "" Or LDAPUserSP3 <> "" Or LDAPUserZalnevik <> "" Or LDAPUserCNPass <> "" Then
                ' ldapNr is a Single compared with whole numbers, so 2.0 selects case 2; the
                ' mapping is 1 to the CN pair, 2 to SP5, 3 to SP3, 4 to the fourth pair and 5 to
                ' the PasswordCN pair.
                Select Case ldapNr
                    Case 1
                        deoTrainer = New DirectoryEntry(strLDAP, LDAPUserCN, LDAPPassCN)
                        Logging("Benutze LDAP 1. " + LDAPUserCN, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 2
                        deoTrainer = New DirectoryEntry(strLDAP, LDAPUserSP5, LDAPPassSP5Pass)
                        Logging("Benutze LDAP 2. " + LDAPUserSP5, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 3
                        deoTrainer = New DirectoryEntry(strLDAP, LDAPUserSP3, LDAPPassSP3Pass)
                        Logging("Benutze LDAP 3. " + LDAPUserSP3, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 4
                        deoTrainer = New DirectoryEntry(strLDAP, LDAPUserZalnevik, LDAPPassZalnevikPass)
                        Logging("Benutze LDAP 4. " + LDAPUserZalnevik, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 5
                        deoTrainer = New DirectoryEntry(strLDAP, LDAPUserCNPass, LDAPPassCNPass)
                        Logging("Benutze LDAP 5. " + LDAPUserCNPass, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End Select

            Else
                ' Without credentials DirectoryEntry binds as the account the service runs under.
                deoTrainer = New DirectoryEntry(strLDAP)
            End If
            Dim deSearch As DirectorySearcher = New DirectorySearcher(deoTrainer)
            If LDAPsearchFilter = "" Then
                ' Escapes the LDAP filter special characters per RFC 4515, backslash first so
                ' later escapes are not escaped again; for example a*b becomes
                ' (SAMAccountName=a\2ab), and a null usrname becomes an empty name.
                deSearch.Filter = "(SAMAccountName=" + If(usrname, "").Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00") + ")"
            Else
                ' A configured filter is used verbatim, so usrname plays no part in the search.
                deSearch.Filter = LDAPsearchFilter
            End If
            Logging("Starte find UserName: " + usrname + ")", "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The client waits at most 21 seconds; a timeout ends in the Catch block and an empty
            ' result.
            deSearch.ClientTimeout = New TimeSpan(0, 0, 21)

            ' FindOne returns only the first matching entry, or Nothing when no entry matches.
            Dim results As SearchResult = deSearch.FindOne
            If Not (results Is Nothing) Then
                ' With the check switched off, the found account's attribute is returned without
                ' looking at its status.
                If CheckIsAccountDisabled = False Then
                    Dim deoEintrag As DirectoryEntry = results.GetDirectoryEntry
                    If LDAPHomeDirExchange = "" Then
                        ' An entry without this attribute yields a Nothing value, so ToString
                        ' throws and the Catch block returns an empty string.
                        Dim strCMailbox = deoEintrag.Properties("mail").Value.ToString
                        Logging("Exchange User :" + usrname + " hat : " + strCMailbox, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        FindHomeDirBySAM = strCMailbox
                        Return strCMailbox
                    Else
                        ' LDAPHomeDirExchange names the attribute to read instead of mail, with
                        ' the same behaviour when it is absent.
                        Dim strCMailbox = deoEintrag.Properties(LDAPHomeDirExchange).Value.ToString
                        Logging("Exchange User :" + usrname + " hat : " + strCMailbox, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        FindHomeDirBySAM = strCMailbox
                        Return strCMailbox
                    End If
                Else
                    ' IsAccountDisabled is given the same path and name and runs its own lookup; a
                    ' disabled account yields an empty string even though it was found.
                    If IsAccountDisabled(strLDAP, usrname) Then
                        FindHomeDirBySAM = ""
                        Return ""
                    Else
                        ' Enabled accounts take the same attribute choice as the unchecked branch
                        ' above.
                        Dim deoEintrag As DirectoryEntry = results.GetDirectoryEntry
                        If LDAPHomeDirExchange = "" Then
                            Dim strCMailbox = deoEintrag.Properties("mail").Value.ToString
                            Logging("Exchange User :" + usrname + " hat : " + strCMailbox, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            FindHomeDirBySAM = strCMailbox
                            Return strCMailbox
                        Else
                            Dim strCMailbox = deoEintrag.Properties(LDAPHomeDirExchange).Value.ToString
                            Logging("Exchange User :" + usrname + " hat : " + strCMailbox, "IPA-Server", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            FindHomeDirBySAM = strCMailbox
                            Return strCMailbox
                        End If

                    End If
                End If
            Else
                ' No matching account gives an empty string, the same value as a disabled account
                ' or an error, so callers cannot tell these cases apart.
                Return ""

            End If

        Catch ex As Exception
            ' Every failure, such as a rejected bind, a timeout or a missing attribute, is logged
            ' under IPA-Server-Error and turned into an empty string.
            Logging("EXCEPT find UserName: (Disabled) " + ex.Message, "IPA-Server-Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return ""
        End Try
    End Function
End Class
