Public Class ZzDebug3
    <Fact>
    Public Sub Dbg3()
        Dim temp = "/tmp/ipa017st/"
        Directory.CreateDirectory(temp)
        Using doc As New PdfSharp.Pdf.PdfDocument()
            doc.AddPage()
            doc.Save(temp & "doc.pdf")
        End Using
        Using p As New GdPicture14.GdPicturePDF()
            Console.WriteLine("LOAD " & p.LoadFromFile(temp & "doc.pdf", True).ToString())
            Console.WriteLine("SEL " & p.SelectPage(1).ToString())
            Console.WriteLine("DRAW " & p.DrawBarcodeQrCode("4711", GdPicture14.BarcodeQREncodingMode.BarcodeQREncodingModeNumeric, GdPicture14.BarcodeQRErrorCorrectionLevel.BarcodeQRErrorCorrectionLevelH, Nothing, 4, 20, 20, System.Drawing.Color.Black).ToString() & " " & p.GetStat().ToString())
            Console.WriteLine("SAVE " & p.SaveToFile(temp & "doc.pdf").ToString())
        End Using
    End Sub
End Class
