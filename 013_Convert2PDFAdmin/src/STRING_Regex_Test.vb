' Lets the user pick a text file, runs the regex pattern typed in txbRegexPattern against its
' contents, and shows capture groups 1 to 15 in labels. The load button opens the file dialog, and
' Test Again reruns the same file with the current pattern. Both go through InterpretASCII, which
' fills the fifteen _Meta fields and then the labels. Save copies the pattern into Form1's
' txbReadStringRegEx and closes this form.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class STRING_Regex_Test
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

    Private Sub btnLoadXml_Click(sender As Object, e As EventArgs) Handles btnLoadXml.Click
        Try
            ofdxml.Filter = "Text Files|*.txt;*.xml;*.xsl;*.svg;*.htm;*.html;*.xhtml;*.asp;*.aspx;*.php|All files|*.*"
            ' The loop body runs at most once: an existing file leaves the loop, and anything
            ' else, such as a cancelled dialog, leaves the sub.
            Do
                ofdxml.ShowDialog()
                If IO.File.Exists(ofdxml.FileName) = True Then Exit Do
                Exit Sub
            Loop
            InterpretASCII(ofdxml.FileName, txbRegexPattern.Text)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Labels and _Meta fields are reset before any work, so a run that fails or finds no match
    ''' shows empty values rather than the previous file's.
    ''' </summary>
    Sub InterpretASCII(ImportfileName As String, SearchRegEx As String)
        Try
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
            ' Meta 11 to 15 are shown on Label13 to Label17.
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

            Dim StreamReader As IO.StreamReader
            StreamReader = New IO.StreamReader(ImportfileName)
            ' The display copy comes from a StreamReader, which decodes as UTF-8 unless a byte
            ' order mark says otherwise. The matched copy below is read with Encoding.Default, so
            ' non-ASCII text may decode differently in the two.
            txbXml.Text = StreamReader.ReadToEnd.ToString
            StreamReader.Close()
            Dim contents As String = System.IO.File.ReadAllText(ImportfileName, System.Text.Encoding.Default)
            ' String.Replace removes these texts literally, backslashes included. For example,
            ' "\[txt_Enter_RegExp_Query_Here\]Title: (\w+)" becomes "Title: (\w+)". An invalid
            ' pattern throws here and ends up in the message box.
            Dim myRegex As Regex = New Regex(SearchRegEx.Replace("\[txt_Enter_RegExp_Query_Here\]", "").Replace("¸", ""))
            Dim match As Match = myRegex.Match(contents)
            If match.Success Then
                Dim SearchString As Regex = myRegex
                Dim matchData As Match = SearchString.Match(contents)
                ' Only the first match is used. A group number the pattern does not define yields
                ' an empty Value, not an error, so a pattern with two groups leaves _Meta3 to
                ' _Meta15 as "".
                _Meta1 = matchData.Groups.Item(1).Value
                _Meta2 = matchData.Groups.Item(2).Value
                _Meta3 = matchData.Groups.Item(3).Value
                _Meta4 = matchData.Groups.Item(4).Value
                _Meta5 = matchData.Groups.Item(5).Value
                _Meta6 = matchData.Groups.Item(6).Value
                _Meta7 = matchData.Groups.Item(7).Value
                _Meta8 = matchData.Groups.Item(8).Value
                _Meta9 = matchData.Groups.Item(9).Value
                _Meta10 = matchData.Groups.Item(10).Value
                _Meta11 = matchData.Groups.Item(11).Value
                _Meta12 = matchData.Groups.Item(12).Value
                _Meta13 = matchData.Groups.Item(13).Value
                _Meta14 = matchData.Groups.Item(14).Value
                _Meta15 = matchData.Groups.Item(15).Value
            End If
            Label1.Text = "Meta 1:" + _Meta1
            Label2.Text = "Meta 2:" + _Meta2
            Label3.Text = "Meta 3:" + _Meta3
            Label4.Text = "Meta 4:" + _Meta4
            Label5.Text = "Meta 5:" + _Meta5
            Label6.Text = "Meta 6:" + _Meta6
            Label7.Text = "Meta 7:" + _Meta7
            Label8.Text = "Meta 8:" + _Meta8
            Label9.Text = "Meta 9:" + _Meta9
            Label10.Text = "Meta 10:" + _Meta10
            Label13.Text = "Meta 11:" + _Meta11
            Label14.Text = "Meta 12:" + _Meta12
            Label15.Text = "Meta 13:" + _Meta13
            Label16.Text = "Meta 14:" + _Meta14
            Label17.Text = "Meta 15:" + _Meta15

        Catch ex As Exception
            ' The message is prefixed with the sub's name, so the box shows where the error arose.
            MsgBox("Sub InterpretASCII" & ":" & ex.Message)
        End Try
    End Sub

    Private Sub btnTestAgain_Click(sender As Object, e As EventArgs) Handles btnTestAgain.Click
        Try
            ' Nothing happens until a file has been chosen and while it still exists.
            If File.Exists(ofdxml.FileName) Then InterpretASCII(ofdxml.FileName, txbRegexPattern.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' The pattern is passed back through Form1's default instance.
        Form1.txbReadStringRegEx.Text = txbRegexPattern.Text
        Me.Close()
    End Sub
End Class
