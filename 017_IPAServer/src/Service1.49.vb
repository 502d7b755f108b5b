' Decrypts service strings, prints PDFs through GdPicture, runs regex tests and extractions, and
' merges two PDFs by copying pages into a new document. Every method catches its own exceptions
' and reports them through Logging instead of rethrowing. On failure, the functions return their
' initial value: an empty string or False. PrintPDF and MergePdfsAndProcess read shared service
' settings such as PrintCopies, PrintDuplex, PDF_A_Standard and dsDigitalSign, so those must be
' loaded before either is called.
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports GdPicture14

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Returns the ASCII plaintext of a Base64 input. Returns an empty string when the input is not
    ''' valid Base64, the key does not match or the padding is bad.
    ''' </summary>
    Public Function AES_Decrypt(input As String, pass As String) As String
        Dim AES As New System.Security.Cryptography.RijndaelManaged
        Dim Hash_AES As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim decrypted As String = ""
        Try
            ' The key is 32 bytes, built from the 16-byte MD5 digest of the ASCII password. The
            ' second copy starts at index 15, so it overwrites byte 15 and leaves byte 31 at its
            ' initial value.
            Dim hash(31) As Byte
            Dim temp As Byte() = Hash_AES.ComputeHash(System.Text.ASCIIEncoding.ASCII.GetBytes(pass))
            Array.Copy(temp, 0, hash, 0, 16)
            Array.Copy(temp, 0, hash, 15, 16)
            AES.Key = hash
            ' ECB mode needs no IV, so none is set. Padding stays at the RijndaelManaged default.
            AES.Mode = System.Security.Cryptography.CipherMode.ECB
            Dim DESDecrypter As System.Security.Cryptography.ICryptoTransform = AES.CreateDecryptor
            Dim Buffer As Byte() = System.Convert.FromBase64String(input)
            decrypted = System.Text.ASCIIEncoding.ASCII.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
        Catch ex As Exception
            Logging(AES_Decrypt_1 & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return decrypted
    End Function

    ''' <summary>
    ''' Sends one PDF to a named printer. Copies, page range, colour and duplex come from service
    ''' settings. The CopyMeta values only feed the copy-count template.
    ''' </summary>
    Public Sub PrintPDF(ByVal fileToPrint As String, ByVal printerToPrintOn As String, Optional CopyMeta1 As String = "", Optional CopyMeta2 As String = "", Optional CopyMeta3 As String = "", Optional CopyMeta4 As String = "", Optional CopyMeta5 As String = "")
        Try
            Logging(PrintPDF_1 & fileToPrint & PrintPDF_2 & printerToPrintOn, Severity.INFO_, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim pdf As New GdPicturePDF()
            pdf.LoadFromFile(fileToPrint, True)

            pdf.PrintSetAutoRotation(True)

            ' The copy-count template is expanded with CopyMeta1 to CopyMeta5 in the variable
            ' slots after fourteen empty ones. If the expanded text is not a number, CShort
            ' throws. The outer Catch then logs the error and nothing is printed.
            pdf.PrintSetCopies(CShort(ExchangeVariables(PrintCopies,
                                  "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                  CopyMeta1,
                                  CopyMeta2,
                                  CopyMeta3,
                                  CopyMeta4,
                                  CopyMeta5,
                                  "", "", "", "", "", "", "", "", "", "",
                                  "", "", "", "", "", "", "", "", "", "",
                                  "", "", "", "", "", "", "", "", "", "",
                                  "", "", "", "", "", "", "", "", "", "",
                                  "", "", "")))

            Dim PagesCount As Single = pdf.GetPageCount

            ' Page numbers are 1-based. For a 5-page file, PrintAllPages gives pages 1 to 5.
            ' Otherwise the configured PrintFromPage and PrintToPage are used unchecked.
            If PrintAllPages Then
                pdf.PrintSetFromToPage(1, CInt(PagesCount))
            Else
                pdf.PrintSetFromToPage(CInt(PrintFromPage), CInt(PrintToPage))
            End If

            If PrintColor Then
                pdf.PrintSetColorMode(GdPicture14.PrinterColorMode.PrinterColorModeColor)
            Else
                pdf.PrintSetColorMode(GdPicture14.PrinterColorMode.PrinterColorModeMonochrome)
            End If
            ' Duplex is only set for documents with more than one page. A single-page file keeps
            ' the printer's own duplex setting.
            If PagesCount > 1 Then
                If PrintDuplex Then
                    If PrintDuplexOrientation = PrintPDF_3 Then
                        ''Orizzontale
                        pdf.PrintSetDuplexMode(Duplex.Horizontal)
                    Else
                        ''Vertical
                        pdf.PrintSetDuplexMode(Duplex.Vertical)
                    End If
                Else
                    pdf.PrintSetDuplexMode(Duplex.Simplex)
                End If
            End If
            Logging(PrintPDF_4 & pdf.PrintGetOrientation, Severity.INFO_, System.Reflection.MethodBase.GetCurrentMethod().Name)


            ''PrintAutorotate

            Logging(PrintPDF_5 & PrintAutorotate, Severity.INFO_, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Auto-rotation was switched on earlier, so it is only turned off here. A failure here
            ' is logged on its own and printing still goes ahead.
            Try
                If Not PrintAutorotate Then pdf.PrintSetAutoRotation(False)
            Catch ex As Exception
                Logging(PrintPDF_6 & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try

            ' The printer must be selected before PrintFit starts the job. The document is closed
            ' only after PrintFit has run.
            pdf.PrintSetActivePrinter(printerToPrintOn)
            pdf.PrintFit()
            pdf.CloseDocument()
            Logging(PrintPDF_7 & fileToPrint, Severity.INFO_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging(PrintPDF_8 & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an Object holding a String: the whole first match, or one group of it, or an empty
    ''' string. For "ID=42" with pattern "ID=(?&lt;n&gt;\d+)", groups "" gives "ID=42" and groups
    ''' "n" gives "42".
    ''' </summary>
    Public Function TextExtraction(ByVal str As String, pattern As String, Optional groups As String = "", Optional _WriteStrToLog As Boolean = True)

        Dim res As String = ""

        Try

            ' A Nothing or empty input returns an empty string before anything is logged.
            If String.IsNullOrEmpty(str) Then Return res

            If _WriteStrToLog Then Logging(IfStringContains_2 & str, Severity.DBG_, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Logging(TextExtraction_1 & pattern & TextExtraction_2 & groups, Severity.DBG_, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Dim p = Regex.Match(str, pattern)

            If groups = "" Then
                If p.Success Then
                    res = p.Value
                End If
            Else
                If p.Success Then
                    ' The group is looked up by name. Numbered groups are named by their number,
                    ' so "1" selects the first capture. An unknown name yields an empty string.
                    res = p.Groups(groups).Value
                End If
            End If

            Logging(TextExtraction_3 & res, Severity.DBG_, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception
            Logging(TextExtraction_4 & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Returns a Boolean through the function name. It stays False if the pattern is invalid or str
    ''' is Nothing, because Regex.Match then throws and the Catch leaves the value unchanged.
    ''' </summary>
    Public Function RegexMatch(ByVal str As String, pattern As String, Optional _WriteStrToLog As Boolean = True)

        RegexMatch = False

        Try

            If _WriteStrToLog Then Logging(IfStringContains_2 & str, Severity.DBG_, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Logging(RegexMatch_1 & pattern, Severity.DBG_, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Dim p = Regex.Match(str, pattern)

            If p.Success Then
                RegexMatch = True
            End If

            Logging(RegexMatch_2 & RegexMatch, Severity.DBG_, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception
            Logging(SearchALL_3 & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' Writes all pages of pdf1 followed by all pages of pdf2 into a new document, saved over pdf1.
    ''' pdf2 is left unchanged.
    ''' </summary>
    Private Sub AppendPdfPages(pdf1 As String, pdf2 As String)
        Try
            Logging("enter for AttachPDF : " & pdf2 & " to " & pdf1, Severity.INF_, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim Pdf1Document As New GdPicture14.GdPicturePDF
            Dim Pdf2Document As New GdPicture14.GdPicturePDF
            Dim DestinationPdf As New GdPicture14.GdPicturePDF
            Pdf1Document.LoadFromFile(pdf1, True)
            Pdf2Document.LoadFromFile(pdf2, True)
            DestinationPdf.NewPDF()
            Dim pdf1Count As Integer = Pdf1Document.GetPageCount
            Dim pdf2Count As Integer = Pdf2Document.GetPageCount
            Dim maxVal As Integer = System.Math.Max(pdf1Count, pdf2Count)
            Dim i As Integer = 1
            ' ClonePage appends, so the loop order sets the output order. Page indexes run from 1
            ' to the page count.
            While i <= pdf1Count
                DestinationPdf.ClonePage(Pdf1Document, i)
                i = i + 1
            End While
            Dim j As Integer = 1
            While j <= pdf2Count
                DestinationPdf.ClonePage(Pdf2Document, j)
                j = j + 1
            End While
            ' The source documents are closed only after the save, so the cloned pages are still
            ' readable while the new file is written.
            DestinationPdf.SaveToFile(pdf1)
            Pdf1Document.CloseDocument()
            Pdf2Document.CloseDocument()
        Catch ex As Exception
            Logging("Function AttachPDF : " & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Merges pdf1 then pdf2 into a new file, runs the optional post-processing on that file, and
    ''' then removes pdf1 and its metafile.
    ''' </summary>
    Private Sub MergePdfsAndProcess(pdf1 As String, pdf2 As String)
        Try
            Logging("enter for AttachPDF_AgendaDigitale : " & pdf2 & " to " & pdf1, Severity.INF_, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim Pdf1Document As New GdPicture14.GdPicturePDF
            Dim Pdf2Document As New GdPicture14.GdPicturePDF
            Dim DestinationPdf As New GdPicture14.GdPicturePDF
            Pdf1Document.LoadFromFile(pdf1, True)
            Pdf2Document.LoadFromFile(pdf2, True)
            DestinationPdf.NewPDF()
            Dim pdf1Count As Integer = Pdf1Document.GetPageCount
            Dim pdf2Count As Integer = Pdf2Document.GetPageCount
            Dim maxVal As Integer = System.Math.Max(pdf1Count, pdf2Count)
            Dim i As Integer = 1
            While i <= pdf1Count
                DestinationPdf.ClonePage(Pdf1Document, i)
                i = i + 1
            End While
            Dim j As Integer = 1
            While j <= pdf2Count
                DestinationPdf.ClonePage(Pdf2Document, j)
                j = j + 1
            End While

            ' The new name keeps the folder and extension. For example, C:\out\doc.pdf becomes
            ' C:\out\doc.plusattachments.pdf.
            Dim NewFileName As String = System.IO.Path.GetDirectoryName(pdf1) & "\" & System.IO.Path.GetFileNameWithoutExtension(pdf1) & ".plusattachments" & System.IO.Path.GetExtension(pdf1)

            DestinationPdf.SaveToFile(NewFileName)
            Pdf1Document.CloseDocument()
            Pdf2Document.CloseDocument()

            ' Both flags are always evaluated because And does not short-circuit. The embedded
            ' metafile is looked up under FilepathToStoreBack with the base name of
            ' FilenameToStoreBack.
            If AttachMetadataFileToPDF And CreateMetafile Then
                EmbedFileIntoPdf(NewFileName, FilepathToStoreBack & "\" & System.IO.Path.GetFileNameWithoutExtension(FilenameToStoreBack) & MetafileExtension)
            End If

            ' The steps run in a fixed order: embed the metafile, convert to PDF/A (skipped when
            ' the setting is empty or "nessuno"), then sign last, so that the signed file is the
            ' final form.
            If PDF_A_Standard <> "" And PDF_A_Standard <> "nessuno" Then
                ConvertToPdfA(NewFileName)
            End If

            If dsDigitalSign And OutputFormat = "pdf" Then
                If System.IO.File.Exists(NewFileName) Then
                    SignPdfFile(NewFileName)
                End If
            End If

            ' pdf1 is deleted only after every step above has run. An exception earlier jumps to
            ' the Catch and leaves pdf1 in place next to any partial output.
            System.IO.File.Delete(pdf1)

            ' The metafile is found by swapping pdf1's extension for MetafileExtension. For
            ' example, doc.pdf becomes doc plus that extension in the same folder.
            If System.IO.File.Exists(System.IO.Path.ChangeExtension(pdf1, MetafileExtension)) Then
                System.IO.File.Delete(System.IO.Path.ChangeExtension(pdf1, MetafileExtension))
            End If

        Catch ex As Exception
            Logging("Function AttachPDF_AgendaDigitale : " & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Same page copy as AppendPdfPages with the order reversed. The pages of pdf2 come first, then
    ''' those of pdf1, and the result is saved over pdf1.
    ''' </summary>
    Private Sub PrependPdfPages(pdf1 As String, pdf2 As String)
        Try
            Dim Pdf1Document As New GdPicture14.GdPicturePDF
            Dim Pdf2Document As New GdPicture14.GdPicturePDF
            Dim DestinationPdf As New GdPicture14.GdPicturePDF
            Pdf1Document.LoadFromFile(pdf1, True)
            Pdf2Document.LoadFromFile(pdf2, True)
            DestinationPdf.NewPDF()
            Dim pdf1Count As Integer = Pdf1Document.GetPageCount
            Dim pdf2Count As Integer = Pdf2Document.GetPageCount
            Dim maxVal As Integer = System.Math.Max(pdf1Count, pdf2Count)
            Dim i As Integer = 1
            While i <= pdf2Count
                DestinationPdf.ClonePage(Pdf2Document, i)
                i = i + 1
            End While
            Dim j As Integer = 1
            While j <= pdf1Count
                DestinationPdf.ClonePage(Pdf1Document, j)
                j = j + 1
            End While
            DestinationPdf.SaveToFile(pdf1)
            Pdf1Document.CloseDocument()
            Pdf2Document.CloseDocument()
        Catch ex As Exception
            Logging("Function AttachPDF_AtBeginning : " & ex.Message, Severity.ERR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
End Class
