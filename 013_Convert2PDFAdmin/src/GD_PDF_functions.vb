Imports GdPicture14

''' <summary>
''' Wraps a single static routine that signs an existing PDF with the GdPicture PDF engine and
''' reports the outcome through an OperationalResult rather than by throwing.
''' </summary>
Public Class GD_PDF_functions

    ''' <summary>
    ''' All parameters are declared without types, so they arrive as Object and are late-bound. The
    ''' steps run in a fixed order, and the first one that does not return GdPictureStatus.OK stops
    ''' the chain. That step sets ResultMessage and HasError, and no output file is written. Success
    ''' is set only when SaveToFile succeeds. CertificationLevel is matched against four literal
    ''' strings.
    ''' </summary>
    Public Shared Function DigiSignPDF(ByVal FileToProcess, ByVal pfx_file, ByVal password, ByVal SignerName, ByVal Reason, ByVal Location, ByVal ContactInfo, ByVal ImageSignature, ByVal CertificationLevel, ByVal FileToStore) As pelvozo.logging.OperationalResult(Of String)

        Dim ret As New pelvozo.logging.OperationalResult(Of String)
        ' This decoded prefix starts every ResultMessage, on success and on failure alike, so all
        ' messages from this routine share one leading text.
        Dim sourceText = EmbeddedTextLoader.DecodeText("OhUvXWZ1R0IHaU13WTdEKS5JI1FRPF01MlIpOVwkNi4yUyZBPlU5PV9CQQ==", 63159)


        Try

            Dim pdf As New GdPicturePDF()

            Dim status As GdPictureStatus

            ' The document must load before any signature setting can be applied, so a load
            ' failure ends the routine with HasError and no status text appended.
            status = pdf.LoadFromFile(FileToProcess, False)
            If status <> GdPictureStatus.OK Then
                ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("NS9WcBMqR14FOIlEaBTGxqk4QZw0iQWnrbk2SohU5f7oNtGGrT8qUINY4He4xOK7Upust9nwa24mQd3m8=", 62996)
                ret.HasError = True
            Else

                ' The method to call is chosen at runtime by a decoded name and invoked late-bound
                ' with pfx_file and password. Its return value is treated as a GdPictureStatus
                ' like every other step.
                status = CallByName(pdf, EmbeddedTextLoader.DecodeText("", 58459), CallType.Method, pfx_file, password)
                If status <> GdPictureStatus.OK Then
                    ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("", 59143) & status.ToString
                    ret.HasError = True
                Else

                    status = pdf.SetSignatureInfo(SignerName, Reason, Location, ContactInfo)
                    If status <> GdPictureStatus.OK Then
                        ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("E1JcExUnQV1XOIlEaAQl1Kk4Pl8tiQWnrbk2SohU6fzfE8Keo7WC+bWIiKgfXN6ptKkN5ox/Z4SrZeckH8x+6GWk/D6oNH4=", 57372) & status.ToString
                        ret.HasError = True
                    Else

                        ' The signature box is placed at 3,3 with size 120 by 30. Only this call's
                        ' status is checked below. The origin and page selection results are
                        ' ignored, and SelectPage(GetPageCount()) targets the last page, since
                        ' page indexes here run up to the page count.
                        status = pdf.SetSignaturePos(3, 3, 120, 30)
                        pdf.SetOrigin(PdfOrigin.PdfOriginTopLeft)
                        pdf.SelectPage(pdf.GetPageCount())
                        If status <> GdPictureStatus.OK Then
                            ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("", 63131) & status.ToString
                            ret.HasError = True
                        Else

                            ' Visible signature text is set to empty strings at size 12, blue,
                            ' centred both ways. The final True flag is passed through to the
                            ' library as given.
                            status = pdf.SetSignatureText("", "", 12, Color.Blue, TextAlignment.TextAlignmentCenter, TextAlignment.TextAlignmentCenter, True)
                            If status <> GdPictureStatus.OK Then
                                ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("MVdTExUnRV1XUhpkbhw/yqo7BAahpviOWSz9xqo9C3EwDKJQrQrTTvwDefRv0g==", 60110) & status.ToString
                                ret.HasError = True
                            Else

                                ' AddJpegImageFromFile returns an image identifier string rather
                                ' than a status, so GetStat is read right after it to learn
                                ' whether the image was added.
                                Dim imageid As String = pdf.AddJpegImageFromFile(ImageSignature)
                                status = pdf.GetStat
                                If status <> GdPictureStatus.OK Then
                                    ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("IkQGExUURlczWIl5Hx87yKo6BgY5qRk8qIG+x9tLQwZMCGH7fIr0xnZNeEwACQ==", 63500) & status.ToString
                                    ret.HasError = True
                                Else
                                    ' The identifier from the previous step links the JPEG to the
                                    ' signature stamp. The image has to be added to the document
                                    ' first.
                                    status = pdf.SetSignatureStampImage(imageid)

                                    If status <> GdPictureStatus.OK Then
                                        ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("QRNVDUJdDZl1XRYYDRgdBggZBwcrX0NXExUURlczWIl5Hx87yKo6BhoaOW1cGz4=", 58032) & status.ToString
                                        ret.HasError = True
                                    Else
                                        status = pdf.SetSignatureValidationMark(True)
                                        If status <> GdPictureStatus.OK Then
                                            ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("MV9lHgETTFJLVBxLRhUHBi0ZCBp/F11SHiUMUjI8I1YgO9l0W/ihQHoN10CzkeWVVljWM6laQGcQEUdXYKyN6eVusL/zyw==", 60542) & status.ToString
                                            ret.HasError = True
                                        Else
                                            ' If CertificationLevel matches none of the four
                                            ' strings, no call is made. In that case status still
                                            ' holds the OK from SetSignatureValidationMark, so the
                                            ' routine continues with whatever certification level
                                            ' the library already has.
                                            Select Case CertificationLevel
                                                Case "NOT_CERTIFIED"
                                                    status = pdf.SetSignatureCertificationLevel(PdfSignatureCertificationLevel.NotCertified)
                                                Case "CERTIFIED_NO_CHANGES_ALLOWED"
                                                    status = pdf.SetSignatureCertificationLevel(PdfSignatureCertificationLevel.NoChanges)
                                                Case "CERTIFIED_FORM_FILLING_AND_SIGNING"
                                                    status = pdf.SetSignatureCertificationLevel(PdfSignatureCertificationLevel.FormFilling)
                                                Case "CERTIFIED_FORM_FILLING_AND_COMMENTING"
                                                    status = pdf.SetSignatureCertificationLevel(PdfSignatureCertificationLevel.FormFillingAndAnnotations)
                                            End Select
                                            If status <> GdPictureStatus.OK Then
                                                ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("QR5TEUdcBhlBW0NWDhEUBggaGAGpq4OinKxAQxVDWDKLRDonWL6Q9tBhARc=", 59506) & status.ToString
                                                ret.HasError = True
                                            Else
                                                ' SHA-384 is fixed as the signature digest here and
                                                ' is not taken from any parameter.
                                                status = pdf.SetSignatureHash(PdfSignatureHash.SHA384)
                                                If status <> GdPictureStatus.OK Then
                                                    ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("DxRTAkZODB9cVBEDE0I3/4gNJKytBA==", 61923) & status.ToString
                                                    ret.HasError = True
                                                Else

                                                    ' Saving is the point where the signature is
                                                    ' applied, using the Adobe PPKMS signature mode. The
                                                    ' output goes to FileToStore, so the source file
                                                    ' passed in FileToProcess is left as loaded.
                                                    status = pdf.SaveToFile(FileToStore, PdfSignatureMode.PdfSignatureModeAdobePPKMS, True)


                                                    If status = GdPictureStatus.OK Then
                                                        ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("SRdeDlxbDdQ7YlU4FyMmpaNq", 63624)
                                                        ret.Success = True
                                                    Else
                                                        ret.ResultMessage = sourceText & EmbeddedTextLoader.DecodeText("KA5WHkFWXxpUSFUNDg8fABsHMzYBicioRhCcxFPsyKgIBa+aT9RQxd12MlHniDA=", 57493) & status.ToString
                                                        ret.HasError = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Dispose is reached after whichever branch ended the nested chain, whether that
            ' branch succeeded or set HasError.
            pdf.Dispose()

        Catch ex As Exception
            ' Exceptions set HasException and keep the exception object and its message, but do
            ' not set HasError. Callers therefore need to check both flags to detect every
            ' failure.
            ret.ResultMessage = EmbeddedTextLoader.DecodeText("KRFcSERAGsBUEZhIEADS1O96CDZCNF9XIcJ5xTc/P13v0A==", 61411) & sourceText & EmbeddedTextLoader.DecodeText("ORFcF0JdXRtlUw==", 61018) & ex.Message
            ret.HasException = True
            ret.Exception = ex
            ret.ExceptionMessage = ex.Message

        End Try

        Return ret

    End Function

End Class
