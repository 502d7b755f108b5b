' Looks up a user's e-mail address in an LDAP directory and provides string helpers for
' substitution and escaping. FindEmailBySAM reads credential pairs from encrypted files under
' AppPath and binds with the pair chosen by ldapNr. It then searches by the escaped user name,
' unless the shared LDAPsearchFilter overrides it, and logs each step through Logging.
' ExchangeOmrVariables repeatedly replaces pattern matches with values from a dictionary passed
' through dataExchangerOmrSub. BracketDelete and EscapeSwissQr apply fixed chains of replacements,
' and any exception makes them return the input.
Imports System.Text.RegularExpressions
Imports pelvozo

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Returns the directory's e-mail property for usrname, or one fixed fallback string when
    ''' nothing is found or anything throws. The return type is Object, but every path returns a
    ''' String.
    ''' </summary>
    Public Function FindEmailBySAM(ByVal usrname As String, ByVal strLDAP As String, ByVal ldapNr As Single) As Object
        Try
            Logging(StringDecoder.DecodeString("", 62866) & strLDAP, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' This unauthenticated entry stays in use when ldapNr matches no Case (for example 0,
            ' 6 or 2.5), even if credential files exist.
            Dim objADAM As New Global.System.DirectoryServices.DirectoryEntry(strLDAP)
            Dim searcher As DirectoryServices.DirectorySearcher
            Dim result As DirectoryServices.SearchResult
            Dim df As String = ""
            Dim s2 As String = ""
            Dim s3 As String = ""
            Dim io As String = ""
            Dim sb As String = ""
            Dim dp As String = ""
            Dim s1p As String = ""
            Dim s2p As String = ""
            Dim s3p As String = ""
            Dim iop As String = ""
            ' One Simple3Des instance decrypts all ten files. Each variable stays "" when its file
            ' is absent.
            Dim s As New Simple3Des(StringDecoder.DecodeString("", 59822))
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 63201)) Then
                df = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 63201))
                df = s.DecryptData(df)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 58266)) Then
                s2 = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 58266))
                s2 = s.DecryptData(s2)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 60660)) Then
                s3 = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 60660))
                s3 = s.DecryptData(s3)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 62079)) Then
                io = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 62079))
                io = s.DecryptData(io)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 58943)) Then
                sb = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 58943))
                sb = s.DecryptData(sb)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 59850)) Then
                dp = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 59850))
                dp = s.DecryptData(dp)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 59041)) Then
                s1p = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 59041))
                s1p = s.DecryptData(s1p)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 58231)) Then
                s2p = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 58231))
                s2p = s.DecryptData(s2p)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 58327)) Then
                s3p = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 58327))
                s3p = s.DecryptData(s3p)
            End If
            If Global.System.IO.File.Exists(AppPath & StringDecoder.DecodeString("", 62364)) Then
                iop = Global.System.IO.File.ReadAllText(AppPath & StringDecoder.DecodeString("", 62364))
                iop = s.DecryptData(iop)
            End If
            ' Only the five user-name values gate the bind; password files alone leave the bind
            ' anonymous. If another slot's user file is present but the selected slot's is not,
            ' the entry is built with an empty user name.
            If df <> "" Or s2 <> "" Or s3 <> "" Or io <> "" Or sb <> "" Then
                ' ldapNr picks a fixed user/password pairing: 1 uses df/dp, 2 uses s2/s1p, 3 uses
                ' s3/s2p, 4 uses io/s3p and 5 uses sb/iop.
                Select Case ldapNr
                    Case 1
                        objADAM = New DirectoryServices.DirectoryEntry(strLDAP, df, dp)
                        Logging(StringDecoder.DecodeString("", 59302) & df, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 2
                        objADAM = New DirectoryServices.DirectoryEntry(strLDAP, s2, s1p)
                        Logging(StringDecoder.DecodeString("", 63064) & s2, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 3
                        objADAM = New DirectoryServices.DirectoryEntry(strLDAP, s3, s2p)
                        Logging(StringDecoder.DecodeString("", 58223) & s3, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 4
                        objADAM = New DirectoryServices.DirectoryEntry(strLDAP, io, s3p)
                        Logging(StringDecoder.DecodeString("", 57609) & io, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Case 5
                        objADAM = New DirectoryServices.DirectoryEntry(strLDAP, sb, iop)
                        Logging(StringDecoder.DecodeString("", 62129) & sb, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
                End Select
            Else
                objADAM = New DirectoryServices.DirectoryEntry(strLDAP)
            End If
            searcher = New DirectoryServices.DirectorySearcher(objADAM)
            ' A non-empty LDAPsearchFilter is used verbatim, so usrname then plays no part in the
            ' search and only appears in the log line below.
            If LDAPsearchFilter = "" Then
                searcher.Filter = StringDecoder.DecodeString("", 61354) & EscapeLdapFilterValue(usrname) & StringDecoder.DecodeString("", 59919)
            Else
                searcher.Filter = LDAPsearchFilter
            End If
            Logging(StringDecoder.DecodeString("", 63462) & usrname & StringDecoder.DecodeString("", 59919), StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' With a one-second client timeout, slow directories end in the Catch and return the
            ' fallback.
            searcher.ClientTimeout = New TimeSpan(0, 0, 1)
            result = searcher.FindOne
            If result Is Nothing Then
                Return StringDecoder.DecodeString("", 57710)
            Else
                Dim useremail As String
                ' If the entry lacks this property, Value is Nothing and ToString throws. The
                ' Catch then returns the same fallback as a miss.
                useremail = result.GetDirectoryEntry.Properties(StringDecoder.DecodeString("", 62034)).Value.ToString()
                Logging(StringDecoder.DecodeString("", 59364) & usrname & StringDecoder.DecodeString("", 58718) & useremail, StringDecoder.DecodeString("", 61146), System.Reflection.MethodBase.GetCurrentMethod().Name)
                Return useremail
            End If
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 63682) & ex.Message, StringDecoder.DecodeString("", 60240), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return StringDecoder.DecodeString("", 57710)
        End Try
    End Function

    ''' <summary>
    ''' Escapes LDAP filter metacharacters as backslash plus hex code. A Nothing input is returned
    ''' unchanged.
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return value
        ' Backslash must be replaced first; otherwise the backslashes inserted for later
        ' characters would be escaped again. Traced: "a*(b" becomes "a\2a\28b", while handling "\"
        ' last would turn "\2a" into "\5c2a".
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    ''' <summary>
    ''' Has the Match-to-String shape that Regex.Replace accepts as an evaluator. It returns the
    ''' matched text after two fixed replacements.
    ''' </summary>
    Public Function BracketDelete(ByVal match As Match) As String
        BracketDelete = match.ToString()
        Try
            BracketDelete = BracketDelete.Replace(StringDecoder.DecodeString("", 58842), StringDecoder.DecodeString("", 61527)).Replace(StringDecoder.DecodeString("", 60406), StringDecoder.DecodeString("", 60802))
        Catch ex As Exception
            BracketDelete = match.ToString
        End Try
    End Function
    ''' <summary>
    ''' _value is converted implicitly to String. If it is Nothing, the first Replace throws, and
    ''' the Catch logs and returns Nothing.
    ''' </summary>
    Public Function EscapeSwissQr(ByVal _value As Object) As String
        Dim ret As String = _value
        Try
            ' The five replacements run in sequence, so each one sees the output of those before
            ' it; reordering them can change the result.
            ret = ret.Replace(StringDecoder.DecodeString("", 61969), StringDecoder.DecodeString("", 59473)).Replace(StringDecoder.DecodeString("", 61786), StringDecoder.DecodeString("", 61881)).Replace(StringDecoder.DecodeString("", 62510), StringDecoder.DecodeString("", 62770)).Replace(StringDecoder.DecodeString("", 62819), StringDecoder.DecodeString("", 62903)).Replace(StringDecoder.DecodeString("", 63343), StringDecoder.DecodeString("", 57848))
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 60716) & ex.Message, StringDecoder.DecodeString("", 60350), System.Reflection.MethodBase.GetCurrentMethod().Name)
            EscapeSwissQr = ret
            Exit Function
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Substitutes every pattern match in str until none remain. The first exception stops the work
    ''' and returns whatever was substituted so far.
    ''' </summary>
    Public Function ExchangeOmrVariables(ByVal str As String, ByVal omrDict As Dictionary(Of String, String)) As String
        ExchangeOmrVariables = str
        Try
            Dim ContinueDo As Boolean = True
            ' The counter is incremented before each pass and checked against 1000, which allows
            ' at most 999 passes. This cap ends the loop when a replacement value reintroduces a
            ' match, for instance when dataExchangerOmrSub returns text containing the match
            ' itself.
            Dim Doubeltcounter As Integer = 1
            While ContinueDo = True And Doubeltcounter < 1000
                Doubeltcounter += 1
                ContinueDo = regexFunctions.IsMatch(ExchangeOmrVariables, StringDecoder.DecodeString("", 60191), 1, 0)
                If ContinueDo = True Then
                    Dim match As String = regexFunctions.GetMatch(ExchangeOmrVariables, StringDecoder.DecodeString("", 60191), 1)
                    Dim returnValue As String = ""
                    ' The lookup key is the whole match text. A missing key leaves "" as the value
                    ' handed on, and a Nothing omrDict throws here into the Catch.
                    If omrDict.ContainsKey(match) Then
                        returnValue = omrDict.Item(match)
                    End If
                    ' dataExchangerOmrSub receives the match with two fixed substrings removed,
                    ' plus the dictionary value. Its result is what gets inserted.
                    returnValue = dataExchangerOmrSub(match.Replace(StringDecoder.DecodeString("", 59071), "").Replace(StringDecoder.DecodeString("", 59462), ""), returnValue)
                    ' String.Replace swaps every occurrence of this match at once, so duplicates
                    ' of the same variable cost only one pass.
                    ExchangeOmrVariables = ExchangeOmrVariables.Replace(match, returnValue)
                End If
            End While
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 57348) & ex.Message, StringDecoder.DecodeString("", 58454), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return ExchangeOmrVariables
    End Function
End Class
