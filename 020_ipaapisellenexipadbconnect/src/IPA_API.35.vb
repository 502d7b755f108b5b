' Stores and reads per-account data through SQL text run by FillData: XRechnung XML node names
' tied to data-mapping tree items, and ChatGPT usage and cost log rows. Every statement is built
' with String.Format, filtered or stamped with the class's AccountID, and string values have
' single quotes doubled before they are inlined. The read methods treat FillData's ResultList as a
' flat list of column values, row after row. They cut that list into typed objects that are added
' to ResultObjectList on the same result they return.
Imports connect
Imports idbconnect = connect.idbconnect
Imports pelvozo.logging
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Web
Imports System.Globalization

Partial Public Class IPA_API
#Region "XRechnung"

    ''' <summary>
    ''' Inserts a new row rather than updating one, so repeated calls for the same dtmID add further
    ''' rows. The placeholders are out of order: {0} is the escaped NodeName, written as an N''
    ''' Unicode literal, {1} is AccountID and {2} is dtmID.
    ''' </summary>
    Function EditNodeNameForXRechnung(dtmID As Integer, NodeName As String) As OperationalResult(Of String)
        Dim cmd As String = "insert into ipa.dbo.AutoSendSettings_XRechnung (AccountID, xmlNodeName, Datamapping_tree_items_ID, creation_date) values ({1},N'{0}',{2},GETUTCDATE())"

        cmd = String.Format(cmd, Replace(NodeName, "'", "''"), AccountID, dtmID)
        Dim tmp = FillData(cmd, 2)
        Return tmp
    End Function

    ''' <summary>
    ''' Returns FillData's result as is, with xmlNodeName values in ResultList. Here {0} is dtmID
    ''' and {1} is AccountID, the reverse of the insert's layout.
    ''' </summary>
    Function GetNodeNameForXRechnung(dtmID As Integer) As OperationalResult(Of String)

        Dim cmd As String = "select xmlNodeName from ipa.dbo.AutoSendSettings_XRechnung where AccountID={1} and Datamapping_tree_items_ID={0}"

        cmd = String.Format(cmd, dtmID, AccountID)
        Dim tmp = FillData(cmd, 1)
        Return tmp
    End Function

#End Region

#Region "ChatGpt"
    ''' <summary>
    ''' Writes one usage row stamped with the server's UTC time. Only inputfilename is quoted and
    ''' escaped; the integer counts go into the SQL text as they are.
    ''' </summary>
    Public Function AddChatGptLog(inputfilename As String, prompt_tokens As Integer, completion_tokens As Integer, total_tokens As Integer, documentCharactersCount As Integer, promptCharactersCount As Integer, AnzahlSeiten As Integer) As OperationalResult(Of String)
        Dim cmd As String = "insert into ipa.dbo.ChatGptLog (timestamp,inputfilename,prompt_tokens,completion_tokens,total_tokens,documentCharactersCount,promptCharactersCount,AnzahlSeiten, AccountID) values (GETUTCDATE(),'{0}',{1},{2},{3},{4},{5},{6},{7})"
        cmd = String.Format(cmd, Replace(inputfilename, "'", "''"), prompt_tokens, completion_tokens, total_tokens, documentCharactersCount, promptCharactersCount, AnzahlSeiten, AccountID)
        Dim tmp = FillData(cmd, 2)

        Return tmp
    End Function

    'Get All from ChatGptLog
    Public Function GetAllChatGptLogs() As OperationalResult(Of String)
        Dim cmd As String = "select timestamp, inputfilename, prompt_tokens, completion_tokens, total_tokens, documentCharactersCount, promptCharactersCount, AnzahlSeiten from ipa.dbo.ChatGptLog where AccountID = {0}"
        cmd = String.Format(cmd, AccountID)
        Dim tmp = FillData(cmd, 1)
        ' An empty list skips the loop, so the caller gets an empty ResultObjectList.
        If tmp.ResultList.Count > 0 Then
            Dim fields_count As Integer = 8
            ' With eight columns per row, 16 values give 2 rows, and row 1 reads indices 8 to 15.
            Dim rowcount As Integer = tmp.ResultList.Count / fields_count
            Dim counter As Integer = 0
            For i As Integer = 1 To rowcount
                Dim obj As New ChatGptLog_Object
                obj.timestamp = tmp.ResultList(0 + fields_count * counter)
                obj.inputfilename = tmp.ResultList(1 + fields_count * counter)
                obj.prompt_tokens = tmp.ResultList(2 + fields_count * counter)
                obj.completion_tokens = tmp.ResultList(3 + fields_count * counter)
                obj.total_tokens = tmp.ResultList(4 + fields_count * counter)
                obj.documentCharactersCount = tmp.ResultList(5 + fields_count * counter)
                obj.promptCharactersCount = tmp.ResultList(6 + fields_count * counter)
                obj.AnzahlSeiten = tmp.ResultList(7 + fields_count * counter)
                tmp.ResultObjectList.Add(obj)
                counter += 1
            Next
        End If
        Return tmp
    End Function

    Public Function GetAllChatGptLogsOfActualMonth() As OperationalResult(Of String)
        ' Sums tokens and pages for the current UTC month and year on the database server, grouped
        ' by account name and mail.
        Dim cmd As String = "select cgl.AccountName, cgl.AccountMail, sum(cgl.total_tokens) as TotalTokens, sum(cgl.AnzahlSeiten) as TotalPages from ipa.dbo.ChatGptLog as cgl where month(cgl.timestamp) = month(getutcdate()) and year(cgl.timestamp) = year(getutcdate()) and cgl.AccountID = {0} group by cgl.AccountName, cgl.AccountMail"
        ' Lists the users of this account who have ChatGptAuthorization set.
        Dim cmd2 As String = "select u.UserLogin, u.UserMail from ipa.dbo.Users as u left join ipa.dbo.Accounts as a on u.AccountID = a.ID where ChatGptAuthorization = 1 and a.ID = {0}"
        cmd = String.Format(cmd, AccountID)
        cmd2 = String.Format(cmd2, AccountID)
        Dim tmp = FillData(cmd, 1)
        Dim tmp2 = FillData(cmd2, 1)

        If tmp.ResultList.Count > 0 Then
            Dim fields_count As Integer = 4
            Dim rowcount As Integer = tmp.ResultList.Count / fields_count
            Dim counter As Integer = 0
            For i As Integer = 1 To rowcount
                Dim obj As New ChatGPTLogMonthlySummary
                ' The query date and filter fields come from the local DateTime.Now, while the SQL
                ' filter uses the server's UTC date.
                obj.QueryDate = DateTime.Now
                obj.FilteredYear = DateTime.Now.Year
                obj.FilteredMonth = DateTime.Now.Month
                obj.AccountName = tmp.ResultList(0 + fields_count * counter)
                obj.AccountMail = tmp.ResultList(1 + fields_count * counter)
                obj.TotalTokens = tmp.ResultList(2 + fields_count * counter)
                obj.TotalPages = tmp.ResultList(3 + fields_count * counter)
                ' The user query has two columns, so userList receives them interleaved as login,
                ' mail, login, mail. Each summary object gets the same full list.
                If tmp2.ResultList.Count > 0 Then
                    For j As Integer = 0 To tmp2.ResultList.Count - 1
                        obj.userList.Add(tmp2.ResultList(j))
                    Next
                End If
                tmp.ResultObjectList.Add(obj)
                counter += 1
            Next
        Else
            ' When the query succeeds with no log rows, a single zeroed summary is still returned,
            ' so callers get the authorized users even in a month without usage. A failed query
            ' adds no object.
            If tmp.Success Then
                Dim obj As New ChatGPTLogMonthlySummary
                obj.QueryDate = DateTime.Now
                obj.FilteredYear = DateTime.Now.Year
                obj.FilteredMonth = DateTime.Now.Month
                obj.AccountName = ""
                obj.AccountMail = ""
                obj.TotalTokens = 0
                obj.TotalPages = 0
                If tmp2.ResultList.Count > 0 Then
                    For j As Integer = 0 To tmp2.ResultList.Count - 1
                        obj.userList.Add(tmp2.ResultList(j))
                    Next
                End If
                tmp.ResultObjectList.Add(obj)
            End If

        End If
        Return tmp
    End Function

    Public Function GetAllChatGptLogsOfActualDay() As OperationalResult(Of String)
        ' Same as the monthly summary, but also filtered to the current UTC day, and it sums
        ' prompt and completion tokens instead of pages.
        Dim cmd As String = "select cgl.AccountName, cgl.AccountMail, sum(cgl.total_tokens) as TotalTokens, sum(cgl.prompt_tokens) as PromptTokens, sum(cgl.completion_tokens) as CompletionTokens from ipa.dbo.ChatGptLog as cgl where month(cgl.timestamp) = month(getutcdate()) and year(cgl.timestamp) = year(getutcdate()) and day(cgl.timestamp) = day(getutcdate()) and cgl.AccountID = {0} group by cgl.AccountName, cgl.AccountMail"
        ' Unlike the monthly query, this one keeps only users with UserActivityStatus=1.
        Dim cmd2 As String = "select u.UserLogin, u.UserMail from ipa.dbo.Users as u left join ipa.dbo.Accounts as a on u.AccountID = a.ID where ChatGptAuthorization = 1 and u.UserActivityStatus=1 and a.ID = {0}"
        cmd = String.Format(cmd, AccountID)
        cmd2 = String.Format(cmd2, AccountID)
        Dim tmp = FillData(cmd, 1)
        Dim tmp2 = FillData(cmd2, 1)

        If tmp.ResultList.Count > 0 Then
            Dim fields_count As Integer = 5
            ' With five columns, 10 values give 2 rows, and the second row starts at index 5.
            Dim rowcount As Integer = tmp.ResultList.Count / fields_count
            Dim counter As Integer = 0
            For i As Integer = 1 To rowcount
                Dim obj As New ChatGPTLogDaylySummary
                obj.QueryDate = DateTime.Now
                obj.FilteredYear = DateTime.Now.Year
                ' Only the year and month are recorded, even though the query also filters by day.
                obj.FilteredMonth = DateTime.Now.Month
                obj.AccountName = tmp.ResultList(0 + fields_count * counter)
                obj.AccountMail = tmp.ResultList(1 + fields_count * counter)
                obj.TotalTokens = tmp.ResultList(2 + fields_count * counter)
                obj.PromptTokens = tmp.ResultList(3 + fields_count * counter)
                obj.CompletionTokens = tmp.ResultList(4 + fields_count * counter)
                If tmp2.ResultList.Count > 0 Then
                    For j As Integer = 0 To tmp2.ResultList.Count - 1
                        obj.userList.Add(tmp2.ResultList(j))
                    Next
                End If
                tmp.ResultObjectList.Add(obj)
                counter += 1
            Next
        Else
            ' On a successful but empty result, a zeroed daily summary carries the active
            ' authorized users. On failure, nothing is added.
            If tmp.Success Then
                Dim obj As New ChatGPTLogDaylySummary
                obj.QueryDate = DateTime.Now
                obj.FilteredYear = DateTime.Now.Year
                obj.FilteredMonth = DateTime.Now.Month
                obj.AccountName = ""
                obj.AccountMail = ""
                obj.TotalTokens = 0
                obj.PromptTokens = 0
                obj.CompletionTokens = 0
                If tmp2.ResultList.Count > 0 Then
                    For j As Integer = 0 To tmp2.ResultList.Count - 1
                        obj.userList.Add(tmp2.ResultList(j))
                    Next
                End If
                tmp.ResultObjectList.Add(obj)
            End If

        End If
        Return tmp
    End Function

    Public Function AddChatGptCOSTLog(inputfilename As String, model As String, prompt_tokens As Integer, completion_tokens As Integer, total_tokens As Integer, documentCost As Double, faktor As Double, AnzahlSeiten As Integer) As OperationalResult(Of String)
        ' Invariant culture makes 0.25 render as "0.25". A German culture would give "0,25", and
        ' inside the unquoted values list the comma would split it into two SQL values.
        Dim cost As String = documentCost.ToString(CultureInfo.InvariantCulture)
        Dim kp As String = faktor.ToString(CultureInfo.InvariantCulture)
        Dim cmd As String = "insert into ipa.dbo.ChatGptCOSTLog (timestamp,inputfilename,model,prompt_tokens,completion_tokens,total_tokens,documentCost,faktor,AnzahlSeiten,AccountID) values (GETUTCDATE(),'{0}','{1}',{2},{3},{4},{5},{6},{7},{8})"
        ' The filename and model are quoted and escaped. The cost and factor strings are inserted
        ' unquoted as numeric literals.
        cmd = String.Format(cmd, Replace(inputfilename, "'", "''"), Replace(model, "'", "''"), prompt_tokens, completion_tokens, total_tokens, cost, kp, AnzahlSeiten, AccountID)
        Dim tmp = FillData(cmd, 2)

        Return tmp
    End Function
#End Region

End Class
