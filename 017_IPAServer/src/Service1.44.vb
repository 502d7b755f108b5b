' Reads a text file with the .xst extension from the temporary folder and copies values from its
' lines into the service's shared fields: a network user name and up to fifteen metadata slots,
' _Meta1 to _Meta15. The default mode looks for key=value lines keyed on user, met or xmp. Any
' other pattern string is used as a regular expression, and its capture groups are joined into
' each slot. A single counter, zaehler, hands out slots in the order that matching lines appear,
' so the file's line order decides which slot gets which value. The whole file text is then kept
' in xstContent, and any failure is only logged.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    'Einlesen XST Datei
    Public Sub InterpretXST(ImportfileName As String, strPattern As String)
        ' Any exception in the body ends in the Catch below, which logs a warning and returns
        ' normally. This covers a missing .xst file and an invalid regular expression in
        ' strPattern. Fields set before the failure keep their new values, and the rest keep their
        ' old ones, because nothing is reset on entry.
        Try
            ' When ReadXST is false the method does nothing: no field changes and xstContent keeps
            ' its previous value.
            If ReadXST = True Then

                ' Every log call in this method passes the method name, found by reflection at run
                ' time, as its third argument.
                Logging("Interpret XST: " & ImportfileName, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Dim strTemp As String = ""
                ' The path is built from the import file's name without its directory and
                ' extension. An import "C:\in\scan01.pdf" with TempPath "D:\tmp" gives
                ' "D:\tmp\scan01.xst", and that file must already exist when this runs.
                Dim xstTextfileName As String = TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName).ToString & ".xst"
                ' A StreamReader opened on a path reads as UTF-8 unless a byte order mark says
                ' otherwise; a missing file throws here and goes straight to the Catch.
                Dim xstreader As StreamReader = New StreamReader(xstTextfileName)
                ' This is the next metadata slot to fill, starting at 1. It is raised after every
                ' matched metadata line in either mode, and values stop being stored after slot 15
                ' although the counter keeps rising. Slots that are never reached are not cleared,
                ' so they keep whatever an earlier call left in them.
                Dim zaehler As Integer = 1

                ' An empty pattern is handled exactly like "Standard"; any other text, whatever
                ' its case, goes to Case Else and is taken as a regular expression.
                Select Case strPattern
                    Case "Standard", ""
                        Logging("Extraktion Standardwerte aus der Datei.", LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        ' Peek returns -1 only at the end of the stream, so every line is read
                        ' once, including empty ones, and each line goes through all three checks
                        ' below.
                        While xstreader.Peek() <> -1
                            strTemp = xstreader.ReadLine()
                            ' Each raw line is logged at debug level before it is checked, so a
                            ' debug log holds the complete file content.
                            Logging("strTemp für Interpretation: " & strTemp, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)

                            ' Contains is case-sensitive while the regex below ignores case, so
                            ' only lines with a lower-case "user" are examined. If such a line has
                            ' no "user=", Groups(1).Value is the empty string and the user name
                            ' becomes empty. When several lines qualify, the last one wins.
                            If strTemp.Contains("user") Then
                                Dim xstRegex As System.Text.RegularExpressions.Regex
                                xstRegex = New Regex("user=(.*)", RegexOptions.IgnoreCase)
                                ' Match returns only the first occurrence in the line, and the
                                ' greedy .* takes everything after "user=" up to the end of that
                                ' line, spaces included.
                                Dim m As System.Text.RegularExpressions.Match = xstRegex.Match(strTemp)
                                XST_NetworkUsername = m.Groups(1).Value
                                Logging("User: " & XST_NetworkUsername, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                            End If
                            ' A line holding "met" takes the next slot, filled with the text after
                            ' "met=" up to the end of the line. For example, the lines
                            ' "met=Invoice" then "xmp=A12" give _Meta1 = "Invoice" and _Meta2 =
                            ' "A12", and zaehler ends at 3. A line containing both "met" and "xmp"
                            ' passes both blocks and fills two consecutive slots.
                            If strTemp.Contains("met") Then
                                Dim xstRegex As System.Text.RegularExpressions.Regex
                                xstRegex = New Regex("met=(.*)", RegexOptions.IgnoreCase)
                                Dim m As System.Text.RegularExpressions.Match = xstRegex.Match(strTemp)
                                ' Only one of these fifteen comparisons can be true for a given
                                ' zaehler, so exactly one slot is written, or none once the
                                ' counter is above 15.
                                If zaehler = 1 Then _Meta1 = m.Groups(1).Value
                                If zaehler = 2 Then _Meta2 = m.Groups(1).Value
                                If zaehler = 3 Then _Meta3 = m.Groups(1).Value
                                If zaehler = 4 Then _Meta4 = m.Groups(1).Value
                                If zaehler = 5 Then _Meta5 = m.Groups(1).Value
                                If zaehler = 6 Then _Meta6 = m.Groups(1).Value
                                If zaehler = 7 Then _Meta7 = m.Groups(1).Value
                                If zaehler = 8 Then _Meta8 = m.Groups(1).Value
                                If zaehler = 9 Then _Meta9 = m.Groups(1).Value
                                If zaehler = 10 Then _Meta10 = m.Groups(1).Value
                                If zaehler = 11 Then _Meta11 = m.Groups(1).Value
                                If zaehler = 12 Then _Meta12 = m.Groups(1).Value
                                If zaehler = 13 Then _Meta13 = m.Groups(1).Value
                                If zaehler = 14 Then _Meta14 = m.Groups(1).Value
                                If zaehler = 15 Then _Meta15 = m.Groups(1).Value
                                ' The debug line for the slot is written after all the
                                ' assignments, so it shows the value just stored for the current
                                ' counter.
                                If zaehler = 1 Then Logging("Meta 1 (xmp) aus Datei: " & _Meta1, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 2 Then Logging("Meta 2 (xmp) aus Datei: " & _Meta2, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 3 Then Logging("Meta 3 (xmp) aus Datei: " & _Meta3, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 4 Then Logging("Meta 4 (xmp) aus Datei: " & _Meta4, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 5 Then Logging("Meta 5 (xmp) aus Datei: " & _Meta5, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 6 Then Logging("Meta 6 (xmp) aus Datei: " & _Meta6, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 7 Then Logging("Meta 7 (xmp) aus Datei: " & _Meta7, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 8 Then Logging("Meta 8 (xmp) aus Datei: " & _Meta8, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 9 Then Logging("Meta 9 (xmp) aus Datei: " & _Meta9, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 10 Then Logging("Meta 10 (xmp) aus Datei: " & _Meta10, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 11 Then Logging("Meta 11 (xmp) aus Datei: " & _Meta11, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 12 Then Logging("Meta 12 (xmp) aus Datei: " & _Meta12, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 13 Then Logging("Meta 13 (xmp) aus Datei: " & _Meta13, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 14 Then Logging("Meta 14 (xmp) aus Datei: " & _Meta14, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 15 Then Logging("Meta 15 (xmp) aus Datei: " & _Meta15, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                ' The counter is raised even when no "met=" was found. A line such
                                ' as "method" still uses up a slot and leaves it holding an empty
                                ' string.
                                zaehler += 1
                            End If
                            ' This block works like the met block but is keyed on "xmp=". It draws
                            ' from the same counter, so met and xmp values are numbered together
                            ' in file order rather than in separate ranges.
                            If strTemp.Contains("xmp") Then
                                Dim xstRegex As System.Text.RegularExpressions.Regex
                                xstRegex = New Regex("xmp=(.*)", RegexOptions.IgnoreCase)
                                Dim m As System.Text.RegularExpressions.Match = xstRegex.Match(strTemp)
                                If zaehler = 1 Then _Meta1 = m.Groups(1).Value
                                If zaehler = 2 Then _Meta2 = m.Groups(1).Value
                                If zaehler = 3 Then _Meta3 = m.Groups(1).Value
                                If zaehler = 4 Then _Meta4 = m.Groups(1).Value
                                If zaehler = 5 Then _Meta5 = m.Groups(1).Value
                                If zaehler = 6 Then _Meta6 = m.Groups(1).Value
                                If zaehler = 7 Then _Meta7 = m.Groups(1).Value
                                If zaehler = 8 Then _Meta8 = m.Groups(1).Value
                                If zaehler = 9 Then _Meta9 = m.Groups(1).Value
                                If zaehler = 10 Then _Meta10 = m.Groups(1).Value
                                If zaehler = 11 Then _Meta11 = m.Groups(1).Value
                                If zaehler = 12 Then _Meta12 = m.Groups(1).Value
                                If zaehler = 13 Then _Meta13 = m.Groups(1).Value
                                If zaehler = 14 Then _Meta14 = m.Groups(1).Value
                                If zaehler = 15 Then _Meta15 = m.Groups(1).Value
                                If zaehler = 1 Then Logging("Meta 1 (xmp) aus Datei: " & _Meta1, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 2 Then Logging("Meta 2 (xmp) aus Datei: " & _Meta2, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 3 Then Logging("Meta 3 (xmp) aus Datei: " & _Meta3, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 4 Then Logging("Meta 4 (xmp) aus Datei: " & _Meta4, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 5 Then Logging("Meta 5 (xmp) aus Datei: " & _Meta5, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 6 Then Logging("Meta 6 (xmp) aus Datei: " & _Meta6, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 7 Then Logging("Meta 7 (xmp) aus Datei: " & _Meta7, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 8 Then Logging("Meta 8 (xmp) aus Datei: " & _Meta8, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 9 Then Logging("Meta 9 (xmp) aus Datei: " & _Meta9, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 10 Then Logging("Meta 10 (xmp) aus Datei: " & _Meta10, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 11 Then Logging("Meta 11 (xmp) aus Datei: " & _Meta11, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 12 Then Logging("Meta 12 (xmp) aus Datei: " & _Meta12, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 13 Then Logging("Meta 13 (xmp) aus Datei: " & _Meta13, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 14 Then Logging("Meta 14 (xmp) aus Datei: " & _Meta14, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 15 Then Logging("Meta 15 (xmp) aus Datei: " & _Meta15, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                ' This is the same shared counter, so a later met line continues
                                ' from the slot after this one.
                                zaehler += 1
                            End If
                        End While

                    ' Here strPattern is used twice: once with "usr=" and "mtx=" removed, to test
                    ' whether a line qualifies, and once unchanged, to extract the values.
                    Case Else
                        Logging("Extraktion vorgegebene Werte aus der Datei." & strPattern, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        'Loop zur Extraktion der Metadaten
                        While xstreader.Peek() <> -1
                            ' The loop reads to the end of the file in the same way as the default
                            ' mode, one line at a time.
                            strTemp = xstreader.ReadLine()
                            Logging("strTemp für Interpretation: " & strTemp, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                            Dim xstRegex As System.Text.RegularExpressions.Regex
                            ' The test pattern is strPattern with every "usr=" and "mtx=" removed,
                            ' built without IgnoreCase, so this check is case-sensitive. A line
                            ' passes only if the reduced pattern matches somewhere in it. The
                            ' Regex object is rebuilt for each line, and an invalid pattern throws
                            ' on the first line read.
                            xstRegex = New Regex(strPattern.Replace("usr=", "").Replace("mtx=", ""))
                            If xstRegex.Match(strTemp).Success = True Then
                                ' The logged text is the reduced test pattern, not the full
                                ' pattern used for extraction below.
                                Logging("Match gefunden: " & strPattern.Replace("usr=", "").Replace("mtx=", ""), LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                ' The values are taken with the full, unchanged pattern and
                                ' IgnoreCase. Any "usr=" or "mtx=" left in the pattern must
                                ' therefore appear in the line for groups to be filled. If this
                                ' second match fails, every group value below is empty, yet a slot
                                ' is still used.
                                xstRegex = New Regex(strPattern, RegexOptions.IgnoreCase)
                                Dim m As System.Text.RegularExpressions.Match = xstRegex.Match(strTemp)
                                ' Group numbers beyond those defined in the pattern, or groups
                                ' that took no part in the match, return an empty value instead of
                                ' throwing. This log line and the joins below therefore always
                                ' list fifteen positions.
                                Logging("Matches found: " & m.Groups(1).Value & ":" & m.Groups(2).Value & ":" & m.Groups(3).Value & ":" & m.Groups(4).Value & ":" & m.Groups(5).Value & ":" & m.Groups(6).Value & ":" & m.Groups(7).Value & ":" & m.Groups(8).Value & ":" & m.Groups(9).Value & ":" & m.Groups(10).Value & ":" & m.Groups(11).Value & ":" & m.Groups(12).Value & ":" & m.Groups(13).Value & ":" & m.Groups(14).Value & ":" & m.Groups(15).Value, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                ' Groups 1 to 15 are joined with no separator into one slot. For
                                ' example, the pattern "(\d+)-(\w+)" on the line "No 42-abc"
                                ' captures "42" and "abc", so _Meta1 becomes "42abc". Groups
                                ' numbered above 15 are never used.
                                If zaehler = 1 Then _Meta1 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 2 Then _Meta2 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 3 Then _Meta3 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 4 Then _Meta4 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 5 Then _Meta5 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 6 Then _Meta6 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 7 Then _Meta7 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 8 Then _Meta8 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 9 Then _Meta9 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 10 Then _Meta10 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 11 Then _Meta11 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 12 Then _Meta12 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 13 Then _Meta13 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 14 Then _Meta14 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                If zaehler = 15 Then _Meta15 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value
                                ' The log for the filled slot comes after all fifteen assignments,
                                ' so it shows the joined value just stored.
                                If zaehler = 1 Then Logging("Meta 1 (xmp) aus Datei: " & _Meta1, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 2 Then Logging("Meta 2 (xmp) aus Datei: " & _Meta2, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 3 Then Logging("Meta 3 (xmp) aus Datei: " & _Meta3, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 4 Then Logging("Meta 4 (xmp) aus Datei: " & _Meta4, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 5 Then Logging("Meta 5 (xmp) aus Datei: " & _Meta5, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 6 Then Logging("Meta 6 (xmp) aus Datei: " & _Meta6, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 7 Then Logging("Meta 7 (xmp) aus Datei: " & _Meta7, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 8 Then Logging("Meta 8 (xmp) aus Datei: " & _Meta8, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 9 Then Logging("Meta 9 (xmp) aus Datei: " & _Meta9, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 10 Then Logging("Meta 10 (xmp) aus Datei: " & _Meta10, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 11 Then Logging("Meta 11 (xmp) aus Datei: " & _Meta11, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 12 Then Logging("Meta 12 (xmp) aus Datei: " & _Meta12, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 13 Then Logging("Meta 13 (xmp) aus Datei: " & _Meta13, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 14 Then Logging("Meta 14 (xmp) aus Datei: " & _Meta14, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                If zaehler = 15 Then Logging("Meta 15 (xmp) aus Datei: " & _Meta15, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
                                ' The counter moves only for lines that passed the reduced-pattern
                                ' test; lines that did not pass leave the slot numbering
                                ' unchanged.
                                zaehler += 1
                            End If
                        End While
                End Select

                ' Close releases the reader's handle on the file before the same file is read
                ' again in one piece.
                xstreader.Close()
                ' The same path is read in full, independently of the line loop, so xstContent
                ' holds the raw file text whichever mode ran. This step is reached only if every
                ' earlier step succeeded.
                xstContent = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName).ToString & ".xst")

                ' The end marker is logged only on success; a failed run shows a warning from the
                ' Catch instead.
                Logging("Interpret XST END: " & ImportfileName, LogLevels.Debug, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If

        Catch ex As Exception
            ' Only the exception message is logged, at warning level, with no stack trace, and the
            ' exception is not passed on to the caller.
            Logging("Error in: " & ex.Message.ToString, LogLevels.Warn, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

End Class
