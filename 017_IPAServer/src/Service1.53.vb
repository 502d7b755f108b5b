' Runs an external program and returns its standard output, and rewrites a variable's value by
' passing it through the matching lines of the DataExchangerStr script, calling dataExchanger for
' each one. Script lines are split on line feeds and filtered by a fixed prefix. Each is then read
' as semicolon-separated fields: field 0 picks the variable, field 1 is compared with a fixed mode
' string, and fields 1 to 3 are handed to dataExchanger. dataExchangerOmrSub gives every matching
' line the original value. dataExchanger1Sub chains the results, writes them back into
' GivenVariables and, when a result matches a fixed pattern, expands it with ExchangeVariables and
' restarts the scan. Neither method changes the value unless dataExchangerEnabled is set.
Imports System.Text.RegularExpressions


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Starts a fixed executable with no shell and no window, passing ESMScriptStorePath between a
    ''' fixed prefix and suffix as its argument string, and returns all the text the process wrote
    ''' to standard output. If anything throws, the error is logged and the return stays "", because
    ''' result is assigned only after the output has been read to the end.
    ''' </summary>
    Public Function ExternalScriptingModule(ByVal ESMScriptStorePath As String, ByVal TheScript As String)
        Dim result As String = ""
        Try
            Logging(StringDecoder.DecodeString("", 62458), StringDecoder.DecodeString("", 59655), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim ESMProc As New Process
            ESMProc.StartInfo = New ProcessStartInfo(StringDecoder.DecodeString("", 59433))
            ' UseShellExecute must be False for RedirectStandardOutput to work; with it True,
            ' Start throws instead of launching.
            ESMProc.StartInfo.UseShellExecute = False
            ESMProc.StartInfo.RedirectStandardOutput = True
            ' The path is joined in as is, so spaces or quotes in ESMScriptStorePath reach the
            ' argument string untouched and are split only by whatever the fixed prefix and suffix
            ' provide.
            ESMProc.StartInfo.Arguments = StringDecoder.DecodeString("", 59129) + ESMScriptStorePath + StringDecoder.DecodeString("", 61852)
            ESMProc.StartInfo.CreateNoWindow = True
            ESMProc.Start()
            ' Reading the output to the end before WaitForExit keeps the child from blocking on a
            ' full output pipe while this thread waits for it to exit; swapping the two calls can
            ' leave both sides waiting.
            result = ESMProc.StandardOutput.ReadToEnd()
            ESMProc.WaitForExit()
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 61906) + ex.Message, StringDecoder.DecodeString("", 58392), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns varValue unchanged when dataExchangerEnabled is off or no script line matches
    ''' strvar; otherwise returns the dataExchanger result of the last matching line. Any exception
    ''' is swallowed without logging, and varValue is returned as it stood at that moment.
    ''' </summary>
    Public Function dataExchangerOmrSub(ByVal strvar As String, ByVal varValue As String)
        ' varValueRaw is never updated in this method, so every matching line starts from the
        ' caller's value. With matching lines A then B, the result is B(v), not B(A(v)).
        Dim varValueRaw As String = varValue
        Try
            If dataExchangerEnabled Then
                Logging(StringDecoder.DecodeString("", 62986) + varValue, StringDecoder.DecodeString("", 59171), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ' Splitting on line feed alone leaves any other line-end characters on each line,
                ' which the Replace below strips before the empty and prefix checks.
                Dim scriptarray() As String = DataExchangerStr.Split(ControlChars.Lf)
                For Each varscriptline In scriptarray
                    varscriptline = varscriptline.Replace(StringDecoder.DecodeString("", 59496), "")
                    If varscriptline <> "" Then
                        ' Only lines starting with the fixed prefix are treated as exchange rules;
                        ' any other non-empty line is skipped.
                        If varscriptline.StartsWith(StringDecoder.DecodeString("", 60615)) Then
                            Dim parts() As String = varscriptline.Split(";"c)
                            ' Logging the four fields needs at least four of them. A line such as
                            ' "a;b" splits into two parts, so parts(2) throws, and the empty Catch
                            ' then ends the whole scan for all remaining lines.
                            Logging(StringDecoder.DecodeString("", 61872) + parts(0) + StringDecoder.DecodeString("", 60230) + parts(1) + StringDecoder.DecodeString("", 60230) + parts(2) + StringDecoder.DecodeString("", 60230) + parts(3), StringDecoder.DecodeString("", 59171), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' Contains is a substring test, so a line is picked whenever strvar
                            ' plus the fixed marker appears anywhere in field 0, including as the
                            ' tail of a longer variable name.
                            If parts(0).Contains(strvar + StringDecoder.DecodeString("", 58254)) Then
                                If parts(3).Contains(strvar + StringDecoder.DecodeString("", 58254)) Then
                                    If parts(1) = StringDecoder.DecodeString("", 63594) Then
                                        ' In the one mode that field 1 is compared against, the
                                        ' placeholder for strvar inside field 3 is replaced with
                                        ' the raw value first. strvar is put into the pattern
                                        ' unescaped, so characters with regex meaning act as
                                        ' pattern syntax, and a "$" in the value is read as a
                                        ' substitution token.
                                        parts(3) = Regex.Replace(parts(3), StringDecoder.DecodeString("", 60137) + strvar + StringDecoder.DecodeString("", 59106), varValueRaw)
                                    End If
                                End If
                                ' dataExchanger receives the raw input value and the possibly
                                ' rewritten field 3. Its result overwrites varValue but never
                                ' feeds the next line.
                                varValue = dataExchanger(parts(1), varValueRaw, parts(2), parts(3))
                            End If
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
        End Try
        Return varValue
    End Function

    ''' <summary>
    ''' Works like dataExchangerOmrSub but chains the lines: each matching line receives the
    ''' previous line's result. The new value is also stored back into GivenVariables, and a value
    ''' that matches the fixed pattern is expanded from GivenVariables before the scan starts over.
    ''' Errors are logged, and the value reached so far is returned.
    ''' </summary>
    Public Function dataExchanger1Sub(ByVal strvar As String, ByVal varValue As String, GivenVariables As Dictionary(Of String, String))
        Dim varValueRaw As String = varValue
        Try
            If dataExchangerEnabled Then
                Logging(StringDecoder.DecodeString("", 60486) + varValue, StringDecoder.DecodeString("", 61779), System.Reflection.MethodBase.GetCurrentMethod().Name)
                Dim scriptarray() As String = DataExchangerStr.Split(ControlChars.Lf)
                ' The While loop exists only so that Continue While can restart the For Each from
                ' the first script line; Exit While ends it after a pass that finishes without a
                ' restart.
                While True
                    For Each varscriptline In scriptarray
                        ' As in dataExchangerOmrSub, this strips a fixed substring left on each
                        ' line-feed-split line before the empty and prefix checks.
                        varscriptline = varscriptline.Replace(StringDecoder.DecodeString("", 59750), "")
                        If varscriptline <> "" Then
                            If varscriptline.StartsWith(StringDecoder.DecodeString("", 59898)) Then
                                ' The logging below reads parts(3), so a line with fewer than four
                                ' fields throws; here the Catch logs the message and the method
                                ' returns the value reached so far.
                                Dim parts() As String = varscriptline.Split(";"c)
                                Logging(StringDecoder.DecodeString("", 62468) + parts(0) + StringDecoder.DecodeString("", 57866) + parts(1) + StringDecoder.DecodeString("", 57866) + parts(2) + StringDecoder.DecodeString("", 57866) + parts(3), StringDecoder.DecodeString("", 61779), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                If parts(0).Contains(strvar + StringDecoder.DecodeString("", 59419)) Then
                                    If parts(3).Contains(strvar + StringDecoder.DecodeString("", 59419)) Then
                                        If parts(1) = StringDecoder.DecodeString("", 57808) Then
                                            ' The strvar placeholder in field 3 is filled with the
                                            ' current chained value, not the caller's original.
                                            ' The same regex rules apply: strvar is unescaped, and
                                            ' "$" in the value is substitution syntax.
                                            parts(3) = Regex.Replace(parts(3), StringDecoder.DecodeString("", 60479) + strvar + StringDecoder.DecodeString("", 63349), varValueRaw)
                                        End If
                                    End If
                                    varValue = dataExchanger(parts(1), varValueRaw, parts(2), parts(3))
                                    ' Feeding the result forward is what chains the lines. With
                                    ' matching lines A then B and input v, B receives A(v) and the
                                    ' result is B(A(v)).
                                    varValueRaw = varValue
                                    ' The dictionary is updated only when strvar is already a key;
                                    ' a missing key is not added, so later lookups of other names
                                    ' see no new entry.
                                    If GivenVariables.ContainsKey(strvar) Then
                                        GivenVariables(strvar) = varValueRaw
                                    End If
                                    ' The fixed case-insensitive pattern is tested on each new
                                    ' value. A match means the value still holds something
                                    ' ExchangeVariables should expand.
                                    Dim variableRegex As New Regex(StringDecoder.DecodeString("", 58344), RegexOptions.IgnoreCase)
                                    Dim variableMatch As Match = variableRegex.Match(varValueRaw)
                                    If variableMatch.Success Then
                                        Dim lkhostname As String = ""
                                        Dim lkstoredocid As String = ""
                                        Dim lkcookie As String = ""
                                        Dim lkkeycookie As String = ""
                                        Dim lkkeycookieexpiration As String = ""
                                        Dim lktargetconfigid As String = ""
                                        Dim lkpasstargetfolder1 As String = ""
                                        Dim lkpasstargetfolder2 As String = ""
                                        Dim lktargetdocid As String = ""
                                        Dim lktargetdoctypecode As String = ""
                                        Dim lktargetforename As String = ""
                                        Dim lktargetsurname As String = ""
                                        Dim lkstamp As String = ""
                                        Dim lktimestamp As String = ""
                                        Dim lkheader(20) As String 'More Headers / up to 20
                                        Dim lkheaderarr As String = ""
                                        Dim lkmethod As String = ""
                                        Dim lkcontenttype As String = ""
                                        Dim lkbodypayload As String = ""
                                        Dim lkabortonhttpstatus As String = ""
                                        Dim lkwhereto As String = ""
                                        Dim lkatstage As String = ""
                                        Dim lkjsonpath As String = ""
                                        Dim lkjsonquery As String = ""
                                        Dim lkjsondescription As String = ""
                                        Dim lkjsonexclusive As String = ""
                                        Dim lkjsonretry As String = ""
                                        Dim lkjsonbreak As String = ""
                                        Dim lkjsonretryinterval As String = ""
                                        Dim lkjsonretrycount As String = ""
                                        Dim lkresponse As String = ""
                                        Dim lkheaderstore As String = ""
                                        Dim lkextra1 As String = ""
                                        Dim lkextra2 As String = ""
                                        Dim lkextra3 As String = ""
                                        Dim lkextra4 As String = ""
                                        Dim lkextra5 As String = ""
                                        Dim lkextra6 As String = ""
                                        Dim lkextra7 As String = ""
                                        Dim lkextra8 As String = ""
                                        ' When a key is absent, TryGetValue sets the target to
                                        ' Nothing, replacing the "" initializer, so
                                        ' ExchangeVariables can receive Nothing for any of these
                                        ' arguments.
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58031), lkhostname)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 63290), lkstoredocid)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61646), lkcookie)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 57547), lkkeycookie)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62380), lkkeycookieexpiration)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58687), lktargetconfigid)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58756), lkpasstargetfolder1)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62483), lkpasstargetfolder2)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62735), lktargetdocid)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61747), lktargetdoctypecode)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58251), lktargetforename)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 59826), lktargetsurname)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60247), lkstamp)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58030), lktimestamp)
                                        ' The twenty header lookups fill lkheader(0) to
                                        ' lkheader(19) in order, matching the twenty header
                                        ' positions in the ExchangeVariables call below.
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58440), lkheader(0))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62351), lkheader(1))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62946), lkheader(2))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 57926), lkheader(3))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62387), lkheader(4))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58594), lkheader(5))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 63330), lkheader(6))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61799), lkheader(7))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60462), lkheader(8))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58795), lkheader(9))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61069), lkheader(10))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61744), lkheader(11))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58295), lkheader(12))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61461), lkheader(13))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61718), lkheader(14))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60245), lkheader(15))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 59802), lkheader(16))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60004), lkheader(17))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 63458), lkheader(18))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61785), lkheader(19))
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61281), lkheaderarr)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 59278), lkmethod)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 63198), lkcontenttype)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 59301), lkbodypayload)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 57759), lkabortonhttpstatus)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60523), lkwhereto)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62552), lkatstage)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61953), lkjsonpath)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60610), lkjsonquery)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60908), lkjsondescription)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 58625), lkjsonexclusive)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60017), lkjsonretry)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 59997), lkjsonbreak)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 57919), lkjsonretryinterval)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 59622), lkjsonretrycount)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61527), lkresponse)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60774), lkheaderstore)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 63143), lkextra1)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 63574), lkextra2)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 57453), lkextra3)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60163), lkextra4)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 60789), lkextra5)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 61628), lkextra6)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 57684), lkextra7)
                                        GivenVariables.TryGetValue(StringDecoder.DecodeString("", 62751), lkextra8)
                                        ' Only varValueRaw takes the expanded text; varValue keeps
                                        ' the dataExchanger result. The two "" arguments sit just
                                        ' before lkextra8 in the argument list, and their order
                                        ' must match ExchangeVariables' parameters.
                                        varValueRaw = ExchangeVariables(varValueRaw, lkhostname, lkstoredocid, lkcookie, lkkeycookie,
                                                                     lkkeycookieexpiration, lktargetconfigid,
                                                                     lkpasstargetfolder1, lkpasstargetfolder2, lktargetdocid,
                                                                     lktargetdoctypecode, lktargetforename, lktargetsurname, lkstamp, lktimestamp,
                                                                     lkheader(0), lkheader(1), lkheader(2), lkheader(3), lkheader(4),
                                                                     lkheader(5), lkheader(6), lkheader(7), lkheader(8), lkheader(9),
                                                                     lkheader(10), lkheader(11), lkheader(12), lkheader(13), lkheader(14),
                                                                     lkheader(15), lkheader(16), lkheader(17), lkheader(18), lkheader(19),
                                                                     lkheaderarr, lkmethod, lkcontenttype, lkbodypayload, lkabortonhttpstatus,
                                                                     lkwhereto, lkatstage, lkjsonpath, lkjsonquery, lkjsondescription,
                                                                     lkjsonexclusive, lkjsonretry, lkjsonbreak, lkjsonretryinterval, lkjsonretrycount,
                                                                     lkresponse, lkheaderstore, lkextra1, lkextra2, lkextra3, lkextra4,
                                                                     lkextra5, lkextra6, lkextra7, "", "", lkextra8)
                                        ' This restarts the scan from the first script line with
                                        ' the expanded value, so earlier lines run again. The loop
                                        ' ends only when a full pass finishes without the pattern
                                        ' matching right after an exchange.
                                        Continue While
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' This is reached when a pass completes without a restart, including when no
                    ' line matched at all.
                    Exit While
                End While
                ' This logs varValue, the last dataExchanger result, which can differ from the
                ' expanded varValueRaw if no line matched after the last expansion.
                Logging(StringDecoder.DecodeString("", 58892) + varValue, StringDecoder.DecodeString("", 61779), System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch ex As Exception
            ' The exception text is logged, and varValue keeps whatever the last completed
            ' dataExchanger call returned.
            Logging(StringDecoder.DecodeString("", 59544) + ex.Message, StringDecoder.DecodeString("", 59991), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        ' The caller gets the last dataExchanger output, or its own input when disabled or
        ' unmatched. Text produced by ExchangeVariables reaches the caller only through a later
        ' matching line.
        Return varValue
    End Function

End Class
