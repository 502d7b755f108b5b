' Looks up Active Directory data for a user across up to five configured LDAP servers.
' FindHomeDirByMail binds to one directory root, optionally with one of five stored credential
' pairs chosen by a slot number, and reads the homeDirectory of the person whose mail matches.
' IsAccountDisabled builds a user path from a distinguished name and reads its disabled flag.
' GetUserEmail pings each server in turn and asks FindEmailBySAM for the address. All three share
' the class-level server, root and filter settings and the Logging helper, and signal failure with
' the string "not found" or, for the disabled check, True.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.IO
Imports System.DirectoryServices
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Identity.Client

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Returns the homeDirectory string of the first directory entry matching the filter, or "not
    ''' found" when nothing matches or any step throws; ldapNr picks which stored credential pair (1
    ''' to 5) is used for the bind.
    ''' </summary>
    Function FindHomeDirByMail(ByVal usrname As String, ByVal strLDAP As String, ByVal ldapNr As Single)
        Dim strSearchPath As String
        Try
            Logging("FindHomeDirByMail: LDAP=" & strLDAP, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The condition is constant true and the body ends with Exit While, so it runs exactly
            ' once; the same pattern recurs in the loops below.
            While (109 > -47)
                Dim domainInfo As String = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.DomainName
                Exit While
            End While
            ' Runs once: the body either returns "not found" or leaves through Exit While to reach
            ' the Return strSearchPath after the loop.
            While (49 < 93)
                Dim LDAPAdminUsr, LDAPAdminUsr2, LDAPAdminUsr3, LDAPAdminUsr4, LDAPAdminUsr5, LDAPAdminPasswd, LDAPAdminPasswd2, LDAPAdminPasswd3, LDAPAdminPasswd4, LDAPAdminPasswd5 As String
                LDAPAdminUsr = ""
                LDAPAdminUsr2 = ""
                LDAPAdminUsr3 = ""
                LDAPAdminUsr4 = ""
                LDAPAdminUsr5 = ""
                LDAPAdminPasswd = ""
                LDAPAdminPasswd2 = ""
                LDAPAdminPasswd3 = ""
                LDAPAdminPasswd4 = ""
                LDAPAdminPasswd5 = ""
                ' Every file below is optional; a missing file leaves its value as the empty
                ' string set above, and each present file is decrypted with this one instance.
                Dim AES As New Simple3Des("<encryption-key>")
                If System.IO.File.Exists(AppPath & "usr.u") Then
                    LDAPAdminUsr = System.IO.File.ReadAllText(AppPath & "usr.u")
                    LDAPAdminUsr = AES.DecryptData(LDAPAdminUsr)
                End If
                If System.IO.File.Exists(AppPath & "usr2.u") Then
                    LDAPAdminUsr2 = System.IO.File.ReadAllText(AppPath & "usr2.u")
                    LDAPAdminUsr2 = AES.DecryptData(LDAPAdminUsr2)
                End If
                If System.IO.File.Exists(AppPath & "usr3.u") Then
                    LDAPAdminUsr3 = System.IO.File.ReadAllText(AppPath & "usr3.u")
                    LDAPAdminUsr3 = AES.DecryptData(LDAPAdminUsr3)
                End If
                If System.IO.File.Exists(AppPath & "usr4.u") Then
                    LDAPAdminUsr4 = System.IO.File.ReadAllText(AppPath & "usr4.u")
                    LDAPAdminUsr4 = AES.DecryptData(LDAPAdminUsr4)
                End If
                If System.IO.File.Exists(AppPath & "usr5.u") Then
                    LDAPAdminUsr5 = System.IO.File.ReadAllText(AppPath & "usr5.u")
                    LDAPAdminUsr5 = AES.DecryptData(LDAPAdminUsr5)
                End If
                If System.IO.File.Exists(AppPath & "pwd.u") Then
                    LDAPAdminPasswd = System.IO.File.ReadAllText(AppPath & "pwd.u")
                    LDAPAdminPasswd = AES.DecryptData(LDAPAdminPasswd)
                End If
                If System.IO.File.Exists(AppPath & "pwd2.u") Then
                    LDAPAdminPasswd2 = System.IO.File.ReadAllText(AppPath & "pwd2.u")
                    LDAPAdminPasswd2 = AES.DecryptData(LDAPAdminPasswd2)
                End If
                If System.IO.File.Exists(AppPath & "pwd3.u") Then
                    LDAPAdminPasswd3 = System.IO.File.ReadAllText(AppPath & "pwd3.u")
                    LDAPAdminPasswd3 = AES.DecryptData(LDAPAdminPasswd3)
                End If
                If System.IO.File.Exists(AppPath & "pwd4.u") Then
                    LDAPAdminPasswd4 = System.IO.File.ReadAllText(AppPath & "pwd4.u")
                    LDAPAdminPasswd4 = AES.DecryptData(LDAPAdminPasswd4)
                End If
                If System.IO.File.Exists(AppPath & "pwd5.u") Then
                    LDAPAdminPasswd5 = System.IO.File.ReadAllText(AppPath & "pwd5.u")
                    LDAPAdminPasswd5 = AES.DecryptData(LDAPAdminPasswd5)
                End If
                ' Without credentials this binds with the identity of the service process, and
                ' this entry stays in effect when ldapNr is outside 1 to 5.
                Dim objADAM As New System.DirectoryServices.DirectoryEntry(strLDAP)
                ' The test passes if any of the five user names is set, not just the one ldapNr
                ' selects, so a chosen slot whose files are absent binds with empty user and
                ' password strings.
                If LDAPAdminUsr <> "" Or LDAPAdminUsr2 <> "" Or LDAPAdminUsr3 <> "" Or LDAPAdminUsr4 <> "" Or LDAPAdminUsr5 <> "" Then
                    ' ldapNr is a Single, so only the exact whole values 1 to 5 match a case.
                    Select Case ldapNr
                        Case 1
                            objADAM = New System.DirectoryServices.DirectoryEntry(strLDAP, LDAPAdminUsr, LDAPAdminPasswd)
                            Logging("FindHomeDirByMail: LDAPAdminUsr=" & LDAPAdminUsr, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Case 2
                            objADAM = New System.DirectoryServices.DirectoryEntry(strLDAP, LDAPAdminUsr2, LDAPAdminPasswd2)
                            Logging("FindHomeDirByMail: LDAPAdminUsr2=" & LDAPAdminUsr2, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Case 3
                            objADAM = New System.DirectoryServices.DirectoryEntry(strLDAP, LDAPAdminUsr3, LDAPAdminPasswd3)
                            Logging("FindHomeDirByMail: LDAPAdminUsr3=" & LDAPAdminUsr3, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Case 4
                            objADAM = New System.DirectoryServices.DirectoryEntry(strLDAP, LDAPAdminUsr4, LDAPAdminPasswd4)
                            Logging("FindHomeDirByMail: LDAPAdminUsr4=" & LDAPAdminUsr4, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Case 5
                            objADAM = New System.DirectoryServices.DirectoryEntry(strLDAP, LDAPAdminUsr5, LDAPAdminPasswd5)
                            Logging("FindHomeDirByMail: LDAPAdminUsr5=" & LDAPAdminUsr5, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Select
                Else
                    objADAM = New System.DirectoryServices.DirectoryEntry(strLDAP)
                End If
                Dim objSearcher As New System.DirectoryServices.DirectorySearcher(objADAM)

                ' A non-empty class-level LDAPsearchFilter replaces the built filter entirely, and
                ' usrname is then not part of the query.
                If LDAPsearchFilter = "" Then
                    ' Escapes LDAP filter metacharacters as backslash-hex codes. The backslash is
                    ' replaced first so the backslashes introduced by the later replacements are
                    ' not escaped again; for example a*b becomes a\2ab and a\b becomes a\5cb.
                    Dim safeUsrname As String = Replace(Replace(Replace(Replace(Replace(usrname, "\", "\5c"), "*", "\2a"), "(", "\28"), ")", "\29"), ChrW(0), "\00")
                    objSearcher.Filter = "(&(objectClass=user)(objectCategory=person)(mail=" & safeUsrname & "))"        'mail --> Exchangeserver hat E-Mail in diesem Feld
                Else
                    objSearcher.Filter = LDAPsearchFilter
                End If

                ' Logs the default-form filter text with the raw name, whichever filter the
                ' searcher actually holds.
                Logging("findHomeDirByMail: filter=(&(objectClass=user)(objectCategory=person)(mail=" & usrname & "))", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                Dim objResults As System.DirectoryServices.SearchResult
                ' FindOne returns Nothing when no entry matches, which leads to the "not found"
                ' return below.
                objResults = objSearcher.FindOne
                If objResults Is Nothing = False Then
                    ' If the entry has no homeDirectory value, Value is Nothing and ToString
                    ' throws, so the catch logs it and the method returns "not found".
                    strSearchPath = objResults.GetDirectoryEntry.Properties("homeDirectory").Value.ToString

                    Logging("FindHomeDirByMail: homeDirByMail of " & usrname & " is " & strSearchPath, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit While
                End If
                Return "not found"
            End While
            ' Reached only through Exit While after a match, so strSearchPath has been assigned
            ' here.
            Return strSearchPath
        Catch ex As Exception
            Logging("FindHomeDirByMail: Fehler: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        ' Reached only after an exception has been logged.
        Return "not found"
    End Function
    ''' <summary>
    ''' Returns whether the account is disabled, building the user's LDAP path from the first OU=
    ''' component of strDomain, or the first CN= component if none exists, under a fixed host and
    ''' domain root. For strDomain "CN=Users,DC=example,DC=local" and account "abc", no OU part
    ''' exists, so the path ends in CN=abc,CN=Users,DC=example,DC=local. Any failure returns True,
    ''' so an unreachable directory counts as disabled.
    ''' </summary>
    Function IsAccountDisabled(ByVal strDomain As String, ByVal strAccount As String) As Boolean
        Dim result As Boolean
        Dim OU As String
        Dim stmy() As String
        Try
            Logging("IsAccountDisabled: strDomain= " & strDomain & " strAccount=" & strAccount, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
            While (41 > -128)
                'OU=... aus strDomain entnehmen bzw. speichern:
                stmy = strDomain.Split(","c)
                Exit While
            End While
            While (-70 > -120)
                ' StartsWith is case-sensitive, so a lower-case "ou=" segment does not match, and
                ' Array.Find returns Nothing when no element matches.
                OU = Array.Find(stmy, Function(s) s.StartsWith("OU"))
                ' The VB = Nothing comparison is also true for an empty string.
                If OU = Nothing Then OU = Array.Find(stmy, Function(s) s.StartsWith("CN"))

                'Test, ob der Benutzeraccount deaktiviert wurde:
                result = GetObject("LDAP://ldap.example/CN=" & strAccount & "," & OU & ",DC=example,DC=local", Nothing).IsAccountDisabled
                Logging("IsAccountDisabled: strDomain= " & strDomain & " strAccount=" & strAccount & " Result is: " & result, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                Exit While
            End While
            Return result
        Catch ex As Exception
            ' Only this fixed text is logged, not the exception message, so the cause of the
            ' failure does not appear in the log.
            Logging("Fehler in Abfrage ob Benutzer aktiv ist. Active Directory nicht erreichbar?: ", "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Returns the e-mail address for a short account name by querying servers 1 to 5 in that
    ''' order, pairing each LDAPserverN with LDAProotN and slot N. The first answer other than "not
    ''' found" wins, and a server that fails the ping is logged and skipped.
    ''' </summary>
    Public Function GetUserEmail(ByVal usrName As String)       'usrName ist der Kurzname des Benutzers, kein Mail
        Dim email As String = ""
        Try
            Logging("GetUserEmail: usrName= " & usrName, "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
            While (-79 < 24)
                'LDAP Net abfragen: Ldap Server 1
                If My.Computer.Network.Ping(LDAPserver) Then
                    email = FindEmailBySAM(usrName, LDAProot, 1)
                    If email = "not found" Then
                    Else
                        Return email
                    End If
                Else
                    Logging("GetUserEmail: Ldap Server " & LDAPserver & " can not be reached.", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                'LDAP Net abfragen: Ldap Server 2
                If My.Computer.Network.Ping(LDAPserver2) Then
                    email = FindEmailBySAM(usrName, LDAProot2, 2)
                    If email = "not found" Then
                    Else
                        Return email
                    End If
                Else
                    Logging("GetUserEmail: Ldap Server " & LDAPserver2 & " can not be reached.", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                'LDAP Net abfragen: Ldap Server 3
                If My.Computer.Network.Ping(LDAPserver3) Then
                    email = FindEmailBySAM(usrName, LDAProot3, 3)
                    If email = "not found" Then
                    Else
                        Return email
                    End If
                Else
                    Logging("GetUserEmail: Ldap Server " & LDAPserver3 & " can not be reached.", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                'LDAP Net abfragen: Ldap Server 4
                If My.Computer.Network.Ping(LDAPserver4) Then
                    email = FindEmailBySAM(usrName, LDAProot4, 4)
                    If email = "not found" Then
                    Else
                        Return email
                    End If
                Else
                    Logging("GetUserEmail: Ldap Server " & LDAPserver4 & " can not be reached.", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                'LDAP Net abfragen: Ldap Server 5
                If My.Computer.Network.Ping(LDAPserver5) Then
                    email = FindEmailBySAM(usrName, LDAProot5, 5)
                    If email = "not found" Then
                    Else
                        Return email
                    End If
                Else
                    Logging("GetUserEmail: Ldap Server " & LDAPserver5 & " can not be reached.", "Information", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ' Runs once; reaching here means no server gave an address.
                Exit While
            End While

            Return "not found"  'wenn kein Server erreichbar ist, kann es auch nichts zu melden geben

        Catch ex As Exception
            Logging("GetUserEmail: Fehler: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' email holds what the last completed lookup returned: "" if the exception came before
            ' any lookup, otherwise "not found" from an earlier server.
            Return email
        End Try
    End Function
End Class
