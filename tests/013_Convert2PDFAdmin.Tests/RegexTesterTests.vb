' The regex testers of the admin program (job: test a pattern on a sample file, then keep it for the folder).
' They are forms: the tests need a display (Xvfb, DISPLAY set).
Imports Convert2PDF_Admin

Public Class RegexTesterTests
    Implements IDisposable

    ''' <summary>
    ''' Holds the sample files this test created, which Dispose deletes after the test.
    ''' </summary>
    Private ReadOnly made As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In made
            File.Delete(f)
        Next
    End Sub

    Private Function Sample(text As String, ext As String) As String
        Dim p = Path.Combine(Path.GetTempPath(), "c2pdf013_" & Guid.NewGuid().ToString("N") & ext)
        made.Add(p)
        ' UTF8Encoding(False) writes no byte order mark, so the file starts with the text itself.
        File.WriteAllText(p, text, New Text.UTF8Encoding(False))
        Return p
    End Function

    <Fact>
    Public Sub StringTesterShowsTheGroupsOfTheFirstMatch()
        Dim file = Sample("Rechnung Nr. 4711 vom 12.03.2024 an Muster AG", ".txt")
        Using f As New STRING_Regex_Test()
            ' The pattern's three groups go to _Meta1, _Meta2 and _Meta3 in order. Label1 shows
            ' "Meta 1:" followed by the first value.
            f.InterpretASCII(file, "Nr\. (\d+) vom ([\d.]+) an (\w+)")
            Assert.Equal("4711", f._Meta1)
            Assert.Equal("12.03.2024", f._Meta2)
            Assert.Equal("Muster", f._Meta3)
            Assert.Equal("Meta 1:4711", f.Label1.Text)
            Assert.Contains("Rechnung", f.txbXml.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StringTesterLeavesTheValuesEmptyWithoutMatch()
        Dim file = Sample("nothing to find here", ".txt")
        Using f As New STRING_Regex_Test()
            ' The value is preset, so the test can show that a non-match clears it.
            f._Meta1 = "old"
            f.InterpretASCII(file, "Nr\. (\d+)")
            Assert.Equal("", f._Meta1)
            Assert.Equal("Meta 1:", f.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StringTesterTakesTheGroupsFromThePatternThatMatched()
        Dim file = Sample("Rechnung Nr. 4711 vom 12.03.2024", ".txt")
        Using f As New STRING_Regex_Test()
            ' The pattern starts with a bracketed marker. The result must still be 4711, taken
            ' from the part of the pattern that matched.
            f.InterpretASCII(file, "\[txt_Enter_RegExp_Query_Here\]Nr\. (\d+)")
            Assert.Equal("4711", f._Meta1)
            Assert.Equal("Meta 1:4711", f.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub XmlTesterTakesOneValuePerMatchingLine()
        Dim file = Sample("<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<doc>" & vbLf & "<kunde>10023</kunde>" & vbLf & "<name>Meier</name>" & vbLf & "<kunde>10024</kunde>" & vbLf & "</doc>", ".xml")
        Using f As New XML_Regex_Test()
            ' The XML tester gives one value per matching line: 10023, then 10024. The <name> line
            ' is skipped, and the missing third value stays "".
            f.InterpretASCII(file, "<kunde>(\d+)</kunde>")
            Assert.Equal("10023", f._Meta1)
            Assert.Equal("10024", f._Meta2)
            Assert.Equal("", f._Meta3)
        End Using
    End Sub

    <Fact>
    Public Sub XstTesterReadsTheScanFieldsAndTheUserWithoutAPattern()
        ' The lines use &quot; entities. With an empty pattern, the tester must find the network
        ' user and the "Scan-" fields itself.
        Dim file = Sample("1,&quot;Benutzer-Netzwerkname&quot;:&quot;mmuster&quot;," & vbLf &
                          "7,&quot;Scan-&quot;Z Rechnung&quot;,x" & vbLf & "8,&quot;Scan-&quot;Z 4711&quot;,x", ".xst")
        Using f As New XST_Regex_Test()
            f.txbRegexPattern.Text = ""
            f.InterpretASCII(file, "")
            Assert.Equal("mmuster", f.XST_NetworkUsername)
            Assert.Equal("Z Rechnung", f._Meta1)
            Assert.Equal("Z 4711", f._Meta2)
            Assert.Equal("Meta02: Z 4711", f.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub XstAndPanelPlusTestersJoinTheGroupsOfEachMatchingLine()
        ' Only the first and third lines match. The groups of each line are joined, so "100" and
        ' "A7" give "100A7". The non-matching line uses up no value slot.
        Dim file = Sample("Kunde: 100 / Beleg: A7" & vbLf & "leer" & vbLf & "Kunde: 200 / Beleg: B8", ".xst")
        Dim pattern = "Kunde: (\d+) / Beleg: (\w+)"
        Using f As New XST_Regex_Test()
            f.txbRegexPattern.Text = pattern
            f.InterpretASCII(file, pattern)
            Assert.Equal("100A7", f._Meta1)
            Assert.Equal("200B8", f._Meta2)
            Assert.Equal("", f._Meta3)
        End Using
        Using f As New PanelPlus_Regex_Test()
            f.InterpretASCII(file, pattern)
            Assert.Equal("100A7", f._Meta1)
            Assert.Equal("200B8", f._Meta2)
            ' The label text has two spaces after "Value:".
            Assert.Equal("Value:  200B8", f.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPatternLeavesTheValuesEmpty()
        Dim file = Sample("Kunde: 100", ".txt")
        Using f As New XST_Regex_Test()
            f._Meta1 = "old"
            ' The unbalanced parenthesis makes an invalid pattern. The testers must clear their
            ' values and not throw.
            f.txbRegexPattern.Text = "Kunde: (\d+"
            f.InterpretASCII(file, "Kunde: (\d+")
            Assert.Equal("", f._Meta1)
        End Using
        Using f As New PanelPlus_Regex_Test()
            f._Meta1 = "old"
            f.InterpretASCII(file, "Kunde: (\d+")
            Assert.Equal("", f._Meta1)
            Assert.Equal("Value:  ", f.Label1.Text)
        End Using
    End Sub

End Class
