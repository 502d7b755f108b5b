' Maintains a GdPicture ADR template database file. It recognises documents by comparing page one
' against stored templates ("fingerprints"). Each method turns a PDF (page one rendered at 300
' dpi) or a TIFF into an in-memory GdPicture image. It then matches that image, builds a new
' template from it (whole page, a cropped area or a composed strip image), adds it to an existing
' template, or deletes a template by id. All methods except the delete share one GdPictureImaging
' instance: they load or start a configuration, the changing ones save it back only when no error
' was flagged, and then they dispose and recreate the instance. Outcomes come back through the
' Success, HasError, HasException and message fields of an OperationalResult rather than as thrown
' exceptions.
Imports System.IO

Namespace TemplateMananger
Public Class TemplateManagerRoutines

    ''' <summary>
    ''' Holds the loaded template configuration between the load and save steps of one call. Because
    ''' it is Shared, every caller uses the same instance, and each method except the delete
    ''' replaces it with a fresh one before returning.
    ''' </summary>
    Public Shared oGdPictureImaging As New GdPicture14.GdPictureImaging()

    ''' <summary>
    ''' Finds the stored template closest to page one of FileToProcess. On a match Result is "1" and
    ''' ResultMessage is "id;tag;confidence;imagecount", e.g. "3;Invoice;87;2", with the same values
    ''' also added to ResultMessages as labelled lines. No match gives Success False and HasError
    ''' False. A missing or unloadable database gives HasError True.
    ''' </summary>
    Public Shared Function CheckFingerprintExists(_db As String, FileToProcess As String) As pelvozo.logging.OperationalResult(Of String)
        Dim output As New pelvozo.logging.OperationalResult(Of String)

        If File.Exists(_db) Then
            Try
                Dim closestTemplate As String = String.Empty
                Dim closestTemplateName As String = String.Empty
                Dim confidenceFoundTemplate As Integer = 0
                Dim imagesFoundTemplate As Integer = 0
                Dim gdpicturePDF As Integer = 0

                ' The extension check ignores case. Any extension other than .pdf, .tif or .tiff
                ' leaves the handle at 0, and the result then comes back with no flag or message
                ' set.
                If Path.GetExtension(FileToProcess).ToLower = ".pdf" Then
                    Dim pdfObj As New GdPicture14.GdPicturePDF
                    If pdfObj.LoadFromFile(FileToProcess, False) = GdPicture14.GdPictureStatus.OK Then
                        pdfObj.SelectPage(1)
                        gdpicturePDF = pdfObj.RenderPageToGdPictureImage(300, True, 0)
                    End If
                    pdfObj.CloseDocument()
                ElseIf Path.GetExtension(FileToProcess).ToLower = ".tif" Or Path.GetExtension(FileToProcess).ToLower = ".tiff" Then
                    Dim image2 As Integer = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)

                    gdpicturePDF = image2
                End If

                ' A handle of 0 means the PDF did not load or the TIFF could not be read, so
                ' matching is skipped.
                If gdpicturePDF <> 0 Then
                    ' Clears any templates still held by the shared instance before loading, so
                    ' matching only sees the templates from _db.
                    oGdPictureImaging.ADRStartNewTemplateConfig()

                    If oGdPictureImaging.ADRLoadTemplateConfig(_db) = True Then
                        ' With zero templates nothing is written to the output, so the caller gets
                        ' Success False and an empty message.
                        If oGdPictureImaging.ADRGetTemplateCount > 0 Then
                            Dim foundTemplate As Integer = oGdPictureImaging.ADRGetCloserTemplateForGdPictureImage(gdpicturePDF)
                            If foundTemplate <> 0 Then
                                closestTemplate = foundTemplate.ToString
                                closestTemplateName = oGdPictureImaging.ADRGetTemplateTag(foundTemplate)
                                ' The confidence is rounded to two decimals and then stored in an
                                ' Integer, so 87.456 becomes 87.46 and finally 87.
                                confidenceFoundTemplate = Math.Round(oGdPictureImaging.ADRGetLastConfidence, 2)
                                ' closestTemplate is the string form of the id and is converted
                                ' back to a number for this call.
                                imagesFoundTemplate = oGdPictureImaging.ADRGetTemplateImageCount(closestTemplate)

                                oGdPictureImaging.ReleaseGdPictureImage(gdpicturePDF)
                                oGdPictureImaging.ReleaseGdPictureImage(foundTemplate)
                                oGdPictureImaging.TiffCloseMultiPageFile(gdpicturePDF)
                                oGdPictureImaging.TiffCloseMultiPageFile(foundTemplate)
                                oGdPictureImaging.ReleaseGdPictureImage(gdpicturePDF)

                                output.Success = True
                                output.Result = "1"
                                output.ResultMessage = closestTemplate & ";" & closestTemplateName & ";" & confidenceFoundTemplate & ";" & imagesFoundTemplate

                                output.ResultMessages.Add("ID: " + closestTemplate)
                                output.ResultMessages.Add("Template Name: " + closestTemplateName)
                                output.ResultMessages.Add("Confidence: " & confidenceFoundTemplate)
                                output.ResultMessages.Add("Images in Fingerprint: " & imagesFoundTemplate)
                            Else
                                output.HasError = False
                                output.Success = False
                                output.ResultMessage = "No Matching Fingerprint Found"
                            End If
                        End If
                    Else
                        output.HasError = True
                        output.Success = False
                        output.ResultMessage = "No Fingerprints found inside Image Database"
                    End If
                End If

            Catch ex As Exception
                output.HasException = True
                output.ExceptionMessage = ex.Message
            End Try
        Else
            output.Success = False
            output.HasError = True
            output.ResultMessage = "No Image Database Found"
        End If

        ' Runs after the Try even when an exception was caught. Replacing the instance means the
        ' next call starts without this call's loaded templates.
        oGdPictureImaging.Dispose()
        oGdPictureImaging = New GdPicture14.GdPictureImaging()

        Return output
    End Function
    ''' <summary>
    ''' Creates one new template tagged TemplateTag from the whole of page one of FileToProcess and
    ''' saves the database. If _db does not exist, a new configuration is started, so the save
    ''' creates the file.
    ''' </summary>
    Public Shared Function CreateNewFingerprint(_db As String, FileToProcess As String, TemplateTag As String) As pelvozo.logging.OperationalResult(Of String)

        Dim output As New pelvozo.logging.OperationalResult(Of String)
        Try
            If File.Exists(_db) Then
                oGdPictureImaging.ADRLoadTemplateConfig(_db)
            Else
                oGdPictureImaging.ADRStartNewTemplateConfig()
            End If

            'Adding New Template Entry into Image Database
            Dim newTemplateEntry As Integer = oGdPictureImaging.ADRCreateTemplateEmpty()
            ' The empty template exists before the image is known to load. If loading fails, the
            ' save is skipped and the entry is dropped along with the instance, so it never
            ' reaches the file.
            oGdPictureImaging.ADRSetTemplateTag(newTemplateEntry, TemplateTag)

            'Prepare Temporary Image for adding into Image Template
            Dim tmpImage As Integer = 0
            If Path.GetExtension(FileToProcess).ToLower = ".pdf" Then
                Dim pdfObj As New GdPicture14.GdPicturePDF
                If pdfObj.LoadFromFile(FileToProcess, False) = GdPicture14.GdPictureStatus.OK Then
                    pdfObj.SelectPage(1)
                    tmpImage = pdfObj.RenderPageToGdPictureImage(300, True, 0)
                End If
                pdfObj.CloseDocument()
            ElseIf Path.GetExtension(FileToProcess).ToLower = ".tif" Or Path.GetExtension(FileToProcess).ToLower = ".tiff" Then
                tmpImage = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)
            End If

            If tmpImage <> 0 Then
                oGdPictureImaging.SelectPage(tmpImage, 1)
                oGdPictureImaging.ADRAddGdPictureImageToTemplate(newTemplateEntry, tmpImage)
                If TemplateTag <> "" Then
                    oGdPictureImaging.ADRSetTemplateTag(newTemplateEntry, TemplateTag)
                End If
                oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
            Else
                output.HasError = True
                output.ResultMessage = "Add new Fingerprint Template to DB failed"
            End If

            oGdPictureImaging.TiffCloseMultiPageFile(tmpImage)
            oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
            ' HasError is set only when no image could be prepared. An exception jumps to the
            ' Catch and skips this save as well.
            If output.HasError = False Then
                oGdPictureImaging.ADRSaveTemplateConfig(_db)

                output.Success = True
                output.HasError = False
                output.ResultMessage = "Add new Fingerprint Template to DB done"
            End If
        Catch ex As Exception
            output.HasException = True
            output.ExceptionMessage = ex.Message
        End Try

        oGdPictureImaging.Dispose()
        oGdPictureImaging = New GdPicture14.GdPictureImaging()

        Return output
    End Function
    ''' <summary>
    ''' Works like CreateNewFingerprint but builds the template from part of page one. That part is
    ''' either the rectangle in rect or a composite of the page top with the header and footer
    ''' strips. rect holds left, top, width and height in pixels of the loaded image (300 dpi for
    ''' PDFs).
    ''' </summary>
    Public Shared Function CreateNewFingerprintTEILBILD(_db As String, FileToProcess As String, TemplateTag As String, Optional rect As List(Of Integer) = Nothing) As pelvozo.logging.OperationalResult(Of String)

        Dim output As New pelvozo.logging.OperationalResult(Of String)
        Try
            If File.Exists(_db) Then
                oGdPictureImaging.ADRLoadTemplateConfig(_db)
            Else
                oGdPictureImaging.ADRStartNewTemplateConfig()
            End If

            'Adding New Template Entry into Image Database
            Dim newTemplateEntry As Integer = oGdPictureImaging.ADRCreateTemplateEmpty()
            oGdPictureImaging.ADRSetTemplateTag(newTemplateEntry, TemplateTag)

            'Prepare Temporary Image for adding into Image Template
            Dim tmpImage As Integer = 0
            If Path.GetExtension(FileToProcess).ToLower = ".pdf" Then
                Dim pdfObj As New GdPicture14.GdPicturePDF
                If pdfObj.LoadFromFile(FileToProcess, False) = GdPicture14.GdPictureStatus.OK Then
                    pdfObj.SelectPage(1)
                    tmpImage = pdfObj.RenderPageToGdPictureImage(300, True, 0)
                End If
                pdfObj.CloseDocument()
            ElseIf Path.GetExtension(FileToProcess).ToLower = ".tif" Or Path.GetExtension(FileToProcess).ToLower = ".tiff" Then
                tmpImage = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)
            End If

            If tmpImage <> 0 Then
                oGdPictureImaging.SelectPage(tmpImage, 1)
                ' Needs four entries. An empty list takes the composite path, while a list of one
                ' to three entries throws on indexing and is reported by the Catch.
                If rect IsNot Nothing AndAlso rect.Count <> 0 Then
                    Dim newImage As Integer = oGdPictureImaging.CreateClonedGdPictureImageArea(tmpImage, rect(0), rect(1), rect(2), rect(3))
                    ' Every image added in this method is converted to 1 bit per pixel first.
                    oGdPictureImaging.ConvertTo1Bpp(newImage)
                    ' Writes a copy of the crop to a fixed local path. The template receives the
                    ' in-memory image, not this file.
                    oGdPictureImaging.SaveAsTIFF(newImage, "C:\temp\tmp.tif", GdPicture14.TiffCompression.TiffCompressionAUTO)

                    oGdPictureImaging.ADRAddGdPictureImageToTemplate(newTemplateEntry, newImage)
                    If TemplateTag <> "" Then
                        oGdPictureImaging.ADRSetTemplateTag(newTemplateEntry, TemplateTag)
                    End If
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
                    oGdPictureImaging.ReleaseGdPictureImage(newImage)
                Else

                    ' Both values are lengths in centimetres, turned into pixels by dividing by
                    ' 2.54 and multiplying by the DPI. At 300 dpi, 5 gives about 591 px and 4
                    ' about 472 px.
                    Dim tmpHeaderFooterSize As Integer = 5
                    Dim tmpPaperSize As Integer = 4
                    Dim tmpDPI As Integer = oGdPictureImaging.GetVerticalResolution(tmpImage)
                    ' Computes the page height as pixels / DPI * 2.54, rounded to an Integer. An
                    ' A4 page at 300 dpi is 3508 px high, giving 29.7 → 30, so the header/footer
                    ' size becomes 10 (about 1181 px).
                    Dim tmpHeightInch As Integer = oGdPictureImaging.GetHeight(tmpImage) / tmpDPI * 2.54

                    If tmpHeightInch > 15 Then
                        tmpHeaderFooterSize = 10
                    End If

                    ' Header strip: full width, covering the top tmpPaperSize centimetres of the
                    ' page (about 472 px at 300 dpi).
                    Dim tmpImageHeader As Integer = oGdPictureImaging.CreateClonedGdPictureImageArea(tmpImage, 0, 0, oGdPictureImaging.GetWidth(tmpImage), (tmpPaperSize / 2.54 * tmpDPI))
                    oGdPictureImaging.ConvertTo1Bpp(tmpImageHeader)

                    ' Footer strip: the bottom eighth of the page, starting at 7/8 of its height.
                    ' For 3508 px it starts near 3070 and is about 439 px tall.
                    Dim tmpImageFooter As Integer = oGdPictureImaging.CreateClonedGdPictureImageArea(tmpImage, 0, (oGdPictureImaging.GetHeight(tmpImage) / 8 * 7), oGdPictureImaging.GetWidth(tmpImage), (oGdPictureImaging.GetHeight(tmpImage) / 8))
                    oGdPictureImaging.ConvertTo1Bpp(tmpImageFooter)

                    ' Base image: the top of the page, tall enough for header, header/footer size
                    ' and footer. With the A4 numbers above that is about 472 + 1181 + 439 ≈ 2092
                    ' px.
                    Dim tmpImageFullFingerprint As Integer = oGdPictureImaging.CreateClonedGdPictureImageArea(tmpImage, 0, 0, oGdPictureImaging.GetWidth(tmpImage), (((tmpPaperSize / 2.54 * tmpDPI) + ((tmpHeaderFooterSize / 2.54) * tmpDPI) + ((oGdPictureImaging.GetHeight(tmpImage)) / 8))))
                    oGdPictureImaging.ConvertTo1Bpp(tmpImageFullFingerprint)

                    ' Draws the footer over the base, starting at the header/footer offset (about
                    ' 1181 px down with size 10 at 300 dpi).
                    oGdPictureImaging.DrawGdPictureImage(tmpImageFooter, tmpImageFullFingerprint, 0, (tmpHeaderFooterSize / 2.54) * tmpDPI, oGdPictureImaging.GetWidth(tmpImageFooter), oGdPictureImaging.GetHeight(tmpImageFooter), System.Drawing.Drawing2D.InterpolationMode.Default)
                    ' Draws the header below that, at header plus header/footer offset (about 472
                    ' + 1181 ≈ 1653 px). This composed image is what gets added to the template.
                    oGdPictureImaging.DrawGdPictureImage(tmpImageHeader, tmpImageFullFingerprint, 0, (tmpPaperSize / 2.54 * tmpDPI) + ((tmpHeaderFooterSize / 2.54) * tmpDPI), oGdPictureImaging.GetWidth(tmpImageHeader), oGdPictureImaging.GetHeight(tmpImageHeader), System.Drawing.Drawing2D.InterpolationMode.Default)
                    oGdPictureImaging.SaveAsTIFF(tmpImageFullFingerprint, "C:\temp\tmp.tif", GdPicture14.TiffCompression.TiffCompressionAUTO)

                    oGdPictureImaging.ADRAddGdPictureImageToTemplate(newTemplateEntry, tmpImageFullFingerprint)
                    If TemplateTag <> "" Then
                        oGdPictureImaging.ADRSetTemplateTag(newTemplateEntry, TemplateTag)
                    End If
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImageFullFingerprint)
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImageFooter)
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImageHeader)

                End If
            Else
                output.HasError = True
                output.ResultMessage = "Adding TS Template to DB failed"
            End If

            oGdPictureImaging.TiffCloseMultiPageFile(tmpImage)
            oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
            ' Saves only when an image was prepared; otherwise the new empty template is dropped
            ' with the instance.
            If output.HasError = False Then
                oGdPictureImaging.ADRSaveTemplateConfig(_db)

                output.Success = True
                output.HasError = False
                output.ResultMessage = "Adding TS Template to Image DB done"
            End If
        Catch ex As Exception
            output.HasException = True
            output.ExceptionMessage = ex.Message
        End Try

        oGdPictureImaging.Dispose()
        oGdPictureImaging = New GdPicture14.GdPictureImaging()

        Return output
    End Function

    ''' <summary>
    ''' Deletes one template by id using its own GdPictureImaging instance, leaving the shared
    ''' instance untouched. Success is set only when both the delete and the save report OK. If
    ''' either fails, the result carries no flag or message.
    ''' </summary>
    Public Shared Function DeleteTemplateFromImageDB(_pathToImageDB As String, TemplateID As String) As pelvozo.logging.OperationalResult(Of String)
        Dim output As New pelvozo.logging.OperationalResult(Of String)

        Try
            Dim docDeleter_GdPicture As New GdPicture14.GdPictureImaging

            If docDeleter_GdPicture.ADRLoadTemplateConfig(_pathToImageDB) Then
                If docDeleter_GdPicture.ADRGetTemplateCount > 0 Then
                    ' TemplateID is a String passed where the library expects a numeric template
                    ' id. VB converts it implicitly, and non-numeric text throws, which the Catch
                    ' reports.
                    docDeleter_GdPicture.ADRDeleteTemplate(TemplateID)
                    ' The delete call's own return value is not used; its outcome is read through
                    ' GetStat.
                    If docDeleter_GdPicture.GetStat = GdPicture14.GdPictureStatus.OK Then
                        docDeleter_GdPicture.ADRSaveTemplateConfig(_pathToImageDB)
                        If docDeleter_GdPicture.GetStat = GdPicture14.GdPictureStatus.OK Then
                            output.Success = True
                            output.ResultMessage = "Template deletion done"
                        End If
                    End If
                Else
                    output.HasError = True
                    output.ResultMessage = "No Templates in Image DB"
                End If
            Else
                output.HasError = True
                output.ResultMessage = "Deleting Template from Image DB failed. " + docDeleter_GdPicture.GetStat.ToString
            End If

        Catch ex As Exception
            output.HasException = True
            output.ExceptionMessage = ex.Message

        End Try

        Return output
    End Function
    ''' <summary>
    ''' Adds another image of page one of FileToProcess to the existing template TemplateID and
    ''' saves the database. With rect (left, top, width, height) the cropped 1-bpp area is added.
    ''' Without rect a top strip of the page is added once as is and, if it is not already bitonal,
    ''' a second time after conversion to 1 bpp.
    ''' </summary>
    Public Shared Function AddImageToFingerprint(_db As String, FileToProcess As String, TemplateID As String, Optional rect As List(Of Integer) = Nothing) As pelvozo.logging.OperationalResult(Of String)
        Dim output As New pelvozo.logging.OperationalResult(Of String)
        Try
            If File.Exists(_db) Then
                oGdPictureImaging.ADRLoadTemplateConfig(_db)
            Else
                oGdPictureImaging.ADRStartNewTemplateConfig()
            End If

            'Prepare Temporary Image for adding into Image Template
            Dim tmpImage As Integer = 0
            Dim tmpImageArea As Integer = 0
            If Path.GetExtension(FileToProcess).ToLower = ".pdf" Then
                Dim pdfObj As New GdPicture14.GdPicturePDF
                If pdfObj.LoadFromFile(FileToProcess, False) = GdPicture14.GdPictureStatus.OK Then
                    pdfObj.SelectPage(1)
                    tmpImage = pdfObj.RenderPageToGdPictureImage(300, True, 0)
                End If
                pdfObj.CloseDocument()
            ElseIf Path.GetExtension(FileToProcess).ToLower = ".tif" Or Path.GetExtension(FileToProcess).ToLower = ".tiff" Then
                tmpImage = oGdPictureImaging.CreateGdPictureImageFromFile(FileToProcess)
            End If

            If tmpImage <> 0 Then
                oGdPictureImaging.SelectPage(tmpImage, 1)

                ' Only Nothing is checked here, so an empty list also takes this branch and fails
                ' on rect(0), which the Catch reports.
                If IsNothing(rect) = False Then
                    tmpImageArea = oGdPictureImaging.CreateClonedGdPictureImageArea(tmpImage, rect(0), rect(1), rect(2), rect(3))
                    oGdPictureImaging.ConvertTo1Bpp(tmpImageArea)
                    oGdPictureImaging.SaveAsTIFF(tmpImageArea, "c:\temp\tmp.tif", GdPicture14.TiffCompression.TiffCompressionAUTO)

                    ' TemplateID is converted implicitly from String to the numeric id, as in the
                    ' delete method.
                    oGdPictureImaging.ADRAddGdPictureImageToTemplate(TemplateID, tmpImageArea)
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
                    oGdPictureImaging.ReleaseGdPictureImage(tmpImageArea)

                    Dim tmpTemplateTag As String = oGdPictureImaging.ADRGetTemplateTag(TemplateID)

                    Dim rectString As String = ";" & rect(0) & ";" & rect(1) & ";" & rect(2) & ";" & rect(3)
                    Dim newTemplateTag As String = tmpTemplateTag + rectString

                Else
                    ' Only the header/footer size is used here: 5, or 10 when the computed page
                    ' height is over 15.
                    Dim tmpHeaderFooterSize As Integer = 5
                    Dim tmpDPI As Integer = oGdPictureImaging.GetVerticalResolution(tmpImage)
                    Dim tmpHeightInch As Integer = oGdPictureImaging.GetHeight(tmpImage) / tmpDPI * 2.54

                    If tmpHeightInch > 15 Then
                        tmpHeaderFooterSize = 10
                    End If

                    ' Top strip of the page at full width: 5 cm (about 591 px at 300 dpi) or 10 cm
                    ' (about 1181 px) tall.
                    tmpImageArea = oGdPictureImaging.CreateClonedGdPictureImageArea(tmpImage, 0, 0, oGdPictureImaging.GetWidth(tmpImage), (tmpHeaderFooterSize / 2.54 * tmpDPI))

                    oGdPictureImaging.ADRAddGdPictureImageToTemplate(TemplateID, tmpImageArea)

                    ' A colour or greyscale strip therefore adds two images to the template and a
                    ' bitonal one adds one. The conversion works in place, so the second add uses
                    ' the converted pixels.
                    If Not oGdPictureImaging.IsBitonal(tmpImageArea) Then
                        oGdPictureImaging.ConvertTo1Bpp(tmpImageArea)
                        oGdPictureImaging.ADRAddGdPictureImageToTemplate(TemplateID, tmpImageArea)
                    End If

                    Dim tmpFoundImagesCount As Integer = oGdPictureImaging.ADRGetTemplateImageCount(TemplateID)

                End If
            Else
                output.HasError = True
                output.ResultMessage = "Temporary Image preparation for TS Template to DB failed"
            End If

            oGdPictureImaging.TiffCloseMultiPageFile(tmpImage)
            oGdPictureImaging.ReleaseGdPictureImage(tmpImage)
            oGdPictureImaging.ReleaseGdPictureImage(tmpImageArea)

            ' Reached when an image was prepared and no exception occurred. The added images reach
            ' the file by saving the whole configuration back to _db.
            If output.HasError = False Then
                oGdPictureImaging.ADRSaveTemplateConfig(_db)

                output.Success = True
                output.HasError = False
                output.ResultMessage = "Image added to Fingerprint"
            End If
        Catch ex As Exception
            output.HasException = True
            output.ExceptionMessage = ex.Message
        End Try

        oGdPictureImaging.Dispose()
        oGdPictureImaging = New GdPicture14.GdPictureImaging()

        Return output
    End Function

End Class
End Namespace
