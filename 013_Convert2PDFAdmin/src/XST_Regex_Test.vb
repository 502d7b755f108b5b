' Lets a user load an .xst text file, try a regular expression against it line by line, and see up
' to fifteen extracted values plus a user name in labels. Loading the form seeds the pattern box
' from Form1.ReadXSTPattern, and the standard-pattern button can replace that text. The load and
' test buttons both run InterpretASCII on the chosen file with the box's text. InterpretASCII
' clears the _Meta fields and XST_NetworkUsername, fills them from the file and copies them into
' the labels. The save button writes the pattern box back to Form1.ReadXSTPattern and closes the
' form.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class XST_Regex_Test
    ''' <summary>
    ''' Fifteen extraction slots that InterpretASCII fills strictly in order: the first qualifying
    ''' line goes to _Meta1, the next to _Meta2, and so on. Qualifying lines past the fifteenth are
    ''' read but stored nowhere. All slots are reset to empty at the start of each run.
    ''' </summary>
    Public _Meta1 As String = ""
    Public _Meta2 As String = ""
    Public _Meta3 As String = ""
    Public _Meta4 As String = ""
    Public _Meta5 As String = ""
    Public _Meta6 As String = ""
    Public _Meta7 As String = ""
    Public _Meta8 As String = ""
    Public _Meta9 As String = ""
    Public _Meta10 As String = ""
    Public _Meta11 As String = ""
    Public _Meta12 As String = ""
    Public _Meta13 As String = ""
    Public _Meta14 As String = ""
    Public _Meta15 As String = ""
    ''' <summary>
    ''' User name taken from the last line that contains the Benutzer-Netzwerkname marker; it is
    ''' reset on each run.
    ''' </summary>
    Public XST_NetworkUsername As String = ""
    ''' <summary>
    ''' Path of the last picked file that exists; btnTest reruns on it. While it is still empty,
    ''' File.Exists fails and the test button does nothing.
    ''' </summary>
    Public xstFile As String = ""

    ''' <summary>
    ''' The dialog result is not checked; the File.Exists test is what keeps a cancelled dialog or a
    ''' missing path away from InterpretASCII. The path is stored before parsing so the test button
    ''' can reuse it with an edited pattern.
    ''' </summary>
    Private Sub btnLoadXml_Click(sender As Object, e As EventArgs) Handles btnLoadXml.Click
        Try
            ofdxml.Filter = "XML-files|*.xst"
            ofdxml.ShowDialog()
            If File.Exists(ofdxml.FileName) Then
                xstFile = ofdxml.FileName
                'only to read, not to write
                InterpretASCII(ofdxml.FileName, txbRegexPattern.Text)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parses the file in one of two modes, chosen by whether the pattern box is empty. The mode
    ''' check reads txbRegexPattern.Text while the regex is built from SearchRegEx; both callers
    ''' pass that same text, so the two agree. Any exception, such as an invalid pattern or an
    ''' unreadable file, is swallowed. The labels are then left at their bare prefixes and txbXml
    ''' holds the lines read so far.
    ''' </summary>
    Public Sub InterpretASCII(ImportfileName As String, SearchRegEx As String)
        Try
            ' Number of the next slot to fill, starting at 1. It advances for every qualifying
            ' line even after 15, so later lines fall through every If below.
            Dim LinecounterContainsItem As Integer

            txbXml.Text = ""

            ' Labels are reset to bare prefixes before parsing so that a run failing midway does
            ' not show the previous file's values. Label numbers do not follow slot order: Label14
            ' shows Meta11, Label18 Meta12, Label17 Meta13, Label16 Meta14 and Label15 Meta15.
            Label1.Text = "Meta01: "
            Label2.Text = "Meta02: "
            Label3.Text = "Meta03: "
            Label4.Text = "Meta04: "
            Label5.Text = "Meta05: "
            Label6.Text = "Meta06: "
            Label7.Text = "Meta07: "
            Label8.Text = "Meta08: "
            Label9.Text = "Meta09: "
            Label10.Text = "Meta10: "
            Label14.Text = "Meta11: "
            Label18.Text = "Meta12: "
            Label17.Text = "Meta13: "
            Label16.Text = "Meta14: "
            Label15.Text = "Meta15: "
            Label13.Text = "Benutzername: "
            _Meta1 = ""
            _Meta2 = ""
            _Meta3 = ""
            _Meta4 = ""
            _Meta5 = ""
            _Meta6 = ""
            _Meta7 = ""
            _Meta8 = ""
            _Meta9 = ""
            _Meta10 = ""
            _Meta11 = ""
            _Meta12 = ""
            _Meta13 = ""
            _Meta14 = ""
            _Meta15 = ""
            XST_NetworkUsername = ""

            Dim instr As String = ""
            Dim sReader As StreamReader = New StreamReader(ImportfileName)

            LinecounterContainsItem = 1

            ' An empty pattern selects built-in extraction based on fixed markers; otherwise each
            ' line matching the user's pattern fills one slot.
            If txbRegexPattern.Text = "" Then
                Do While sReader.Peek <> -1
                    instr = sReader.ReadLine()

                    ' Every raw line is echoed with a literal <br> separator, so txbXml shows the
                    ' whole file as one string whichever lines match.
                    txbXml.Text = txbXml.Text & instr & "<br>"

                    Dim convertedSearchRegEx = New Regex(SearchRegEx.Replace("""", "").Replace("\\", ""))

                    ' A later line with the marker overwrites an earlier name. If the marker is
                    ' present but not followed by :&quot;value&quot;, the failed match yields an
                    ' empty group and the name becomes empty.
                    If instr.Contains("&quot;Benutzer-Netzwerkname&quot;") Then
                        Dim rexgex_user = New Regex("&quot;Benutzer-Netzwerkname&quot;:&quot;(.+?)&quot;,", RegexOptions.IgnoreCase)
                        Dim match_user As Match = rexgex_user.Match(instr)
                        XST_NetworkUsername = match_user.Groups(1).Value
                    End If

                    ' Example: for 12,&quot;Scan-&quot;Z 4711&quot;,x the lazy group stops at the
                    ' first &quot;, and captures Z 4711. The Z is included because the regex's
                    ' literal part ends before it. If the regex fails on a line that passed
                    ' Contains, group 1 is empty but the slot is still used.
                    If instr.Contains("Scan-&quot;Z") Then
                        Dim scanRegex = New Regex("[0-9]*,&quot;Scan-&quot;(.+?)&quot;,", RegexOptions.IgnoreCase)
                        Dim scanMatch As Match = scanRegex.Match(instr)

                        If LinecounterContainsItem = 1 Then
                            _Meta1 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 2 Then
                            _Meta2 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 3 Then
                            _Meta3 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 4 Then
                            _Meta4 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 5 Then
                            _Meta5 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 6 Then
                            _Meta6 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 7 Then
                            _Meta7 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 8 Then
                            _Meta8 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 9 Then
                            _Meta9 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 10 Then
                            _Meta10 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 11 Then
                            _Meta11 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 12 Then
                            _Meta12 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 13 Then
                            _Meta13 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 14 Then
                            _Meta14 = scanMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 15 Then
                            _Meta15 = scanMatch.Groups(1).Value
                        End If

                        ' This counter is shared with the SO branch below, so scan lines and SO
                        ' lines fill slots interleaved in file order. A line that passes both
                        ' tests takes two consecutive slots.
                        LinecounterContainsItem = LinecounterContainsItem + 1
                    End If

                    ' Example: 7,&quot;2-&quot;SO-B21-XST&quot;, yields SO-B21-XST. The regex
                    ' requires ,&quot; before the 2-, which the Contains test does not, so a line
                    ' can pass the test and still put an empty value in its slot.
                    If instr.Contains("2-&quot;SO-B21-XST&quot;") Then
                        Dim soRegex = New Regex("[0-9]*,&quot;2-&quot;(.+?)&quot;,", RegexOptions.IgnoreCase)
                        Dim soMatch As Match = soRegex.Match(instr)

                        If LinecounterContainsItem = 1 Then
                            _Meta1 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 2 Then
                            _Meta2 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 3 Then
                            _Meta3 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 4 Then
                            _Meta4 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 5 Then
                            _Meta5 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 6 Then
                            _Meta6 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 7 Then
                            _Meta7 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 8 Then
                            _Meta8 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 9 Then
                            _Meta9 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 10 Then
                            _Meta10 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 11 Then
                            _Meta11 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 12 Then
                            _Meta12 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 13 Then
                            _Meta13 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 14 Then
                            _Meta14 = soMatch.Groups(1).Value
                        End If
                        If LinecounterContainsItem = 15 Then
                            _Meta15 = soMatch.Groups(1).Value
                        End If

                        LinecounterContainsItem = LinecounterContainsItem + 1
                    End If
                Loop
            Else
                ' User-pattern mode: only lines the pattern finds consume a slot, and each such
                ' line consumes exactly one.
                Do While sReader.Peek <> -1
                    instr = sReader.ReadLine()

                    txbXml.Text = txbXml.Text & instr & "<br>"
                    'in txbXML anzeigen

                    Dim convertedSearchRegEx = New Regex(SearchRegEx.Replace("""", "").Replace("\\", ""))
                    ' The presence test uses the pattern with every double-quote character and
                    ' every pair of backslashes removed, matched case-sensitively. VB strings have
                    ' no escapes, so "\\" here is two backslash characters. The extraction below
                    ' uses the unmodified pattern with IgnoreCase. The two regexes can disagree;
                    ' for example, a line that matches only when case is ignored is skipped here.
                    Dim hasMeta As Match = convertedSearchRegEx.Match(instr)
                    If hasMeta.Success Then

                        Dim patternRegex = New Regex(SearchRegEx, RegexOptions.IgnoreCase)
                        Dim patternMatch As Match = patternRegex.Match(instr)

                        If LinecounterContainsItem = 1 Then
                            ' Groups 1 to 15 are joined without separators into one slot. Group
                            ' numbers the pattern does not define give empty values from the
                            ' indexer, so a one-group pattern stores just that group. With the
                            ' standard pattern's fourteen groups capturing A through N, the slot
                            ' holds ABCDEFGHIJKLMN. If the full pattern fails to match, every
                            ' group is empty and the slot becomes empty.
                            _Meta1 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 2 Then
                            _Meta2 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 3 Then
                            _Meta3 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 4 Then
                            _Meta4 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 5 Then
                            _Meta5 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 6 Then
                            _Meta6 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 7 Then
                            _Meta7 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 8 Then
                            _Meta8 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 9 Then
                            _Meta9 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 10 Then
                            _Meta10 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 11 Then
                            _Meta11 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 12 Then
                            _Meta12 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 13 Then
                            _Meta13 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 14 Then
                            _Meta14 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If
                        If LinecounterContainsItem = 15 Then
                            _Meta15 = patternMatch.Groups(1).Value & patternMatch.Groups(2).Value & patternMatch.Groups(3).Value & patternMatch.Groups(4).Value & patternMatch.Groups(5).Value & patternMatch.Groups(6).Value & patternMatch.Groups(7).Value & patternMatch.Groups(8).Value & patternMatch.Groups(9).Value & patternMatch.Groups(10).Value & patternMatch.Groups(11).Value & patternMatch.Groups(12).Value & patternMatch.Groups(13).Value & patternMatch.Groups(14).Value & patternMatch.Groups(15).Value
                        End If

                        ' Advances once per matching line, not once per group.
                        LinecounterContainsItem = LinecounterContainsItem + 1

                    End If
                Loop
            End If
            ' Closed only after the last line; the labels below are written only once the whole
            ' file has been read.
            sReader.Close()

            ' Slots that were never filled show just their prefix.
            Label1.Text = "Meta01: " + _Meta1
            Label2.Text = "Meta02: " + _Meta2
            Label3.Text = "Meta03: " + _Meta3
            Label4.Text = "Meta04: " + _Meta4
            Label5.Text = "Meta05: " + _Meta5
            Label6.Text = "Meta06: " + _Meta6
            Label7.Text = "Meta07: " + _Meta7
            Label8.Text = "Meta08: " + _Meta8
            Label9.Text = "Meta09: " + _Meta9
            Label10.Text = "Meta10: " + _Meta10
            Label14.Text = "Meta11: " + _Meta11
            Label18.Text = "Meta12: " + _Meta12
            Label17.Text = "Meta13: " + _Meta13
            Label16.Text = "Meta14: " + _Meta14
            Label15.Text = "Meta15: " + _Meta15

            ' Stays empty in user-pattern mode, because only the built-in mode looks for the user
            ' name.
            Label13.Text = "Benutzername: " + XST_NetworkUsername

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Passes the current pattern box text, tested or not, to Form1.ReadXSTPattern and closes the
    ''' form. Closing the form any other way leaves Form1's pattern unchanged.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Form1.ReadXSTPattern = txbRegexPattern.Text
        Me.Close()
    End Sub

    ''' <summary>
    ''' Anchored pattern for lines that start with digits followed by ,&amp;quot;-Beleg-&amp;quot;,
    ''' and hold fourteen Scan-&amp;quot;Z fields. Each group captures the text after "Z " up to the
    ''' next &amp;quot;,. Because this pattern has groups, one such line fills one slot with all
    ''' fourteen values concatenated.
    ''' </summary>
    Private Sub btnStandardxstPattern_Click(sender As Object, e As EventArgs) Handles btnStandardxstPattern.Click
        Try
            txbRegexPattern.Text = "^[0-9]*,&quot;-Beleg-&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*,&quot;Scan-&quot;Z (.+?)&quot;,.*$"
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' If reading Form1.ReadXSTPattern throws, a shorter fallback pattern with one capture group
    ''' goes into the box instead.
    ''' </summary>
    Private Sub XST_Regex_Test_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            txbRegexPattern.Text = Form1.ReadXSTPattern
        Catch ex As Exception
            txbRegexPattern.Text = "^[0-9]*,&quot;2-&quot;,.*,&quot;Scan-&quot;(.+?)&quot;,.*,&quot;Z"
        End Try
    End Sub

    ''' <summary>
    ''' Re-parses the remembered file with the box's current text, so a pattern can be edited and
    ''' retried without reopening the dialog.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Try
            If File.Exists(xstFile) Then
                InterpretASCII(xstFile, txbRegexPattern.Text)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
