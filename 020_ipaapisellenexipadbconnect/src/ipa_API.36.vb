' Reads an account's cost log rows from the database and turns them into typed objects inside the
' same OperationalResult that RunSQLSelect returns. Each method builds a SQL string filtered by
' AccountID and runs it. It then walks the flat ResultList in steps of one row's column count and
' adds one object per row to ResultObjectList. The monthly and daily summaries run a second query
' for the distinct usernames logged this year and copy that list into every summary object. When a
' summary query succeeds but returns no rows, a single zero-valued placeholder still carries the
' user list.
Imports System.Globalization
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Data.OleDb
Imports ipa_api.sellenex.ipadbconnect.guis
Imports pelvozo

Partial Public Class IPA_API
    ''' <summary>
    ''' Returns every log row for the account, newest first, as one log object per row; the raw
    ''' values stay in ResultList alongside the objects.
    ''' </summary>
    Public Function GetAllChatGptCOSTLogs() As logging.OperationalResult(Of String)
        Dim Result As logging.OperationalResult(Of String)

        Dim Sqlstring As String = $"SELECT * from chat_gpt_cost_log where accountid = {AccountID} order by `timestamp` desc"

        Result = RunSQLSelect(Sqlstring, 1)

        If Result.ResultList.Count > 0 Then

            Dim columns As Integer = 11 ' SELECT * gives the 11 columns of chat_gpt_cost_log (schema file); the first 8 are read
            ' Example: two rows give 22 values, and 22 / 11 yields 2 records; Offset then steps 0
            ' and 1, so reads start at positions 0 and 11.
            Dim records As Integer = Result.ResultList.Count / columns

            Dim Offset As Integer = 0

            For i = 1 To records
                Dim ChatGptCOSTLogObj As New ChatGptCOSTLog_Object

                ' CDate parses the timestamp text using the current culture's date rules.
                ChatGptCOSTLogObj.timestamp = CDate(Result.ResultList(0 + columns * Offset))
                ChatGptCOSTLogObj.inputfilename = Result.ResultList(1 + columns * Offset)
                ChatGptCOSTLogObj.model = Result.ResultList(2 + columns * Offset)
                ChatGptCOSTLogObj.prompt_tokens = Result.ResultList(3 + columns * Offset)
                ChatGptCOSTLogObj.completion_tokens = Result.ResultList(4 + columns * Offset)
                ChatGptCOSTLogObj.total_tokens = Result.ResultList(5 + columns * Offset)
                ChatGptCOSTLogObj.documentCost = Result.ResultList(6 + columns * Offset)
                ChatGptCOSTLogObj.AnzahlSeiten = Result.ResultList(7 + columns * Offset)

                Result.ResultObjectList.Add(ChatGptCOSTLogObj)
                Offset += 1
            Next

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Sums cost and pages per username and mail pair for the current calendar month, giving one
    ''' summary object per pair.
    ''' </summary>
    Public Function GetAllChatGptCOSTLogsOfActualMonth() As logging.OperationalResult(Of String)
        Dim Result As logging.OperationalResult(Of String)


        'Zuerst die Benutzerdaten zusammenbauen
        Dim Sqlstring As String = $"SELECT DISTINCT `username`, `usermail`, sum(documentCost) as `tcost`, sum(AnzahlSeiten) as `tpages` from chat_gpt_cost_log where accountid = {AccountID} and YEAR(`timestamp`) = YEAR(CURRENT_DATE()) and MONTH(`timestamp`) = MONTH (CURRENT_DATE()) group by username, usermail"

        ' Values arrive in SELECT order (username, usermail, tcost, tpages), which the stride of 4
        ' below relies on.
        Result = RunSQLSelect(Sqlstring, 1)

        'Jetzt noch die Liste der verschiedenen User zusammenbauen
        Sqlstring = $"SELECT distinct username FROM chat_gpt_cost_log WHERE accountid = {AccountID} and YEAR(`timestamp`) = YEAR(CURRENT_DATE())"

        ' This list is filtered by year only, so it also names users with no entries this month;
        ' with a single column, each ResultList item is one username.
        Dim UserListResult As logging.OperationalResult(Of String) = RunSQLSelect(Sqlstring, 1)

        If Result.ResultList.Count > 0 Then

            Dim columns As Integer = 4
            Dim records As Integer = Result.ResultList.Count / columns

            Dim Offset As Integer = 0

            For i = 1 To records
                Dim ChatGPTCOSTLogMonthlySummaryObj As New ChatGPTCOSTLogMonthlySummary

                ' The stored year and month come from the local clock via Now(), while the SQL
                ' filter uses the database's CURRENT_DATE.
                ChatGPTCOSTLogMonthlySummaryObj.QueryDate = Now()
                ChatGPTCOSTLogMonthlySummaryObj.FilteredYear = Now().Year
                ChatGPTCOSTLogMonthlySummaryObj.FilteredMonth = Now().Month

                ChatGPTCOSTLogMonthlySummaryObj.AccountName = Result.ResultList(0 + columns * Offset)
                ChatGPTCOSTLogMonthlySummaryObj.AccountMail = Result.ResultList(1 + columns * Offset)
                ChatGPTCOSTLogMonthlySummaryObj.TotalCost = Result.ResultList(2 + columns * Offset)
                ChatGPTCOSTLogMonthlySummaryObj.TotalPages = Result.ResultList(3 + columns * Offset)

                'Noch die User in die Liste eintragen
                If UserListResult.ResultList.Count > 0 Then
                    For y = 0 To UserListResult.ResultList.Count - 1
                        ' Each summary object receives its own appended copy of the same full user
                        ' list.
                        ChatGPTCOSTLogMonthlySummaryObj.userList.Add(UserListResult.ResultList.Item(y))
                    Next
                End If

                Result.ResultObjectList.Add(ChatGPTCOSTLogMonthlySummaryObj)
                Offset += 1
            Next
        ElseIf Result.Success = True Then
            'Eine leere Zeile mitgeben
            Dim ChatGPTCOSTLogMonthlySummaryObj As New ChatGPTCOSTLogMonthlySummary

            ChatGPTCOSTLogMonthlySummaryObj.QueryDate = Now()
            ChatGPTCOSTLogMonthlySummaryObj.FilteredYear = Now().Year
            ChatGPTCOSTLogMonthlySummaryObj.FilteredMonth = Now().Month

            ChatGPTCOSTLogMonthlySummaryObj.AccountName = ""
            ChatGPTCOSTLogMonthlySummaryObj.AccountMail = ""
            ChatGPTCOSTLogMonthlySummaryObj.TotalCost = 0.00
            ChatGPTCOSTLogMonthlySummaryObj.TotalPages = 0


            'Noch die User in die Liste eintragen - auch im Falle einer leeren Liste vom User
            If UserListResult.ResultList.Count > 0 Then
                For y = 0 To UserListResult.ResultList.Count - 1
                    ChatGPTCOSTLogMonthlySummaryObj.userList.Add(UserListResult.ResultList.Item(y))
                Next
            End If

            Result.ResultObjectList.Add(ChatGPTCOSTLogMonthlySummaryObj)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Sums cost per username and mail pair for entries whose timestamp falls on the database's
    ''' current date, with the sum cast to two decimals.
    ''' </summary>
    Public Function GetAllChatGptCOSTLogsOfActualDay() As logging.OperationalResult(Of String)
        Dim Result As logging.OperationalResult(Of String)


        'Zuerst die Benutzerdaten zusammenbauen
        Dim Sqlstring As String = "SELECT
                DISTINCT `username`,
                `usermail`,
                cast(SUM(documentCost) as decimal(16, 2)) as `tcost`
            FROM
                chat_gpt_cost_log
            WHERE
                accountid = " & String.Format("{0}", AccountID) & " and
                DATE (`timestamp`) = DATE (NOW())
            group by
                username,
                usermail"


        Result = RunSQLSelect(Sqlstring, 1)

        'Jetzt noch die Liste der verschiedenen User zusammenbauen
        Sqlstring = String.Format("SELECT distinct username FROM chat_gpt_cost_log WHERE accountid = {0} and YEAR(`timestamp`) = YEAR(CURRENT_DATE())", AccountID)

        ' As in the monthly summary, the user list spans the whole current year rather than just
        ' today.
        Dim UserListResult As logging.OperationalResult(Of String) = RunSQLSelect(Sqlstring, 1)

        If Result.ResultList.Count > 0 Then

            Dim columns As Integer = 3
            ' Integer division minus one gives the last row index: 6 values \ 3 = 2, minus 1 = 1,
            ' so i runs over 0 and 1 and Offset is 0 then 3.
            Dim records As Integer = Result.ResultList.Count \ columns - 1

            Dim Offset As Integer

            For i = 0 To records
                Dim ChatGPTCOSTLogDaylySummaryObj As New ChatGPTCOSTLogDaylySummary

                Offset = i * columns

                ChatGPTCOSTLogDaylySummaryObj.QueryDate = Now()
                ChatGPTCOSTLogDaylySummaryObj.FilteredYear = Now().Year
                ' Only year and month are stored; the day the query filtered on is not recorded on
                ' the object.
                ChatGPTCOSTLogDaylySummaryObj.FilteredMonth = Now().Month

                ChatGPTCOSTLogDaylySummaryObj.AccountName = Result.ResultList(0 + Offset)
                ChatGPTCOSTLogDaylySummaryObj.AccountMail = Result.ResultList(1 + Offset)
                Try
                    Dim KostenText As String = Result.ResultList(2 + Offset).Trim
                    Dim Betrag As Decimal

                    ' A comma is read as the German decimal separator, otherwise the invariant dot
                    ' is used: "12,50" and "12.50" both give 12.50.
                    If KostenText.Contains(",") Then
                        Betrag = Convert.ToDecimal(KostenText, New CultureInfo("de-DE"))
                    Else
                        Betrag = Convert.ToDecimal(KostenText, CultureInfo.InvariantCulture)
                    End If

                    ChatGPTCOSTLogDaylySummaryObj.TotalCost = Convert.ToDouble(Betrag)

                    ' The display string always uses German formatting with two decimals, so 12.5
                    ' becomes "12,50".
                    ChatGPTCOSTLogDaylySummaryObj.TotalCostString = Betrag.ToString("F2", New CultureInfo("de-DE"))
                Catch ex As Exception
                    ' Any conversion failure, such as empty or non-numeric text, zeroes the cost
                    ' for this row only, so the loop carries on with the remaining rows.
                    ChatGPTCOSTLogDaylySummaryObj.TotalCost = 0
                    ChatGPTCOSTLogDaylySummaryObj.TotalCostString = "00.00"
                End Try

                'Noch die User in die Liste eintragen
                If UserListResult.ResultList.Count > 0 Then
                    ' Appends every username in the order ResultList holds them.
                    For Each column In UserListResult.ResultList
                        ChatGPTCOSTLogDaylySummaryObj.userList.Add(column)
                    Next
                End If

                Result.ResultObjectList.Add(ChatGPTCOSTLogDaylySummaryObj)
            Next
        ElseIf Result.Success = True Then
            'Einen leeren Eintrag mit den vorhandenen Usern mitsenden
            Dim ChatGPTCOSTLogDaylySummaryObj As New ChatGPTCOSTLogDaylySummary

            ChatGPTCOSTLogDaylySummaryObj.QueryDate = Now()
            ChatGPTCOSTLogDaylySummaryObj.FilteredYear = Now().Year
            ChatGPTCOSTLogDaylySummaryObj.FilteredMonth = Now().Month

            ChatGPTCOSTLogDaylySummaryObj.AccountName = ""
            ChatGPTCOSTLogDaylySummaryObj.AccountMail = ""
            ChatGPTCOSTLogDaylySummaryObj.TotalCost = 0.00
            ChatGPTCOSTLogDaylySummaryObj.TotalCostString = "00.00"

            'Noch die User in die Liste eintragen
            If UserListResult.ResultList.Count > 0 Then
                For Each column In UserListResult.ResultList
                    ChatGPTCOSTLogDaylySummaryObj.userList.Add(column)
                Next
            End If

            Result.ResultObjectList.Add(ChatGPTCOSTLogDaylySummaryObj)
        End If


        ' Success and messages come from the first query only; the user-list query's outcome is
        ' not merged into Result.
        Return Result
    End Function
End Class
