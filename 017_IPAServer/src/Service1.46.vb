' Scans a text export file line by line and tests each line against a caller-supplied regular
' expression. For each of the first fifteen matching lines it joins that line's capture groups
' into one of the class fields _Meta1 to _Meta15, in the order the lines appear. The read encoding
' comes from the charset value that ExtractXmlValue returns for the same file: UTF-8 when it says
' utf-8, the system default otherwise. After the scan the whole file is read again into
' xmlContent. Nothing runs unless ReadASCII is True, and any exception is logged rather than
' raised to the caller.
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Configuration.Install
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ServiceProcess
Imports System.Reflection
Imports itSCommon
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports itSCloudStorageLib

Partial Public Class Service1
    Inherits ServiceBase

    'IPA-Server-4 Sub-Process 10:
    'Data XML or ASCII Export and Import
    '##############################################################################################################################

    'Import Data into ASCII

    Public Sub InterpretASCII(ByVal ImportfileName As String, ByVal SearchRegEx As String)
        ' Everything, including opening the file and building the patterns, sits inside this Try,
        ' so a missing file or an invalid pattern ends the method with only a log entry and no
        ' exception for the caller.
        Try
            ' When ReadASCII is False the method returns at once and the _Meta fields and
            ' xmlContent keep whatever values they already held.
            If ReadASCII = True Then
                Logging("Reading ASCII Export File: " & ImportfileName, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                Dim strLine As String = ""
                ' The charset check lower-cases the value first, so "UTF-8" and "utf-8" both
                ' select UTF8, while any other name, for example "iso-8859-1", falls back to the
                ' default encoding.
                Dim charset As String = ExtractXmlValue(ImportfileName)
                Dim objReader As StreamReader
                If Not String.IsNullOrEmpty(charset) Then
                    If charset.ToLower = "utf-8" Then
                        objReader = New StreamReader(ImportfileName, System.Text.Encoding.UTF8)
                    Else
                        objReader = New StreamReader(ImportfileName, System.Text.Encoding.Default)
                    End If
                Else
                    ' A null or empty charset is treated like an unknown one and also reads with
                    ' the default encoding.
                    objReader = New StreamReader(ImportfileName, System.Text.Encoding.Default)
                End If
                ' MatchCounter counts matching lines only, starting at 1, and picks the _Meta
                ' field to fill. With lines A (no match), B (match) and C (match), B goes to
                ' _Meta1 and C to _Meta2. From the sixteenth match on, no field is assigned, but
                ' the counter still rises. Fields above the number of matches are not cleared.
                Dim MatchCounter As Integer = 1
                ' Peek returns -1 at the end of the stream, so an empty file skips the loop and
                ' leaves every _Meta field untouched.
                Do While objReader.Peek() <> -1
                    strLine = objReader.ReadLine()
                    Logging("ASCII String: " & strLine, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                    'Pre Check
                    Dim myRegex As New Regex(SearchRegEx.Replace("""", "").Replace("\\", ""))
                    If myRegex.Match(strLine).Success Then
                        Logging("RegEx Match: " & SearchRegEx.Replace("""", "").Replace("\\", ""), enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        ' The second match uses the unmodified pattern with IgnoreCase, and its
                        ' groups supply the values. If this pattern fails on a line that passed
                        ' the pre-check, for example because it still contains literal quotes,
                        ' every group value is an empty string and the field is set to "".
                        Dim myRegex2 As New Regex(SearchRegEx, RegexOptions.IgnoreCase)
                        Dim matches As Match = myRegex2.Match(strLine)
                        ' Asking for a group number the pattern does not define returns an empty
                        ' group instead of throwing, so groups 1 to 15 can always be logged
                        ' whatever the pattern defines.
                        Logging("1:" & matches.Groups(1).Value & "-2:" & matches.Groups(2).Value & "-3:" & matches.Groups(3).Value & "-4:" & matches.Groups(4).Value & "-5:" & matches.Groups(5).Value & "-6:" & matches.Groups(6).Value & "-7:" & matches.Groups(7).Value & "-8:" & matches.Groups(8).Value & "-9:" & matches.Groups(9).Value & "-10:" & matches.Groups(10).Value & "-11:" & matches.Groups(11).Value & "-12:" & matches.Groups(12).Value & "-13:" & matches.Groups(13).Value & "-14:" & matches.Groups(14).Value & "-15:" & matches.Groups(15).Value, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        ' Groups 1 to 15 are joined with no separator, and group 0, the whole
                        ' match, is left out. With pattern (\d+)-(\w+) and line "12-ab", the field
                        ' becomes "12ab". Groups numbered above 15 are dropped.
                        If MatchCounter = 1 Then _Meta1 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 2 Then _Meta2 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 3 Then _Meta3 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 4 Then _Meta4 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 5 Then _Meta5 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 6 Then _Meta6 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 7 Then _Meta7 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 8 Then _Meta8 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 9 Then _Meta9 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 10 Then _Meta10 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 11 Then _Meta11 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 12 Then _Meta12 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 13 Then _Meta13 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 14 Then _Meta14 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        If MatchCounter = 15 Then _Meta15 = matches.Groups(1).Value & matches.Groups(2).Value & matches.Groups(3).Value & matches.Groups(4).Value & matches.Groups(5).Value & matches.Groups(6).Value & matches.Groups(7).Value & matches.Groups(8).Value & matches.Groups(9).Value & matches.Groups(10).Value & matches.Groups(11).Value & matches.Groups(12).Value & matches.Groups(13).Value & matches.Groups(14).Value & matches.Groups(15).Value
                        ' Each of these log lines fires only for the field assigned in this pass,
                        ' so one matching line writes exactly one "Captured" entry.
                        If MatchCounter = 1 Then Logging("Captured 1.-Group: " & _Meta1, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 2 Then Logging("Captured 2.-Group: " & _Meta2, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 3 Then Logging("Captured 3.-Group: " & _Meta3, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 4 Then Logging("Captured 4.-Group: " & _Meta4, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 5 Then Logging("Captured 5.-Group: " & _Meta5, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 6 Then Logging("Captured 6.-Group: " & _Meta6, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 7 Then Logging("Captured 7.-Group: " & _Meta7, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 8 Then Logging("Captured 8.-Group: " & _Meta8, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 9 Then Logging("Captured 9.-Group: " & _Meta9, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 10 Then Logging("Captured 10.-Group: " & _Meta10, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 11 Then Logging("Captured 11.-Group: " & _Meta11, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 12 Then Logging("Captured 12.-Group: " & _Meta12, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 13 Then Logging("Captured 13.-Group: " & _Meta13, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 14 Then Logging("Captured 14.-Group: " & _Meta14, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        If MatchCounter = 15 Then Logging("Captured 15.-Group: " & _Meta15, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
                        ' The counter only advances on a matching line, so non-matching lines
                        ' between matches do not skip any _Meta field.
                        MatchCounter = MatchCounter + 1
                    End If
                Loop
                ' The reader is closed once the last line has been read. The next statement reads
                ' the whole file again with the default encoding, whatever charset was found, and
                ' keeps the full text in xmlContent.
                objReader.Close()
                'Read the XML file as string for Content metadata
                xmlContent = My.Computer.FileSystem.ReadAllText(ImportfileName, System.Text.Encoding.Default)
                ' This end entry is only written when the scan and the full read both finish
                ' without an exception.
                Logging("End of Reading ASCII Export File: " & ImportfileName, enmLogCategory.Debug, Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        Catch ex As Exception
            ' The exception is swallowed and only its message is logged under the Fehler category,
            ' so callers cannot tell a failed import from a file with no matches except through
            ' the log and the field values.
            Logging("Error in Import ASCII - " & ex.Message.ToString, enmLogCategory.Fehler, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

End Class
