' Tests the fixed-count and text-zone splitters on files queued in a temp folder, each with the
' pointer file its splitter reads: pdf\name.xml for fixed PDF splitting, name.tmp for TIFF
' splitting and task\name.txt for text splitting. Helpers build blank PDFs and count pages or
' frames. The broken-file tests check that a source that fails to load stays in place with its
' pointer, even when DeleteSource is set.
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

' Fixed page splitting of a queued PDF (FixedPageSplittingPDFSub), with the pointer files the
' temp-folder job (ProcessPdfJob) hands it: TempPath\pdf\name.xml holds the original's path.
Public Class SplittingTests

    Private Shared Function NewTemp() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        ' The pdf subfolder is created up front because the fixed PDF splitter reads its pointer
        ' file there. The trailing separator lets the tests build paths by plain concatenation.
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
        ' Import mode is enough to read the page count.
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

        ' Three pages at two per part give two parts: scan_p0001 with pages 1–2 and scan_p0002
        ' with page 3. No third part may appear.
        Assert.Equal(2, PageCount(temp & "scan_p0001.pdf"))
        Assert.Equal(1, PageCount(temp & "scan_p0002.pdf"))
        Assert.False(File.Exists(temp & "scan_p0003.pdf"))
        ' Backslashes are turned into slashes, so the check holds whichever path separator the
        ' splitter writes.
        Assert.Equal("/in/box/scan_p0001.pdf", File.ReadAllText(temp & "pdf/scan_p0001.xml").Replace("\", "/"))
    End Sub

    <Fact>
    Public Sub A_one_page_pdf_is_not_split()
        Dim temp = NewTemp()
        WritePdf(temp & "single.pdf", 1)
        File.WriteAllText(temp & "pdf/single.xml", "/in/box/single.pdf")
        Dim svc As New Service1() With {.TempPath = temp, .FixedPageSplittingValue = 1}

        svc.FixedPageSplittingPDFSub("single.pdf")

        ' A one-page PDF with a split value of 1 is expected to stay whole, so no _p0001 part is
        ' written.
        Assert.False(File.Exists(temp & "single_p0001.pdf"))
    End Sub

    <Fact>
    Public Sub A_pdf_that_cannot_be_loaded_is_not_deleted()
        Dim temp = NewTemp()
        File.WriteAllText(temp & "broken.pdf", "not a pdf")
        File.WriteAllText(temp & "pdf/broken.xml", "/in/box/broken.pdf")
        Dim svc As New Service1() With {.TempPath = temp, .FixedPageSplittingValue = 2, .DeleteSource = True}

        svc.FixedPageSplittingPDFSub("broken.pdf")

        Assert.True(File.Exists(temp & "broken.pdf"))
        Assert.True(File.Exists(temp & "pdf/broken.xml"))
    End Sub

    Private Shared Function FrameCount(tif As String) As Integer
        Using img = System.Drawing.Image.FromFile(tif)
            Return img.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
        End Using
    End Function

    <Fact>
    Public Sub A_three_page_tiff_is_split_into_two_parts_with_their_pointer_files()
        Dim temp = NewTemp()
        BlankPageTests.ScannedTiff(temp & "scan.tif", "page 1", "page 2", "page 3")
        File.WriteAllText(temp & "scan.tmp", "/in/box/scan.tif")
        Dim svc As New Service1() With {.TempPath = temp, .FixedPageSplittingValue = 2}

        ' Three frames at two per part give scan_c_0001 and scan_c_0002. Each part has a .tmp file
        ' that points into the original folder under the part's own name.
        svc.FixedPageSplittingSub("scan.tif")

        Assert.True(FrameCount(temp & "scan_c_0002.tif") > 0)
        Assert.Equal("/in/box/scan_c_0001.tif", File.ReadAllText(temp & "scan_c_0001.tmp").Replace("\", "/"))
        Assert.Equal("/in/box/scan_c_0002.tif", File.ReadAllText(temp & "scan_c_0002.tmp").Replace("\", "/"))
    End Sub

    <Fact>
    Public Sub A_tiff_that_cannot_be_loaded_is_not_deleted()
        Dim temp = NewTemp()
        File.WriteAllText(temp & "broken.tif", "not a tiff")
        Dim svc As New Service1() With {.TempPath = temp, .FixedPageSplittingValue = 2, .DeleteSource = True}

        svc.FixedPageSplittingSub("broken.tif")

        Assert.True(File.Exists(temp & "broken.tif"))
    End Sub

    ' Zone 2 splits on any text, zone 1 only on "NEVER": zone 1 is checked after zone 2.
    <Fact>
    Public Sub A_pdf_that_cannot_be_loaded_is_not_deleted_by_the_text_splitting()
        Dim temp = NewTemp()
        Directory.CreateDirectory(temp & "task")
        File.WriteAllText(temp & "broken.pdf", "not a pdf")
        File.WriteAllText(temp & "task/broken.txt", "/in/box/broken.pdf")
        Dim svc As New Service1() With {.TempPath = temp, .DeleteSource = True}

        svc.TextPageSplittingPDFSub("broken.pdf")

        Assert.True(File.Exists(temp & "broken.pdf"))
        Assert.True(File.Exists(temp & "task/broken.txt"))
    End Sub

    <Fact>
    Public Sub A_pdf_is_split_where_an_earlier_zone_matches_and_a_later_one_does_not()
        Dim temp = NewTemp()
        Directory.CreateDirectory(temp & "task")
        WritePdf(temp & "doc.pdf", 2)
        File.WriteAllText(temp & "task/doc.txt", "/in/box/doc.pdf")
        Dim svc As New Service1() With {.TempPath = temp,
            .Zone2IsJobSplitter = True, .ZE2IsJobSplitterValue = ".*", .Zone1IsJobSplitter = True, .ZE1IsJobSplitterValue = "NEVER"}

        svc.TextPageSplittingPDFSub("doc.pdf")

        ' Zone 2 matches every page and zone 1 matches none. The test expects two one-page parts,
        ' numbered from 0002.
        Assert.Equal(1, PageCount(temp & "doc_skip0002.pdf"))
        Assert.Equal(1, PageCount(temp & "doc_skip0003.pdf"))
    End Sub
End Class
