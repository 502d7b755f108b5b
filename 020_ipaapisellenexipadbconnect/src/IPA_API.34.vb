' Reads and writes this account's rows in the docs schema: doctype/template links, documents whose
' date plus the doctype's ablaufdatum period has passed, the customer version and SMTP settings,
' template counts, log entries and hidirect flags. Each method builds SQL text and passes it to
' ExecuteSQL, most of them filtering by AccountID. The multi-row readers treat ResultList as one
' flat sequence of values, a fixed number per row, in the column order of their SELECT. No method
' needs another to run first.
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo.logging

Partial Public Class IPA_API

    ''' <summary>
    ''' Returns the link rows as DocTypeTemplates_Object entries in ResultObjectList and leaves
    ''' ResultList empty.
    ''' </summary>
    Public Function GetTemplateDoctypHit(doctypeID As Integer, templateID As Integer) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)

        ' If either the doctype or the template does not belong to AccountID, the new, empty
        ' result is returned unchanged.
        Dim dtconstraint = Me.ExecuteSQL($"SELECT * FROM docs.doctype WHERE id = {doctypeID} AND customerinfo = {AccountID};", 1)
        Dim docTemp = Me.ExecuteSQL($"SELECT * FROM docs.templates WHERE id = {templateID} AND customerinfo = {AccountID};", 1)

        If dtconstraint.ResultList.Count > 0 AndAlso docTemp.ResultList.Count > 0 Then
            Dim ResultDocTemp = Me.ExecuteSQL($"SELECT * FROM docs.doctypetemplates WHERE doctypeid = {doctypeID} AND templateid = {templateID};", 1)

            If ResultDocTemp.ResultList.Count > 0 Then
                Dim config_stride = 8
                ' Each link row is 8 consecutive values, so 16 values give 2 objects; the table's
                ' column order must match the indices below.
                Dim config_Count As Integer = ResultDocTemp.ResultList.Count / config_stride
                Dim z As Integer = 0

                For i = 1 To config_Count
                    Dim objDocTemp As New DocTypeTemplates_Object
                    ' z is the zero-based row index, so value 3 of row 1 sits at 3 + 8 * 1 = 11.
                    objDocTemp.ID = ResultDocTemp.ResultList(0 + (config_stride * z))
                    objDocTemp.DoctypeID = ResultDocTemp.ResultList(1 + (config_stride * z))
                    objDocTemp.TemplateID = ResultDocTemp.ResultList(2 + (config_stride * z))
                    objDocTemp.MetadataID = ResultDocTemp.ResultList(3 + (config_stride * z))
                    objDocTemp.Before = ResultDocTemp.ResultList(4 + (config_stride * z))
                    objDocTemp.After = ResultDocTemp.ResultList(5 + (config_stride * z))
                    objDocTemp.RegexDescription = ResultDocTemp.ResultList(6 + (config_stride * z))
                    objDocTemp.Weight = ResultDocTemp.ResultList(7 + (config_stride * z))
                    result.ResultObjectList.Add(objDocTemp)
                    z += 1
                Next
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Marks each qualifying archived document by setting archiveflag to '2' and prefixing its path
    ''' with "-".
    ''' </summary>
    Public Function DeleteDocsAfterDoctypeDate() As OperationalResult(Of String)
        Dim deletedocCount As Integer = 0
        Dim result As New OperationalResult(Of String)
        Dim alldocs = Me.ExecuteSQL($"SELECT d.id, d.datum, dt.ablaufdatum, c.externalid FROM docs.document d 
                                                        JOIN docs.doctype dt ON dt.id = d.typeid 
														JOIN docs.customers c ON c.id = dt.customerinfo
                                                        WHERE dt.customerinfo = {AccountID} AND d.deleteflag = '0' AND d.archiveflag = true;", 1)
        ' A failed query is returned as it is, so the caller sees its error and not a count
        ' message.
        If Not alldocs.Success Then
            Return alldocs
        End If

        If alldocs.ResultList.Count > 0 Then
            Dim config_Stride As Integer = 4
            ' Four values per row (d.id, d.datum, dt.ablaufdatum, c.externalid); 12 values mean 3
            ' documents.
            Dim config_Count As Integer = alldocs.ResultList.Count / config_Stride
            Dim z As Integer = 0
            For i = 1 To config_Count
                Dim DocID As String = alldocs.ResultList(0 + (config_Stride * z))
                Dim DocDate As Date = alldocs.ResultList(1 + (config_Stride * z))
                Dim DocAblaufdatum As String = alldocs.ResultList(2 + (config_Stride * z))
                Dim DocPath As String = alldocs.ResultList(3 + (config_Stride * z))

                ' These rows are skipped and get no entry in ResultList.
                If DocAblaufdatum <> "-" AndAlso Not DocPath.StartsWith("-") Then
                    Dim DocDate_AddTime As Date = DocDate
                    Dim err As Boolean = False

                    Try
                        ' The period is a number plus one unit letter in either case: "2y" adds
                        ' two years, "6M" six months and "30d" thirty days. A value such as "2y5"
                        ' contains a letter but ends in another character, so it is reported as an
                        ' error.
                        If DocAblaufdatum.ToLower.Contains("y") Or DocAblaufdatum.ToLower.Contains("m") Or DocAblaufdatum.ToLower.Contains("d") Then
                            ' The last character is dropped and the rest is converted implicitly
                            ' by the Add call, so a rest such as "x" throws and is caught as an
                            ' error.
                            Dim timespan = DocAblaufdatum.Substring(0, DocAblaufdatum.Length - 1)
                            If DocAblaufdatum.ToLower.EndsWith("y") Then
                                DocDate_AddTime = DocDate_AddTime.AddYears(timespan)
                            ElseIf DocAblaufdatum.ToLower.EndsWith("m") Then
                                DocDate_AddTime = DocDate_AddTime.AddMonths(timespan)
                            ElseIf DocAblaufdatum.ToLower.EndsWith("d") Then
                                DocDate_AddTime = DocDate_AddTime.AddDays(timespan)
                            Else
                                err = True
                            End If
                        Else
                            err = True
                        End If
                    Catch ex As Exception
                        err = True
                    End Try

                    If Not err Then
                        ' A document whose date plus period is still in the future is left
                        ' unchanged and not listed.
                        If DocDate_AddTime < Date.Now Then
                            ' Replaces the first character, so "A123" becomes "-123"; its quotes
                            ' are doubled before it goes into the SQL.
                            Dim AdjustedPath As String = "-" & DocPath.Substring(1)
                            Me.ExecuteSQL($"update docs.document set archiveflag = '2', path = '{AdjustedPath.Replace("'", "''")}' where customerinfo = {AccountID} AND id = {DocID} AND deleteflag = '0'", 2)
                            result.ResultList.Add(DocID.ToString)
                            deletedocCount += 1
                        End If
                    Else
                        ' Error entries share ResultList with the moved IDs and are told apart by
                        ' their "ERR" prefix.
                        result.ResultList.Add("ERR at document with ID: " & DocID.ToString)
                    End If
                End If
                z += 1
            Next
        End If

        ' Only moved documents are counted, not error entries.
        result.ResultMessage = deletedocCount.ToString & " Documents were moved to deleted"
        Return result
    End Function

    Public Function SetVersion(newVersion As String) As OperationalResult(Of String)
        Return Me.ExecuteSQL($"UPDATE DOCS.customers SET version = {ReturnSQLSaveString(newVersion)} WHERE customerinfo = {AccountID};", 2)
    End Function
    Public Function GetVersion() As String
        ' Takes the first value, so a customers row for AccountID is expected to exist.
        Return Me.ExecuteSQL($"SELECT version FROM docs.customers WHERE customerinfo = {AccountID};", 1).ResultList(0).ToString
    End Function

    Public Function GetSMTP() As SMTPConfig_Object
        ' The SELECT order fixes the indices below, from smtp_host at 0 to oauth2 at 7; change
        ' both together.
        Dim SMTPConfig = Me.ExecuteSQL($"SELECT smtp_host, smtp_port, ssl, smtp_user, stdemail, smtp_password, authtype, oauth2 FROM docs.customers WHERE customerinfo = {AccountID};", 1)
        Return New SMTPConfig_Object With {
            .Host = SMTPConfig.ResultList(0),
            .Port = SMTPConfig.ResultList(1),
            .SSL = SMTPConfig.ResultList(2),
            .User = SMTPConfig.ResultList(3),
            .stdEmail = SMTPConfig.ResultList(4),
            .Password = SMTPConfig.ResultList(5),
            .AuthType = SMTPConfig.ResultList(6),
            .OAuth2 = SMTPConfig.ResultList(7)
        }
    End Function

    Public Function SetSMTP(SMTPConfig As SMTPConfig_Object) As Boolean
        ' Writes all eight settings in one statement. SSL goes through ReturnSQLSaveBool and the
        ' rest through ReturnSQLSaveString.
        Dim result = Me.ExecuteSQL($"UPDATE DOCS.customers SET 
                                                            authtype = {Me.ReturnSQLSaveString(SMTPConfig.AuthType)}, 
                                                            oauth2 = {Me.ReturnSQLSaveString(SMTPConfig.OAuth2)}, 
                                                            smtp_host = {Me.ReturnSQLSaveString(SMTPConfig.Host)}, 
                                                            smtp_port = {Me.ReturnSQLSaveString(SMTPConfig.Port)}, 
                                                            ssl = {Me.ReturnSQLSaveBool(SMTPConfig.SSL)}, 
                                                            smtp_user = {Me.ReturnSQLSaveString(SMTPConfig.User)}, 
                                                            stdemail = {Me.ReturnSQLSaveString(SMTPConfig.stdEmail)}, 
                                                            smtp_password = {Me.ReturnSQLSaveString(SMTPConfig.Password)} 
                                                            WHERE customerinfo = {AccountID};", 2)
        Return result.Success
    End Function

    Public Function GetAllTemplateCount() As Integer
        Dim result As Integer = -1
        ' TryParse writes 0 when the value is not a number, so the initial -1 is replaced either
        ' way. Text after "--" is an SQL comment, so only customerinfo filters.
        Integer.TryParse(Me.ExecuteSQL($"SELECT count(id) FROM docs.templates WHERE customerinfo = {AccountID}; -- and name like '%standard%'", 1).ResultList(0), result)
        Return result
    End Function

    Public Function GetAllDocTypeTemplateCount() As Integer
        Dim result As Integer = -1
        ' Counts every row of the table, with no AccountID condition.
        Integer.TryParse(Me.ExecuteSQL($"SELECT count(id) FROM docs.doctypetemplates ", 1).ResultList(0), result)
        Return result
    End Function


    Public Function GetAllLogs() As OperationalResult(Of String)
        Dim allLogs = Me.ExecuteSQL(String.Format("SELECT timestamp, loginfo, mariadb FROM docs.log WHERE customerinfo = {0};
                                                            ", AccountID), 1)
        If allLogs.ResultList.Count > 0 Then
            Dim Config_Stride As Integer = 3
            ' Three values per log row, so 9 values give 3 Log_Object entries.
            Dim Config_Count As Integer = allLogs.ResultList.Count / Config_Stride
            Dim z As Integer = 0
            For i = 1 To Config_Count
                Dim logObj As New Log_Object
                logObj.timestamp = allLogs.ResultList(0 + (Config_Stride * z))
                logObj.loginfo = allLogs.ResultList(1 + (Config_Stride * z))
                logObj.mariaDBver = allLogs.ResultList(2 + (Config_Stride * z))
                ' The objects are added to the query's own result, which then carries both the
                ' flat values and the objects.
                allLogs.ResultObjectList.Add(logObj)
                z += 1
            Next
        End If

        Return allLogs
    End Function

    Public Function WriteVersionUpgradeLog(currentVersion As String) As OperationalResult(Of String)
        Dim result As OperationalResult(Of String)
        ' Nothing becomes "" and single quotes are doubled, so "a'b" becomes "a''b" before the
        ' value is embedded in SQL.
        Dim safeVersion As String = If(currentVersion, "").Replace("'", "''")
        ' An existing entry for this version and account means no second one is written.
        Dim logCount As Integer = Me.ExecuteSQL(String.Format("SELECT id FROM docs.log WHERE customerinfo = {0} AND loginfo like '%upgrade successfull. new Version: {1}%';", AccountID, safeVersion), 1).ResultList.Count
        If logCount = 0 Then
            ' This docs.versions value goes after "from:", while currentVersion goes after "new
            ' Version:".
            Dim newVersion As String = Me.ExecuteSQL($"SELECT version FROM docs.versions;", 1).ResultList(0)
            result = Me.ExecuteSQL(String.Format("INSERT INTO docs.log (timestamp, loginfo, mariadb, customerinfo) VALUES (now(), 'upgrade successfull. new Version: {0} from: {1}', 2, {2})", safeVersion, If(newVersion, "").Replace("'", "''"), AccountID), 2)
        Else
            ' The success result is built without a database call.
            result = New OperationalResult(Of String) With {.Success = True, .HasError = False}
        End If
        Return result
    End Function

    Public Function WriteGeneralLog(currentVerison As String, logtext As String) As OperationalResult(Of String)
        Dim newVersion As String = Me.ExecuteSQL($"SELECT version FROM docs.versions;", 1).ResultList(0)
        ' The format uses only {0} and {2}, so the row stores the quote-doubled logtext, mariadb 2
        ' and AccountID.
        Return Me.ExecuteSQL(String.Format("INSERT INTO docs.log (timestamp, loginfo, mariadb, customerinfo) VALUES (now(), '{0}', 2, {2})", If(logtext, "").Replace("'", "''"), newVersion, AccountID), 2)
    End Function

    Public Function EdicDocXRechnung(docID As Integer, IsRechnung As Boolean) As OperationalResult(Of String)
        ' On an insert, hidirect comes from IsRechnung and the other five flags are false. On a
        ' conflict on (customerinfo, docid), only hidirect changes.
        Return Me.ExecuteSQL(String.Format("INSERT INTO docs.isxrechnung (hidirect, xstorno, mig, xemail, gsbracket, xconvert, customerinfo, docid) VALUES ({0}, false, false, false, false, false, {1}, {2}) ON CONFLICT(customerinfo, docid) DO UPDATE SET hidirect = {0}", Me.ReturnSQLSaveBool(IsRechnung), AccountID, docID), 2)
    End Function

    Public Function GetXRechnungStateForDocID(docID As Integer) As Boolean
        ' The ON CONFLICT target implies a unique key on (customerinfo, docid), so the count is 0
        ' or 1 before ReturnSQLRealBool.
        Dim result As Integer = Me.ExecuteSQL(String.Format("SELECT count(hidirect) FROM docs.isxrechnung WHERE customerinfo = {0} AND docid = {1} AND hidirect = true;", AccountID, docID), 1).ResultList(0)
        Return Me.ReturnSQLRealBool(result)
    End Function


End Class
