' Looks up one attribute of a directory object through System.DirectoryServices.
' SearchDirectoryProperty reads up to five encrypted username and password pairs from numbered
' files beside the application and picks one pair by authvariant. It binds to the given domain
' path and builds a mail or distinguishedName filter, unless the shared LDAPsearchFilter overrides
' it. It returns the first match's requested property as a string. Every failure path ends in an
' empty string, so callers test for "" rather than catch exceptions.
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports GdPicture14
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.ServiceProcess

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' value2search is the mail address or DN to match, filter names the property to return rather
    ''' than an LDAP filter, and searchtype picks the filter shape; the String result is returned as
    ''' Object.
    ''' </summary>
    Private Function SearchDirectoryProperty(ByVal value2search As String, ByVal domain As String, ByVal authvariant As Single, ByVal filter As String, ByVal searchtype As String) As Object
        Dim ldapentry As System.DirectoryServices.DirectoryEntry = Nothing
        Dim ldapresult As System.DirectoryServices.SearchResult = Nothing
        Try
            Logging("used for version > 8.03", "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim ldapuser As String = ""
            Dim ldap1user As String = ""
            Dim ldap2user As String = ""
            Dim ldap3user As String = ""
            Dim ldap4user As String = ""
            Dim ldappwd As String = ""
            Dim ldap1pwd As String = ""
            Dim ldap2pwd As String = ""
            Dim ldap3pwd As String = ""
            Dim ldap4pwd As String = ""
            Dim objEncrypt As New Simple3Des("ENCRYPTION_KEY_PLACEHOLDER")

            ' Each file holds one encrypted value, and a missing file leaves its slot empty. File
            ' index n serves authvariant n+1, so 2.ldap and 2.pwd are used when authvariant is 3.
            If System.IO.File.Exists(AppPath & "0.ldap") Then ldapuser = System.IO.File.ReadAllText(AppPath & "0.ldap") : ldapuser = objEncrypt.DecryptData(ldapuser)
            If System.IO.File.Exists(AppPath & "1.ldap") Then ldap1user = System.IO.File.ReadAllText(AppPath & "1.ldap") : ldap1user = objEncrypt.DecryptData(ldap1user)
            If System.IO.File.Exists(AppPath & "2.ldap") Then ldap2user = System.IO.File.ReadAllText(AppPath & "2.ldap") : ldap2user = objEncrypt.DecryptData(ldap2user)
            If System.IO.File.Exists(AppPath & "3.ldap") Then ldap3user = System.IO.File.ReadAllText(AppPath & "3.ldap") : ldap3user = objEncrypt.DecryptData(ldap3user)
            If System.IO.File.Exists(AppPath & "4.ldap") Then ldap4user = System.IO.File.ReadAllText(AppPath & "4.ldap") : ldap4user = objEncrypt.DecryptData(ldap4user)
            If System.IO.File.Exists(AppPath & "0.pwd") Then ldappwd = System.IO.File.ReadAllText(AppPath & "0.pwd") : ldappwd = objEncrypt.DecryptData(ldappwd)
            If System.IO.File.Exists(AppPath & "1.pwd") Then ldap1pwd = System.IO.File.ReadAllText(AppPath & "1.pwd") : ldap1pwd = objEncrypt.DecryptData(ldap1pwd)
            If System.IO.File.Exists(AppPath & "2.pwd") Then ldap2pwd = System.IO.File.ReadAllText(AppPath & "2.pwd") : ldap2pwd = objEncrypt.DecryptData(ldap2pwd)
            If System.IO.File.Exists(AppPath & "3.pwd") Then ldap3pwd = System.IO.File.ReadAllText(AppPath & "3.pwd") : ldap3pwd = objEncrypt.DecryptData(ldap3pwd)
            If System.IO.File.Exists(AppPath & "4.pwd") Then ldap4pwd = System.IO.File.ReadAllText(AppPath & "4.pwd") : ldap4pwd = objEncrypt.DecryptData(ldap4pwd)

            ' A single non-empty username is enough to switch to explicit credentials; when none
            ' exist, the bind below uses the process's own security context.
            If Not ldapuser = "" Or Not ldap1user = "" Or Not ldap2user = "" Or Not ldap3user = "" Or Not ldap4user = "" Then
                ' authvariant is a Single matched against the whole numbers 1 to 5. Any other
                ' value, such as 0 or 1.5, matches no case and leaves ldapentry as Nothing even
                ' though credentials were found.
                Select Case authvariant
                    Case 1
                        ldapentry = New System.DirectoryServices.DirectoryEntry(domain, ldapuser, ldappwd)
                        Logging("authvariant = 1: " & ldapuser, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 2
                        ldapentry = New System.DirectoryServices.DirectoryEntry(domain, ldap1user, ldap1pwd)
                        Logging("authvariant = 2: " & ldap1user, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 3
                        ldapentry = New System.DirectoryServices.DirectoryEntry(domain, ldap2user, ldap2pwd)
                        Logging("authvariant = 3: " & ldap2user, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 4
                        ldapentry = New System.DirectoryServices.DirectoryEntry(domain, ldap3user, ldap3pwd)
                        Logging("authvariant = 4: " & ldap3user, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 5
                        ldapentry = New System.DirectoryServices.DirectoryEntry(domain, ldap4user, ldap4pwd)
                        Logging("authvariant = 5: " & ldap4user, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End Select
            Else
                ldapentry = New System.DirectoryServices.DirectoryEntry(domain)
            End If

            Dim ldapSearcher As System.DirectoryServices.DirectorySearcher = New System.DirectoryServices.DirectorySearcher(ldapentry)
            ' The backslash is replaced first so the backslashes added by the later replacements
            ' are not escaped again; for example, a*b(c becomes a\2ab\28c. A Nothing input becomes
            ' an empty value.
            Dim escapedValue As String = If(value2search, "").Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
            ' A searchtype other than these two sets no filter, leaving the searcher's default
            ' filter in place.
            If searchtype = "mailaddress" Then
                ' A non-empty LDAPsearchFilter replaces the built filter entirely, so value2search
                ' is then ignored.
                If LDAPsearchFilter = "" Then
                    ldapSearcher.Filter = "(mail=" & escapedValue & ")"
                Else
                    ldapSearcher.Filter = LDAPsearchFilter
                End If
            ElseIf searchtype = "userdn" Then
                If LDAPsearchFilter = "" Then
                    ldapSearcher.Filter = "(distinguishedName=" & escapedValue & ")"
                Else
                    ldapSearcher.Filter = LDAPsearchFilter
                End If
            End If

            ' Caps the client-side wait for the search at 21 seconds.
            ldapSearcher.ClientTimeout = New TimeSpan(0, 0, 21)
            ldapresult = ldapSearcher.FindOne()
            If ldapresult Is Nothing Then
                SearchDirectoryProperty = ""
            Else
                ' The call to FindOne can result in an exception that is not directly
                ' related to the EntryNotFoundException, so we use the Try...Catch mechanism
                ' to return the property value
                SearchDirectoryProperty = ldapresult.GetDirectoryEntry.Properties(filter).Value.ToString
            End If
        Catch ex As Exception
            ' Logs the message together with every input and returns an empty string, the same
            ' result as no match, so callers cannot tell a failed search from a missing entry.
            Logging("error: " & ex.Message & ", value2search: " & value2search & ", " & domain & ", " & authvariant & ", " & filter & ", " & searchtype, "1", System.Reflection.MethodBase.GetCurrentMethod().Name)
            SearchDirectoryProperty = ""
        End Try
    End Function
End Class
