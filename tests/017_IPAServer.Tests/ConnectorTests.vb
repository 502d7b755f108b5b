Imports System.Net
Imports PdfSharp.Pdf

' The cloud outputs of the temp-folder job (ProcessPdfJob → HandToCloudOutputs → UploadFile) against the
' local FTP server of tests/021_garnodex.Tests/servers/setup.sh (127.0.0.1:21, garnodex / garnodex_test).
Public Class ConnectorTests

    Private Shared Function FtpGet(path As String) As Byte()
        Using c As New WebClient() With {.Credentials = New NetworkCredential("garnodex", "garnodex_test")}
            Return c.DownloadData("ftp://127.0.0.1/" & path)
        End Using
    End Function

    Private Shared Function UploadedBy(overwrite As Boolean, Optional server As String = "127.0.0.1") As String
        Dim temp = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(temp)
        Using doc As New PdfDocument()
            doc.AddPage()
            doc.Save(temp & "q1.pdf")
        End Using
        Dim folder = "ipa017_" & Guid.NewGuid().ToString("N")
        Dim svc As New Service1() With {.TempPath = temp, .SourceFileWhenProcessStarts = "/in/box/Rechnung.pdf", .Org_Filename = "Rechnung.pdf", .ocrActive = False,
            .ftp_enabled = True, .ftp_ServerAddress = server, .ftp_username = "garnodex", .ftp_UserEncrypted = "garnodex_test",
            .ftp_foldername = folder, .ftp_filename = "<TheFilename>_<barcode1>", .BC1Value = "4711", .ftp_OverwriteIfExists = overwrite}
        Dim expected = File.ReadAllBytes(temp & "q1.pdf")

        svc.ProcessPdfJob("q1.pdf")

        Assert.Equal(expected, FtpGet(folder & "/Rechnung_4711.pdf"))
        Return folder
    End Function

    <Fact>
    Public Sub A_finished_pdf_is_uploaded_to_the_configured_ftp_folder_under_its_name()
        UploadedBy(overwrite:=False)
    End Sub

    ' With "overwrite" a file not yet on the server keeps its name (SFTP FileExists reports "0" for a missing file).
    <Fact>
    Public Sub With_overwrite_a_new_file_keeps_its_name_on_the_server()
        UploadedBy(overwrite:=True)
    End Sub

    ' An address with its scheme goes over FTPS (the mounted-drive branch); the local vsftpd has a self-signed certificate.
    <Fact>
    Public Sub A_finished_pdf_is_uploaded_over_ftps()
        ServicePointManager.ServerCertificateValidationCallback = Function(sender, cert, chain, errors) True
        Try
            UploadedBy(overwrite:=False, server:="ftp://127.0.0.1/")
        Finally
            ServicePointManager.ServerCertificateValidationCallback = Nothing
        End Try
    End Sub
End Class
