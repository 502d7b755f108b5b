' Reads text from one rectangle of one page of a PDF, TIFF or JPEG, set up for a machine-readable
' zone. The page is turned into a GdPicture image, rendered for PDFs and selected from the file
' for images, then made black and white with Sauvola. That image goes to the OCR engine with a
' region of interest and fixed language and mode settings. Each stage runs only while the shared
' status is OK, and a failed stage sets HasError instead of throwing. The Finally block frees the
' PDF, the image and the OCR engine on every path.
Imports GdPicture14

Public Class MRZ

    Public Shared Function Get_MRZ(ByVal fileToProcess As String, ByVal _page As Integer, ByVal _rectangle As String, ByVal _resolution As Single, ByVal ResourceFolder As String) As pelvozo.logging.OperationalResult(Of String)

        Dim op As New pelvozo.logging.OperationalResult(Of String)

        Dim myOCR = New GdPictureOCR

        Dim myGdPicPDF = New GdPicturePDF

        Dim myGdPicImg As New GdPictureImaging

        Dim status = New GdPictureStatus

        Dim myImageID As Integer = 0

        ' The rectangle string is split on '=', and tokens 1 to 4 are read as X, Y, width and
        ' height, with token 0 ignored. For example, "R=10=20=300=40" gives a 300 by 40 box at
        ' (10,20). Val turns a non-numeric token into 0, and fewer than five tokens throws, which
        ' ends in the Catch.
        Try

            'We use this to run the image through the imaging control's OCR capabilities,
            'But first, we must get the section to OCR.  Bring in the rectangle
            Dim tokens() As String = _rectangle.Split("="c)

            'And make the rectangle we'll OCR:
            Dim rect = New Drawing.Rectangle(CInt(Val(tokens(1))), CInt(Val(tokens(2))), CInt(Val(tokens(3))), CInt(Val(tokens(4))))


            ' The extension match ignores case. Any extension other than pdf, tif or jpg loads no
            ' image and leaves myImageID at 0.
            If System.IO.Path.GetExtension(fileToProcess).ToLower() = ".pdf" Then

                status = myGdPicPDF.LoadFromFile(fileToProcess, True)
                If status = GdPictureStatus.OK Then

                    status = myGdPicPDF.SelectPage(_page)

                    ' The page is rendered at _resolution, so the rectangle coordinates are pixels
                    ' of this rendered image.
                    myImageID = myGdPicPDF.RenderPageToGdPictureImage(_resolution, True, 0.0)

                Else
                    op.HasError = True
                End If

            ElseIf System.IO.Path.GetExtension(fileToProcess).ToLower() = ".tif" Or System.IO.Path.GetExtension(fileToProcess).ToLower() = ".jpg" Then

                myImageID = myGdPicImg.CreateGdPictureImageFromFile(fileToProcess, True)

                status = myGdPicImg.SelectPage(myImageID, _page)

            End If

            If status = GdPictureStatus.OK Then

                ' Sauvola binarisation with a factor of 0.35 turns the page into a one-bit image
                ' before OCR. It runs only if the load and page selection returned OK.
                status = myGdPicImg.ConvertTo1BppSauvola(myImageID, 0.35F)

            Else
                op.HasError = True
            End If

            If status = GdPictureStatus.OK Then

                'Start the OCR control
                myOCR.ResourceFolder = ResourceFolder
                myOCR.AddLanguage(CType(19, OCRLanguage))
                myOCR.AddLanguage(CType(22, OCRLanguage))
                myOCR.EnablePreprocessing = True
                myOCR.OrientationDetectionAccuracyLevel = 10
                myOCR.EnableOrientationDetection = True
                myOCR.EnableSkewDetection = True
                myOCR.OCRMode = CType(1, OCRMode)
                myOCR.CharacterSet = ""
                status = myOCR.SetROI(rect.X, rect.Y, rect.Width, rect.Height)
                status = myOCR.SetImage(myImageID)
                If status = GdPictureStatus.OK Then

                    ' op.Success is set only on this path. Both extension branches below read the
                    ' same result text.
                    Dim ocrId As String = myOCR.RunOCR(CType(3, OCRSpecialContext))
                    Select Case System.IO.Path.GetExtension(fileToProcess).ToLower()
                        Case ".pdf"
                            op.Result = myOCR.GetOCRResultText(ocrId, True)
                            op.Success = True

                        Case Else
                            op.Result = myOCR.GetOCRResultText(ocrId, True)
                            op.Success = True

                    End Select


                Else
                    op.HasError = True
                End If

            Else
                op.HasError = True
            End If


        Catch ex As Exception

            op.HasException = True
            op.ExceptionMessage = ex.Message

        Finally
            myGdPicPDF.CloseDocument()
            myGdPicPDF.Dispose()

            myGdPicImg.ReleaseGdPictureImage(myImageID)

            myOCR.Dispose()

        End Try

        Return op

    End Function

End Class
