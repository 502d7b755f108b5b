' Splits a loaded PDF into several PDF files using page ranges read from an AI-produced XML
' answer. The main routine cleans and parses the XML, then asks BuildPageRanges for a sorted list
' of non-overlapping ranges. BuildPageRanges reads each segment's values through ReadFirstValue
' and fills uncovered pages with single-page fallback segments. Each range is cloned into a fresh
' document and saved to a temporary file. That file is then copied to the output folder under a
' numbered name, and temporary files are deleted in the Finally block whether or not an earlier
' step exited.
Imports GdPicture14
Imports System.Text
Imports System.IO
Imports System.Xml

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' objPdf holds the source document for the whole call, while oPDF is reused and rebuilt for
    ''' every segment. pageCount comes from the caller and is the only bound used to validate ranges
    ''' and find missing pages. Each failure is logged and ends the call with Exit Sub, but files
    ''' already copied to outputFolder stay there.
    ''' </summary>
    Public Sub SplitPdfByXml_AiSplitting(xmlInput As String, pdfPath As String, outputFolder As String, theFilename As String, pageCount As Integer)
        Dim objPdf As New GdPicture14.GdPicturePDF
        Dim oPDF As New GdPicture14.GdPicturePDF
        ' Collects temporary paths so the Finally block can delete them even after an early exit.
        Dim generatedFiles As New List(Of String)()
        Try
            ' Ensure output directory exists
            If Not outputFolder.EndsWith("\") Then outputFolder &= "\"
            ' The folder is normalized to end with a backslash before any file is written into it.
            If Not Directory.Exists(outputFolder) Then Directory.CreateDirectory(outputFolder)
            ' Rename output files based on extracted filename
            ' We already have the theFilename parameter
            ' Do not set private tags when saving the PDFs
            Dim st As GdPicture14.GdPictureStatus
            If objPdf.LoadFromFile(pdfPath, False) <> GdPicture14.GdPictureStatus.OK Then
                st = objPdf.GetStat()
                Logging("Fehler beim Laden der PDF: " & st.ToString, CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                Exit Sub
            End If
            ' Clean AI response and prepare XML
            Dim doc As New XmlDocument()
            Dim cleanXml As String
            Try
                ' The raw AI text goes through ChatGPT.CleanAiXml before parsing. A cleaning or
                ' parse error is logged and ends the call before any page is touched.
                cleanXml = ChatGPT.CleanAiXml(xmlInput)
                doc.LoadXml(cleanXml)
            Catch ex As Exception
                Logging("XML konnte nicht geladen werden: " & ex.Message, CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                Exit Sub
            End Try
            ' Get segments by start_page/end_page and validate them
            Dim segments As List(Of PageRange) = BuildPageRanges(
                doc,
                pageCount,
                Sub(msg) Logging(msg, SUB_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
)
            ' An empty list comes back when no /segments/segment node exists or when pageCount
            ' leaves no usable page.
            If segments Is Nothing OrElse segments.Count = 0 Then
                Logging("No valid segments found", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                Exit Sub
            End If
            ' Normalize AI-provided <file_name> values to lowercase.
            NormalizeAttributeCase(doc)
            ' Create separate PDF files for each segment from the corrected doc
            Dim fileCounter As Integer = 1
            For Each segment As PageRange In segments
                Dim startPage As Integer = segment.StartPage
                Dim endPage As Integer = segment.EndPage
                ' Create output document
                If oPDF.NewPDF <> GdPicture14.GdPictureStatus.OK Then
                    Logging("Could not create new PDF document!", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Sub
                End If
                ' Copy pages - AI provides 1-based page numbers
                For i As Integer = startPage To endPage
                    ' ClonePage takes the 1-based page number i from the source. For a range of 3
                    ' to 5, pages 3, 4 and 5 are appended in that order.
                    If oPDF.ClonePage(objPdf, i) <> GdPicture14.GdPictureStatus.OK Then
                        Logging($"Error copying page {i} from original PDF!", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                        Exit Sub
                    Else
                        ' Remove ONLY processing tags
                        Dim st1 As GdPictureStatus
                        Dim st2 As GdPictureStatus
                        ' Both tags are removed right after each clone, so no saved segment
                        ' carries them. Either call failing ends the whole run.
                        st1 = oPDF.DeletePagePrivateTag("sellenex-metadata.pageDoctype")
                        st2 = oPDF.DeletePagePrivateTag("sellenex-metadata.rotation")
                        If st1 <> GdPictureStatus.OK OrElse st2 <> GdPictureStatus.OK Then
                            Logging($"Error deleting private tags on page {i}!", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                            Exit Sub
                        End If
                    End If
                Next
                ' The name is a two-digit counter, a dot and theFilename. A counter of 3 with
                ' theFilename "invoice" gives "03.invoice.pdf". D2 only pads, so 100 gives "100".
                Dim outputFile As String = String.Format("{0:D2}.{1}", fileCounter, theFilename)
                Dim fullOutputPath As String = Path.Combine(outputFolder, outputFile & ".pdf")
                ' If the file already exists, add a unique identifier
                If (File.Exists(fullOutputPath)) Then
                    ' An existing file is not overwritten by name. A new GUID suffix keeps both
                    ' files.
                    fullOutputPath = Path.Combine(outputFolder, $"{outputFile}_{System.Guid.NewGuid()}.pdf")
                End If
                ' Save the output file to output folder
                Dim tempSplitFile As String = Path.Combine(Path.GetTempPath(),
                    $"sellenex_segment_{System.Guid.NewGuid()}.pdf")
                ' Only the path is derived here. It is listed for cleanup alongside the split
                ' file.
                Dim tempMetadataFile As String = Path.ChangeExtension(tempSplitFile, ".xml")
                generatedFiles.Add(tempSplitFile)
                generatedFiles.Add(tempMetadataFile)
                ' SAVE the split pdf to temp file
                If (oPDF.RemoveUnusedResources <> GdPicture14.GdPictureStatus.OK) _
                                OrElse
                                (oPDF.SaveToFile(tempSplitFile, True) <> GdPicture14.GdPictureStatus.OK) _
                                OrElse
                                (oPDF.CloseDocument <> GdPicture14.GdPictureStatus.OK) Then
                    Logging($"Error while saving temp split-pdf!", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Sub
                End If
                Try
                    File.Copy(tempSplitFile, fullOutputPath, True)
                Catch ex As Exception
                    Logging("Failed to copy split PDF to output folder: ", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                    ' A failed copy skips the counter increment, so the next segment reuses the
                    ' same number.
                    Continue For
                End Try
                Logging($"Created '{fullOutputPath}'", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
                fileCounter += 1
            Next
            Logging("Complete", CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging("SplitPdfByXml_AiSplitting: " & ex.Message, CLASS_NAME, Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            ' Each Dispose and each Delete has its own empty Catch. A failure in one step does not
            ' stop the remaining cleanup.
            Try
                oPDF.Dispose()
            Catch
            End Try
            Try
                objPdf.Dispose()
            Catch
            End Try
            For Each tempPath As String In generatedFiles
                If File.Exists(tempPath) Then
                    Try
                        File.Delete(tempPath)
                    Catch
                    End Try
                End If
            Next
        End Try
    End Sub

    ' Extract text from XML node with multiple fallback strategies
    Private Function ReadFirstValue(node As XmlNode, ParamArray possibleAttributeNames() As String) As String
        ' Try attribute values first
        For Each attrName In possibleAttributeNames
            ' The null-conditional operator yields Nothing for nodes without an attribute
            ' collection, such as text nodes, instead of throwing.
            Dim attrValue = node.Attributes?.Cast(Of XmlAttribute)().FirstOrDefault(Function(a) a.Name = attrName)
            If attrValue IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(attrValue.Value) Then
                Return attrValue.Value
            End If

            ' Try child nodes as fallback
            Dim childNode = node.ChildNodes.Cast(Of XmlNode)().FirstOrDefault(Function(c) c.Name = attrName)
            If childNode IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(childNode.InnerText) Then
                Return childNode.InnerText
            End If
        Next

        Return Nothing
    End Function

    ' Validate segments for consistency and completeness
    Private Function BuildPageRanges(
    doc As XmlDocument,
    totalPages As Integer,
    logAction As Action(Of String)
) As List(Of PageRange)

        ' The absolute path requires the root element to be named segments. Any other root yields
        ' no nodes and an empty list.
        Dim nodes = doc.SelectNodes("/segments/segment")
        Dim allSegments As New List(Of PageRange)

        If nodes Is Nothing OrElse nodes.Count = 0 Then
            logAction("No segments found in AI response")
            Return allSegments
        End If

        ' A 1-based position in document order that is kept on each range, so logs can point back
        ' to the original XML segment after sorting.
        Dim sourceIndex As Integer = 0

        ' Parse segments from XML
        For Each segmentNode As XmlNode In nodes
            sourceIndex += 1

            Dim docType = ReadFirstValue(segmentNode, "doctype")
            Dim startPageStr = ReadFirstValue(segmentNode, "start_page", "start-page", "startpage")
            Dim endPageStr = ReadFirstValue(segmentNode, "end_page", "end-page", "endpage")

            Dim startPage As Integer
            Dim endPage As Integer
            ' A missing or non-numeric value leaves the variable at 0. The check below rejects it
            ' together with a blank doctype.
            Integer.TryParse(startPageStr, startPage)
            Integer.TryParse(endPageStr, endPage)

            ' Validate segment data
            If String.IsNullOrWhiteSpace(docType) OrElse startPage = 0 OrElse endPage = 0 Then
                logAction($"Invalid segment at index {sourceIndex}: doctype='{docType}', start={startPage}, end={endPage}")
                Continue For
            End If

            allSegments.Add(New PageRange With {
            .Doctype = docType,
            .StartPage = startPage,
            .EndPage = endPage,
            .SourceIndex = sourceIndex
        })
        Next

        If allSegments.Count = 0 Then
            logAction("No valid segments found in AI response")
            Return allSegments
        End If

        ' Sort segments by start_page, then by end_page to ensure proper ordering
        allSegments = allSegments.OrderBy(Function(p) p.StartPage).ThenBy(Function(p) p.EndPage).ToList()

        ' Validate segments: check for overlapping page ranges
        Dim usedPages As New HashSet(Of Integer)
        Dim validSegments As New List(Of PageRange)

        For Each segment As PageRange In allSegments
            ' Validate page ranges are within document bounds
            If segment.StartPage < 1 OrElse segment.EndPage < 1 OrElse segment.StartPage > segment.EndPage OrElse segment.EndPage > totalPages Then
                logAction($"Segment with invalid page range: start={segment.StartPage}, end={segment.EndPage}, total={totalPages}, doctype={segment.Doctype}, index={segment.SourceIndex}")
                Continue For
            End If

            ' Check for overlaps with already used pages
            Dim hasOverlap As Boolean = False
            ' Any single already-claimed page rejects the whole range. Its pages that no other
            ' range claims later become fallback segments.
            For page As Integer = segment.StartPage To segment.EndPage
                If usedPages.Contains(page) Then
                    hasOverlap = True
                    Exit For
                End If
            Next

            If hasOverlap Then
                logAction($"Segment overlaps with previously processed pages: start={segment.StartPage}, end={segment.EndPage}, doctype={segment.Doctype}, index={segment.SourceIndex}")
                Continue For
            End If

            ' Segment is valid
            validSegments.Add(segment)

            ' Mark pages as used
            For page As Integer = segment.StartPage To segment.EndPage
                usedPages.Add(page)
            Next
        Next

        ' Check for missing pages
        If usedPages.Count < totalPages Then
            Dim missingPages As New List(Of Integer)
            For page = 1 To totalPages
                If Not usedPages.Contains(page) Then
                    missingPages.Add(page)
                End If
            Next

            If missingPages.Count > 0 Then
                ' The log lists at most 30 page numbers and appends "..." when more are missing.
                logAction($"Missing {missingPages.Count} pages from segmentation: {String.Join(", ", missingPages.Take(30))}{If(missingPages.Count > 30, "...", "")}")

                ' Create fallback segments for missing pages
                For Each missingPage As Integer In missingPages
                    ' Each missing page becomes its own one-page segment. With totalPages 5 and
                    ' ranges 1-2 and 4-4, the result after re-sorting is 1-2, 3-3, 4-4, 5-5.
                    ' Integer.MaxValue as SourceIndex marks ranges that come from no XML segment.
                    validSegments.Add(New PageRange With {
                    .Doctype = "unbekannt",
                    .StartPage = missingPage,
                    .EndPage = missingPage,
                    .SourceIndex = Integer.MaxValue
                })
                Next

                ' Re-sort segments including the fallback segments
                validSegments = validSegments.OrderBy(Function(p) p.StartPage).ThenBy(Function(p) p.EndPage).ToList()
            End If
        End If

        Return validSegments
    End Function

    ' Lowercase all file_name attributes in the XML
    Private Sub NormalizeAttributeCase(doc As XmlDocument)

        ' A document without a root element is left unchanged.
        Dim root = doc.DocumentElement
        If root Is Nothing Then Exit Sub

        ' The relative query looks for a segments element below the root element, and only its
        ' segment children are visited.
        Dim segments = root.SelectSingleNode("segments")
        If segments Is Nothing Then Exit Sub

        For Each seg As XmlNode In segments.SelectNodes("segment")
            Dim fid = seg.Attributes?("file_name")
            ' Only segments that have a file_name attribute are changed. The lowercase form
            ' ignores the current culture.
            If fid IsNot Nothing Then fid.Value = fid.Value.ToLowerInvariant()
        Next

    End Sub

    Private Sub SaveXmlDocument(path As String, doc As XmlDocument)

        ' Writes indented UTF-8 without a byte order mark. The Using block closes the file when
        ' saving ends, including when it throws.
        Dim settings As New XmlWriterSettings() With {
        .Indent = True,
        .Encoding = New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False)
    }

        Using w = XmlWriter.Create(path, settings)
            doc.Save(w)
        End Using

    End Sub

End Class
