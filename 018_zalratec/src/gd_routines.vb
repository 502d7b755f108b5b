' Wraps GdPicture14 document and imaging calls for PDF, TIFF and image files: merging, signing,
' format conversion, scaling, watermarking, page deletion, rotation and extraction, password
' protection, file embedding, metadata edits, QR reading and mark recognition. The class has no
' fields, so calls share no state apart from the files they read and write. Most routines return
' an OperationalResult(Of String) and report the outcome through its Success, HasError,
' HasException and message fields instead of throwing. Several edit a file in place: they save to
' a sibling path made of the original name plus a suffix and then move that file over the
' original. ExtractPagesFromTifToNewTif calls DeletePagesFromTif, and omr_GetChecked relies on
' GetAnchorImage and ICR.Get_Handwritten.
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports GdPicture14
Imports pelvozo

Imports pelvozo.logging
''' <summary>
''' Holds only Shared functions. Every GdPicture object is created inside the call that uses it, so
''' one call never depends on an object left behind by another.
''' </summary>
Public Class gd_routines

    ''' <summary>
    ''' Merges two PDFs.
    ''' Takes PDF Files as Input and stores the merges document as Outputfile. 
    ''' </summary>
    ''' <param name="FirstPDF">The path of the first document file by given as string</param>
    ''' <param name="SecondPDF">The path of the second document file by given as string</param>
    ''' <param name="OutFilename">The path of the resulting file by given as string</param>
    ''' <param name="deleteOrgfiles">Default: True, if you don'T want to delete the files after merging you need to give False</param>
    ''' <returns>OperationalResult(of String)</returns>
    ''' <remarks>Failure with exception in ExceptionMessage should be handled by callig system</remarks>
    Public Shared Function MergePDFs(FirstPDF As String, SecondPDF As String, OutFilename As String, OPTIONAL deleteOrgfiles As Boolean = True) As OperationalResult(Of String)
        ' Only a run that reaches the end of the Try block sets Success. An exception from
        ' loading, cloning, saving or deleting is caught and reported through HasException and
        ' ExceptionMessage, and Success is then left untouched.
        Dim result = New OperationalResult(Of String)
        Try
            Dim pdf1 As GdPicturePDF = New GdPicturePDF()
            Dim pdf2 As GdPicturePDF = New GdPicturePDF()

            Dim pdfResult As GdPicturePDF = New GdPicturePDF()

            pdf1.LoadFromFile(FirstPDF, True)
            pdf2.LoadFromFile(SecondPDF, True)
            pdfResult.NewPDF()
            'Stores the page count of pdfDoc1 and pdfDoc2 in page1 and page2 variables.
            Dim page1 As Integer = pdf1.GetPageCount()
            Dim page2 As Integer = pdf2.GetPageCount()

            Dim totalPage As Integer = Math.Max(page1, page2)
            'Merge the first document
            For i As Integer = 1 To page1
                ' Pages are cloned one at a time in source order, all of FirstPDF first and then
                ' all of SecondPDF, with page numbers starting at 1. A 3-page and a 2-page input
                ' therefore give 5 pages, and the second document's pages land at positions 4 and
                ' 5.
                pdfResult.ClonePage(pdf1, i)
            Next
            'Merge the second document
            For i As Integer = 1 To page2
                pdfResult.ClonePage(pdf2, i)
            Next

            ' The merged document is written to OutFilename before any source is closed or
            ' deleted. The inputs are therefore removed only after the merged file has been saved
            ' without an exception.
            pdfResult.SaveToFile(OutFilename)

            pdf1.CloseDocument()
            pdf2.CloseDocument()
            ' Deleting the inputs is the default; pass False to keep both. The source documents
            ' are closed before File.Delete runs on their paths.
            If deleteOrgfiles = True Then
                System.IO.File.Delete(FirstPDF)
                System.IO.File.Delete(SecondPDF)
            End If
            result.Success = True
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Loads the PDF at FileToProcess and adds a signature form field named Fieldname at the given
    ''' left, top, width and height. The parameters are untyped, so their values reach the library
    ''' call late-bound. A failed load sets HasError and a German message, and an exception sets
    ''' both HasException and HasError.
    ''' </summary>
    Public Shared Function AddDigitalSignatureFormField(ByVal FileToProcess, ByVal _Left, ByVal _Top, ByVal _Width, ByVal _Height, ByVal Fieldname) As OperationalResult(Of String)
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul gd_routines.Add_Digital_SignatureFormField: "
        Try
            Dim pdfDoc As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF()
            Dim status As GdPicture14.GdPictureStatus = pdfDoc.LoadFromFile(FileToProcess)
            If status = GdPictureStatus.OK Then
                pdfDoc.AddSignatureFormField(_Left, _Top, _Width, _Height, Fieldname)
                pdfDoc.Dispose()
            Else
                result.Success = False
                result.HasError = True
                result.ResultMessage = errtext & " PDF File konnte nicht geladen werden"
            End If
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
            result.Success = False
            result.HasError = True
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Reads the count and the properties of the digital signatures in the PDF Document
    ''' </summary>
    ''' <param name="FileToProcess">Path of the PDF Document</param>
    ''' <returns>Operational Result (of string)</returns>
    Public Shared Function GetDigitalSignatureCount(ByVal FileToProcess) As OperationalResult(Of String)
        ' Result carries the signature count as a string. ResultList gets one descriptive line for
        ' each signature whose properties could be read.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul gd_routines.Add_Digital_SignatureFormField: "
        Try
            Dim pdfDoc As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF()
            Dim status As GdPicture14.GdPictureStatus = pdfDoc.LoadFromFile(FileToProcess)
            If status = GdPictureStatus.OK Then

                Dim count As Integer
                ' GetSignatureCount returns the count, but the status of that call has to be read
                ' separately through GetStat. The count is used only when GetStat reports OK.
                count = pdfDoc.GetSignatureCount()
                status = pdfDoc.GetStat()

                If status = GdPictureStatus.OK Then
                    result.Success = True
                    result.Result = count.ToString
                    ' The loop bound is taken back from the count string through CDbl. Signature
                    ' indexes start at zero, so a count of 2 visits indexes 0 and 1, and a count
                    ' of 0 gives the range 0 to -1, which runs no iteration.
                    For i = 0 To CDbl(result.Result) - 1
                        If count > 0 Then
                            ' GetSignatureProperties fills these locals by reference. Their
                            ' starting values only show in the text if the call leaves a variable
                            ' untouched.
                            Dim signerName As String = ""
                            Dim signReason As String = ""
                            Dim signLocation As String = ""
                            Dim signContact As String = ""

                            Dim strFieldName As String = ""
                            Dim strFieldValue As String = ""
                            Dim hashAlgorithm As String = ""
                            Dim signFilter As String = ""

                            Dim fieldLeft As Single = 0
                            Dim fieldTop As Single = 0
                            Dim fieldWidth As Single = 0
                            Dim fieldHeight As Single = 0

                            Dim fieldPage As Integer = 0
                            Dim encoding As Integer = 0

                            Dim flagModification As Boolean = False
                            Dim flagCertificate As Boolean = False

                            Dim tmSigning As DateTime = Nothing
                            Dim tmStart As DateTime = Nothing
                            Dim tmEnd As DateTime = Nothing

                            Dim certLevel As PdfSignatureCertificationLevel = PdfSignatureCertificationLevel.PdfSignatureNoCertification

                            ' The library fills the arguments by position: field name, signer
                            ' details, rectangle, page, the two flags, value, hash algorithm, the
                            ' times, filter, encoding and certification level. Swapping two
                            ' variables of the same type here would quietly mislabel them in the
                            ' text.
                            status = pdfDoc.GetSignatureProperties(i, strFieldName, signerName, signReason, signLocation, signContact, fieldLeft, fieldTop, fieldWidth, fieldHeight, fieldPage, flagCertificate, flagModification, strFieldValue, hashAlgorithm, tmEnd, tmSigning, signFilter, encoding, tmStart, certLevel)

                            ' A signature whose properties cannot be read is skipped without any
                            ' message. ResultList can therefore hold fewer lines than the count in
                            ' Result.
                            If status = GdPictureStatus.OK Then
                                Dim text = "SignaturFeld von Page: " & fieldPage.ToString & " Links: " & fieldLeft.ToString & " Top: " & fieldTop.ToString
                                ' A zero width or height is reported in the text in place of the
                                ' field size.
                                If fieldWidth = 0 OrElse fieldHeight = 0 Then
                                    text = text & " Breite oder Höhe ist Null!"
                                Else
                                    text = text & " W: " & fieldWidth.ToString & " H: " & fieldHeight.ToString()
                                End If
                                text = text & " Zertifizierungsstufe: " & certLevel.ToString() & " "

                                ' flagCertificate selects the "Modify Access" wording and
                                ' flagModification selects the "Document Modified" wording. These
                                ' labels come only from this mapping.
                                If flagCertificate Then
                                    text = text & " Modify Access is Ok; "
                                Else
                                    text = text & " Modify Access is denied; "
                                End If
                                If flagModification Then
                                    text = text & " Document Modified; "
                                Else
                                    text = text & " Document unmodified; "
                                End If

                                ' The properties are appended in a fixed order and the line ends
                                ' with a semicolon. A caller that parses these lines depends on
                                ' this exact label sequence.
                                text = text & "SignFieldName: " & strFieldName & " SignerName: " & signerName & " SignReason: " & signReason & " SignLocation:" & signLocation & " SignContact: " & signContact & " SignValue: " & strFieldValue.ToString & " HashAlgorithm: " & hashAlgorithm.ToString & " SignFilter: " & signFilter.ToString & " Encoding: " & encoding.ToString & " StartSigningTime: " & tmStart.ToString() & " StartVerfycationTime: " & tmEnd.ToString() & " SignTime: " & tmSigning.ToString() & ";"

                                result.ResultList.Add(text)
                            End If

                        End If
                    Next
                Else
                    result.Success = False
                    result.HasError = True
                    result.ResultMessage = errtext & " Signature count failed" & " : " & status.ToString()
                End If

            Else
                result.Success = False
                result.HasError = True
                result.ResultMessage = errtext & " PDF File konnte nicht geladen werden"
            End If

            ' The document is disposed here on both the OK and the non-OK load path.
            pdfDoc.Dispose()
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
            result.Success = False
            result.HasError = True
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Digitale Signatur für PDF Dokument erzeugen
    ''' </summary>
    ''' <param name="FileToProcess">Pdf File to process. Anzapfen des Filestreams nicht möglich da dieser als CryptoStream bereits anliegt</param>
    ''' <param name="pfx_file">Zertifikats File als Stream angegeben. Anzapfen des Filestreams nicht möglich da dieser als CryptoStream bereits anliegt</param>
    ''' <param name="password">Password des Zertifikats als Stream angegeben. Anzapfen des Filestreams nicht möglich da dieser als CryptoStream bereits anliegt</param>
    ''' <param name="SignerName">Als "SignString" an Signatur anzufügen. In der Regel der Name des Signierenden</param>
    ''' <param name="Reason">Grund der Signatur. In der Regel entspricht das dem DocumentType "Genehmigung des Dokuments via IPA"</param>
    ''' <param name="Location">Herkunftsort des Signierenden</param>
    ''' <param name="ContactInfo">Kontakt PLZ-Ort des Signierenden</param>
    ''' <param name="showSignature">Indikator ob Signatur mit PageSelect, Left, Bottom, Height, Width auf das Dokument zu zeichnen ist, oder unsichtbar in Einstellung im Document abgelegt wird</param>
    ''' <param name="showValidationMark">Indikator ob Gültigkeitsmark, Namen und Kontaktdaten  anzuzeigen sind</param>
    ''' <param name="ImageSignature">Bildinhalt der als Unterschrifts-Image bei visualisierter Unterschrift auszugeben ist</param>
    ''' <param name="CertificationLevel">Zertifizerungsstufe der Digitalen Signatur: "Null", "Eins", "Zwei" oder "Drei"</param>
    ''' <param name="positionLeft">X-Achse - durch die es zeichnet Left. Left ist der Ankerpunkt unten links</param>
    ''' <param name="positionBottom">Y-Achse - durch die es zeichnet Bottom. Bottom ist der Ankerpunkt unten links</param>
    ''' <param name="height">Höhe des Ausgabefeldes in das die Signatur gezeichnet wird</param>
    ''' <param name="weidth">Breite des Ausgabefeldes in das die Signatur gezeichnet wird</param>
    ''' <param name="FileToStore">Das Dokument muss in eine neuen CryptoStream gespeichert werden, da sich angekommender CryptoStream bereits in verwerndung des Aufrufenden befindet</param>
    ''' <param name="validationMessage">Nachricht die dem Gültigkeitsstempel zu entnehmen ist.</param>
    ''' <returns>Operational Result (of string)</returns>
    Public Shared Function DigiSignPDF(ByVal FileToProcess As Object, ByVal pfx_file As Object, ByVal password As Object, ByVal SignerName As Object, ByVal Reason As Object, ByVal Location As Object, ByVal ContactInfo As Object, ByVal showSignature As Object, ByVal showValidationMark As Object, ByVal ImageSignature As Object, ByVal CertificationLevel As Object, ByVal positionLeft As Object, positionBottom As Object, height As Object, weidth As Object, FileToStore As Object, Optional validationMessage As Object = "PDF digitally signed by IT-SCom IPA-Suite", Optional TimestampServerUrl As Object = "", Optional TimestampServerUsername As Object = "", Optional TimestampServerPassword As Object = "", Optional SelectedPage As Object = 0) As OperationalResult(Of String)
        ' Every parameter is Object, so the comparisons and library calls below are resolved at
        ' run time. When a step fails, its message goes to ResultMessage with the GdPicture status
        ' appended, and the method disposes the document and returns at once.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul gd_routines.DigiSignPDF: "
        Try
            Dim pdfDoc As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF()
            ' The steps run in a fixed order: certificate, signer info, optional position, stamp
            ' text, optional image, validation mark, certification level, hash, optional timestamp
            ' and finally the signing save. Every early return below disposes pdfDoc first.
            Dim status As GdPicture14.GdPictureStatus = pdfDoc.LoadFromFile(FileToProcess)
            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " PDF File konnte nicht geladen werden"
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            ' The certificate and its password are passed together. Nothing else is configured
            ' unless this call succeeds.
            status = pdfDoc.SetSignatureCertificatePEM(pfx_file, password)
            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Certificate could not be loaded" & " : " & status.ToString()
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            status = pdfDoc.SetSignatureInfo(SignerName, Reason, Location, ContactInfo)
            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Signatur info not set" & " : " & status.ToString()
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            ' A position is set only for a visible signature. SelectedPage 0 means the last page
            ' and any other number is selected as given, so SelectedPage 0 on a 5-page PDF selects
            ' page 5.
            If showSignature = True Then
                If SelectedPage = 0 Then
                    pdfDoc.SelectPage(pdfDoc.GetPageCount())
                Else
                    pdfDoc.SelectPage(SelectedPage)
                End If
                ' SetSignaturePos takes left, bottom, width and height. weidth is therefore passed
                ' before height, although the method's parameter list names them the other way
                ' round.
                status = pdfDoc.SetSignaturePos(positionLeft, positionBottom, weidth, height)

                pdfDoc.SetOrigin(0)
                If status <> GdPictureStatus.OK Then
                    result.ResultMessage = errtext & " Signatur position could not be set" & " : " & status.ToString()
                    result.HasError = True

                    pdfDoc.Dispose()

                    Return result
                End If
            End If


            ' The validation message is set as black text with both alignment arguments set to
            ' centre. This happens whether or not the signature is visible.
            status = pdfDoc.SetSignatureText(validationMessage, "", 6, Color.Black, TextAlignment.TextAlignmentCenter, TextAlignment.TextAlignmentCenter, True)

            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Validation Message could not be set" & " : " & status.ToString()
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            ' An empty ImageSignature skips the stamp image. Otherwise the JPEG is added to the
            ' document first and the ID it returns is then bound as the signature stamp, so these
            ' two calls must stay in this order.
            If ImageSignature <> "" Then
                Dim ImageID As String = pdfDoc.AddJpegImageFromFile(ImageSignature)
                status = pdfDoc.GetStat()
                If status <> GdPictureStatus.OK Then
                    result.ResultMessage = errtext & " JPEG file could not be loaded" & " : " & status.ToString()
                    result.HasError = True

                    pdfDoc.Dispose()

                    Return result
                End If
                status = pdfDoc.SetSignatureStampImage(ImageID)
                If status <> GdPictureStatus.OK Then
                    result.ResultMessage = errtext & " JPEG file could not be applied" & " : " & status.ToString()
                    result.HasError = True

                    pdfDoc.Dispose()

                    Return result
                End If
            End If

            ' Both branches set the mark explicitly, so no earlier setting in the document carries
            ' over.
            If showValidationMark = True Then
                status = pdfDoc.SetSignatureValidationMark(True)
            Else
                status = pdfDoc.SetSignatureValidationMark(False)
            End If

            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Validation Mark could not be set" & " : " & status.ToString()
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            ' The level names are matched as exact strings. A value that matches no case sets no
            ' level and leaves status at the OK from the validation-mark step, so signing
            ' continues without an error.
            Select Case CertificationLevel
                Case "Zwei"
                    status = pdfDoc.SetSignatureCertificationLevel(GdPicture14.PdfSignatureCertificationLevel.PdfSignatureCertifiedAllowFormFilling)
                Case "Drei"
                    status = pdfDoc.SetSignatureCertificationLevel(GdPicture14.PdfSignatureCertificationLevel.PdfSignatureCertifiedAllowAnnotationsAndFormFilling)
                Case "Eins"
                    status = pdfDoc.SetSignatureCertificationLevel(GdPicture14.PdfSignatureCertificationLevel.PdfSignatureCertifiedNoChangesAllowed)
                Case "Null"
                    status = pdfDoc.SetSignatureCertificationLevel(GdPicture14.PdfSignatureCertificationLevel.PdfSignatureNoCertification)
            End Select

            ' Unlike the other steps, this message carries no status text.
            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Certification Level could not be set"
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            ' The hash algorithm is always SHA-256, whatever the caller passes.
            status = pdfDoc.SetSignatureHash(GdPicture14.PdfSignatureHash.PdfSignatureSha256)
            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Hash could not be set" & " : " & status.ToString()
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

            ' A timestamp server is used only when a URL is given and
            ' OtherFunctions.CheckUrlIfReachable reports it reachable. An unreachable server is
            ' skipped without a message, and the PDF is then signed without a timestamp.
            If TimestampServerUrl <> "" Then
                If OtherFunctions.CheckUrlIfReachable(TimestampServerUrl) Then
                    status = pdfDoc.SetSignatureTimestampInfo(TimestampServerUrl, TimestampServerUsername, TimestampServerPassword)
                    If status <> GdPictureStatus.OK Then
                        result.ResultMessage = errtext & " Timestamp could not be set" & " : " & status.ToString()
                        result.HasError = True

                        pdfDoc.Dispose()

                        Return result
                    End If
                End If
            End If

            ' Saving is the step that applies the signature, in detached PKCS#7 mode. It writes to
            ' FileToStore rather than to the path the document was loaded from.
            status = pdfDoc.SaveToFile(FileToStore, PdfSignatureMode.PdfSignatureSubfilterPkcs7Detached, True)

            If status = GdPictureStatus.OK Then
                ' Even the success message starts with the error prefix from errtext, so callers
                ' test Success rather than the text.
                result.ResultMessage = errtext & " Signed PDF saved "
                result.Success = True

                pdfDoc.Dispose()

                Return result
            Else
                result.ResultMessage = errtext & " Error on signing PDF " & " : " & status.ToString()
                result.HasError = True

                pdfDoc.Dispose()

                Return result
            End If

        Catch ex As Exception
            ' An exception stores both the Exception object and its message, and Success stays
            ' unset.
            result.ResultMessage = "Exception catched in modul " & errtext & " Exception : " & ex.Message
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Converts a Tiff Image to a image in the given ImageFormatToStore
    ''' </summary>
    ''' <param name="FileToProcess">Path to Image file to process</param>
    ''' <param name="ImageFormatToStore">ImageFormatToStore as String. Check declaration in application settings for usable formats</param>
    ''' <returns>Operational Result (of string)</returns>
    Public Shared Function ConvertImagefileToXXX(ByVal FileToProcess As String, ByVal ImageFormatToStore As String) As OperationalResult(Of String)
        ' The output is written next to the source with the same base name and the lowercased
        ' format as its extension. Success is decided afterwards by checking that this file
        ' exists.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul gd_routines.Convert Tif to :" & ImageFormatToStore
        Dim imageId As Integer
        ' The imaging object is created outside the Try block so that the image can be released
        ' after it on every path.
        Dim imaging As GdPicture14.GdPictureImaging = New GdPicture14.GdPictureImaging()
        Try
            ' Lowercasing lets "PNG" and "png" reach the same case below, and it also fixes the
            ' extension used in the existence check.
            ImageFormatToStore = ImageFormatToStore.ToLower
            imageId = imaging.CreateGdPictureImageFromFile(FileToProcess)
            Dim status As GdPicture14.GdPictureStatus
            status = Nothing

            'Check for Exif Orientation and if present rotate the image
            imaging.TagGetExifRotation(imageId)
            ' The EXIF rotation is read and then applied, so the image is saved upright. The
            ' status held at this point comes from ApplyExifRotation until a save call replaces
            ' it.
            status = imaging.ApplyExifRotation(imageId)

            ' A format that is not listed saves nothing, so the existence check below fails and
            ' the result is an error. "jpg" and "jpeg" share a case and the spelling given becomes
            ' the extension, so photo.tif with "JPEG" is saved as photo.jpeg.
            Select Case ImageFormatToStore
                Case "tiff"
                    status = imaging.SaveAsTIFF(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".tiff", GdPicture14.TiffCompression.TiffCompressionAUTO)
                Case "wmf"
                    status = imaging.SaveAsWMF(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".wmf")
                Case "jpg", "jpeg"
                    status = imaging.SaveAsJPEG(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & "." & ImageFormatToStore)
                Case "bmp"
                    status = imaging.SaveAsBMP(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".bmp")
                Case "pdf"
                    status = imaging.SaveAsPDF(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".pdf", False, "", "", "", "", "IPA-Suite")

                Case "exr"
                    status = imaging.SaveAsEXR(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".exr", GdPicture14.ExrCompression.ExrCompressionZip)
                Case "ico"
                    status = imaging.SaveAsICO(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".ico", System.Drawing.Color.White)
                Case "gif"
                    status = imaging.SaveAsGIF(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".gif")
                Case "png"
                    imaging.SaveAsPNG(imageId, IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & ".png", 6, False)
            End Select

            ' The expected path is rebuilt from the same folder, base name and format string. A
            ' new case passes this check only if it saves under "." plus the format string.
            If System.IO.File.Exists(IO.Path.GetDirectoryName(FileToProcess) & "\" & IO.Path.GetFileNameWithoutExtension(FileToProcess) & "." & ImageFormatToStore) = True Then
                result.ResultMessage = errtext & " completed Tifformat converted to:" & ImageFormatToStore & "."
                result.Success = True
            Else
                ' The status enum is joined into the message with &, so it shows as its numeric
                ' value rather than its name.
                result.ResultMessage = errtext & " failed check file and format. Returncode of Saving : " & status
                result.Success = False
                result.HasError = True
            End If

        Catch ex As Exception
            result.ResultMessage = "Exception catched in modul " & errtext & " : " & ex.Message
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
        End Try
        'Do not forget to release the GdPicture image

        imaging.ReleaseGdPictureImage(imageId)
        Return result
    End Function


    ''' <summary>
    ''' Add Watermark to PDF - Datei
    ''' </summary>
    ''' <param name="FileToProcess">Wasserzeichen werden direkt in Datei abgelegt</param>
    ''' <param name="str">String 1 zum Zeichnen in erste Zeile</param>
    ''' <param name="str2">Sting 2 zum Zeichnen in Zweite Zeile</param>
    ''' <returns>OperationalResult (of String)</returns>
    Public Shared Function AddDemoWatermarkToPDF(FileToProcess As String, str As String, str2 As String) As OperationalResult(Of String)

        ' The watermark is drawn and the document saved as FileToProcess plus ".tmp.pdf". That
        ' file then replaces the original, so the caller's path ends up holding the watermarked
        ' document.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul zalratec.Routines.AddWatermarkToPDF"

        Dim pdf1 = New GdPicture14.GdPicturePDF()

        Try

            'bei Failure ist der Status hier ungleich GdPictureStatus.OK
            Dim status As GdPicture14.GdPictureStatus = pdf1.LoadFromFile(FileToProcess)
            If status <> GdPictureStatus.OK Then
                result.ResultMessage = errtext & " Pdf not loaded"
                result.HasError = True
            Else
                Dim page_count As Integer = pdf1.GetPageCount()

                ' The origin and unit are set before any drawing, so the coordinates below are
                ' millimetres measured from the top-left corner of each page.
                pdf1.SetOrigin(GdPicture14.PdfOrigin.PdfOriginTopLeft)
                pdf1.SetMeasurementUnit(GdPicture14.PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
                ' The font is added once and reused on every page. The red fill (255, 0, 0) and
                ' text size 14 apply to all the DrawText calls that follow.
                Dim font_id As String = pdf1.AddStandardFont(GdPicture14.PdfStandardFont.PdfStandardFontHelveticaBold)

                pdf1.SetFillColor(CType(255, Byte), CType(0, Byte), CType(0, Byte))
                pdf1.SetTextSize(14)
                'Zeichnen der Wasserzeichen in PDF Seitenweise
                For p As Integer = 1 To page_count
                    ' Each page gets str at 10 mm and 60 mm from the top and str2 at 30 mm, all 5
                    ' mm from the left edge.
                    pdf1.SelectPage(p)
                    status = pdf1.DrawText(font_id, 5, 10, str)
                    status = pdf1.DrawText(font_id, 5, 30, str2)
                    status = pdf1.DrawText(font_id, 5, 60, str)

                    ' Only the status of the last DrawText on a page is checked. A non-OK status
                    ' leaves the loop and jumps past the save, so this run writes no new temp
                    ' file.
                    If status <> GdPicture14.GdPictureStatus.OK Then
                        GoTo nextDraw
                    End If
                Next

                'Wasserzeichen müssen hier in neue Datei gespeichert werden
                status = pdf1.SaveToFile(String.Concat(FileToProcess, ".tmp.pdf"))

                If status = GdPictureStatus.OK Then
                    result.ResultMessage = errtext & " watermarked pdf stored"
                    result.Success = True
                Else
                    result.ResultMessage = errtext & " Exception occured in saving the watermarked pdf: " & status.ToString()
                    result.HasError = True
                End If
            End If
' The replace step runs whenever a temp file exists, whether it is reached after the save or by
' the jump from the drawing loop. File.Copy overwrites the original, and the temp file is then
' deleted.
nextDraw:
            'Das Original wird durch das neue ersetzt
            If File.Exists(String.Concat(FileToProcess, ".tmp.pdf")) Then
                File.Copy(String.Concat(FileToProcess, ".tmp.pdf"), FileToProcess, True)
                File.Delete(String.Concat(FileToProcess, ".tmp.pdf"))
            End If

        Catch ex As Exception
            result.ResultMessage = "Exception catched in modul" & errtext & " : " & ex.Message
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
        End Try
        ' The document is closed and disposed after the Try block, so this happens on success, on
        ' error and after a caught exception.
        pdf1.CloseDocument()
        pdf1.Dispose()

        Return result
    End Function

    ''' <summary>
    ''' FileToProcess is scaled to WidthTarget/HeightTarget according to Specified Tresholde this is by default 199 mm width and 42 mm height please specifiy these values using the DPI of source.
    ''' </summary>
    ''' <param name="fileToProcess">Complete path to ToProcess file</param>
    ''' <param name="WidthTreshold">Width from which the image is scaled down</param>
    ''' <param name="HeightTreshold">Height from which the image is scaled down</param>
    ''' <param name="WidthTarget">Target width</param>
    ''' <param name="HeightTarget">Target height</param>
    ''' <param name="outputFileName">Path of the resulting file, its extension defines the format</param>
    ''' <param name="interpolation">"Hoch", "HochBicubic" or "HochBilinear"</param>
    ''' <returns>OperationalResult (of String)</returns>
    Public Shared Function ScaleImage(fileToProcess As String, WidthTreshold As Single, HeightTreshold As Single, WidthTarget As Single, HeightTarget As Single, outputFileName As String, interpolation As String, resolution As Single) As OperationalResult(Of String)

        ' The image is scaled in place on one handle in up to three steps: a first scale chosen
        ' from the thresholds and targets, then one corrective pass per side if that side still
        ' exceeds its target. The sizes come from GetWidth and GetHeight, which is why the summary
        ' asks callers to give the values in the source's DPI.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul zalratec.Routines.ScaleImage: "
        Dim imaging = New GdPicture14.GdPictureImaging()

        Dim imageId As Integer
        Try
            ' A zero handle is treated as a failed load and reported as "Source-file not located"
            ' without setting HasError.
            imageId = imaging.CreateGdPictureImageFromFile(fileToProcess)
            If imageId <> 0 Then
                ' The EXIF rotation is applied before measuring, so width and height below refer
                ' to the upright image.
                imaging.TagGetExifRotation(imageId)
                imaging.ApplyExifRotation(imageId)

                'Check imagesize (Loop exists in case of an errror in large image size due to wrong resolution tag !
                Dim width As Single = imaging.GetWidth(imageId)
                Dim height As Single = imaging.GetHeight(imageId)
                'Das Skalierungsverhältnis
                Dim Scaling As Single = 100
                Dim GreaterSide = ""
                ' A side is chosen only when both thresholds are positive: the width rule when
                ' WidthTarget is smaller than HeightTarget, otherwise the height rule. With
                ' thresholds 199/42 and targets 199/42, the height rule is chosen. If either
                ' threshold is zero or less, the empty case runs both rules.
                If WidthTreshold > 0 And HeightTreshold > 0 Then
                    If WidthTarget < HeightTarget Then
                        GreaterSide = "Width"
                    Else
                        GreaterSide = "Height"
                    End If
                End If

                Select Case GreaterSide
                    ' Both checks can fire here. When they do, the height result overwrites the
                    ' width result, so the last rule that applies wins.
                    Case ""
                        'Test if Width is too big -> will be sized down to max
                        If WidthTreshold > 0 And (WidthTarget <= HeightTarget Or HeightTarget = 0) Then 'WidthTarget = 0 indicates no special sizing but max sizing on WidthTreshold
                            ' The expression reduces to WidthTarget / width × 100. For example,
                            ' width 2000 and WidthTarget 1000 give 100 / (100 / 50) = 50, which
                            ' halves the image.
                            If width > WidthTreshold Then
                                'relative scaling on target width
                                Scaling = 100 / (100 / (100 / width * WidthTarget))
                            End If
                        End If
                        'Test if Height is too big -> will be sized down to max
                        If HeightTreshold > 0 And (HeightTarget <= WidthTarget Or WidthTarget = 0) Then 'HeightTarget = 0 indicates no special sizing but max sizing on HeightTreshold 
                            ' The height expression reduces the same way: height 840 and
                            ' HeightTarget 420 give 50 percent.
                            If height > HeightTreshold Then
                                'relative scaling on target height
                                Scaling = 100 / (100 / (100 / height * HeightTarget))
                            End If
                        End If
                    ' When the width side was chosen, only the width rule is evaluated here. The
                    ' height is left to the corrective pass below.
                    Case "Width"
                        'Test if Width is too big -> will be sized down to max
                        If WidthTreshold > 0 And (WidthTarget <= HeightTarget Or HeightTarget = 0) Then 'WidthTarget = 0 indicates no special sizing but max sizing on WidthTreshold
                            If width > WidthTreshold Then
                                'relative scaling on target width
                                Scaling = 100 / (100 / (100 / width * WidthTarget))
                            End If
                        End If

                    ' This mirrors the width case for the chosen height side.
                    Case "Height"
                        'Test if Height is too big -> will be sized down to max
                        If HeightTreshold > 0 And (HeightTarget <= WidthTarget Or WidthTarget = 0) Then 'HeightTarget = 0 indicates no special sizing but max sizing on HeightTreshold 
                            If height > HeightTreshold Then
                                'relative scaling on target height
                                Scaling = 100 / (100 / (100 / height * HeightTarget))
                            End If
                        End If
                End Select

                ' The interpolation string must be exactly one of the three names. Any other value
                ' skips scaling entirely, including both corrective passes below, which use the
                ' same names.
                Select Case interpolation
                    Case "Hoch"
                        imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.High)
                    Case "HochBicubic"
                        imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.HighQualityBicubic)
                    Case "HochBilinear"
                        imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.HighQualityBilinear)
                End Select

                'Sind neue Größen größer als max Größen dann nochmalige Anpassung

                width = imaging.GetWidth(imageId)
                height = imaging.GetHeight(imageId)

                ' The sizes are read again after the first scale. A side that is still larger than
                ' its target is scaled once more to exactly the target, but only when both that
                ' side's threshold and its target are non-zero. For example, width 1200 with
                ' WidthTarget 1000 gives 83.33 percent.
                If width > WidthTarget And WidthTreshold <> 0 And WidthTarget <> 0 Then
                    'Test if Width is too big -> will be sized down to max
                    'relative scaling on target width
                    Scaling = 100 / (100 / (100 / width * WidthTarget))
                    Select Case interpolation
                        Case "Hoch"
                            imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.High)
                        Case "HochBicubic"
                            imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.HighQualityBicubic)
                        Case "HochBilinear"
                            imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.HighQualityBilinear)
                    End Select
                End If

                ' The height correction mirrors the width pass, using HeightTarget and the height
                ' read after the first scale.
                If height > HeightTarget And HeightTreshold <> 0 And HeightTarget <> 0 Then
                    'Test if Height is too big -> will be sized down to max
                    'relative scaling on target height
                    Scaling = 100 / (100 / (100 / height * HeightTarget))
                    Select Case interpolation
                        Case "Hoch"
                            imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.High)
                        Case "HochBicubic"
                            imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.HighQualityBicubic)
                        Case "HochBilinear"
                            imaging.Scale(imageId, Scaling, Drawing2D.InterpolationMode.HighQualityBilinear)
                    End Select
                End If

                ' The resolution tag is set after scaling, so the saved file carries the caller's
                ' DPI for the new pixel size.
                imaging.SetHorizontalResolution(imageId, resolution)
                imaging.SetVerticalResolution(imageId, resolution)

                ' Any existing output is deleted first. An unsupported extension therefore leaves
                ' no output file at all.
                If File.Exists(outputFileName) Then
                    File.Delete(outputFileName)
                End If

                ' The format follows the lowercased extension of outputFileName. ".tiff_org" is
                ' saved as TIFF under the same name with ".tiff" as its extension. An extension
                ' that is not listed saves nothing, and the method still reports success.
                Select Case IO.Path.GetExtension(outputFileName).ToLower
                    Case ".tif"
                        imaging.SaveAsTIFF(imageId, outputFileName, GdPicture14.TiffCompression.TiffCompressionAUTO)
                    Case ".jpg", ".jpeg"
                        imaging.SaveAsJPEG(imageId, outputFileName)
                    Case ".png"
                        imaging.SaveAsPNG(imageId, outputFileName)
                    Case ".bmp"
                        imaging.SaveAsBMP(imageId, outputFileName)
                    Case ".gif"
                        imaging.SaveAsGIF(imageId, outputFileName)
                    Case ".wmf"
                        imaging.SaveAsWMF(imageId, outputFileName)
                    Case ".pdf"
                        imaging.SaveAsPDF(imageId, outputFileName, False, "", "", "", "", "")
                    Case ".tiff_org"
                        imaging.SaveAsTIFF(imageId, Path.ChangeExtension(outputFileName, ".tiff"), GdPicture14.TiffCompression.TiffCompressionAUTO)
                End Select
                result.Success = True
                result.ResultMessage = "image succesfully scaled and saved"
                result.HasException = False
            Else
                result.Success = False
                result.HasException = False
                result.ResultMessage = "Source-file not located"
            End If

        Catch ex As Exception
            result.Success = False
            result.ResultMessage = "exception occured in modul " + errtext + " : " + ex.Message
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
        End Try
        'Do not forget to release the GdPicture image
        imaging.ReleaseGdPictureImage(imageId)

        Return result
    End Function

    ''' <summary>
    ''' FileToProcess is read to all accessible Text into a String.
    ''' </summary>
    ''' <param name="FileToProcess">Path to original Document</param>
    ''' <returns>String</returns>
    Public Shared Function GetAllTextinPdfFile(FileToProcess As String) As OperationalResult(Of String)

        ' The extracted text is returned in ResultMessage, not in Result. A failed load sets
        ' HasError without a message.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul zalratec.Routines.GetAllTextInPDf"

        Try

            ' Using disposes the PDF object on every exit from this block, including exits by
            ' exception.
            Using pdfDocument = New GdPicturePDF()
                Dim status As GdPictureStatus = pdfDocument.LoadFromFile(FileToProcess)
                If status = GdPictureStatus.OK Then
                    Dim builder_pdf As New System.Text.StringBuilder
                    'Text anstückeln für jede Seite gesamten Text vorhanden
                    For pageNumber As Integer = 1 To pdfDocument.GetPageCount
                        ' Pages are selected one by one from 1 to GetPageCount, and each page's
                        ' text is followed by a line break. A 3-page file therefore yields three
                        ' blocks in page order.
                        pdfDocument.SelectPage(pageNumber)
                        builder_pdf.AppendLine(pdfDocument.GetPageText)
                    Next pageNumber
                    result.Success = True
                    result.ResultMessage = builder_pdf.ToString
                Else
                    result.Success = False
                    result.HasError = True
                End If
            End Using

        Catch ex As Exception
            result.Success = False
            result.ResultMessage = "Exception catched in modul " & errtext & " : " & ex.Message
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' PDF Konverter. Akzeptiert flienamen als Input und wandelt in das gewünschte Format um
    ''' </summary>
    ''' <param name="FileToProcess">Input Datei</param>
    ''' <param name="PDFConformanceString">Konformitätsstufe der PDF Datei. Default ist pdf ohne definierte Konformität.</param>
    ''' <returns>OperationalResult (of String)</returns>
    Public Shared Function ConvertFileToPDF(FileToProcess As String, Optional PDFConformanceString As String = "PDF",
                                            Optional DeleteOrgfile As Boolean = False, Optional OutputFile As String = "") As OperationalResult(Of String)
        ' The converter loads the source with a format picked from its extension and saves it as a
        ' PDF with the requested conformance.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul zalratec.Routines.CnvertXXXXtoPDF"


        Dim OrgFilename As String = ""
        'Orginal- Dateiname mit PDF Extension ersetzen 
        If OutputFile = "" Then
            ' Without OutputFile, the PDF is written beside the source with its extension changed,
            ' so letter.docx becomes letter.pdf in the same folder.
            OrgFilename = IO.Path.ChangeExtension(FileToProcess, ".pdf")
        Else
            OrgFilename = OutputFile
        End If

        Try

            'Bestimmen des InputDoccuemnet- Formats
            Dim inputformat As DocumentFormat
            inputformat = Nothing
            ' The path is lowercased before the extension is taken, so ".DOCX" matches. Any other
            ' extension leaves inputformat at Nothing.
            Select Case IO.Path.GetExtension(FileToProcess.ToLower)
                Case ".rtf"
                    inputformat = GdPicture14.DocumentFormat.DocumentFormatRTF
                Case ".doc"
                    inputformat = GdPicture14.DocumentFormat.DocumentFormatWORD
                Case ".docx"
                    inputformat = GdPicture14.DocumentFormat.DocumentFormatWORD_XML
                Case ".emf"
                    inputformat = GdPicture14.DocumentFormat.DocumentFormatWMF
            End Select

            'Bestimmen des PDF- Conformacy - Levels
            Dim conformance As PdfConformance
            conformance = Nothing
            ' Conformance names are matched as exact strings. An unknown name leaves conformance
            ' at Nothing.
            Select Case PDFConformanceString

                Case "PDF"
                    conformance = PdfConformance.PDF
                Case "PDF1_0"
                    conformance = PdfConformance.PDF1_0
                Case "PDF1_1"
                    conformance = PdfConformance.PDF1_1
                Case "PDF1_2"
                    conformance = PdfConformance.PDF1_2
                Case "PDF1_3"
                    conformance = PdfConformance.PDF1_3
                Case "PDF1_4"
                    conformance = PdfConformance.PDF1_4
                Case "PDF1_5"
                    conformance = PdfConformance.PDF1_5
                Case "PDF1_6"
                    conformance = PdfConformance.PDF1_6
                Case "PDF1_7"
                    conformance = PdfConformance.PDF1_7
                Case "PDF2_0"
                    conformance = PdfConformance.PDF2_0
                Case "PDFA1a"
                    conformance = PdfConformance.PDF_A_1a
                Case "PDFA1b"
                    conformance = PdfConformance.PDF_A_1b
                Case "PDFA2a"
                    conformance = PdfConformance.PDF_A_2a
                Case "PDFA2u"
                    conformance = PdfConformance.PDF_A_2u
                Case "PDFA2b"
                    conformance = PdfConformance.PDF_A_2b
                Case "PDFA3a"
                    conformance = PdfConformance.PDF_A_3a
                Case "PDFA3u"
                    conformance = PdfConformance.PDF_A_3u
                Case "PDFA3b"
                    conformance = PdfConformance.PDF_A_3b
            End Select

            Using converter As GdPictureDocumentConverter = New GdPictureDocumentConverter()
                Dim status = converter.LoadFromFile(FileToProcess, inputformat)
                If status = GdPictureStatus.OK Then
                    status = converter.SaveAsPDF(OrgFilename, conformance)
                    If status = GdPictureStatus.OK Then
                        result.HasError = False
                        result.Success = True
                        result.ResultMessage = errtext & " converted to pdf"
                        result.HasException = False
                        converter.CloseDocument()
                        ' The source is deleted only after a successful save and after
                        ' CloseDocument. A failed conversion always keeps the original.
                        If DeleteOrgfile = True Then
                            File.Delete(FileToProcess)
                        End If
                    Else
                        result.HasError = True
                        result.Success = False
                        result.ResultMessage = errtext & " failed " & status.ToString
                        result.HasException = False
                    End If
                Else
                    result.HasError = True
                    result.Success = False
                    result.ResultMessage = errtext & " failed " & status.ToString
                    result.HasException = False
                End If
            End Using
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            ' On an exception the message goes only to ExceptionMessage, with errtext in front of
            ' it, and ResultMessage is not set.
            result.ExceptionMessage = errtext & " Exception catched in modul " & ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Stream-based variant of ConvertFileToPDF with the same output path and conformance rules.
    ''' The source is read through a shared read stream and ConvertToPDF writes the PDF into a newly
    ''' created output stream.
    ''' </summary>
    Public Shared Function ConvertFileToPDF_v2(FileToProcess As String, Optional PDFConformanceString As String = "PDF",
                                           Optional DeleteOrgfile As Boolean = False, Optional OutputFile As String = "") As OperationalResult(Of String)
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul zalratec.Routines.CnvertXXXXtoPDF"
        Dim OrgFilename As String = ""
        'Orginal- Dateiname mit PDF Extension ersetzen 
        If OutputFile = "" Then
            OrgFilename = IO.Path.ChangeExtension(FileToProcess, ".pdf")
        Else
            OrgFilename = OutputFile
        End If

        Try
            Dim status As GdPictureStatus

            'Bestimmen des PDF- Conformacy - Levels
            Dim conformance As PdfConformance
            conformance = Nothing
            Select Case PDFConformanceString
                Case "PDF"
                    conformance = PdfConformance.PDF
                Case "PDF1_0"
                    conformance = PdfConformance.PDF1_0
                Case "PDF1_1"
                    conformance = PdfConformance.PDF1_1
                Case "PDF1_2"
                    conformance = PdfConformance.PDF1_2
                Case "PDF1_3"
                    conformance = PdfConformance.PDF1_3
                Case "PDF1_4"
                    conformance = PdfConformance.PDF1_4
                Case "PDF1_5"
                    conformance = PdfConformance.PDF1_5
                Case "PDF1_6"
                    conformance = PdfConformance.PDF1_6
                Case "PDF1_7"
                    conformance = PdfConformance.PDF1_7
                Case "PDF2_0"
                    conformance = PdfConformance.PDF2_0
                Case "PDFA1a"
                    conformance = PdfConformance.PDF_A_1a
                Case "PDFA1b"
                    conformance = PdfConformance.PDF_A_1b
                Case "PDFA2a"
                    conformance = PdfConformance.PDF_A_2a
                Case "PDFA2u"
                    conformance = PdfConformance.PDF_A_2u
                Case "PDFA2b"
                    conformance = PdfConformance.PDF_A_2b
                Case "PDFA3a"
                    conformance = PdfConformance.PDF_A_3a
                Case "PDFA3u"
                    conformance = PdfConformance.PDF_A_3u
                Case "PDFA3b"
                    conformance = PdfConformance.PDF_A_3b
            End Select

            Using converter As GdPictureDocumentConverter = New GdPictureDocumentConverter()

                ' FileShare.ReadWrite allows the source to be opened even while another handle has
                ' it open for writing.
                Using InputStream As Stream = File.Open(FileToProcess, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    ' File.Create creates or truncates the output before conversion starts, so a
                    ' failed conversion still leaves a file at OrgFilename.
                    Using OutputStream As Stream = File.Create(OrgFilename)

                        ' The extension is compared exactly as it is, so ".DOC" or ".Docx" fall
                        ' through to DocumentFormatUnknown.
                        If Path.GetExtension(FileToProcess) = ".doc" Then
                            status = converter.ConvertToPDF(InputStream, GdPicture14.DocumentFormat.DocumentFormatDOC, OutputStream, conformance)
                        ElseIf Path.GetExtension(FileToProcess) = ".docx" Then
                            status = converter.ConvertToPDF(InputStream, GdPicture14.DocumentFormat.DocumentFormatDOCX, OutputStream, conformance)
                        ElseIf Path.GetExtension(FileToProcess) = ".bmp" Then
                            status = converter.ConvertToPDF(InputStream, GdPicture14.DocumentFormat.DocumentFormatRTF, OutputStream, conformance)
                        ElseIf Path.GetExtension(FileToProcess) = ".emf" Then
                            status = converter.ConvertToPDF(InputStream, GdPicture14.DocumentFormat.DocumentFormatWMF, OutputStream, conformance)
                        Else
                            status = converter.ConvertToPDF(InputStream, GdPicture14.DocumentFormat.DocumentFormatUnknown, OutputStream, conformance)
                        End If

                        If status = GdPictureStatus.OK Then
                            result.HasError = False
                            result.Success = True
                            result.ResultMessage = errtext & " converted to pdf"
                            result.HasException = False
                        Else
                            result.HasError = True
                            result.Success = False
                            result.ResultMessage = errtext & " failed " & status.ToString
                            result.HasException = False
                        End If
                    End Using
                End Using
            End Using

            ' Deletion waits until the Using blocks have closed all streams, and it happens only
            ' when the conversion status was OK.
            If DeleteOrgfile = True And status = GdPictureStatus.OK Then
                File.Delete(FileToProcess)
            End If

        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = errtext & " Exception catched in modul " & ex.Message
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Akzeptiert pdf- Datei Namen als Parameter und wandelt die pdf-Datei in eine TIF- Datei um und speichert sie mit der Endung ".tif" ab. 
    ''' ist der Optionale Parameter"StorePath" angegeben so wird die TIF- Datei an die optional angegebenne Stelle abgespeichert.
    ''' </summary>
    ''' <param name="FileToProcess">Pfad der PDF-Datei</param>
    ''' <param name="StorePath">Optionaler Pfad der TIF-Datei</param>
    ''' <returns>OperationalResult (of String)</returns>
    Public Shared Function ConvertPdfToTif(FileToProcess As String, OPTIONAL StorePath As String = "") As OperationalResult(Of String)

        ' The whole PDF is converted into a TIFF by the document converter. When StorePath is
        ' given it is the full output path; otherwise the source path with ".tif" is used.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim errtext As String = "Fehler im Modul zalratec.Routines.ConvertPdfToTif"

        Try

            Using converter As New GdPictureDocumentConverter()

                Dim status As GdPictureStatus
                ' The input is always loaded as PDF, whatever its extension.
                status = converter.LoadFromFile(FileToProcess, GdPicture14.DocumentFormat.DocumentFormatPDF)
                If status = GdPictureStatus.OK Then
                    If StorePath = "" Then
                        ' For example, report.pdf becomes report.tif in the same folder.
                        status = converter.SaveAsTIFF(IO.Path.ChangeExtension(FileToProcess, ".tif"), GdPicture14.TiffCompression.TiffCompressionAUTO)
                        If status = GdPictureStatus.OK Then
                            result.Success = True
                            result.ResultMessage = "converted to " & IO.Path.ChangeExtension(FileToProcess, ".tif")
                        Else
                            result.Success = False
                            result.HasError = True
                            result.ResultMessage = "failed" & status.ToString
                        End If
                    Else
                        status = converter.SaveAsTIFF(StorePath, GdPicture14.TiffCompression.TiffCompressionAUTO)
                        If status = GdPictureStatus.OK Then
                            result.Success = True
                            result.ResultMessage = "converted to " & StorePath
                        Else
                            result.Success = False
                            result.HasError = True
                            result.ResultMessage = "failed" & status.ToString
                        End If
                    End If
                Else
                    result.Success = False
                    result.HasError = True
                    result.ResultMessage = "failed" & status.ToString
                End If
            End Using

        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = errtext & " Exception catched in modul " & ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Procedure will get only valid XML- File content!
    ''' This process break lines to reduce Blocks to 162 characters width without separating words
    ''' </summary>
    ''' <param name="FileToProcess">XML to be stored in PDF limited to 162 chars per 8 line pdf </param>
    ''' <returns>Operational Result(of String)</returns>
    Public Shared Function ConvertXmlToPDF(FileToProcess As String) As OperationalResult(Of String)
        ' The file's text is split into short lines, drawn in Courier at size 8 onto 210 by 297 mm
        ' pages, and saved beside the source with ".l.pdf" in place of its extension.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim pdfdoc As New GdPicturePDF
        ' The inner Replace puts a "|" after every run of 162 characters on a line, since "." does
        ' not match line breaks. The outer Replace matches a non-">" character followed by the
        ' character before a "<" and keeps only the first plus "|", so "ab<c" becomes "a|<c".
        ' Splitting on "|" then yields the lines, and a "|" already in the XML also splits.
        Try
            'Brich die Zeilen auf blöcke a 162 Stellen
            Dim contents = Regex.Replace(Regex.Replace(File.ReadAllText(FileToProcess), ".{162}", "$0|"), "([^>]).(?=<)", "$1|").Split("|"c)

            ' A setup failure jumps to _Exit, leaving Success unset and no message; the document
            ' is disposed there.
            If pdfdoc.NewPDF() <> GdPictureStatus.OK Then
                GoTo _Exit
            End If
            ' Millimetres with a top-left origin make the y values below distances from the top
            ' edge.
            pdfdoc.SetMeasurementUnit(GdPicture14.PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
            pdfdoc.SetOrigin(PdfOrigin.PdfOriginTopLeft)

            If pdfdoc.NewPage(210, 297) <> GdPictureStatus.OK Then
                GoTo _Exit
            End If

            Dim font_id As String = pdfdoc.AddStandardFont(PdfStandardFont.PdfStandardFontCourier)
            If pdfdoc.GetStat() <> GdPictureStatus.OK Then
                GoTo _Exit
            End If

            Dim cnt = 10
            Dim pages = 1
            'Reihenweise Textblöcke anfügen - nach 70 Zeilen wird eine neue Seite begonnen
            For Each item As String In contents
                ' Empty pieces, such as the one after a trailing "|", are skipped and take no
                ' line.
                If item <> "" Then
                    If pages > 70 Then
                        pdfdoc.NewPage(210, 297)
                        cnt = 10
                        pages = 1
                    End If
                    pdfdoc.SetTextSize(8)
                    pdfdoc.DrawText(font_id, 10, cnt, item)
                    cnt = cnt + 4
                    pages = pages + 1
                End If
            Next


            ' ChangeExtension replaces only the last extension, so data.xml is saved as
            ' data.l.pdf.
            pdfdoc.SaveToFile(IO.Path.ChangeExtension(FileToProcess, ".l.pdf"))

            result.Success = True
            result.ResultMessage = FileToProcess & " stored as " & IO.Path.ChangeExtension(FileToProcess, ".l.pdf")

        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

' Both the jumps above and normal flow reach this label, so the document is disposed on every
' path, including after a caught exception.
_Exit:
        pdfdoc.Dispose()
        Return result
    End Function
    ''' <summary>
    ''' Seiten aus Multipage Tiff löschen
    ''' </summary>
    ''' <param name="FileToProcess">Pfad des Multipage Tiff-Files zum Editieren</param>
    ''' <param name="pageListToDelete">Liste der Seiten (ab 0) die Gelöscht werden sollen.</param>
    ''' <returns>OperationalResult(of String)</returns>
    Public Shared Function DeletePagesFromTif(ByVal FileToProcess As String, ByVal pageListToDelete As List(Of Integer)) As OperationalResult(Of String)

        ' Pages are removed from the loaded multipage TIFF and the rest is saved to FileToProcess
        ' plus ".pages.tif", which then replaces the original. If no page remains, the original is
        ' deleted instead.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim status As GdPictureStatus
        status = Nothing
        Try
            ' An empty list does nothing but still reports Success with the deletion message.
            If pageListToDelete.Count > 0 Then
                Dim imaging = New GdPicture14.GdPictureImaging()
                'für edit auf true
                imaging.TiffOpenMultiPageForWrite(True)
                ' TiffOpenMultiPageForWrite is called just before loading, so the image created
                ' here can be edited page by page.
                Dim imgID As Integer = imaging.CreateGdPictureImageFromFile(FileToProcess)
                If status = GdPictureStatus.OK Then
                    ' A TIFF that is not an editable multipage image skips deletion and saving but
                    ' still reaches the success lines at the end.
                    If imaging.TiffIsEditableMultiPage(imgID) Then
                        Dim currentTempID As Integer = 0

                        ' The list holds zero-based page numbers and GdPicture pages start at 1.
                        ' Each deletion shifts later pages down by one, so currentTempID is
                        ' subtracted. With [1, 3], page 2 is deleted, then 3 + 1 - 1 = 3, which is
                        ' the original page 4. The list must therefore be in ascending order and
                        ' free of duplicates.
                        For Each currentPageID As Integer In pageListToDelete
                            ' An exception on one page is swallowed before currentTempID is
                            ' incremented. That changes the position computed for every later
                            ' entry.
                            Try
                                'Für jede Seite löschen
                                status = imaging.TiffDeletePage(imgID, currentPageID + 1 - currentTempID)
                                If status = GdPictureStatus.OK Then
                                    ' Messages show the one-based page number, so list entry 0 is
                                    ' reported as "Page 1".
                                    result.ResultMessages.Add("Page " & (currentPageID + 1).ToString & " deleted.")
                                Else
                                    result.ResultMessages.Add("Page " & (currentPageID + 1).ToString & " isn't deleted. Return code " & status.ToString)
                                End If
                                currentTempID += 1
                            Catch ex As Exception
                            End Try
                        Next currentPageID

                        '' speichern und laden
                        If imaging.GetPageCount(imgID) > 0 Then
                            ' A single remaining page is saved with SaveAsTIFF and several with
                            ' TiffSaveMultiPageToFile, both with CCITT4 compression.
                            If imaging.GetPageCount(imgID) = 1 Then
                                status = imaging.SaveAsTIFF(imgID, FileToProcess & ".pages.tif", TiffCompression.TiffCompressionCCITT4)
                            Else
                                status = imaging.TiffSaveMultiPageToFile(imgID, FileToProcess & ".pages.tif", TiffCompression.TiffCompressionCCITT4)
                            End If

                            If status = GdPictureStatus.OK Then
                                result.ResultMessages.Add("Tiff successfully saved")
                            Else
                                result.ResultMessages.Add("Tiff isn't saved. Return code " & status.ToString)
                            End If
                        Else
                            ' When every page was removed, the image is released before the source
                            ' is deleted, and the method returns here with Success set.
                            imaging.ReleaseGdPictureImage(imgID)
                            File.Delete(FileToProcess)
                            result.ResultMessages.Add("Double tiff file was deleted")
                            result.ResultMessage = "All pages of tif are deleted. The tif file was deleted from server"
                            result.Success = True
                            Return result
                        End If
                    End If
                    imaging.ReleaseGdPictureImage(imgID)

                    ' The original is replaced only if the edited copy exists and the original is
                    ' still present. Otherwise the copy stays beside it.
                    If File.Exists(FileToProcess & ".pages.tif") Then
                        If File.Exists(FileToProcess) Then
                            File.Delete(FileToProcess)
                            File.Move(FileToProcess & ".pages.tif", FileToProcess)
                        End If
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = status.ToString
                End If
            End If
            ' Success is set on every path that does not throw, including the HasError branch, so
            ' callers also check HasError and ResultMessages.
            result.Success = True
            result.ResultMessage = "Gelöschte Seiten wurden aus dem Original entfernt"

        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Seiten aus Multipage Tiff rotieren um 90° (für Workflow)
    ''' </summary>
    ''' <param name="FileToProcess">Pfad des Multipage Tiff-Files zum Editieren</param>
    ''' <param name="pageList">Liste der Seiten (ab 0) die gedreht werden sollen.</param>
    ''' <returns>OperationalResult(of String)</returns>
    Public Shared Function RotatePagesFromTif(ByVal FileToProcess As String, ByVal pageList As List(Of Integer)) As OperationalResult(Of String)

        ' Each listed page is rotated 90 degrees clockwise in the loaded TIFF. The result is saved
        ' to FileToProcess plus ".rotate.tif" and then moved over the original.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim status As GdPictureStatus
        status = Nothing
        Try
            If pageList.Count > 0 Then

                Dim imaging As GdPicture14.GdPictureImaging
                imaging = New GdPicture14.GdPictureImaging()
                imaging.TiffOpenMultiPageForWrite(True)
                Dim imageId As Integer = imaging.CreateGdPictureImageFromFile(FileToProcess)

                If status = GdPictureStatus.OK Then

                    ' Page numbers are zero-based and converted with + 1. Rotation moves no pages,
                    ' so the order of the list does not matter, but a page listed twice is rotated
                    ' twice.
                    For Each currentPageID As Integer In pageList
                        Try

                            ' SelectPage makes that page current on the same handle, so Rotate
                            ' acts on that page only.
                            imaging.SelectPage(imageId, currentPageID + 1)
                            status = imaging.Rotate(imageId, System.Drawing.RotateFlipType.Rotate90FlipNone)
                            If status = GdPictureStatus.OK Then
                                result.ResultMessages.Add("Page " & (currentPageID + 1).ToString & " rotated.")
                            Else
                                result.ResultMessages.Add("Page " & (currentPageID + 1).ToString & " isn't rotated. Return code " & status.ToString)
                            End If

                        Catch ex As Exception
                        End Try
                    Next currentPageID


                    ' A single page is saved with SaveAsTIFF and more pages with
                    ' TiffSaveMultiPageToFile, both using CCITT4 compression.
                    If imaging.GetPageCount(imageId) = 1 Then
                        status = imaging.SaveAsTIFF(imageId, FileToProcess & ".rotate.tif", TiffCompression.TiffCompressionCCITT4)
                    Else
                        status = imaging.TiffSaveMultiPageToFile(imageId, FileToProcess & ".rotate.tif", TiffCompression.TiffCompressionCCITT4)
                    End If

                    If status = GdPictureStatus.OK Then
                        result.ResultMessages.Add("Tiff successfully saved")
                    Else
                        result.ResultMessages.Add("Tiff isn't saved. Return code " & status.ToString)
                    End If
                    imaging.ReleaseGdPictureImage(imageId)

                    ' This is the same swap as in DeletePagesFromTif: it happens only when both
                    ' the rotated copy and the original exist.
                    If File.Exists(FileToProcess & ".rotate.tif") Then
                        If File.Exists(FileToProcess) Then
                            File.Delete(FileToProcess)
                            File.Move(FileToProcess & ".rotate.tif", FileToProcess)
                        End If
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = status.ToString
                End If
            End If
            result.Success = True
            result.ResultMessage = "Gedrehte Seiten übernommen"

        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Seiten aus Multipage Tiff extrahieren in neues Tif
    ''' </summary>
    ''' <param name="FileToProcess">Pfad des Multipage Tiff-Files zum Editieren</param>
    ''' <param name="pageList">Liste der Seiten (ab 0) die extrahiert werden sollen.</param>
    ''' <returns>OperationalResult(of String)</returns>
    Public Shared Function ExtractPagesFromTifToNewTif(ByVal FileToProcess As String, ByVal pageList As List(Of Integer)) As OperationalResult(Of String)

        ' The listed pages are copied into a new multipage TIFF beside the source and, after
        ' success, deleted from the source, so the pages are moved rather than copied.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim status As GdPictureStatus
        status = Nothing
        Try
            If pageList.Count > 0 Then

                Dim imaging As GdPicture14.GdPictureImaging
                imaging = New GdPicture14.GdPictureImaging()
                Dim imageIdSource As Integer = 0
                Dim imageIdDistination As Integer = 0
                Dim imageIdPage As Integer = 0

                Dim sourceFile As String = FileToProcess
                ' The new name is the source base name plus an underscore, a new GUID and the
                ' source extension, so scan.tif becomes scan_<guid>.tif and repeated extractions
                ' get distinct files.
                Dim targetFile As String = Path.GetDirectoryName(FileToProcess) & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & "_" & Guid.NewGuid.ToString & Path.GetExtension(FileToProcess)
                'Quelldatei
                imageIdSource = imaging.CreateGdPictureImageFromFile(sourceFile)
                If imaging.GetStat = GdPicture14.GdPictureStatus.OK Then

                    ' Only a multipage TIFF is processed; a single-page image ends in HasError.
                    Dim bMulti As Boolean = imaging.TiffIsMultiPage(imageIdSource)
                    status = imaging.GetStat
                    If status = GdPictureStatus.OK AndAlso bMulti Then
                        'pageCount
                        Dim iPageCount = imaging.GetPageCount(imageIdSource)
                        Dim createTargetFile As Boolean = True

                        Dim newTiffStr As IO.Stream
                        result.ResultMessages.Add("Multipage file found")
                        ' Pages are extracted in list order, so the new file keeps that order. A
                        ' non-OK step stops the loop, and its status decides the result.
                        For Each currentPageID As Integer In pageList
                            'Tiff Page Extrahieren und als Locales Image erzeugen
                            newTiffStr = New IO.MemoryStream()

                            ' Each page is extracted into a fresh memory stream and then loaded as
                            ' an image of its own. Indexes are zero-based, hence the + 1.
                            status = imaging.TiffExtractPage(imageIdSource, currentPageID + 1, newTiffStr, TiffCompression.TiffCompressionAUTO)
                            If status <> GdPictureStatus.OK Then
                                Exit For
                            End If


                            imageIdPage = imaging.CreateGdPictureImageFromStream(newTiffStr)
                            status = imaging.GetStat
                            If status <> GdPictureStatus.OK Then
                                Exit For
                            End If

                            'Wenn sie noch nicht existiert - Zielfile Erzeugen
                            If createTargetFile Then
                                ' The first page's image becomes the handle of the new multipage
                                ' file, which is created on disk with it. Later pages are appended
                                ' to that handle, and their own images are released right after.
                                imageIdDistination = imageIdPage
                                ' anfügen Page imageIdPage
                                status = imaging.TiffSaveAsMultiPageFile(imageIdDistination, targetFile.Replace(".pages", ""), TiffCompression.TiffCompressionAUTO)
                                If status <> GdPictureStatus.OK Then
                                    Exit For
                                Else
                                    createTargetFile = False
                                    result.ResultMessages.Add("multipage TIFF file created with first page: " & targetFile.Replace(".pages", ""))
                                End If
                            Else
                                status = imaging.TiffAddToMultiPageFile(imageIdDistination, imageIdPage)
                                If status <> GdPictureStatus.OK Then
                                    Exit For
                                Else
                                    imaging.ReleaseGdPictureImage(imageIdPage)
                                    result.ResultMessages.Add("page added to multipage TIFF file : " & targetFile.Replace(".pages", ""))
                                End If
                            End If
                            newTiffStr.Dispose()
                        Next currentPageID
                        If status = GdPictureStatus.OK Then
                            result.Success = True
                        Else
                            result.HasError = True
                            result.ResultMessage = status.ToString
                        End If
                    Else
                        result.HasError = True
                        result.ResultMessage = status.ToString
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = imaging.GetStat.ToString
                End If

                'In jedem Fall müssen die Images wieder freigegeben werden
                imaging.TiffCloseMultiPageFile(imageIdDistination)
                ' After the multipage file is closed, the destination handle (the first page's
                ' image) and the source handle are released on every path that does not throw.
                imaging.ReleaseGdPictureImage(imageIdDistination)
                imaging.ReleaseGdPictureImage(imageIdSource)
                imaging.Dispose()
                result.ResultMessages.Add("Oldfile " & sourceFile & " replaced by ")
                result.ResultMessages.Add("Newfile " & targetFile)
                'Die extrahierten Seiten sollen nun aus dem Quellfile gelöscht werden -> sonst Dopplung
                If result.Success Then
                    ' Deleting from the source uses the same zero-based list, so the
                    ' ascending-order rule of DeletePagesFromTif applies here too. A failed
                    ' deletion is only recorded in ResultMessages and leaves Success as it is.
                    Dim result2 = DeletePagesFromTif(FileToProcess, pageList)
                    If result2.HasError Or result2.HasException Then
                        result.ResultMessages.Add("Extracted pages could not be deleted from FileToProcess - this leads to doubles of Pages. Message of deletion " & result2.ResultMessage & ", Exception information : " & result2.ExceptionMessage)
                    ElseIf result2.Success Then
                        result.ResultMessages.Add("Extracted pages deleted from FileToProcess to avoid Doubled Pages")
                    End If
                    result.ResultMessages.Add("Extracted Newfile now contains just the selected pages")
                End If
            End If
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Seiten aus PDF-File löschen
    ''' If this Function is called all pages will be deleted it will return the Success : Mark and the Message that the Pdf-File will be deleted.
    '''  The File will be deleted for the caller now !
    ''' </summary>
    ''' <param name="FileToProcess">Pfad des PDF-Files zum Editieren</param>
    ''' <param name="pageListToDelete">Liste der Seiten (ab 0) die Gelöscht werden sollen.</param>
    ''' <returns>OperationalResult(of String)</returns>
    Public Shared Function DeletePagesFromPDF(ByVal FileToProcess As String, ByVal pageListToDelete As List(Of Integer)) As OperationalResult(Of String)

        ' Pages are deleted from the loaded PDF and the rest is saved to FileToProcess plus
        ' ".editPdf.pdf", which is then moved over the original. When no page would remain, the
        ' file itself is deleted.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim status As GdPictureStatus
        status = Nothing
        Dim currentTempID As Integer = 0
        Try
            If pageListToDelete.Count > 0 Then
                Dim imaging = New GdPicture14.GdPicturePDF()
                Dim status2 As GdPictureStatus = imaging.LoadFromFile(FileToProcess)
                If status2 = GdPictureStatus.OK Then
                    Dim count As Integer = imaging.GetPageCount
                    status = imaging.GetStat
                    If status = GdPictureStatus.OK Then
                        ' A single-page document is never edited. Any non-empty list deletes the
                        ' whole file through the deleted label, whatever page number the list
                        ' holds.
                        If count > 1 Then
                            For Each currentPageID As Integer In pageListToDelete
                                '' deleting page.
                                status = imaging.DeletePage(currentPageID + 1 - currentTempID)
                                currentTempID = currentTempID + 1
                            Next currentPageID
                            ' If every page was removed, the jump reuses the single-page branch,
                            ' so the document is closed and disposed and the file is deleted with
                            ' Success set.
                            If imaging.GetPageCount = 0 Then
                                GoTo deleted
                            End If
                        Else
deleted:
                            imaging.CloseDocument()
                            imaging.Dispose()
                            File.Delete(FileToProcess)
                            result.ResultMessage = "All Pages deleted the Pdf will be completely deleted"
                            result.Success = True
                            Return result
                        End If
                    Else
                        result.HasError = True
                        result.ResultMessage = status.ToString
                    End If
                    '' saving and loading.
                    imaging.SaveToFile(FileToProcess & ".editPdf.pdf")
                    imaging.CloseDocument()
                    ' The swap happens only if the edited copy was written. A missing copy sets
                    ' HasError, although Success is still set below.
                    If File.Exists(FileToProcess & ".editPdf.pdf") Then
                        If File.Exists(FileToProcess) Then
                            File.Delete(FileToProcess)
                            File.Move(FileToProcess & ".editPdf.pdf", FileToProcess)
                        End If
                    Else
                        result.HasError = True
                        result.ResultMessage = "editedPdfSaveToFileError"
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = status.ToString
                End If
                imaging.Dispose()
            End If
            result.Success = True
            result.ResultMessage = "PdfEditedPageDeleted"
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Rotates each listed zero-based page by 90 in the loaded PDF, saves to FileToProcess plus
    ''' ".rotatePdf.pdf" and moves that file over the original. An empty list changes nothing and
    ''' still reports Success, and a page listed twice is rotated twice.
    ''' </summary>
    Public Shared Function RotatePagesFromPDF(ByVal FileToProcess As String, ByVal pageList As List(Of Integer)) As OperationalResult(Of String)

        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Try
            If pageList.Count > 0 Then
                Dim imaging = New GdPicture14.GdPicturePDF()
                If imaging.LoadFromFile(FileToProcess) = GdPictureStatus.OK Then
                    For Each currentPageID As Integer In pageList
                        imaging.SelectPage(currentPageID + 1)
                        imaging.RotatePage(90)
                    Next currentPageID
                    imaging.SaveToFile(FileToProcess & ".rotatePdf.pdf")
                    imaging.CloseDocument()
                    If File.Exists(FileToProcess & ".rotatePdf.pdf") Then
                        If File.Exists(FileToProcess) Then
                            File.Delete(FileToProcess)
                            File.Move(FileToProcess & ".rotatePdf.pdf", FileToProcess)
                        End If
                    Else
                        result.HasError = True
                        result.ResultMessage = "editedPdfSaveToFileError"
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = "LoadFromFileError"
                End If
                imaging.Dispose()
            End If
            result.Success = True
            result.ResultMessage = "PdfRotatePages"
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Sets Password for PDF- File to Process
    ''' </summary>
    ''' <param name="FileToProcess">FileToProcess</param>
    ''' <param name="userpassword">Openpassword</param>
    ''' <param name="ownerpassword">Ownerpassword for Modifications, if empty user can open only</param>
    ''' <returns>OperationalResult(Of String)</returns>
    Public Shared Function SetPdfPassword(ByVal FileToProcess As String, ByVal userpassword As String, Optional ByVal ownerpassword As String = "", Optional ByVal CanPrint As Boolean = True, Optional ByVal CanCopy As Boolean = True, Optional ByVal CanModify As Boolean = False, Optional ByVal CanAddNotes As Boolean = True, Optional ByVal CanFillFields As Boolean = True, Optional ByVal CanCopyAccess As Boolean = True, Optional ByVal CanAssemble As Boolean = True, Optional ByVal CanPrintFull As Boolean = True) As OperationalResult(Of String)

        ' The PDF is saved again with 256-bit AES encryption, the given passwords and the
        ' permission flags to FileToProcess plus ".pwosave.pdf", which then replaces the original.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)

        ' The PDF object is created outside the Try block, so it is disposed after it on every
        ' path.
        Dim imaging = New GdPicture14.GdPicturePDF()
        Try
            If imaging.LoadFromFile(FileToProcess) = GdPictureStatus.OK Then
                ' The permission flags are passed by position in the order print, copy, modify,
                ' add notes, fill fields, copy access, assemble and print full, matching the
                ' parameter list. The defaults allow everything except modify.
                If imaging.SaveToFile(FileToProcess & ".pwosave.pdf", PdfEncryption.PdfEncryption256BitAES, userpassword, ownerpassword, CanPrint, CanCopy, CanModify, CanAddNotes, CanFillFields, CanCopyAccess, CanAssemble, CanPrintFull) = GdPictureStatus.OK Then
                    result.ResultMessages.Add("PDF file successfully saved with user and owner password")
                    ' A failing CloseDocument returns early, before the swap, leaving the
                    ' encrypted copy beside the original.
                    If imaging.CloseDocument() <> GdPictureStatus.OK Then
                        result.HasError = True
                        result.ResultMessage = "Pdf-Document could'T be written to file"
                        Return result
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = "Password protected file can'T be saved"
                End If
            Else
                result.HasError = True
                result.ResultMessage = "File not loaded"
            End If
            'And if the original file exists, delete it and replace it with the output file


            If File.Exists(FileToProcess & ".pwosave.pdf") Then
                ' The original is deleted and replaced by the encrypted copy only when both files
                ' exist.
                If File.Exists(FileToProcess) Then
                    File.Delete(FileToProcess)
                    File.Move(FileToProcess & ".pwosave.pdf", FileToProcess)
                End If
            End If
            result.Success = True
            result.ResultMessage = "Password implemented"
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        imaging.Dispose()
        Return result
    End Function


    ''' <summary>
    ''' Embedd a File in PDF-Container and store the Container at start-location
    ''' </summary>
    ''' <param name="FileToProcess">This File will be extend by the Content of an other File</param>
    ''' <param name="AnzuhaengendeDatei">This fiile will be embedded to FileToProcess specified in parameter</param>
    ''' <param name="TargetnameOfEmbeddedFile">OPTIONAL if the embedded file should get an other name use this parameter default is the name of AnzuhaengendeDatei</param>
    ''' <param name="DeleteAnzuhaengendenDatei">Indicates if the embedded file should be deleted separately when no more needed. Is not deleted when given name of embedded file from original name is used</param>
    ''' <returns>OperationalResult(Of String)</returns>
    Public Shared Function EmbeddFileInPDF(FileToProcess As String, AnzuhaengendeDatei As String, OPTIONAL TargetnameOfEmbeddedFile As String = "", OPTIONAL DeleteAnzuhaengendenDatei As Boolean = False) As OperationalResult(Of String)
        ' The attachment is embedded under a chosen name, the PDF is saved to FileToProcess plus
        ' ".editingEmbedded.pdfemb", and that file is moved over the original. A missing
        ' FileToProcess does nothing and leaves Success unset.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim renamedCopy As Boolean = False
        Try

            If File.Exists(FileToProcess) Then

                ' To embed under another name, the attachment is first copied to that name in its
                ' own folder and the copy is embedded; renamedCopy marks the copy for removal at
                ' the end. For example, a.xml with target b.xml embeds b.xml from the same folder.
                If TargetnameOfEmbeddedFile <> "" Then
                    File.Copy(AnzuhaengendeDatei, Path.GetDirectoryName(AnzuhaengendeDatei) & "\" & TargetnameOfEmbeddedFile, True)
                    AnzuhaengendeDatei = Path.GetDirectoryName(AnzuhaengendeDatei) & "\" & TargetnameOfEmbeddedFile
                    TargetnameOfEmbeddedFile = Path.GetFileName(AnzuhaengendeDatei)
                    renamedCopy = True
                Else
                    ' Without a target name, the embedded name is the attachment's own file name.
                    TargetnameOfEmbeddedFile = Path.GetFileName(AnzuhaengendeDatei)
                End If

                Dim imaging = New GdPicture14.GdPicturePDF()

                'bei Failure ist der Status hier ungleich GdPictureStatus.OK
                Dim Status = imaging.LoadFromFile(FileToProcess)
                If Status = GdPictureStatus.OK Then

                    ' EmbedFile takes the path to read and the name to store in the PDF. After the
                    ' branches above, both refer to the same file name.
                    Status = imaging.EmbedFile(AnzuhaengendeDatei, TargetnameOfEmbeddedFile)
                    If Status = GdPictureStatus.OK Then

                        'bei Failure ist der Status hier ungleich GdPictureStatus.OK
                        Status = imaging.SaveToFile(FileToProcess & ".editingEmbedded.pdfemb")
                        If Status = GdPictureStatus.OK Then
                            ' The document is disposed before the move, which overwrites the
                            ' original with the saved copy.
                            imaging.Dispose()
                            My.Computer.FileSystem.MoveFile(FileToProcess & ".editingEmbedded.pdfemb", FileToProcess, True)
                            ' DeleteAnzuhaengendenDatei removes the path that was embedded, which
                            ' is the renamed copy when one was made.
                            If DeleteAnzuhaengendenDatei = True Then
                                File.Delete(AnzuhaengendeDatei)
                            End If
                            result.Success = True
                            result.ResultMessage = "File aus dem Workflow erfolgreich angefügt"
                        Else
                            result.Success = False
                            result.HasError = True
                            result.ResultMessage = "could not embedd file in: " & AnzuhaengendeDatei
                        End If
                    Else
                        result.Success = False
                        result.HasError = True
                        result.ResultMessage = "could not embedd file in: " & AnzuhaengendeDatei
                    End If

                Else
                    result.Success = False
                    result.HasError = True
                    result.ResultMessage = "could not open file in: " & AnzuhaengendeDatei
                End If

                imaging.Dispose()
            End If
            ' The renamed copy is removed whether or not embedding succeeded, and the caller's
            ' original attachment stays.
            If renamedCopy And File.Exists(AnzuhaengendeDatei) Then File.Delete(AnzuhaengendeDatei)
        Catch ex As Exception

            result.Success = False
            result.HasError = True
            result.HasException = True
            result.ExceptionMessage = "Exception occured in embedding file in: " & ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Reads the PDF's XMP metadata, appends an rdf:Description element carrying the given
    ''' conformance level, document type, document file name and profile as attributes, and writes
    ''' the metadata back into the same file. The first load only reads; the second load applies the
    ''' edited XML and saves over FileToProcess.
    ''' </summary>
    Public Shared Function ZUGFeRD(FileToProcess As String, Optional ZUGFeRD_Profil As String = "BASIC", Optional ZUGFeRD_Version As String = "1.0",
                               Optional ZUGFeRD_DocumentFileName As String = "ZUGFeRD-invoice.xml",
                               Optional ZUGFeRD_DocumentType As String = "INVOICE") As OperationalResult(Of String)
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)

        Try

            Dim metadataXml = ""

            ' Using disposes the first document before the file is opened again for writing
            ' further down.
            Using pdfdoc = New GdPicturePDF()
                If pdfdoc.LoadFromFile(FileToProcess) = GdPictureStatus.OK Then
                    'Alte Metadaten werden geholt - vor dem Speichern der Ergänzenden Zugferd Metadaten
                    metadataXml = pdfdoc.GetMetadata()

                    If pdfdoc.GetStat() = GdPictureStatus.OK Then
                        result.Success = True
                        result.ResultMessage = "Alte-Metadaten werden geholt - vor dem Speichern der Metadaten"
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = "Datei konnte nicht geladen werden für Zugferd- Überschreibung"
                End If

            End Using

            'Existierende Metadata und neue Metadata anzufügende werden nun in gemerge
            Dim bufferDoc = New Xml.XmlDocument
            ' Setting XmlResolver to Nothing stops LoadXml from resolving external DTDs or
            ' entities referenced in the metadata.
            bufferDoc.XmlResolver = Nothing
            ' Metadata that does not parse as XML raises an exception, which the catch block
            ' reports.
            bufferDoc.LoadXml(metadataXml)

            'Neue Metadaten definieren und an bufferDoc anfügen
            Dim root As Xml.XmlNode = bufferDoc.DocumentElement.FirstChild
            ' The new element is appended to the first child of the document element. The existing
            ' children stay, and the new element follows them.
            Dim descriptionElement As Xml.XmlElement = bufferDoc.CreateElement("rdf", "Description", "http://www.w3.org/1999/02/22-rdf-syntax-ns#")
            Dim aboutAttribute As Xml.XmlAttribute = bufferDoc.CreateAttribute("rdf", "about", "http://www.w3.org/1999/02/22-rdf-syntax-ns#")
            aboutAttribute.InnerText = ""
            ' All four zf attributes share one namespace prefix and URI, and the version parameter
            ' fills ConformanceLevel.
            Dim zugferdVersionAttribute As Xml.XmlAttribute = bufferDoc.CreateAttribute("zf", "ConformanceLevel", "urn:zugferd:pdfa:CrossIndustryDocument:invoice:2p0#")
            zugferdVersionAttribute.InnerText = ZUGFeRD_Version
            Dim zugferdDocumentTypeAttribute As Xml.XmlAttribute = bufferDoc.CreateAttribute("zf", "DocumentType", "urn:zugferd:pdfa:CrossIndustryDocument:invoice:2p0#")
            zugferdDocumentTypeAttribute.InnerText = ZUGFeRD_DocumentType
            Dim zugferdDocumentFileNameAttribute As Xml.XmlAttribute = bufferDoc.CreateAttribute("zf", "DocumentFileName", "urn:zugferd:pdfa:CrossIndustryDocument:invoice:2p0#")
            zugferdDocumentFileNameAttribute.InnerText = ZUGFeRD_DocumentFileName
            Dim zugferdProfileAttribute As Xml.XmlAttribute = bufferDoc.CreateAttribute("zf", "Profile", "urn:zugferd:pdfa:CrossIndustryDocument:invoice:2p0#")
            zugferdProfileAttribute.InnerText = ZUGFeRD_Profil

            root.AppendChild(descriptionElement)
            descriptionElement.Attributes.Append(aboutAttribute)
            descriptionElement.Attributes.Append(zugferdVersionAttribute)
            descriptionElement.Attributes.Append(zugferdDocumentTypeAttribute)
            descriptionElement.Attributes.Append(zugferdDocumentFileNameAttribute)
            descriptionElement.Attributes.Append(zugferdProfileAttribute)

            ' InnerXml serialises the whole merged document, old content and new, back into one
            ' string.
            metadataXml = bufferDoc.InnerXml

            Using pdfdoc As New GdPicturePDF

                ' The reload passes True as the second argument, as MergePDFs does. The edited
                ' document is saved to the same path it was loaded from.
                If pdfdoc.LoadFromFile(FileToProcess, True) = GdPictureStatus.OK Then
                    'Metda-Daten geänderte Xml(alte + neue Daten) jetzt setzen
                    If pdfdoc.SetMetadata(metadataXml) = GdPictureStatus.OK Then
                        If pdfdoc.SaveToFile(FileToProcess) = GdPictureStatus.OK Then
                            'Metadate holen und prüfen - entspricht dem Inhalt in XML und ist ok
                            metadataXml = pdfdoc.GetMetadata()
                            ' The metadata is read back after the save only to confirm through
                            ' GetStat that reading still works; its content is not compared.
                            If pdfdoc.GetStat() = GdPictureStatus.OK Then
                                result.Success = True
                                result.ResultMessage = "Metadaten geaendert"
                            End If
                        Else
                            result.HasError = True
                            result.ResultMessage = "Daten konnten nicht gespeichert werden"
                        End If
                    Else
                        result.HasError = True
                        result.ResultMessage = "Fehler beim Setzen der entsprechenden Metadaten: " & pdfdoc.GetStat().ToString
                    End If
                Else
                    result.HasError = True
                    result.ResultMessage = "Loading PDF for changing Metadata failed"
                End If

            End Using

        Catch ex As Exception
            result.Success = False
            result.HasError = True
            result.HasException = True
            result.ExceptionMessage = "Fehler beim Ändern der Metadaten im PDF: " & ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Scales to Pixelheigth: ScaleToHeigthPixel defines the scaling factor, the width is scaled proportionally.
    ''' </summary>
    ''' <param name="FileToProcess">File to scale</param>
    ''' <param name="ExportFileName">Default is FileToProcess + all Paths changed to .jpg if no Filename in other extension is provied to export the resulting Data</param>
    ''' <param name="ScaleToHeigthPixel">Default Scaling is 199 px- heigth</param>
    ''' <returns>OperationalResult (of String)</returns>
    Public Shared Function ScaleToHeigthxPixel(FileToProcess As String, Optional ExportFileName As String = "", Optional ScaleToHeigthPixel As Single = 199) As OperationalResult(Of String)
        ' Any input the document converter can load is first written to a temporary
        ' JPEG-compressed TIFF. That TIFF is then loaded, scaled so its height becomes
        ' ScaleToHeigthPixel, and saved as JPEG.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Dim tmpFile As String = ""
        Try
            If ExportFileName = "" Then
                ' Without ExportFileName, the JPEG is written beside the source, so scan.pdf
                ' becomes scan.jpg.
                ExportFileName = IO.Path.ChangeExtension(FileToProcess, ".jpg")
            End If

            'Quelldatei in COnvert to Tif wird benötigt
            Using cnv = New GdPictureDocumentConverter()
                cnv.LoadFromFile(FileToProcess, DocumentFormat.DocumentFormatUnknown)
                ' GetTempFileName creates an empty temp file whose path is reused for the TIFF.
                ' That file is deleted after the Try block, even when an exception occurred.
                tmpFile = My.Computer.FileSystem.GetTempFileName
                cnv.SaveAsTIFF(tmpFile, GdPicture14.TiffCompression.TiffCompressionJPEG)
            End Using

            Using imaging As New GdPictureImaging()
                Dim imageId = imaging.CreateGdPictureImageFromFile(tmpFile, False)
                If imaging.GetStat <> 0 Then
                    result.HasError = True
                    result.ResultMessage = "Could not read net.files into iges. Return Code is. " & imaging.GetStat.ToString
                Else
                    Dim X As Single = imaging.GetWidth(imageId)
                    Dim y = imaging.GetHeight(imageId)
                    Dim scalefactor = y / X
                    ' The percentage is 100 / height × target. A height of 800 with the default
                    ' 199 gives 24.875 percent, so the output is 199 pixels high and the width
                    ' shrinks by the same factor.
                    Dim scale As Single = (100 / imaging.GetHeight(imageId)) * ScaleToHeigthPixel

                    imaging.Scale(imageId, scale, Drawing2D.InterpolationMode.High)
                    ' The output is always JPEG data, whatever extension ExportFileName has.
                    imaging.SaveAsJPEG(imageId, ExportFileName)
                    result.Success = True
                End If
                ' The image is released after either branch, inside the Using block that disposes
                ' the imaging object.
                imaging.ReleaseGdPictureImage(imageId)
            End Using
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        'temp.scaled.file löschen
        If File.Exists(tmpFile) Then File.Delete(tmpFile)

        Return result
    End Function

    ''' <summary>
    ''' Interprets the content of a Swiss QR-Code and returns its fields by name
    ''' </summary>
    ''' <param name="QR">Content of the QR-Code</param>
    ''' <returns>Dictionary of field name and value</returns>
    Public Shared Function InterpretSwissQR(QR As String) As Dictionary(Of String, String)
        ' Returns an empty dictionary when the text is not recognised or has too few lines. When
        ' an exception occurs, it returns a dictionary with Message, Source and StackTrace
        ' instead.
        Dim result As New Dictionary(Of String, String)
        Try
            ' Both markers are plain substring tests anywhere in the text, not checks of
            ' particular lines.
            If QR.Contains("SPC") And QR.Contains("CH") Then 'Swissqrcode

                'Nur Bezahlteil ist gefordert
                Dim values = QR.Trim(vbCr).Split(vbLf)

                If values.Count > 30 Then
                    ' Each key is tied to a fixed line position, so a shifted line order puts
                    ' values under the wrong keys. Add never meets a duplicate because each key
                    ' appears once.
                    result.Add("QrType", values(0))
                    result.Add("Version", values(1))
                    result.Add("Coding", values(2))
                    result.Add("IBAN", values(3))
                    result.Add("Name", values(4))
                    result.Add("Address", values(5))
                    result.Add("Strasse", values(6))
                    result.Add("PLZ", values(7))
                    result.Add("Ort", values(8))
                    result.Add("Country", values(9))
                    result.Add("UN-Name", values(10))
                    result.Add("UN-Address", values(11))
                    result.Add("UN-Strasse", values(12))
                    result.Add("UN-PLZ", values(13))
                    result.Add("UN-ORT", values(14))
                    result.Add("UN-Country", values(15))
                    result.Add("Amount", values(16))
                    result.Add("Currency", values(17))
                    result.Add("X-Address", values(18))
                    result.Add("X-Address-Info", values(19))
                    result.Add("X-Adress-Dat1", values(20))
                    result.Add("X-Adress-Dat2", values(21))
                    result.Add("X-Purpos", values(22))
                    result.Add("X-Reference", values(23))
                    result.Add("X-Message", values(24))
                    result.Add("X-Trailer", values(25))
                    result.Add("X-Swico", values(26))
                    result.Add("X-ESR", values(27))
                    result.Add("X-ISR", values(28))
                    result.Add("X-IV-E1", values(29))
                    result.Add("X-IV-E2", values(30))
                    If values.Count > 31 Then
                        result.Add("X-IV-UID", values(31))
                        If values.Count > 32 Then
                            result.Add("X-IV-RefC", values(32))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' On error, any entries already filled are discarded before the exception details are
            ' added.
            result.Clear()
            result.Add("Message", ex.Message)
            result.Add("Source", ex.Source)
            result.Add("StackTrace", ex.StackTrace)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Did the FileToProcess contain QrCodes? Returns the QrCode-String as List item
    ''' </summary>
    ''' <param name="FileToProcess">Pdf or Tif file to scan</param>
    ''' <returns>OperationalResult(Of String) </returns>
    Public Shared Function ReadQrCodes(FileToProcess As String) As OperationalResult(Of String)

        ' Every QR value found on every page is appended to ResultList in page order. The
        ' lowercased extension selects the PDF or TIFF path; any other extension does nothing and
        ' leaves Success unset.
        Dim result As New OperationalResult(Of String)

        Try
            Select Case IO.Path.GetExtension(FileToProcess).ToLower
                Case ".pdf"
                    'für jede Seite, um jede Seite abzuarbeiten
                    Dim pdf_Doc As New GdPicturePDF
                    ' A PDF that fails to load yields no values and still reports Success.
                    If pdf_Doc.LoadFromFile(FileToProcess) = GdPictureStatus.OK Then
                        'für jede Seite, um jede Seite abzuarbeiten
                        For p As Integer = 1 To pdf_Doc.GetPageCount
                            'Seite im PDF auswählen.
                            pdf_Doc.SelectPage(p)
                            'Die aktive Seite als bitmap rendern.
                            Dim page_id As Integer = pdf_Doc.RenderPageToGdPictureImage(200, False, 0)

                            ' Each page is rendered to an image of its own and scanned by a
                            ' separate imaging object. That image is released and the object
                            ' disposed before the next page.
                            If pdf_Doc.GetStat() = GdPictureStatus.OK Then
                                'Wir erzeugen eine neue Barcode Instanz.
                                Dim QRResult As New GdPictureImaging
                                If QRResult.BarcodeQRReaderDoScan(page_id, BarcodeQRReaderScanMode.BarcodeQRReaderNormalScan) = GdPictureStatus.OK Then

                                    'Nach dem Scan können wir die Anzahl von gefundenen Barcode abzurufen
                                    Dim iBarcodeCount As Integer = QRResult.BarcodeQRReaderGetBarcodeCount

                                    'Für jeden Barcode, extrahieren wir den Wert.
                                    For i As Integer = 1 To iBarcodeCount
                                        ' Barcode values are fetched with one-based indexes up to
                                        ' the count reported by the scan.
                                        result.ResultList.Add(QRResult.BarcodeQRReaderGetBarcodeValue(i))
                                    Next i
                                Else
                                    ' A reader error sets HasError and overwrites Result, so only
                                    ' the message of the last failing page remains. Scanning
                                    ' continues with the next page.
                                    result.HasError = True
                                    result.Result = "Fehler beim Reader: " & QRResult.GetStat.ToString
                                End If
                                QRResult.BarcodeQRReaderClear()
                                QRResult.ReleaseGdPictureImage(page_id)
                                QRResult.Dispose()
                            Else
                                result.HasError = True
                                result.Result = "Fehler beim Reader: " & pdf_Doc.GetStat.ToString
                            End If
                        Next p
                    End If
                    pdf_Doc.Dispose()
                    result.Success = True
                Case ".tif"

                    Dim tiffResult As New GdPictureImaging

                    ' The TIFF is loaded once, and its pages are selected in turn on the same
                    ' handle before each scan.
                    Dim tiff_id As Integer = tiffResult.CreateGdPictureImageFromFile(FileToProcess)
                    'für jede Seite, um jede Seite abzuarbeiten
                    Dim imageFrames As Integer = tiffResult.GetPageCount(tiff_id)
                    For page_number As Integer = 1 To imageFrames
                        'die aktuelle Seite im TIFF auswählen.
                        tiffResult.SelectPage(tiff_id, page_number)

                        'Es wird die aktuelle Seite des TIFF gescannt.
                        If tiffResult.BarcodeQRReaderDoScan(tiff_id, BarcodeQRReaderScanMode.BarcodeQRReaderNormalScan) = GdPictureStatus.OK Then
                            'Nach dem Scan können wir die Anzahl von gefundenen Barcode abzurufen
                            Dim qrCodes As Integer = tiffResult.BarcodeQRReaderGetBarcodeCount

                            'Für jeden Barcode, extrahieren wir den Wert.
                            For i As Integer = 1 To qrCodes
                                result.ResultList.Add(tiffResult.BarcodeQRReaderGetBarcodeValue(i))
                            Next i
                        Else
                            result.HasError = True
                            result.Result = "Fehler beim Reader: " & tiffResult.GetStat.ToString

                        End If
                        ' The reader is cleared after each page, before the next page is selected
                        ' and scanned.
                        tiffResult.BarcodeQRReaderClear()
                    Next page_number

                    tiffResult.ReleaseGdPictureImage(tiff_id)
                    tiffResult.Dispose()
                    result.Success = True
            End Select
        Catch ex As Exception
            result.HasException = True
            result.HasError = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Removes the page private tags "GDW" and "GDWAnnotateEndOfElement" and saves the document to
    ''' a temporary file whose path is returned in Result. FileToProcess itself is not rewritten.
    ''' </summary>
    Public Shared Function DeletePdfFinishedFlag(FileToProcess As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)()
        ' GetTempFileName creates the temp file before loading, so the file exists even when an
        ' exception follows. On success, the caller receives its path in Result.
        Dim bufferstr = Path.GetTempFileName()
        Try
            Using pdfdoc = New GdPicturePDF()
                pdfdoc.LoadFromFileEx(FileToProcess, True)
                pdfdoc.DeletePagePrivateTag("GDW")
                pdfdoc.DeletePagePrivateTag("GDWAnnotateEndOfElement")
                pdfdoc.SaveToFile(bufferstr, False)
                pdfdoc.CloseDocument()
            End Using
            result.Success = True
            result.Result = bufferstr
        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Answers "True" or "False" in Result. It is "True" when the creator equals one of the two
    ''' listed strings or when the page private tag read here is not empty.
    ''' </summary>
    Public Shared Function PdfCreatedByGd(FileToProcess As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)()
        Dim creater As String = ""
        Dim privateGdtTag As String = ""
        Try
            Using pdfdoc = New GdPicturePDF()
                pdfdoc.LoadFromFileEx(FileToProcess, True)
                creater = pdfdoc.GetCreator()
                privateGdtTag = pdfdoc.GetPagePrivateTag("GDWAnnotateEndOfElement")
                pdfdoc.CloseDocument()
            End Using
            ' Or evaluates all three conditions. A tag read as Nothing or empty counts as absent.
            If creater = "GdPicture.NET" Or creater = "GDP" Or Not String.IsNullOrEmpty(privateGdtTag) Then
                result.Result = "True"
            Else
                result.Result = "False"
            End If
            result.Success = True
        Catch ex As Exception
            result.Success = False
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Reads marks from an image using a JSON template. The first template entry locates an anchor
    ''' whose offset shifts every field rectangle. Each entry is then read as a box, an oval or a
    ''' handwritten line and stored under "label-&lt;label&gt;-" in one dictionary, which is placed
    ''' in ResultObjectList.
    ''' </summary>
    Public Shared Function omr_GetChecked(fileToProcess As String, OmrKonfig As String, ResourceFolder As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)

        Dim gdBildProcessing = New GdPicture14.GdPictureImaging()
        ' The image is loaded before the Try block. A load failure is detected only through
        ' GetStat below, which then triggers a conversion to TIFF.
        Dim imageId = gdBildProcessing.CreateGdPictureImageFromFile(fileToProcess)
        ' The temp file is created up front and deleted on every exit, by the early returns and by
        ' the Finally block.
        Dim bildTempFile As String = System.IO.Path.GetTempFileName()
        Try

            '' Objekt aus der Omr-Konfiguration erzeugen
            Dim OmrTemplate = Newtonsoft.Json.JsonConvert.DeserializeObject(OmrKonfig)
            'Erste Leerprüfung
            If IsNothing(OmrTemplate) Then
                ' A configuration that deserialises to Nothing is reported as success, with a
                ' message in Result and no dictionary.
                result.Success = True
                result.Result = "Kein OmrTemplate vorhanden - don'T process"
                'Das Temp-File wird entsorgt. Es darf nur das Original verarbeitet werden
                If File.Exists(bildTempFile) Then
                    File.Delete(bildTempFile)
                End If
                Return result
            End If

            Dim statusCode As GdPictureStatus
            ' A non-OK status from the first load sends the file through the document converter
            ' into a TIFF at the temp path. Both the image handle and fileToProcess are then
            ' redirected there, so ICR later reads the converted file.
            statusCode = gdBildProcessing.GetStat()
            If statusCode <> GdPictureStatus.OK Then
                Dim gdFileImaging = New GdPicture14.GdPictureDocumentConverter

                statusCode = gdFileImaging.LoadFromFile(fileToProcess, GdPicture14.DocumentFormat.DocumentFormatUnknown)
                statusCode = gdFileImaging.SaveAsTIFF(bildTempFile, GdPicture14.TiffCompression.TiffCompressionAUTO)
                If statusCode = GdPictureStatus.OK Then
                    imageId = gdBildProcessing.CreateGdPictureImageFromFile(bildTempFile)
                    fileToProcess = bildTempFile
                End If
            End If

            ' If the conversion also fails, the call ends with Success False and a message in
            ' Result.
            If statusCode <> GdPictureStatus.OK Then
                result.Success = False
                result.Result = "Please load only tif or pdf-File"
                'Das Temp-File wird entsorgt. Es darf nur das Original verarbeitet werden
                If File.Exists(bildTempFile) Then
                    File.Delete(bildTempFile)
                End If
                Return result
            End If
            Dim resultDictionary = New Dictionary(Of String, String)

            Dim x_Ofset As Int32 = 0
            Dim y_Ofset As Int32 = 0
            ' OmrTemplate is accessed late-bound. Only its first entry serves as the anchor, and
            ' that entry's anchor image arrives base64-encoded in "anchorimage".
            If OmrTemplate.Count > 0 Then
                Try
                    '' Findet einen Anker im Dokument. Nur der erste Anker wird gesucht.
                    Dim pX As Integer = 0
                    Dim pY As Integer = 0
                    Dim width As Integer = 0
                    Dim height As Integer = 0

                    ' boundingrectangle is split on "=" and fields 1 to 4 become X, Y, width and
                    ' height; field 0 is ignored. For example, "r=100=200=50=20" gives a 50 by 20
                    ' rectangle at 100, 200.
                    Dim templateValues() As String = CStr(OmrTemplate(0)("boundingrectangle")).Split("="c)
                    Dim FindRect As Rectangle = New Rectangle(CInt(Val(templateValues(1))), CInt(Val(templateValues(2))), CInt(Val(templateValues(3))), CInt(Val(templateValues(4))))

                    Dim foundRate As Double = 0

                    ' The search area extends twice the template size on each side. For X 100, Y
                    ' 200, width 50 and height 20 it starts at 0, 160 and spans 250 by 100.
                    Dim findWidth = FindRect.Width * 2
                    Dim findHeight = FindRect.Height * 2

                    Dim buffer = OmrTemplate(0)("anchorimage")
                    Dim gD As New GdPicture14.GdPictureImaging
                    ' GetAnchorImage returns Nothing for bad base64. Whenever the anchor image
                    ' cannot be created, the offsets stay at zero and the field rectangles are
                    ' used as written.
                    Dim imageAnchor As Integer = gD.CreateGdPictureImageFromByteArray(GetAnchorImage(buffer))
                    statusCode = gD.GetStat
                    If statusCode = GdPictureStatus.OK Then
                        Dim anchorTemp As IntPtr = gD.CreateAnchorTemplate(imageAnchor, FindRect.Left, FindRect.Top, FindRect.Width, FindRect.Height)

                        statusCode = gD.FindAnchor(imageId, anchorTemp, GdPicture14.OMRMode.MarkAsBlack, FindRect.Left - findWidth, FindRect.Top - findHeight, FindRect.Width + (2 * findWidth), FindRect.Height + (2 * findHeight), pX, pY, width, height, foundRate)

                        ' The offsets are the found position minus the template position. An
                        ' anchor found at 112, 195 for a template at 100, 200 moves every field by
                        ' 12 and -5.
                        x_Ofset = pX - FindRect.Left
                        y_Ofset = pY - FindRect.Top

                    End If
                Catch ex As Exception
                    ' An exception while locating the anchor ends the whole call, and no fields
                    ' are read.
                    result.HasException = True
                    result.ExceptionMessage = ex.Message
                    result.Success = False
                    result.Result = "fail on locate anchor - Message saved but process completed with not result"
                    'Das Temp-File wird entsorgt. Es darf nur das Original verarbeitet werden
                    If File.Exists(bildTempFile) Then
                        File.Delete(bildTempFile)
                    End If
                    Return result
                End Try
            End If

            For Each element In OmrTemplate
                '' Fügt x und y offset von anchor zu dem aktuellen Rechteck, um das neue Rechteck zu find.
                Dim key = CStr(element("label"))
                key = "label-" & key & "-"

                'Icontyp anhand der Felder des Elements bestimmen
                Dim iconType As String = CStr(element("icontype"))
                ' The icon type depends on which JSON field holds the text "null": a null icontype
                ' means box, otherwise a null ovaltype means oval, otherwise a null linetype means
                ' line. If none is "null", iconType keeps the linetype value, no branch below
                ' matches, and the value stays empty.
                If iconType.ToLower = "null" Then
                    iconType = "box"
                Else
                    iconType = CStr(element("ovaltype"))
                    If iconType.ToLower = "null" Then
                        iconType = "oval"
                    Else
                        iconType = CStr(element("linetype"))
                        If iconType.ToLower = "null" Then
                            iconType = "line"
                        End If
                    End If
                End If

                Dim boundingrectangle As String = element("boundingrectangle")

                Dim templateValues() As String = boundingrectangle.Split("="c)
                Dim FindRect As Rectangle = New Rectangle(CInt(Val(templateValues(1))), CInt(Val(templateValues(2))), CInt(Val(templateValues(3))), CInt(Val(templateValues(4))))
                ' The array has two slots, but only the first is filled and a count of 1 is
                ' passed. Each detection call therefore reads exactly one rectangle, shifted by
                ' the anchor offset.
                Dim omrRect(1) As Rectangle
                omrRect(0).X = FindRect.X + x_Ofset
                omrRect(0).Y = FindRect.Y + y_Ofset
                omrRect(0).Width = FindRect.Width
                omrRect(0).Height = FindRect.Height

                Dim value = ""

                ' A mark read as "black" yields the entry's valuetrue text; anything else yields
                ' its valuefalse text. This holds for both boxes and ovals.
                If iconType = "box" Then

                    '' Wenn iconType ein Box ist, dann es wird jedes Element Black markieren. Sie haben 1 Element
                    If gdBildProcessing.OMRDetectMarks(imageId, omrRect, 1)(0) = "black" Then
                        value = CStr(element("valuetrue"))
                    Else
                        value = CStr(element("valuefalse"))
                    End If

                ElseIf iconType = "oval" Then

                    '' Wenn iconType ein oval ist, dann erkennen Sie die black-ovals
                    If gdBildProcessing.OMRDetectOvalMarks(imageId, omrRect, 1)(0) = "black" Then
                        value = CStr(element("valuetrue"))
                    Else
                        value = CStr(element("valuefalse"))
                    End If

                ElseIf iconType = "line" Then

                    '' Eine Linie enthält Handschrift, die per ICR gelesen wird.
                    Dim icrResult = ICR.Get_Handwritten(fileToProcess, boundingrectangle,
                              GdPicture14.OCRSpecialContext.OCRContextLine, ResourceFolder)
                    ' Line fields pass the unshifted boundingrectangle string and the possibly
                    ' converted file to ICR.Get_Handwritten. A failed recognition leaves the value
                    ' empty.
                    If icrResult.Success Then
                        value = icrResult.Result
                    End If
                End If

                resultDictionary.Add(key, value)
            Next
            ' One dictionary holds all fields of the page and is added to ResultObjectList as a
            ' single item.
            result.ResultObjectList.Add(resultDictionary)
            result.Success = True
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        Finally
            ' Finally also runs after every Return inside the Try block, so the image is released
            ' and the temp file removed on all paths.
            gdBildProcessing.ReleaseGdPictureImage(imageId)
            ' Shutting down resources
            If File.Exists(bildTempFile) Then
                File.Delete(bildTempFile)
            End If

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Convert base64 String in Byte[].
    ''' </summary>
    ''' <param name="base64">Base64 encoded image</param>
    ''' <returns>Byte array or Nothing if the string is no valid base64</returns>
    Private Shared Function GetAnchorImage(ByVal base64 As String) As Byte()

        ' A string that is not valid base64 gives Nothing instead of an exception. A null argument
        ' also makes FromBase64String throw, and that exception is caught the same way.
        Try
            Return System.Convert.FromBase64String(base64)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Prüft ob angegebenes Pdf ein Portfolio aufweist: wenn nicht kommt False als Result zurück,
    ''' anonsten True
    ''' anschliessend wird dann noch die Anzahl der Files im Portfolio getestet
    ''' </summary>
    ''' <param name="fileToProcess">File das auf Portfolio geprüft werden soll</param>
    ''' <returns>OperationalResult(Of String)</returns>
    Public Shared Function CheckIfPdfPortfolio(ByVal fileToProcess As String) As OperationalResult(Of String)

        ' Result holds True or False converted to its string form. True means the library reports
        ' a portfolio; the embedded file count appears only in the message.
        Dim result As OperationalResult(Of String) = New OperationalResult(Of String)
        Try
            Dim pdfDoc As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF

            If pdfDoc.LoadFromFile(fileToProcess) = GdPictureStatus.OK Then
                'Portfolio Test
                Dim hasPortfolio As Boolean
                Dim entryCount As Integer
                Dim pfType As PdfPortFolioType
                ' IsPortFolio fills hasPortfolio, entryCount and pfType by reference, and only the
                ' flag is used.
                Dim status = pdfDoc.IsPortFolio(hasPortfolio, entryCount, pfType)
                If status = GdPictureStatus.OK Then
                    If hasPortfolio Then
                        Dim cntPortfolioEntries As Integer = pdfDoc.GetEmbeddedFileCount
                        status = pdfDoc.GetStat
                        If status = GdPictureStatus.OK Then
                            result.ResultMessage = "Pdf contains a Portfolio with " & cntPortfolioEntries.ToString & " files"
                            result.Result = True
                        Else
                            ' A failed count still answers True, because the portfolio itself was
                            ' detected.
                            result.ResultMessage = "Zählung der Anzahl Files im PortFolio nicht möglich - returncode: " & status.ToString
                            result.Result = True
                        End If
                    Else
                        result.ResultMessage = "Pdf enthält kein Portfolio"
                        result.Result = False
                    End If

                Else
                    result.ResultMessage = "Bestimmen ob PdfPortfolio Fehlgeschlagen Fehlercode: " & status.ToString
                    result.HasError = True
                End If
            Else
                result.ResultMessage = "Loading PDF for converting failed"
                result.HasError = True
            End If
            pdfDoc.Dispose()

            ' Success is set on every path that does not throw, including load failures, so
            ' HasError is what separates a real answer from a failure.
            result.Success = True
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
            result.HasError = True
        End Try

        Return result
    End Function


End Class
