' Checks that DocumentTextReader returns the text of a PDF, a plain-text e-mail and a Word
' document, and that it reports Success False for a legacy .doc, a .tif, a missing PDF and a .docx
' that is not a zip archive. The constructor touches Umgebung first, so every path setting already
' points into the run's scratch folder when a reader runs. The PDF comes from MinimalPdf, which
' writes the whole file by hand with correct byte offsets. The .docx is built with the Open XML
' SDK.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing

Public Class TextExtraktionTests
    Public Sub New()
        ' Init does nothing itself; calling a module member makes the module's Sub New run before
        ' the test body.
        Umgebung.Init()
    End Sub

    ''' <summary>A one-page PDF whose content stream shows the given text (offsets computed).</summary>
    Private Shared Function MinimalPdf(pfad As String, text As String) As String
        ' Text operators: begin text, font F1 at 12 points, move to (72,720), show the string, end
        ' text. The text goes in unescaped, so it must not contain parentheses or backslashes.
        Dim inhalt As String = "BT /F1 12 Tf 72 720 Td (" & text & ") Tj ET"
        ' Objects are numbered from 1 in array order (catalog 1, pages 2, page 3, contents 4, font
        ' 5), and the "n 0 R" references depend on that order.
        Dim objekte As String() = {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
            "<< /Length " & inhalt.Length & " >>" & vbLf & "stream" & vbLf & inhalt & vbLf & "endstream",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        ' Each character is written as one ASCII byte, so StringBuilder lengths equal byte
        ' offsets; the text passed in must be ASCII for this to hold.
        Dim sb As New System.Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i As Integer = 0 To objekte.Length - 1
            ' The offset is taken before the object is appended, so it points at "n 0 obj". The
            ' header "%PDF-1.4" plus LF is 9 characters, so object 1 starts at 9.
            offsets.Add(sb.Length)
            sb.Append((i + 1).ToString() & " 0 obj" & vbLf & objekte(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref As Integer = sb.Length
        ' The subsection starts at object 0 with Size entries. Every entry is exactly 20 bytes: 10
        ' digits, space, 5 digits, space, type letter, space, LF.
        sb.Append("xref" & vbLf & "0 " & (objekte.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
        For Each o In offsets
            ' Offsets are zero-padded to ten digits, so 9 becomes 0000000009.
            sb.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        ' Size is 6, the five objects plus free entry 0. startxref gives the byte position of the
        ' "xref" keyword recorded above.
        sb.Append("trailer" & vbLf & "<< /Size " & (objekte.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
        File.WriteAllText(pfad, sb.ToString(), System.Text.Encoding.ASCII)
        Return pfad
    End Function

    <Fact>
    Public Sub Pdf_EMail_und_Word_liefern_ihren_Text()
        Dim leser As New DocumentTextReader()

        Dim pdf = MinimalPdf(Path.Combine(Umgebung.Wurzel, "brief.pdf"), "Aktenzeichen 482913/24 Mahnung")
        Dim pdfErgebnis = leser.ReadText(pdf)
        Assert.True(pdfErgebnis.Success, pdfErgebnis.ErrorMessage)
        ' Only a substring is checked, because the extractor may add spacing around the shown
        ' string.
        Assert.Contains("482913/24", pdfErgebnis.ExtractedText)

        ' Header lines are separated by CRLF, and an empty line separates them from the body, as
        ' the mail format requires.
        Dim eml = Umgebung.Datei("mail.eml",
            "From: Anna Berger <anna@example.org>" & vbCrLf & "To: kanzlei@example.org" & vbCrLf &
            "Subject: Termin in Sachen 482913/24" & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf & vbCrLf &
            "Bitte bestaetigen Sie den Termin am Montag." & vbCrLf)
        Dim emlErgebnis = leser.ReadText(eml)
        Assert.True(emlErgebnis.Success, emlErgebnis.ErrorMessage)
        Assert.Contains("Termin in Sachen 482913/24", emlErgebnis.ExtractedText)
        Assert.Contains("Bitte bestaetigen Sie den Termin", emlErgebnis.ExtractedText)
        ' The sender address appears only in the From header, so header fields must be part of the
        ' extracted text, not only the body.
        Assert.Contains("anna@example.org", emlErgebnis.ExtractedText)

        Dim docx = Path.Combine(Umgebung.Wurzel, "schreiben.docx")
        ' The Using block disposes the package, which writes the file before ReadText opens it.
        Using doc = WordprocessingDocument.Create(docx, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            doc.AddMainDocumentPart().Document = New Document(New Body(
                New Paragraph(New Run(New Text("Sehr geehrte Damen und Herren,"))),
                New Paragraph(New Run(New Text("Klage vom 3. Mai")))))
        End Using
        Dim docxErgebnis = leser.ReadText(docx)
        Assert.True(docxErgebnis.Success, docxErgebnis.ErrorMessage)
        ' Exact comparison: paragraphs are joined by Environment.NewLine, with no trailing
        ' newline.
        Assert.Equal("Sehr geehrte Damen und Herren," & Environment.NewLine & "Klage vom 3. Mai", docxErgebnis.ExtractedText)
    End Sub

    <Fact>
    Public Sub Nicht_lesbare_Dateien_werden_als_Fehler_gemeldet()
        Dim leser As New DocumentTextReader()

        ' The content is not a real Word file; what is expected is the specific legacy-format
        ' message, not just a failure.
        Dim altesWord = leser.ReadText(Umgebung.Datei("alt.doc", "binary"))
        Assert.False(altesWord.Success)
        Assert.Equal(GL.errormsgtext_legacy_not_implemented, altesWord.ErrorMessage)

        ' Each remaining case (unsupported extension, missing file, non-zip .docx) must come back
        ' as a failed result, not as an exception.
        Assert.False(leser.ReadText(Umgebung.Datei("notiz.tif", "x")).Success)
        Assert.False(leser.ReadText(Path.Combine(Umgebung.Wurzel, "fehlt.pdf")).Success)
        Assert.False(leser.ReadText(Umgebung.Datei("kaputt.docx", "kein zip")).Success)
    End Sub
End Class
