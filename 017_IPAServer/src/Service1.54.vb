' Applies one named string transformation to an input value and returns the result, for callers
' that drive processing by a task keyword. dataExchanger picks its branch by the Task keyword and
' reads its extra arguments from var2 and var3. Most branches fall back to the unchanged input on
' failure. Several branches split var2 on ":::" and write "\#\#\#" to mean a literal ":::" inside
' a part. Each call logs its inputs and its final value. Some branches delegate to helpers:
' ExchangeASCI, TextExtraction, SQL queries, date normalisation, REST calls and regex matching.
Imports System.IO
Imports pelvozo
Imports pelvozo.logging

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' processedVariable starts empty, so an unknown Task, an early Exit Select or an exception
    ''' caught by the outer handler all return "" unless a branch has already assigned something.
    ''' </summary>
    Public Function dataExchanger(Task As String, variableToProcess As String, Optional var2 As String = "", Optional var3 As String = "") As Object
        Dim processedVariable As String = ""
        Try
            Logging("dataExchanger - " & Task & " - " & variableToProcess & " - " & var2, "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Select Case Task
                Case "Replace"
                    ' Strips the two placeholder tokens entirely rather than substituting values.
                    processedVariable = variableToProcess.Replace("«workflow_session_id»", "").Replace("«process_id»", "")
                Case "ASCI_Exchange"
                    ' In Visual Basic "\n" is the two characters backslash and n, not a newline,
                    ' so only that literal pair is removed.
                    processedVariable = variableToProcess.Replace("\n", "")
                Case "Replace_parameter"
                    ' var2 holds search and replacement separated by ":::". For example,
                    ' "a\#\#\#b:::X" replaces "a:::b" with "X". If var2 has no ":::",
                    ' parameters(1) throws in the logging line and the outer handler returns "".
                    Dim parameters As String() = Split(var2, ":::",, CompareMethod.Text)
                    Logging("Replace parameters: " & parameters(0).Replace("\#\#\#", ":::") & " - " & parameters(1) & "Run_process", "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    processedVariable = variableToProcess.Replace(parameters(0).Replace("\#\#\#", ":::"), parameters(1))
                Case "Replace_ASCII"
                    Dim parameters As String() = Split(var2, ":::",, CompareMethod.Text)
                    Logging("Replace parameters: " & parameters(0).Replace("\#\#\#", ":::") & " - " & parameters(1) & "Run_process", "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Here parameters(1) is a file path whose contents become the replacement. A
                    ' missing file leaves the result empty.
                    If File.Exists(parameters(1)) = False Then
                        Exit Select
                    End If
                    Try
                        Dim text As String = File.ReadAllText(parameters(1))
                        processedVariable = variableToProcess.Replace(parameters(0).Replace("\#\#\#", ":::"), text)
                    Catch ex As Exception
                        ' On a read failure the whole raw var2 is returned, not the input.
                        processedVariable = var2
                    End Try

                'Run Process
                'var2 = process_id
                'Var3 = list of variables as string divided by , (ex. Doc_id,filename)
                'variable to process = list of variable value
                Case "Run_process"
                    'trovo a quale process id si riferisce
                    Logging("Run process - " & variableToProcess & "Run_process", "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' var3 must give at least two comma-separated names. Fewer, or any exception
                    ' from the first call, triggers a retry with 99 and 0 as the last two
                    ' arguments.
                    Dim varlist As String() = var3.Split(",")
                    Try
                        processedVariable = ExchangeASCI(var2, variableToProcess, varlist(0), varlist(1))
                    Catch ex As Exception
                        processedVariable = ExchangeASCI(var2, variableToProcess, 99, 0)
                    End Try

                Case "text_extract"
                    Logging("Run process - " & variableToProcess & "Run_process", "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' var2 and var3 are passed through unchanged, with True as the final flag.
                    processedVariable = TextExtraction(variableToProcess, var2, var3, True)
                Case "PH_adding"
                    Logging("PH_adding - " & variableToProcess.Replace("\#\#\#", ":::") & " - Variable List: " & var2.Replace("\#\#\#", ":::") & " - Values: " & var3.Replace("\#\#\#", ":::"), "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' var2 and var3 are unescaped before the query. Only a single returned row
                    ' replaces the value, trimmed. Zero or several rows keep the input, and a
                    ' failed query leaves "".
                    Dim results As OperationalResult(Of List(Of String)) = SqlRoutines.SqlRoutines.ExecuteQuery(var2.Replace("\#\#\#", ":::"), var3.Replace("\#\#\#", ":::"))

                    If results.Success Then
                        If results.Result.Count > 1 Then
                            processedVariable = variableToProcess
                            Logging("Query has multiple results", "General_configuration", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If
                        If results.Result.Count = 0 Then
                            processedVariable = variableToProcess
                            Logging("Query has no results", "General_configuration", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If
                        If results.Result.Count = 1 Then
                            processedVariable = results.Result(0).Trim()
                            Logging("Query executed - Result: " + results.Result(0), "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
                            Exit Select
                        End If
                    Else
                        Logging("Error on PH adding process" + results.ResultMessage + " - " + results.ExceptionMessage, "General_configuration", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                Case "toupper"
                    processedVariable = variableToProcess.ToUpper()
                Case "tolower"
                    processedVariable = variableToProcess.ToLower()
                Case "NormalizeDate"
                    Try
                        ' Uses 0 as the third argument and takes the "periodstart" entry. A
                        ' missing key or parse error keeps the input.
                        processedVariable = OtherFunctions.NormalizeDateFunction(variableToProcess, "ipa_date", 0)("periodstart")
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "NormalizeDate_varfield"
                    Try
                        ' Same as NormalizeDate except that var2 is the third argument and
                        ' "periodend" is read.
                        processedVariable = OtherFunctions.NormalizeDateFunction(variableToProcess, "ipa_date", var2)("periodend")
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "rest_call"
                    Try
                        Dim values As New List(Of String)
                        ' var3 is a "~"-separated list. "GET" or "POST" sets the method, with the
                        ' last one winning and GET as the default. Every other item goes into
                        ' values. For example, "POST~h1~h2" gives POST with values h1 and h2.
                        Dim headers As String() = var3.Split("~")
                        Dim requestmethod As String = "GET"
                        For Each header As String In headers
                            If header <> "GET" And header <> "POST" Then values.Add(header)

                            If header = "GET" Or header = "POST" Then requestmethod = header
                        Next
                        ' The target is var2 and the input joined by "|||", with the placeholders
                        ' removed. .Result blocks until the call completes.
                        processedVariable = RESTcalls.RestCall((var2 & "|||" & variableToProcess).Replace("«workflow_session_id»", "").Replace("«process_id»", ""), requestmethod, "", values).Result
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "return_header"
                    Try
                        ' Substitutes var2 as a default only when the input is empty.
                        If variableToProcess = "" Then
                            processedVariable = var2
                        Else
                            processedVariable = variableToProcess
                        End If
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "return_message"
                    Try
                        ' The inverse of return_header: a non-empty input is replaced by var2, and
                        ' an empty one stays empty.
                        If variableToProcess <> "" Then
                            processedVariable = var2
                        Else
                            processedVariable = variableToProcess
                        End If
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "check_condition"
                    Try
                        ' A non-empty first match of pattern var2 in the input swaps the value for
                        ' var3. Otherwise the input is kept.
                        If regexFunctions.GetMatch(variableToProcess, var2, 0) <> "" Then
                            processedVariable = var3
                        Else
                            processedVariable = variableToProcess
                        End If
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "check_not_condition"
                    Try
                        ' Swaps in var3 only when the pattern finds no match.
                        If regexFunctions.GetMatch(variableToProcess, var2, 0) = "" Then
                            processedVariable = var3
                        Else
                            processedVariable = variableToProcess
                        End If
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
                Case "remove_dashes"
                    Try
                        ' Operates on var2, not the input, and removes every ":::". The input is
                        ' used only if var2 is Nothing.
                        processedVariable = var2.Replace(":::", "")
                    Catch ex As Exception
                        processedVariable = variableToProcess
                    End Try
            End Select
            ' Logged for every branch, including empty results from failed or unknown tasks.
            Logging("PH - " & processedVariable, "Process_in", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            ' Errors are swallowed here, so the caller cannot tell a failure from a legitimately
            ' empty or unchanged result.
            Logging("Datachanger Error - " & ex.Message, "General_configuration", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return processedVariable
    End Function


End Class
