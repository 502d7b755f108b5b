Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

' Fixed page splitting of a queued PDF (FixedPageSplittingPDFSub), with the pointer files the
' temp-folder job (ProcessPdfJob) hands it: TempPath\pdf\name.xml holds the original's path.
Public Class SplittingTests

    Private Shared Function NewTemp() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(d, "pdf"))
        Return d & Path.DirectorySeparatorChar
    End Function

    Friend Shared Sub WritePdf(file As String, pages As Integer)
        Using doc As New PdfDocument()
            For i = 1 To pages
                doc.AddPage()
            Next
            doc.Save(file)
        End Using
    End Sub

    Private Shared Function PageCount(file As String) As Integer
        Using doc = PdfReader.Open(file, PdfDocumentOpenMode.Import)
            Return doc.PageCount
        End Using
    End Function

    <Fact>
    Public Sub A_three_page_pdf_is_split_into_parts_of_two_pages()
        Dim temp = NewTemp()
        WritePdf(temp & "scan.pdf", 3)
        File.WriteAllText(temp & "pdf/scan.xml", "/in/box/scan.pdf")
        Dim svc As New Service1() With {.TempPath = temp, .FixedPageSplittingValue = 2}

        svc.FixedPageSplittingPDFSub("scan.pdf")

        Assert.Equal(2, PageCount(temp & "scan_p0001.pdf"))
        Assert.Equal(1, PageCount(temp & "scan_p0002.pdf"))
        Assert.False(File.Exists(temp & "scan_p0003.pdf"))
        Assert.Equal("/in/box/scan_p0001.pdf", File.ReadAllText(temp & "pdf/scan_p0001.xml").Replace("\", "/"))
    End Sub

    <Fact>
    Public Sub A_one_page_pdf_is_not_split()
        Dim temp = NewTemp()
        WritePdf(temp & "single.pdf", 1)
        File.WriteAllText(temp & "pdf/single.xml", "/in/box/single.pdf")
        Dim svc As New Service1() With {.TempPath = temp, .FixedPageSplittingValue = 1}

        svc.FixedPageSplittingPDFSub("single.pdf")

        Assert.False(File.Exists(temp & "single_p0001.pdf"))
    End Sub
End Class
