' Runs OCR over PDF files with the GdPicture14 library and extracts their text, each method
' reporting through an OperationalResult(Of String) with success and error flags plus messages.
' OcrImagePDF walks the pages one at a time and OCRs only those without text, while
' OcrImagePDF_Multithread hands a page range to the library's multi-page OCR and writes the result
' through a temporary file. The GetFileText overloads and GetFileTextBackground1Thread first copy
' or convert the input into a temporary PDF, OCR that copy in place through
' OcrImagePDF_Multithread, then read its text with gd_routines.GetAllTextinPdfFile. Two of them
' also read one rectangular zone of a chosen page through ReadZone, working out the zone in inches
' from the page size.
Imports System.IO
Imports GdPicture14
Imports pelvozo.logging

Partial Public Class OCR_routines


    ''' <summary>
    ''' Writes the OCR result to FileToProcess &amp; ".t" next to the input, then either replaces
    ''' the input with it (DeleteOrgFile True) or copies it to OutputFilename, or to
    ''' "&lt;name&gt;.output&lt;ext&gt;" in the input's folder when OutputFilename is empty; Success
    ''' is set only when HasError stayed False through the whole run.
    ''' </summary>
    Public Shared Function OcrImagePDF(ByVal FileToProcess As String, ByVal OcrDictFolder As String, Optional ByVal OcrLanguage As String = "eng", Optional ByVal OcrWhitelist As String = "",
                                             Optional ByVal OcrDpi As Single = 300, Optional ByVal DeleteOrgFile As Boolean = True, Optional ByVal OutputFilename As String = "") As OperationalResult(Of String)

        Dim olsm As New OperationalResult(Of String)
        Dim fname As String = ""

        Try


            If Not File.Exists(FileToProcess) Then
                olsm.HasError = True
                olsm.ResultMessage = "Datei nicht gefunden"


            End If

            Dim gdpdf As New GdPicturePDF

            Dim status As GdPictureStatus = gdpdf.LoadFromFile(FileToProcess, False)
            If status = GdPictureStatus.OK Then

                Dim intpages As Integer = gdpdf.GetPageCount

                For pag = 1 To intpages
                    gdpdf.SelectPage(pag)


                    ' Only pages whose extracted text is empty are OCR'd, so a three-page file
                    ' with text only on page 2 gets OcrPage calls for pages 1 and 3.
                    If gdpdf.GetPageText = "" Then
                        status = gdpdf.OcrPage(OcrLanguage, OcrDictFolder, OcrWhitelist, OcrDpi)
                        If status <> GdPictureStatus.OK Then
                            ' A failed page records its number and the library's GetStat value,
                            ' but the loop goes on, so later pages are still tried and the
                            ' document is still saved.
                            olsm.ResultMessages.Add("OCR fehlgeschlagen (Seite " & pag.ToString & "): " & gdpdf.GetStat.ToString)
                            olsm.HasError = True
                        Else
                            olsm.ResultMessages.Add("Seite " & pag.ToString & " erfolgreich gescannt")
                        End If
                    End If
                Next


                ' Saved beside the input under an added suffix, e.g. scan.pdf becomes scan.pdf.t;
                ' the document is closed before any of the file moves below.
                status = gdpdf.SaveToFile(FileToProcess & ".t", True)
                If status = GdPictureStatus.OK Then
                    olsm.ResultMessages.Add("Datei erfolgreich gespeichert: " & FileToProcess & ".t")
                Else
                    olsm.ResultMessages.Add("Datei konnte nicht gespeichert werden: " & FileToProcess & ".t: " & status.ToString)
                End If
                gdpdf.CloseDocument()

                ' status now holds the save result, so only a failed save stops the file moves;
                ' page OCR failures only keep Success from being set.
                If status <> GdPictureStatus.OK Then
                    olsm.HasError = True
                ElseIf DeleteOrgFile = True Then
                    ' Replaces the input by deleting it, copying the .t file to its name, then
                    ' removing the .t file.
                    File.Delete(FileToProcess)
                    File.Copy(FileToProcess & ".t", FileToProcess)
                    File.Delete(FileToProcess & ".t")
                Else

                    ' In both copy branches the .t file stays on disk, and File.Copy does not
                    ' overwrite, so an existing target raises an exception that the Catch handles
                    ' by deleting the .t file.
                    If OutputFilename = "" Then

                        ' For C:\in\scan.pdf the copy goes to C:\in\scan.output.pdf.
                        File.Copy(FileToProcess & ".t", Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".output" & Path.GetExtension(FileToProcess))

                    Else


                        File.Copy(FileToProcess & ".t", OutputFilename)

                    End If
                End If
                If olsm.HasError = False Then olsm.Success = True

            Else
                olsm.HasError = True
                olsm.ResultMessage = "Datei konnte nicht geladen werden."
            End If

            gdpdf.Dispose()

        Catch ex As Exception
            olsm.HasException = True
            olsm.ExceptionMessage = fname & ": " & ex.Message

            ' Removes the intermediate .t file so a failed run leaves no partial output next to
            ' the input.
            If File.Exists(FileToProcess & ".t") Then File.Delete(FileToProcess & ".t")

            Return olsm
        End Try


        Return olsm

    End Function



    ''' <summary>
    ''' OCRs the pages named by PageRange ("*" by default) with ThreadsToUse threads and saves the
    ''' whole document to a fresh temp file, which is copied over OutputFilename or, when none is
    ''' given, over FileToProcess itself.
    ''' </summary>
    Public Shared Function OcrImagePDF_Multithread(ByVal FileToProcess As String, ByVal ThreadsToUse As Integer, ByVal OcrDictFolder As String, Optional ByVal OcrLanguage As String = "eng", Optional ByVal OcrWhitelist As String = "",
                                             Optional ByVal OcrDpi As Single = 300, Optional ByVal DeleteOrgFile As Boolean = True, Optional ByVal OutputFilename As String = "", Optional ByVal PageRange As String = "*") As OperationalResult(Of String)
        Dim olsm As New OperationalResult(Of String)
        Dim fname As String = ""

        ' GetTempFileName creates an empty file and returns its path; it is deleted at the end of
        ' the method whether or not the OCR succeeded.
        Dim savedfile As String = Path.GetTempFileName

        Using gdpdf As New GdPicturePDF

            Try
                Dim status As GdPictureStatus = gdpdf.LoadFromFile(FileToProcess, False)
                If status <> GdPictureStatus.OK Then
                    'Fehler
                    olsm.HasError = True
                    olsm.ResultMessage = fname & "OCR funktion meldet Fehler: " & status.ToString
                    ' Exit Try jumps past End Try, so the Using block still disposes the document
                    ' and the code after it runs with Success not set.
                    Exit Try
                End If

                status = gdpdf.OcrPages(PageRange, ThreadsToUse, OcrLanguage, OcrDictFolder, OcrWhitelist, OcrDpi, OCRMode.FavorAccuracy, 600000, True)
                If status = GdPictureStatus.OK Then
                    'speichere
                    status = gdpdf.SaveToFile(savedfile)
                    If status = GdPictureStatus.OK Then
                        'arbeit erfolgreich! jetzt kopieren


                        olsm.Success = True
                        olsm.ResultMessage = fname & "Arbeit erfolgreich"


                    Else
                        olsm.HasError = True
                        olsm.ResultMessage = fname & "Datei konnte nicht gespeichert werden " & status.ToString
                    End If

                Else
                    'fehler
                    olsm.HasError = True
                    olsm.ResultMessage = fname & "OCR funktion meldet Fehler: " & status.ToString
                End If


                Exit Try
            Catch ex As Exception
                olsm.HasException = True
                olsm.ExceptionMessage = fname & ": " & ex.Message

                If File.Exists(FileToProcess & ".t") Then File.Delete(FileToProcess & ".t")

                Exit Try
            End Try
        End Using

        ' Runs after End Using, so the document is already disposed when its source file may be
        ' overwritten.
        If olsm.Success = True Then
            If Not String.IsNullOrEmpty(OutputFilename) Then
                File.Copy(savedfile, OutputFilename, True)
                ' DeleteOrgFile only matters when OutputFilename is given; without one the input
                ' is overwritten regardless.
                If DeleteOrgFile = True Then File.Delete(FileToProcess)
            Else
                ' Overwrite is True, so the OCR'd copy replaces the input in place; the
                ' GetFileText methods rely on this to OCR their temp PDF.
                File.Copy(savedfile, FileToProcess, True)
            End If
        End If

        File.Delete(savedfile)

        Return olsm

    End Function

    ''' <summary>
    ''' The OCR step writes to a temporary PDF copy rather than the input: non-PDF files are
    ''' converted by gd_routines.ConvertFileToPDF_v2, PDFs are copied; the text ends up in
    ''' olsm.Result, not in ResultMessages as in the other overloads.
    ''' </summary>
    Public Shared Function GetFileText(ByVal FileToProcess As String, ByVal OcrDictFolder As String, Optional ByVal OcrLanguage As String = "eng", Optional ByVal OcrWhitelist As String = "",
                                             Optional ByVal OcrDpi As Single = 300) As OperationalResult(Of String)

        Dim olsm As New OperationalResult(Of String)
        Dim fname As String = ""

        Dim temppdf As String = Path.GetTempFileName

        Try


            ' The extension is lowercased first, so .PDF and .Pdf also take the copy branch.
            If Path.GetExtension(FileToProcess).ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "pdf", False, temppdf)
            Else
                File.Copy(FileToProcess, temppdf, True)
            End If

            Dim cheked As OperationalResult(Of String) = PDFhasText(temppdf)


            If cheked.Result = False Then
                'pdf hat kein text, also muss DAS Ocr getan werden:
                'ocr
                Dim res As OperationalResult(Of String) = OcrImagePDF_Multithread(temppdf, 0, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, True)

                ' With DeleteOrgFile True and no OutputFilename the OCR writes back over temppdf,
                ' and a successful OCR marks cheked successful so the text read below happens on
                ' the OCR'd copy.
                If res.Success = True Then cheked.Success = True

            End If


            ' When cheked.Success is not True, olsm is returned without Success or HasError being
            ' set here.
            If cheked.Success = True Then
                'pdf hat jetzt text, jetzt importieren?
                Dim pdfTextResult As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(temppdf)

                If pdfTextResult.Success = True Then
                    olsm.Result = pdfTextResult.ResultMessage
                    olsm.Success = True
                Else
                    olsm.HasError = True
                End If

            End If


            File.Delete(temppdf)

        Catch ex As Exception
            olsm.HasException = True
            olsm.ExceptionMessage = fname & ": " & ex.Message

            Return olsm
        End Try

        Return olsm

    End Function
    ''' <summary>
    ''' ResultMessages receives the whole-document text first (when it could be read) and then the
    ''' text of one zone of page Seite, found by splitting the page into Hoehenabschnitte rows and
    ''' Breitenabschnitte columns and taking the 1-based row GefragterHoehenAbschnitt and column
    ''' GefragterBreitenAbschnitt.
    ''' </summary>
    Public Shared Function GetFileText(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal OcrLanguage As String, ByVal OcrWhitelist As String,
                                             ByVal OcrDpi As Single, ByVal GetHeaderText As Boolean, Optional ByVal Seite As Integer = 1, Optional ByVal Hoehenabschnitte As Single = 3, Optional ByVal GefragterHoehenAbschnitt As Single = 1, Optional ByVal Breitenabschnitte As Single = 1, Optional ByVal GefragterBreitenAbschnitt As Single = 1) As OperationalResult(Of String)

        Dim olsm As New OperationalResult(Of String)
        Dim fname As String = ""

        Dim temppdf As String = Path.GetTempFileName

        Try


            If Path.GetExtension(FileToProcess).ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "pdf", False, temppdf)
            Else
                File.Copy(FileToProcess, temppdf, True)
            End If

            Dim cheked As OperationalResult(Of String) = PDFhasText(temppdf)


            ' OCR runs unless PDFhasText reported "Auto"; Seite is passed as the page range, so
            ' only that page is OCR'd.
            If cheked.Result <> "Auto" Then
                'pdf hat kein text, also muss DAS Ocr getan werden:
                'ocr
                Dim res As OperationalResult(Of String) = OcrImagePDF_Multithread(temppdf, 0, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, True,, Seite)

                If res.Success = True Then cheked.Success = True

            End If


            If cheked.Success = True Then
                'pdf hat jetzt text, jetzt importieren?
                Dim pdfTextResult As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(temppdf)

                If pdfTextResult.Success = True Then
                    olsm.ResultMessages.Add(pdfTextResult.ResultMessage)

                Else
                    olsm.HasError = True
                End If

            End If


            If GetHeaderText = True Then

                Dim pghoe As Single
                Dim pgbre As Single

                'ocrbereich bestimmen:


                Dim ff As New GdPicturePDF
                ff.LoadFromFile(temppdf, False)
                ' Inches are set before reading the page size, so width, height and every zone
                ' value below are in inches.
                ff.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitInch)

                Dim zoneheight As Single
                Dim zonewidth As Single
                Dim yPos As Single
                Dim xPos As Single

                Dim pcount As Integer = ff.GetPageCount

                ' A Seite beyond the last page is clamped to it; for a 2-page file Seite 5 reads
                ' page 2.
                If Seite > pcount Then Seite = pcount

                ff.SelectPage(Seite)
                pgbre = ff.GetPageWidth
                pghoe = ff.GetPageHeight


                'inch
                zoneheight = pghoe / Hoehenabschnitte
                ' Offset of the requested row, (row - 1) * zoneheight: for an 11-inch page with
                ' Hoehenabschnitte 3, zoneheight is about 3.667, row 1 gives 0 and row 2 about
                ' 3.667.
                yPos = (pghoe / Hoehenabschnitte * GefragterHoehenAbschnitt) - (pghoe / Hoehenabschnitte)
                zonewidth = pgbre / Breitenabschnitte
                xPos = (pgbre / Breitenabschnitte * GefragterBreitenAbschnitt) - (pgbre / Breitenabschnitte)

                ' ReadZone receives x~y~width~height, each number formatted by the current
                ' culture; on an 8.5 by 11 inch page with the defaults this is the first of three
                ' rows spanning the full 8.5-inch width.
                Dim gdoc_computedzone As String = xPos & "~" & yPos & "~" & zonewidth & "~" & zoneheight


                Dim zoneResult As OperationalResult(Of String) = ReadZone(temppdf, gdoc_computedzone, Seite, "", False, False)

                olsm.ResultMessages.Add(zoneResult.Result)

                ff.CloseDocument()

            End If

            File.Delete(temppdf)
            ' Success is set even when HasError was set for the text read, so callers need to
            ' check HasError as well.
            olsm.Success = True

        Catch ex As Exception
            olsm.HasException = True
            olsm.ExceptionMessage = fname & ": " & ex.Message

            Return olsm
        End Try

        Return olsm

    End Function

    ''' <summary>
    ''' Same temp-PDF and OCR steps without zone reading; DeleteTempfile False keeps the OCR'd temp
    ''' PDF and appends its path as the last ResultMessages entry, leaving its deletion to the
    ''' caller.
    ''' </summary>
    Public Shared Function GetFileText(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal OcrLanguage As String, ByVal OcrWhitelist As String,
                                             ByVal OcrDpi As Single, ByVal GetHeaderText As Boolean, ByVal DeleteTempfile As Boolean, Optional ByVal BehandleWiePDF As Boolean = False) As OperationalResult(Of String)

        Dim olsm As New OperationalResult(Of String)
        Dim fname As String = ""

        Dim temppdf As String = Path.GetTempFileName

        Try

            Dim possibleFileEnding As String = Path.GetExtension(FileToProcess)
            ' Only the branch choice changes: the input is copied as it is instead of being
            ' converted, whatever its extension.
            If BehandleWiePDF Then possibleFileEnding = ".pdf"


            If possibleFileEnding.ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "pdf", False, temppdf)
            Else
                File.Copy(FileToProcess, temppdf, True)
            End If

            Dim cheked As OperationalResult(Of String) = PDFhasText(temppdf)


            If cheked.Result <> "Auto" Then
                'pdf hat kein text, also muss DAS Ocr getan werden:
                'ocr
                Dim res As OperationalResult(Of String) = OcrImagePDF_Multithread(temppdf, 0, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, True)

                If res.Success = True Then cheked.Success = True

            End If


            If cheked.Success = True Then
                'pdf hat jetzt text, jetzt importieren?
                Dim pdfTextResult As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(temppdf)

                If pdfTextResult.Success = True Then
                    olsm.ResultMessages.Add(pdfTextResult.ResultMessage)

                Else
                    olsm.HasError = True
                End If

            End If


            If Not DeleteTempfile Then
                olsm.ResultMessages.Add(temppdf)
            Else
                File.Delete(temppdf)
            End If

            olsm.Success = True

        Catch ex As Exception
            olsm.HasException = True
            olsm.ExceptionMessage = fname & ": " & ex.Message

            Return olsm
        End Try

        Return olsm

    End Function
    ''' <summary>
    ''' Always OCRs the temp PDF without asking PDFhasText first; Seite is a page-range string that
    ''' limits the OCR and also picks the page for the header zone.
    ''' </summary>
    Public Shared Function GetFileTextBackground1Thread(ByVal FileToProcess As String, ByVal OcrDictFolder As String, ByVal OcrLanguage As String, ByVal OcrWhitelist As String,
                                             ByVal OcrDpi As Single, ByVal GetHeaderText As Boolean, Optional ByVal Seite As String = "*", Optional ByVal Hoehenabschnitte As Single = 3, Optional ByVal GefragterHoehenAbschnitt As Single = 1, Optional ByVal Breitenabschnitte As Single = 1, Optional ByVal GefragterBreitenAbschnitt As Single = 1) As OperationalResult(Of String)

        Dim olsm As New OperationalResult(Of String)
        Dim fname As String = ""

        Dim temppdf As String = Path.GetTempFileName

        Try


            If Path.GetExtension(FileToProcess).ToLower <> ".pdf" Then
                gd_routines.ConvertFileToPDF_v2(FileToProcess, "pdf", False, temppdf)
            Else
                File.Copy(FileToProcess, temppdf, True)
            End If


            Dim didScan As Boolean = False
            Dim threadcount As Integer = 1
            Dim processorCount As Integer = Environment.ProcessorCount

            If processorCount > 3 Then
                ' Half the processor count, rounded to even at .5: 8 processors give 4 threads, 5
                ' give 2, 7 give 4; three or fewer keep 1.
                threadcount = Math.Round(processorCount / 2, 0)
            End If


            ' DeleteOrgFile is False and no OutputFilename is given, which in
            ' OcrImagePDF_Multithread still copies the result over temppdf, so the text read below
            ' comes from the OCR'd file.
            Dim ress As OperationalResult(Of String) = OcrImagePDF_Multithread(temppdf, threadcount, OcrDictFolder, OcrLanguage, OcrWhitelist, OcrDpi, False,, Seite)

            If ress.Success = True Then didScan = True


            If didScan = True Then
                'pdf hat jetzt text, jetzt importieren?
                Dim pdfTextResult As OperationalResult(Of String) = gd_routines.GetAllTextinPdfFile(temppdf)

                If pdfTextResult.Success = True Then
                    olsm.ResultMessages.Add(pdfTextResult.ResultMessage)

                Else
                    olsm.HasError = True
                End If

            End If


            If GetHeaderText = True Then

                Dim pghoe As Single
                Dim pgbre As Single

                'ocrbereich bestimmen:


                Dim ff As New GdPicturePDF
                ff.LoadFromFile(temppdf, False)
                ff.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitInch)

                Dim zoneheight As Single
                Dim zonewidth As Single
                Dim yPos As Single
                Dim xPos As Single

                Dim pcount As Integer = ff.GetPageCount

                ' The "*" default means all pages for the OCR but page 1 for the zone; a numeric
                ' Seite beyond the page count is clamped to the last page.
                If Seite = "*" Then Seite = 1
                If CDbl(Seite) > pcount Then Seite = pcount

                ff.SelectPage(Seite)
                pgbre = ff.GetPageWidth
                pghoe = ff.GetPageHeight


                'inch
                zoneheight = pghoe / Hoehenabschnitte
                yPos = (pghoe / Hoehenabschnitte * GefragterHoehenAbschnitt) - (pghoe / Hoehenabschnitte)
                zonewidth = pgbre / Breitenabschnitte
                xPos = (pgbre / Breitenabschnitte * GefragterBreitenAbschnitt) - (pgbre / Breitenabschnitte)

                Dim gdoc_computedzone As String = xPos & "~" & yPos & "~" & zonewidth & "~" & zoneheight


                Dim zoneResult As OperationalResult(Of String) = ReadZone(temppdf, gdoc_computedzone, Seite, "", False, False)

                olsm.ResultMessages.Add(zoneResult.Result)

                ff.CloseDocument()

            End If

            File.Delete(temppdf)
            ' As in the zone overload, Success is set here regardless of HasError from the text
            ' read.
            olsm.Success = True

        Catch ex As Exception
            olsm.HasException = True
            olsm.ExceptionMessage = fname & ": " & ex.Message

            Return olsm
        End Try

        Return olsm

    End Function


End Class
