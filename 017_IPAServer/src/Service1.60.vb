' Cuts a source PDF into one PDF per page range that an AI-produced XML classification describes,
' and writes a metadata XML beside each part. The XML is cleaned and parsed, turned into page
' ranges by BuildPageRanges, and then each range goes through the same steps: clone its pages into
' a reusable GdPicturePDF, save that to a GUID-named temp file, and copy it to a name built from
' the start page and document type. One parsed XmlDocument is shared by all ranges and is edited
' for each range before it is saved. Temp files are tracked in a list and deleted in the Finally
' block, including after an early Exit Sub.
Imports IPA_Server.ipa_api
Imports System.IO
Imports System.Net.Http
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports pelvozo
Imports zalratec
Imports Newtonsoft.Json
Imports GdPicture14
Imports System.Xml
Imports System.Reflection

Partial Public Class Service1


    ''' <summary>
    ''' Splits a PDF file based on a structured XML input from AI classification.
    ''' Applies page-range segmentation and generates output PDFs and XMLs.
    ''' </summary>
    ''' <param name="xmlInput">Raw XML string from AI</param>
    ''' <param name="pdfPath">Path to the original multipage PDF file</param>
    ''' <param name="outputFolder">Target output directory</param>
    ''' <param name="pageCount">Total number of pages in the PDF</param>
    Public Sub SplitPdfByXml(xmlInput As String, pdfPath As String, outputFolder As String, pageCount As Integer)
        Dim pdf As New GdPicturePDF
        Dim tempPdf As New GdPicturePDF
        Dim tempFiles As New List(Of String)
        Dim stat As GdPictureStatus
        Dim outputXmlDoc_Split As XmlDocument

        Dim startPage As Integer
        Dim endPage As Integer

        Dim module_name As String = MethodBase.GetCurrentMethod.Name

        Try
            ' Ensure the output folder ends with a backslash
            If Not outputFolder.EndsWith("\") Then outputFolder &= "\"
            ' Creates the target folder on demand, so a missing output directory does not fail the
            ' later File.Copy calls.
            If Not Directory.Exists(outputFolder) Then Directory.CreateDirectory(outputFolder)

            ' Load the original PDF
            If pdf.LoadFromFile(pdfPath, False) <> GdPictureStatus.OK Then
                stat = pdf.GetStat()
                Logging("Fehler beim Laden der PDF-Datei: " & stat.ToString, ptLogLevel.ll_error, module_name)
                Exit Sub
            End If

            ' Parse the XML input (should contain the split logic from AI)
            outputXmlDoc_Split = New XmlDocument()

            Try
                ' The raw AI text goes through ChatGPT.CleanAiXml before LoadXml, and any parse
                ' failure ends the method before a single file is written.
                Dim cleaned = ChatGPT.CleanAiXml(xmlInput)
                outputXmlDoc_Split.LoadXml(cleaned)
            Catch ex As Exception
                Logging("Fehler beim Parsen des XML-Strings: " & ex.Message, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                Try
                    If xmlInput IsNot Nothing AndAlso xmlInput.Length > 500 Then
                        Dim placeholder = xmlInput.Substring(0, 500) & "[...]"
                    End If
                    Logging("Fehler beim Parsen des XML-Strings: " & ex.Message, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                Catch : End Try
                Exit Sub
            End Try


            ' Page ranges are derived from the parsed XML and the caller-supplied pageCount, and
            ' the callback sends BuildPageRanges' messages to the debug log under the
            ' Document_splitting module.
            Dim ranges = BuildPageRanges(outputXmlDoc_Split, pageCount,
                Sub(msg) Logging(msg, ptLogLevel.ll_InfoDebug, ptModules.Document_splitting))

            If ranges Is Nothing OrElse ranges.Count = 0 Then
                Logging("Keine gültigen Page-Ranges aus XML extrahierbar.", ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                Exit Sub
            End If

            ' Runs after the ranges are extracted and before any per-range XML is saved, so every
            ' written XML contains the normalized document.
            NormalizeAttributeCase(outputXmlDoc_Split)


            ' Process page ranges: split and consolidate duplicate document types
            For Each re In ranges
                ' A blank or whitespace-only Doctype becomes "Unsortiert", and that value is
                ' written into the metadata field.
                Dim doctype_temp = If(String.IsNullOrWhiteSpace(re.Doctype), "Unsortiert", re.Doctype)

                startPage = re.StartPage
                endPage = re.EndPage

                ' Create temporary PDF file
                If tempPdf.NewPDF() <> GdPictureStatus.OK Then
                    stat = tempPdf.GetStat()
                    Logging("Temp-PDF konnte nicht erzeugt werden: " & stat.ToString, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                    Exit Sub
                End If

                ' Copy pages from source to temp PDF
                For i = startPage To endPage
                    If tempPdf.ClonePage(pdf, i) <> GdPictureStatus.OK Then
                        Logging($"Fehler beim Kopieren von Seite {i}. Fehlercode: {tempPdf.GetStat}", ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                        Exit Sub
                    End If
                Next

                ' === Ausgabedateinamen bauen ===
                ' Sanitize doctype to allow no illegal filename characters
                Dim sanitizedDoctypeParts = (If(String.IsNullOrWhiteSpace(doctype_temp), "Unsortiert", doctype_temp)).
                                        Split(Path.GetInvalidFileNameChars(), StringSplitOptions.RemoveEmptyEntries).
                                        Select(Function(s) s.Trim()).
                                        Where(Function(s) s <> "").
                                        ToArray()

                ' Falls back to "Unsortiert" when the doctype consisted only of invalid characters
                ' and whitespace.
                Dim doctypeFinal = If(sanitizedDoctypeParts.Length > 0, String.Join("_", sanitizedDoctypeParts), "Unsortiert")

                ' Calculate number of digits to pad start page, based on total page count
                Dim digitCount As Integer = pageCount.ToString.Length
                ' The start page is zero-padded to the width of pageCount, so file names sort by
                ' page. With pageCount 120 and startPage 7, the name is "page_007_" followed by
                ' the doctype.
                Dim baseName As String = String.Format("page_{0}_{1}", CInt(startPage).ToString.PadLeft(digitCount, "0"c), doctypeFinal)
                Dim outputPdfPath As String = Path.Combine(outputFolder, baseName & ".pdf")
                Dim outputXmlPath As String = Path.Combine(outputFolder, baseName & ".xml")

                ' === Eindeutigkeit sicherstellen (PDF & XML) ===
                If File.Exists(outputPdfPath) Then
                    ' Only the PDF's existence is checked. On a clash, both files get a GUID
                    ' suffix with a shared stem so that PDF and XML still pair up.
                    outputPdfPath = Path.Combine(outputFolder, $"{baseName}_{System.Guid.NewGuid()}.pdf")
                    outputXmlPath = Path.ChangeExtension(outputPdfPath, ".xml") ' gleichen Stamm wie PDF
                End If

                ' Tempdateipfade zwischenspeichern (zum späteren Löschen)
                Dim tempPdfTemp = Path.Combine(Path.GetTempPath(), $"{System.Guid.NewGuid()}.pdf")
                Dim tempXmlTemp = Path.ChangeExtension(tempPdfTemp, ".xml")

                ' Paths are recorded before the files are created, so the Finally cleanup also
                ' covers files from a range that fails partway. Its File.Exists check skips any
                ' file that was never written.
                tempFiles.Add(tempPdfTemp)
                tempFiles.Add(tempXmlTemp)

                ' Erzeuge Metadaten für den aktuellen Dokumentenbereich
                ' Neue XML zusammenbauen basierend auf Originalstruktur
                Dim kopfNode = outputXmlDoc_Split.DocumentElement
                ' The metadata node is located under the root element by the child path
                ' "Metadaten". If it is missing, no temp XML is written and the output XML copy is
                ' skipped later.
                Dim metadatenNode = kopfNode?.SelectSingleNode("Metadaten")
                If metadatenNode IsNot Nothing Then

                    ' technische Felder säubern
                    Dim technischeFelder As XmlNode = metadatenNode.SelectSingleNode("Technische_Felder")
                    If technischeFelder IsNot Nothing Then
                        ' Removing this node changes the shared document, so it takes effect on
                        ' the first range and stays absent for all later ranges.
                        metadatenNode.RemoveChild(technischeFelder)
                    End If

                    ' Dokumentenart hinzufügen
                    Dim dokumentenArt = outputXmlDoc_Split.CreateElement("feld")
                    dokumentenArt.SetAttribute("name", "Dokumentenart")
                    dokumentenArt.SetAttribute("inhalt", doctype_temp)
                    metadatenNode.AppendChild(dokumentenArt)

                    ' Dokument erzeugen
                    Try
                        ' A save failure is only logged. The PDF is still produced, and no XML is
                        ' copied because the temp file does not exist.
                        SaveXmlDocument(tempXmlTemp, outputXmlDoc_Split)
                    Catch ex As Exception
                        Logging("Fehler beim Speichern des temporären XML: " & ex.Message, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                    End Try
                    ' Removes the per-range Dokumentenart field after saving, so each range's XML
                    ' carries exactly one Dokumentenart field with its own doctype. This runs even
                    ' if the save threw.
                    metadatenNode.RemoveChild(dokumentenArt)
                Else
                    Logging("Kein 'Metadaten'-Knoten im XML gefunden!", ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                End If

                ' Save the temp PDF with selected pages to file
                If tempPdf.RemoveUnusedResources() <> GdPictureStatus.OK OrElse
                    tempPdf.SaveToFile(tempPdfTemp, True) <> GdPictureStatus.OK OrElse
                    tempPdf.CloseDocument <> GdPictureStatus.OK Then
                    stat = tempPdf.GetStat()
                    Logging("Fehler beim Erzeugen des PDF-Dokuments: " & stat.ToString, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                    Exit Sub
                End If

                ' The returned object's Result is used below as the copy source whether or not
                ' Success is set.
                Dim finalizeResult = gd_routines.DeletePdfFinishedFlag(tempPdfTemp)
                If Not finalizeResult.Success Then
                    Logging("weiter mit nicht finalisiertem Original: " & tempPdfTemp, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                End If


                ' Sicher kopieren – finalisierte (optimierte) oder unveränderte PDF
                Try
                    File.Copy(finalizeResult.Result, outputPdfPath, True)
                Catch ex As Exception
                    Logging("Fehler beim Kopieren der ungekürzten PDF: " & ex.Message, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                    ' Skips the XML copy and the success log for this range only, and processing
                    ' continues with the next range.
                    Continue For
                End Try

                ' Save the corresponding XML – only if file exists
                If File.Exists(tempXmlTemp) Then
                    Try
                        ' Overwrites an existing XML at the target name, since only the PDF name
                        ' was checked for uniqueness.
                        File.Copy(tempXmlTemp, outputXmlPath, True)
                    Catch ex As Exception
                        Logging("Fehler beim Kopieren der XML-Datei: " & ex.Message, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)
                    End Try
                End If
                Logging($"Datei geschrieben: {outputPdfPath}", ptLogLevel.ll_InfoDebug, MethodBase.GetCurrentMethod.Name)
            Next

            ' All files created
            Logging("PDF-Splitting abgeschlossen.", ptLogLevel.ll_InfoDebug, MethodBase.GetCurrentMethod.Name)

        Catch ex As Exception
            Logging("Allgemeiner Fehler: " & ex.Message, ptLogLevel.ll_error, MethodBase.GetCurrentMethod.Name)

        Finally
            ' Clean up native resources
            Try : tempPdf.Dispose() : Catch : End Try
            Try : pdf.Dispose() : Catch : End Try

            ' tempFiles löschen (im Finally)
            For Each tempFile In tempFiles
                ' Deletion errors are swallowed, so cleanup never replaces an exception or outcome
                ' from the main block.
                If Not String.IsNullOrEmpty(tempFile) AndAlso File.Exists(tempFile) Then
                    Try
                        File.Delete(tempFile)
                    Catch
                    End Try
                End If
            Next

        End Try
    End Sub


End Class
