' Conversion of office/text inputs to PDF (ConvertInputFormatSaut): a feature of the enterprise
' licence or the master server; the input formats come from fileFilterOCR of Config.ini.
' Also the PDF/A copy of a queued PDF (ConvertToPdfA) and a PDF turned into a multipage TIFF.
Public Class ConversionTests

    Private Shared Function NewService(folder As String, master As Boolean) As Service1
        ' The INI file goes into the watched folder itself. fileFilterOCR allows pdf, rtf and txt,
        ' and the master parameter decides IsMasterServer.
        File.WriteAllText(folder & "Config.ini", "[IPA_Server]" & vbCrLf & "RootFolderToWatch=" & folder & vbCrLf &
                          "subfolders=False" & vbCrLf & "fileFilterOCR=pdf;rtf;txt" & vbCrLf &
                          "IsMasterServer=" & master.ToString() & vbCrLf & "IsSlaveServer=False" & vbCrLf & "sleeptime=50" & vbCrLf &
                          "IgnorePDFfinishedFlag=False" & vbCrLf & "WaitForFilesInUseTime=1" & vbCrLf)
        Dim svc As New Service1()
        ' ConfigLoadStartIni reads Config.ini from the folder it is given.
        svc.ConfigLoadStartIni(folder)
        Return svc
    End Function

    Private Shared Function NewFolder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        ' The trailing separator lets callers append file names directly.
        Return d & Path.DirectorySeparatorChar
    End Function

    <Fact>
    Public Sub An_rtf_file_becomes_a_pdf_on_the_master_server()
        Dim folder = NewFolder()
        Dim svc = NewService(folder, True)
        File.WriteAllText(folder & "letter.rtf", "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Dear customer,\par invoice 4711 attached.}")

        ' A successful conversion writes letter.pdf next to the source and removes letter.rtf.
        ' PdfPig then reads the text back from page 1.
        svc.ConvertInputFormatSaut(folder & "letter.rtf")

        Using pdf = UglyToad.PdfPig.PdfDocument.Open(folder & "letter.pdf")
            Dim text = pdf.GetPage(1).Text
            Assert.Contains("Dear customer,", text)
            Assert.Contains("invoice 4711 attached.", text)
        End Using
        Assert.False(File.Exists(folder & "letter.rtf"))
    End Sub

    <Fact>
    Public Sub A_broken_rtf_file_stays_where_it_is()
        Dim folder = NewFolder()
        Dim svc = NewService(folder, True)
        File.WriteAllText(folder & "broken.rtf", "not rtf at all")

        ' Unreadable input leaves the source file in place and writes no PDF.
        svc.ConvertInputFormatSaut(folder & "broken.rtf")

        Assert.True(File.Exists(folder & "broken.rtf"))
        Assert.False(File.Exists(folder & "broken.pdf"))
    End Sub

    <Fact>
    Public Sub Without_enterprise_licence_or_master_role_nothing_is_converted()
        Dim folder = NewFolder()
        Dim svc = NewService(folder, False)
        File.WriteAllText(folder & "note.txt", "plain text")

        ' With the master role off, the txt file stays as it is and no PDF is written.
        svc.ConvertInputFormatSaut(folder & "note.txt")

        Assert.False(File.Exists(folder & "note.pdf"))
        Assert.True(File.Exists(folder & "note.txt"))
    End Sub

    <Fact>
    Public Sub A_pdfa_standard_that_matches_no_case_keeps_the_converted_file()
        Dim folder = NewFolder()
        SplittingTests.WritePdf(folder & "doc.pdf", 1)
        ' doc_converted.pdf starts with two pages, so any overwrite would change its bytes.
        SplittingTests.WritePdf(folder & "doc_converted.pdf", 2)
        Dim good = File.ReadAllBytes(folder & "doc_converted.pdf")
        Dim svc As New Service1() With {.TempPath = folder, .PDF_A_Standard = "PDF_A_4"}

        ' ConvertToPdfA is non-public and is invoked by reflection. PDF_A_4 matches none of its
        ' cases, so the earlier converted file must survive unchanged.
        GetType(Service1).GetMethod("ConvertToPdfA", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(svc, {folder & "doc.pdf"})

        Assert.Equal(good, File.ReadAllBytes(folder & "doc_converted.pdf"))
    End Sub

    <Fact>
    Public Sub A_pdf_of_three_pages_becomes_a_tiff_of_three_pages()
        Dim folder = NewFolder()
        Directory.CreateDirectory(folder & "in")
        Dim temp = NewFolder()
        SplittingTests.WritePdf(folder & "in/scan.pdf", 3)
        Dim svc As New Service1() With {.TempPath = temp, .DPIConvert2TIF = 100}

        ' The TIFF is written next to the source with the same base name, and the source PDF is
        ' removed.
        svc.ConvertUPFRONTToTiff_v8(folder & "in/scan.pdf", "scan.pdf")

        Assert.False(File.Exists(folder & "in/scan.pdf"))
        Using tif = System.Drawing.Image.FromFile(folder & "in/scan.tif")
            Assert.Equal(3, tif.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page))
        End Using
    End Sub
End Class
