' Lets a user try a regular expression against an XML file line by line and see what it would
' extract, then hand the pattern back to Form1. Picking a file or pressing the test button runs
' InterpretASCII. That method picks a text encoding from the file's XML declaration through
' getEncodeFromXML, shows the whole file in txbXml, and fills up to fifteen result slots from the
' lines the pattern matches. The slots are the public _Meta fields; each run clears and refills
' them, then appends them to their labels. Saving copies the pattern into txbReadASCIIRegEx on
' Form1 and closes this form. The load and test paths swallow every exception, so a bad pattern or
' unreadable file leaves the display partly updated with no message.
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Xml

Public Class XML_Regex_Test
    ''' <summary>
    ''' Fifteen result slots, filled in the order that matching lines occur in the file: the first
    ''' matching line goes to _Meta1, the second to _Meta2, and so on. InterpretASCII resets all of
    ''' them to empty at the start of each run, so they only ever hold the last run's results.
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
    ''' Asks for an XML file and runs the current pattern against it. The dialog's result is not
    ''' checked; the run happens whenever the dialog's FileName names an existing file.
    ''' </summary>
    Private Sub btnLoadXml_Click(sender As Object, e As EventArgs) Handles btnLoadXml.Click
        Try
            ' The text before the bar is what the dialog shows; only the part after the bar,
            ' *.xml, filters the files.
            ofdxml.Filter = "Xml Files |*.xml"
            ofdxml.ShowDialog()
            ' This guard keeps InterpretASCII from being called with a path that does not exist.
            ' Any exception from the dialog or the run is caught and dropped here.
            If File.Exists(ofdxml.FileName) Then
                InterpretASCII(ofdxml.FileName, txbRegexPattern.Text)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads ImportfileName one line at a time, echoes every line into txbXml and runs SearchRegEx
    ''' against each one. The Nth line that matches, for N from 1 to 15, fills _MetaN with the
    ''' concatenated values of capture groups 1 to 15. After the whole file has been read, each slot
    ''' is appended to its label. If anything throws, such as an invalid pattern, the rest of the
    ''' method is skipped silently, so labels keep their bare "Meta N:" text or the results found so
    ''' far are not shown.
    ''' </summary>
    Sub InterpretASCII(ImportfileName As String, SearchRegEx As String)
        Try
            ' The display and the slots are reset first, so results from an earlier file or
            ' pattern never mix with this run's results.
            txbXml.Text = ""
            Label1.Text = "Meta 1:"
            Label2.Text = "Meta 2:"
            Label3.Text = "Meta 3:"
            Label4.Text = "Meta 4:"
            Label5.Text = "Meta 5:"
            Label6.Text = "Meta 6:"
            Label7.Text = "Meta 7:"
            Label8.Text = "Meta 8:"
            Label9.Text = "Meta 9:"
            Label10.Text = "Meta 10:"
            ' The labels for slots 11 to 15 are Label13 to Label17, not Label11 to Label15. Keep
            ' this mapping in step with the one after the loop.
            Label13.Text = "Meta 11:"
            Label14.Text = "Meta 12:"
            Label15.Text = "Meta 13:"
            Label16.Text = "Meta 14:"
            Label17.Text = "Meta 15:"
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
            Dim Line As String = ""
            ' A missing declaration, a declaration without an encoding, or a read failure all give
            ' Nothing, which falls back to UTF-8.
            Dim encode As String = getEncodeFromXML(ImportfileName)
            If IsNothing(encode) Then
                encode = "utf-8"
            End If
            Dim oReader As StreamReader
            ' Only a declared "utf-8", in any letter case, selects UTF8. Any other declared name,
            ' for example "ISO-8859-1", selects Encoding.Default rather than the encoding that was
            ' named.
            If encode.ToLower = "utf-8" Then
                oReader = New StreamReader(ImportfileName, System.Text.Encoding.UTF8)
            Else
                oReader = New StreamReader(ImportfileName, System.Text.Encoding.Default)
            End If
            ' Counts matching lines, not all lines. It selects which slot the next match fills and
            ' starts at 1 so the first match lands in _Meta1.
            Dim ZähleHochFaktura = 1
            ' Peek returns -1 at end of stream, so the loop ends after the last line, including a
            ' final line without a line break.
            Do While oReader.Peek() <> -1
                Line = oReader.ReadLine
                ' Every line is shown, whether or not it matches, so txbXml ends up holding the
                ' whole file in its decoded form.
                txbXml.Text = txbXml.Text & Line & Environment.NewLine
                ' The match test uses the pattern with every literal two-character sequence \\ and
                ' every pair of single quotes removed, and it is case-sensitive. For example, a
                ' pattern <Nr>(\d+)\\ is tested here as <Nr>(\d+).
                Dim rgx As Regex = New Regex(SearchRegEx _
                                         .Replace("\\", "") _
                                         .Replace("''", ""))
                ' Lines that fail the test leave the counter unchanged, so non-matching lines
                ' never use up a slot.
                If rgx.Match(Line).Success = True Then
                    ' Extraction uses the unmodified pattern, ignoring case, which can differ from
                    ' the test above. If this second match fails, every group value is empty and
                    ' the slot is set to empty, but the counter still moves on.
                    Dim _Regex As Regex = New Regex(SearchRegEx, RegexOptions.IgnoreCase)
                    Dim TmpMatch As Match = _Regex.Match(Line)
                    If ZähleHochFaktura = 1 Then
                        _Meta1 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    ' Each block below repeats the same concatenation for the next slot; only the
                    ' counter value and the target field change.
                    If ZähleHochFaktura = 2 Then
                        _Meta2 = TmpMatch.Groups.Item(1).Value _
                         & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 3 Then
                        _Meta3 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 4 Then
                        _Meta4 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 5 Then
                        _Meta5 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 6 Then
                        _Meta6 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 7 Then
                        _Meta7 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 8 Then
                        _Meta8 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 9 Then
                        _Meta9 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 10 Then
                        _Meta10 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 11 Then
                        _Meta11 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 12 Then
                        _Meta12 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 13 Then
                        _Meta13 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    If ZähleHochFaktura = 14 Then
                        _Meta14 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    ' This is the last slot. From the sixteenth matching line on, the counter
                    ' keeps rising but no block applies, so those matches are shown in txbXml and
                    ' otherwise ignored.
                    If ZähleHochFaktura = 15 Then
                        _Meta15 = TmpMatch.Groups.Item(1).Value _
                        & TmpMatch.Groups.Item(2).Value _
                        & TmpMatch.Groups.Item(3).Value _
                        & TmpMatch.Groups.Item(4).Value _
                        & TmpMatch.Groups.Item(5).Value _
                        & TmpMatch.Groups.Item(6).Value _
                        & TmpMatch.Groups.Item(7).Value _
                        & TmpMatch.Groups.Item(8).Value _
                        & TmpMatch.Groups.Item(9).Value _
                        & TmpMatch.Groups.Item(10).Value _
                        & TmpMatch.Groups.Item(11).Value _
                        & TmpMatch.Groups.Item(12).Value _
                        & TmpMatch.Groups.Item(13).Value _
                        & TmpMatch.Groups.Item(14).Value _
                        & TmpMatch.Groups.Item(15).Value
                    End If
                    ' The counter is only incremented inside the matched branch, which keeps slot
                    ' numbers equal to the position of the match among matching lines.
                    ZähleHochFaktura += 1
                End If
            Loop
            ' The reader is closed before the results are shown, after the whole file has been
            ' read.
            oReader.Close()
            ' The slot text is appended after the "Meta N:" prefix set at the start, for example
            ' "Meta 1:1234".
            Label1.Text &= _Meta1
            Label2.Text &= _Meta2
            Label3.Text &= _Meta3
            Label4.Text &= _Meta4
            Label5.Text &= _Meta5
            Label6.Text &= _Meta6
            Label7.Text &= _Meta7
            Label8.Text &= _Meta8
            Label9.Text &= _Meta9
            Label10.Text &= _Meta10
            ' Same offset as in the reset: _Meta11 to _Meta15 are shown in Label13 to Label17.
            Label13.Text &= _Meta11
            Label14.Text &= _Meta12
            Label15.Text &= _Meta13
            Label16.Text &= _Meta14
            Label17.Text &= _Meta15
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reruns the current pattern on the file chosen last, without opening the dialog again, so the
    ''' user can edit the pattern and compare results. If the file no longer exists, nothing happens
    ''' and the old results stay on screen.
    ''' </summary>
    Private Sub btnTestAgain_Click(sender As Object, e As EventArgs) Handles btnTestAgain.Click

        Try
            If File.Exists(ofdxml.FileName) Then
                InterpretASCII(ofdxml.FileName, txbRegexPattern.Text)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the pattern text exactly as typed, including any \\ or '' sequences, into
    ''' txbReadASCIIRegEx on Form1. The form then closes. This handler has no Try, so an exception
    ''' here is not swallowed.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Form1.txbReadASCIIRegEx.Text = txbRegexPattern.Text
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the encoding named in the file's XML declaration, such as "UTF-8" for &lt;?xml
    ''' version="1.0" encoding="UTF-8"?&gt;. Returns Nothing if the first node is not a declaration,
    ''' if the declaration has no encoding attribute, or if reading throws.
    ''' </summary>
    Private Function getEncodeFromXML(xmlPath As String) As String
        Try
            Dim reader As New XmlTextReader(xmlPath)
            ' With no resolver, the reader does not fetch external resources such as a referenced
            ' DTD while reading.
            reader.XmlResolver = Nothing
            ' Only the first node is read, because an XML declaration can only appear at the very
            ' start of the document.
            reader.Read()
            If reader.NodeType = XmlNodeType.XmlDeclaration Then
                ' Walks the declaration's pseudo-attributes (version, encoding, standalone) and
                ' returns as soon as it reaches the one named exactly "encoding".
                While reader.MoveToNextAttribute
                    If reader.Name = "encoding" Then
                        Return reader.Value
                    End If
                End While
            End If
        Catch ex As Exception

        End Try
        ' Reached when no encoding was found or an exception was caught; InterpretASCII treats
        ' this as UTF-8.
        Return Nothing
    End Function
End Class
