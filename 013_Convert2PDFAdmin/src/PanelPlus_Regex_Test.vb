' Lets a user pick any file, runs the regular expression typed in txbRegexPattern over it line by
' line, and shows up to fifteen captured values in labels. The load button's handler gets a path
' from ofdxml and passes it, with the pattern text, to InterpretASCII. InterpretASCII first resets
' the labels and the public _Meta fields, then echoes the file into txbXml. It fills one field per
' matching line in file order and copies the fields into the labels at the end. Both methods
' swallow every exception, so a failure leaves whatever partial state was already written.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class PanelPlus_Regex_Test
    ''' <summary>
    ''' Each _MetaN field holds the result for the Nth line whose pattern check succeeded. The
    ''' result is groups 1 to 15 of that line's match, joined with no separator. The fields are
    ''' public, so they stay readable on the form instance after parsing.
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
    ''' Asks for a file and parses it with the current pattern. Nothing is reported to the user when
    ''' the file is missing or parsing fails.
    ''' </summary>
    Private Sub btnLoadXml_Click(sender As Object, e As EventArgs) Handles btnLoadXml.Click
        Try

            ' Any file type is accepted; InterpretASCII reads whatever is chosen as text lines.
            ofdxml.Filter = "Alle Dateien (*.*)|*.*"
            Do While True
                ' The dialog's return value is ignored. The only test is whether FileName names an
                ' existing file.
                ofdxml.ShowDialog()
                Dim fileExists As Boolean
                fileExists = File.Exists(ofdxml.FileName)
                If fileExists = True Then
                    Exit Do
                End If
                ' The loop body runs at most once. An existing file leaves the loop and is parsed.
                ' Any other outcome leaves the Try block and skips InterpretASCII.
                Exit Try
            Loop

            InterpretASCII(ofdxml.FileName, txbRegexPattern.Text)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Parses ImportfileName line by line with SearchRegEx and fills _Meta1 to _Meta15 and their
    ''' labels. The fields are cleared before reading, so results from an earlier file never survive
    ''' into a new run.
    ''' </summary>
    Sub InterpretASCII(ImportfileName As String, SearchRegEx As String)
        Try
            ' Xml holen
            txbXml.Text = ""
            ' Only Label1 to Label10 and Label13 to Label17 are used. These fifteen labels pair
            ' with the fifteen _Meta fields.
            Label1.Text = "Value:  "
            Label2.Text = "Value:  "
            Label3.Text = "Value:  "
            Label4.Text = "Value:  "
            Label5.Text = "Value:  "
            Label6.Text = "Value:  "
            Label7.Text = "Value:  "
            Label8.Text = "Value:  "
            Label9.Text = "Value:  "
            Label10.Text = "Value:  "
            Label13.Text = "Value:  "
            Label14.Text = "Value:  "
            Label15.Text = "Value:  "
            Label16.Text = "Value:  "
            Label17.Text = "Value:  "
            ' Clearing here matters because a field is only assigned when its match number is
            ' reached. With fewer than fifteen matching lines, the remaining fields and labels
            ' stay empty.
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

            Dim strFromFile As [String] = ""
            ' StreamReader's default UTF-8 reading with byte order mark detection decides how
            ' characters such as umlauts arrive in each line.
            Dim filereader As StreamReader = New StreamReader(ImportfileName)
            ' Counts matching lines starting at 1. It selects which _Meta field receives the
            ' current line's result.
            Dim matchNumber = 1

            ' Peek returns -1 at end of stream, so every line is read, including a last line that
            ' has no line break.
            Do While filereader.Peek <> -1
                strFromFile = filereader.ReadLine()


                ' The whole file is echoed into txbXml, not just the matching lines, with CRLF
                ' after each line.
                txbXml.Text = txbXml.Text + strFromFile + vbCrLf
                ' The pattern is rebuilt for every line. A pattern that is not valid regex throws
                ' on the first line, after that line is already echoed, and the Catch then leaves
                ' every label at its reset text. This first test uses the pattern with lowercase ö
                ' and ü removed and is case-sensitive. It only decides whether the line counts as
                ' a match.
                Dim mReg As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(SearchRegEx.Replace("ö", "").Replace("ü", ""))
                Dim match = mReg.Match(strFromFile)
                If match.Success Then
                    ' The values come from a second match using the unmodified pattern with
                    ' IgnoreCase. If only the stripped pattern matches, every group is empty, yet
                    ' the line still uses up a match number. Example: for pattern "Name: (ö\w+)"
                    ' and line "Name: Max", the stripped "Name: (\w+)" matches, the original
                    ' fails, and _Meta1 becomes "".
                    Dim mRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(SearchRegEx, RegexOptions.IgnoreCase)
                    Dim matchResult = mRegex.Match(strFromFile)
                    ' Group numbers above the pattern's group count return an empty Value rather
                    ' than failing, so a pattern with two groups yields group1 + group2. Example:
                    ' "(\d+)-(\d+)" on "12-34" gives "1234". A pattern with no groups yields "",
                    ' because group 0 is never included.
                    If matchNumber = 1 Then
                        _Meta1 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 2 Then
                        _Meta2 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 3 Then
                        _Meta3 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 4 Then
                        _Meta4 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 5 Then
                        _Meta5 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 6 Then
                        _Meta6 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 7 Then
                        _Meta7 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 8 Then
                        _Meta8 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 9 Then
                        _Meta9 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 10 Then
                        _Meta10 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 11 Then
                        _Meta11 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 12 Then
                        _Meta12 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 13 Then
                        _Meta13 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    If matchNumber = 14 Then
                        _Meta14 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If
                    ' Only the first fifteen matching lines are kept. Later matches still advance
                    ' matchNumber but assign nothing.
                    If matchNumber = 15 Then
                        _Meta15 = (matchResult.Groups(1).Value + matchResult.Groups(2).Value + matchResult.Groups(3).Value +
                        matchResult.Groups(4).Value + matchResult.Groups(5).Value + matchResult.Groups(6).Value + matchResult.Groups(7).Value +
                        matchResult.Groups(8).Value + matchResult.Groups(9).Value + matchResult.Groups(10).Value + matchResult.Groups(11).Value +
                        matchResult.Groups(12).Value + matchResult.Groups(13).Value + matchResult.Groups(14).Value + matchResult.Groups(15).Value)
                    End If

                    matchNumber = matchNumber + 1
                End If
            Loop

            ' The reader is closed only on the normal path. An exception inside the loop jumps
            ' straight to the Catch.
            filereader.Close()

            ' Labels are written once, after the whole file is read. A failure during reading
            ' therefore leaves them at "Value:  ", even when some fields were already set.
            Label1.Text = "Value:  " + _Meta1
            Label2.Text = "Value:  " + _Meta2
            Label3.Text = "Value:  " + _Meta3
            Label4.Text = "Value:  " + _Meta4
            Label5.Text = "Value:  " + _Meta5
            Label6.Text = "Value:  " + _Meta6
            Label7.Text = "Value:  " + _Meta7
            Label8.Text = "Value:  " + _Meta8
            Label9.Text = "Value:  " + _Meta9
            Label10.Text = "Value:  " + _Meta10
            ' Here the numbering shifts: _Meta11 to _Meta15 go to Label13 to Label17.
            Label13.Text = "Value:  " + _Meta11
            Label14.Text = "Value:  " + _Meta12
            Label15.Text = "Value:  " + _Meta13
            Label16.Text = "Value:  " + _Meta14
            Label17.Text = "Value:  " + _Meta15
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Closes the form without writing anything. The _Meta values remain only as public fields on
    ''' this instance.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click


        Me.Close()
    End Sub


End Class
