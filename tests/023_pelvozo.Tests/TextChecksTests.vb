' Tests pelvozo's regex helpers and the EingabeTextUeberpruefungen input checks, each with a
' matching case, a failing case, and an invalid pattern or too small a length limit.
Imports pelvozo

Public Class TextChecksTests

    <Fact>
    Public Sub RegexHelpers_FindPositionsAndGroups()
        Dim text = "Rechnung Nr. 4711 vom 01.02.2024"
        ' Positions are zero-based: "4711" starts at index 13 and ends at 17, which is 13 plus its
        ' 4 characters.
        Assert.Equal(13, regexFunctions.GetStartPositionOfText(text, "\d{4}"))
        Assert.Equal(17, regexFunctions.GetEndPositionOfText(text, "\d{4}"))
        Assert.Equal("4711", regexFunctions.GetMatch(text, "Nr\. (\d+)", 1))
        Assert.Equal("", regexFunctions.GetMatch(text, "Lieferschein"))
        Assert.True(regexFunctions.IsMatch(text, "\d{2}\.\d{2}\.\d{4}"))
    End Sub

    <Fact>
    Public Sub RegexHelpers_InvalidPattern_TakeTheirErrorPaths()
        ' The unparsable pattern "([" gives -1, an error text or False rather than an exception.
        Assert.Equal(-1, regexFunctions.GetStartPositionOfText("abc", "(["))
        Assert.Equal(-1, regexFunctions.GetEndPositionOfText("abc", "(["))
        Assert.StartsWith("Fehler bei der Funkton Regex.GetMatch", regexFunctions.GetMatch("abc", "(["))
        Assert.False(regexFunctions.IsMatch("abc", "(["))
    End Sub

    <Fact>
    Public Sub InputChecks_AllowTheCharacterSetWithinTheLength()
        Assert.True(EingabeTextUeberpruefungen.Text0("AB-123", "^[A-Z]{2}-\d+$"))
        ' The third argument caps the length: "AB-123" has 6 characters, so a cap of 5 fails even
        ' though the pattern matches.
        Assert.False(EingabeTextUeberpruefungen.Text0("AB-123", "^[A-Z]{2}-\d+$", 5))
        Assert.True(EingabeTextUeberpruefungen.Text1("Müller, Straße 5"))
        Assert.True(EingabeTextUeberpruefungen.Text2("Dún Laoghaire"))
        Assert.True(EingabeTextUeberpruefungen.Text3("O'Brien (Haus 2) = A/B"))
        Assert.False(EingabeTextUeberpruefungen.Text3("Rechnung <2024>"))
        Assert.False(EingabeTextUeberpruefungen.Text1("<b>Text"))
        ' "Müller" has 6 characters, which is over the cap of 3.
        Assert.False(EingabeTextUeberpruefungen.Text1("Müller", 3))
    End Sub

End Class
