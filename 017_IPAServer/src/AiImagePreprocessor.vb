' Turns one invoice file into a list of user prompts for an AI model, each carrying a link to an
' uploaded image or PDF. PrepareImagePrompts picks a handler by file extension, and each handler
' uploads through the AzureBlobHelper built in the constructor. JPEG and PNG files are uploaded as
' they are, TIFF files are converted to PDF first, and PDFs are rendered page by page to JPEGs
' with one prompt per page. Every handler appends to the shared _prompts list, which is never
' cleared, so repeated calls on one instance return the same list with prompts from all earlier
' files.
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Models
Imports GdPicture14
Imports pelvozo.logging
Imports System.IO

Public Class AiImagePreprocessor
    Private ReadOnly _blobHelper As AzureBlobHelper
    ''' <summary>
    ''' Returned directly to the caller, so later calls keep adding to a list the caller already
    ''' holds.
    ''' </summary>
    Private ReadOnly _prompts As New List(Of KiPrompt)
    ''' <summary>
    ''' GetTempPath ends with a directory separator; rendered PDF pages are written here.
    ''' </summary>
    Private ReadOnly _tempDirectory As String = Path.GetTempPath() ' Temp directory for generated files


    Public Sub New()
        ' The connection string must be set in GlobalSettings before construction, otherwise no
        ' uploader can be made and the constructor throws.
        Dim csIpasuite01 As String = GlobalSettings.csIpasuite01

        If String.IsNullOrWhiteSpace(csIpasuite01) Then
            Throw New Exception("Azure Blob Storage connection string (ConnectionString_ipasuite01) has not been initialized.")
        End If
        ' Uploads go to the container named bilder.
        _blobHelper = New AzureBlobHelper(csIpasuite01, "bilder")
    End Sub


    Public Function PrepareImagePrompts(inputFile As String) As List(Of KiPrompt)

        ' Check if file exists
        If String.IsNullOrWhiteSpace(inputFile) OrElse Not File.Exists(inputFile) Then
            Throw New FileNotFoundException("Das angegebene Bild konnte nicht gefunden werden.", inputFile)
        End If

        ' The extension is lowercased so .JPG and .Pdf still match; only .tif is listed for TIFF,
        ' so a .tiff file falls to the unsupported case.
        Dim ext = Path.GetExtension(inputFile).ToLowerInvariant()
        Select Case ext
            Case ".jpg", ".jpeg", ".png"
                HandleRegularImage(inputFile)
            Case ".pdf"
                HandlePDF(inputFile)
            Case ".tif"
                HandleTiffImage(inputFile)
            Case Else
                Throw New Exception($"Nicht unterstützter Dateityp: {ext}")
        End Select

        ' Return the prompts
        Return _prompts
    End Function

    Private Sub HandleRegularImage(inputFile As String)
        ' Uploads into the bilder subfolder with a read-only SAS link valid for 10 minutes, so the
        ' AI service must fetch the image within that window.
        Dim uploadResult = _blobHelper.UploadImageAndGetUrl(inputFile, "bilder", True, 10)
        If Not uploadResult.Success Then Throw New Exception(uploadResult.ExceptionMessage)
        Dim imageUrl As String = uploadResult.Result
        Dim initialPrompt As New KiPrompt With {
            .role = "user",
            .content = "Im Anhang befinden sich ein oder mehrere Rechnungsbilder. Analysiere die Bilder auf inhaltliche Daten der Rechnungen. Gib mir die Ergebnisse so zurück, dass ich sie als Kosten auf verschiedene Kostenstellen aufteilen kann.",
            .image_url = imageUrl
        }
        _prompts.Add(initialPrompt)
    End Sub


    Private Sub HandleTiffImage(inputFile As String)
        Try
            ' Check if the file already exists in the temp directory
            Dim tempFile As String = Path.GetTempPath() & Path.GetFileName(inputFile)
            If File.Exists(tempFile) Then File.Delete(tempFile)
            File.Copy(inputFile, tempFile)
            GlobalSettings.AllTempDocsToDeleteAfterProgramEnd.Add(tempFile)

            ' Convert to PDF
            zalratec.gd_routines.ConvertImagefileToXXX(tempFile, "tiff")
            ' Reads <temp>\<name>.pdf, so it relies on the conversion above having written that
            ' PDF next to the copy; for scan.tif that is scan.pdf in the temp folder.
            Dim uploadResult = _blobHelper.UploadImageAndGetUrl(Path.GetTempPath & Path.GetFileNameWithoutExtension(inputFile) &
                        ".pdf", "bilder", True, 10)

            If Not uploadResult.Success Then
                Throw New Exception(uploadResult.ExceptionMessage)
            End If
            Dim imageUrl As String = uploadResult.Result
            Dim initialPrompt As New KiPrompt With {
            .role = "user",
            .content = "Im Anhang befinden sich ein oder mehrere Rechnungsbilder. Analysiere die Bilder auf inhaltliche Daten der Rechnungen. Gib mir die Ergebnisse so zurück, dass ich sie als Kosten auf verschiedene Kostenstellen aufteilen kann.",
            .image_url = imageUrl
        }
            _prompts.Add(initialPrompt)
            Try
                File.Delete(tempFile)
            Catch
                ' ignore
            End Try
        Catch ex As Exception

        End Try

    End Sub


    Private Sub HandlePDF(inputFile As String)
        Dim pdf As New GdPicturePDF()
        Dim img As New GdPictureImaging()
        Try
            If pdf.LoadFromFile(inputFile) <> GdPictureStatus.OK Then
                Throw New Exception("Fehler beim Laden der PDF.")
            End If

            Dim pageCount As Integer = pdf.GetPageCount()

            ' GdPicture pages are numbered from 1, and SelectPage returning 0 means OK; pages that
            ' fail to select or render are skipped and get no prompt.
            For i As Integer = 1 To pageCount
                If pdf.SelectPage(i) = 0 Then
                    ' Rendered at 200 DPI; a 15-inch-wide page gives 3000 pixels and is scaled
                    ' down to 2500 below, while an A4 page at about 1654 pixels is kept as it is.
                    Dim imgId As Integer = pdf.RenderPageToGdPictureImage(200, True)
                    If imgId > 0 Then
                        If img.GetWidth(imgId) > 2500 Then
                            ' Height is scaled with the width; if resizing does not return OK, the
                            ' page is skipped.
                            If img.ResizeWidthRatio(imgId, 2500, System.Drawing.Drawing2D.InterpolationMode.Bicubic) <> 0 Then
                                Continue For
                            End If
                        End If

                        ' The name depends only on the page number, so each document reuses the
                        ' same names; the file is deleted right after a successful upload.
                        Dim outFile As String = Path.Combine(_tempDirectory, $"page_{i}.jpg")
                        If img.SaveAsJPEG(imgId, outFile, 90) <> GdPictureStatus.OK Then
                            GlobalSettings.AllTempDocsToDeleteAfterProgramEnd.Add(outFile)
                            img.ReleaseGdPictureImage(imgId)
                        Else
                            img.ReleaseGdPictureImage(imgId)
                            Dim uploadResult = _blobHelper.UploadImageAndGetUrl(outFile, "bilder", True, 10)
                            If Not uploadResult.Success Then
                                Throw New Exception(uploadResult.ExceptionMessage)
                            End If
                            Dim imageUrl As String = uploadResult.Result
                            ' Each page gets its own prompt numbered i of pageCount, so the model
                            ' can tell the pages apart.
                            Dim prompt As New KiPrompt With {
                            .role = "user",
                            .content = $"Bild {i} von {pageCount}. Analysiere dieses Bild, indentifiziere und extrahiere alle inhaltlichen Informationen.",
                            .image_url = imageUrl
                        }

                            _prompts.Add(prompt)

                            Try
                                File.Delete(outFile)
                            Catch
                                ' ignore
                            End Try
                        End If
                    End If
                End If
            Next
        Finally
            ' Release resources
            Try
                ' Errors from disposing are ignored so they cannot replace an exception thrown in
                ' the page loop.
                pdf.Dispose()
            Catch
                ' ignore
            End Try
            Try
                img.Dispose()
            Catch
                ' ignore
            End Try
        End Try
    End Sub

End Class
