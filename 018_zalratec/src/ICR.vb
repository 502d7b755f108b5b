Imports GdPicture14

Public Class ICR
    Public Shared Function Get_Handwritten(ByVal fileToProcess As String, ByVal _rectangle As String, ByVal specialContext As OCRSpecialContext, ByVal ResourceFolder As String) As pelvozo.logging.OperationalResult(Of String)
        '----------------------------------------------------------------------------------------------------------------------------
        'Purpose: To return OCR'ed text from a specific rectangle
        'Accepts: Name of file to process
        '         Rectangle (x1,y1,width,height)
        '         Special context
        'Returns: OCR'ed text
        'Notes  : Currently only supports one page of tiff
        '----------------------------------------------------------------------------------------------------------------------------

        Dim op As New pelvozo.logging.OperationalResult(Of String)

        Dim imgId As Integer                                'The ID of the image
        Dim myOCR As GdPictureOCR                           'The OCR control that will do all the work
        Dim rect As Drawing.Rectangle                       'The rectangle to OCR
        Dim stat As GdPictureStatus                         'The status of all functions
        Dim filename As String = System.IO.Path.GetTempFileName()


        Try

            'We use this to run the image through the imaging control's OCR capabilities,
            'But first, we must get the section to OCR.  Bring in the rectangle
            Dim tokens() As String = _rectangle.Split("="c)

            'And make the rectangle we'll OCR:
            rect = New Drawing.Rectangle(CInt(Val(tokens(1))), CInt(Val(tokens(2))), CInt(Val(tokens(3))), CInt(Val(tokens(4))))

            'Start the OCR control
            myOCR = New GdPictureOCR


            Using gdpi As New GdPictureImaging

                imgId = gdpi.CreateGdPictureImageFromFile(fileToProcess)
                If imgId = 0 Then
                    Using converter As New GdPictureDocumentConverter
                        converter.LoadFromFile(fileToProcess, DocumentFormat.DocumentFormatUNKNOWN)
                        converter.SaveAsTIFF(filename, TiffCompression.TiffCompressionAUTO)
                        converter.CloseDocument()
                        converter.Dispose()
                        imgId = gdpi.CreateGdPictureImageFromFile(filename)
                    End Using
                    If imgId = 0 Then
                        op.HasError = True
                        op.Result = "Failed to create GD Pic from file"
                        If System.IO.File.Exists(filename) Then
                            System.IO.File.Delete(filename)

                        End If
                        Return op
                    End If

                End If


                myOCR.SetImage(imgId)
                myOCR.ResourceFolder = ResourceFolder
                stat = myOCR.SetROI(rect.X, rect.Y, rect.Width, rect.Height)
                If stat = GdPictureStatus.OK Then

                    Dim res As String = myOCR.RunOCR(specialContext)
                    Dim strOCRResultText As String = myOCR.GetOCRResultText(res)
                    If myOCR.GetStat = GdPictureStatus.OK Then

                        op.Result = strOCRResultText
                        op.Success = True

                    Else
                        op.HasError = True
                        op.Result = myOCR.GetStat.ToString
                    End If

                Else
                    op.HasError = True
                    op.Result = myOCR.GetStat.ToString
                End If

                gdpi.ReleaseGdPictureImage(imgId)

            End Using
            myOCR.Dispose()

        Catch ex As Exception
            op.HasException = True
            op.ExceptionMessage = ex.Message
        End Try

        If System.IO.File.Exists(filename) Then
            System.IO.File.Delete(filename)

        End If
        Return op
    End Function


End Class
