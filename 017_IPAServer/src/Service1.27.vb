' Edits PDF files in place with the GdPicture PDF API: it stamps page numbers, sets or removes
' per-page private tags, and adds a text form field or rotated text. Each routine loads the file,
' walks pages 1 to the page count, calls SelectPage before writing to each page, then saves.
' AddFlag, DeleteFlag and AddTextfieldSub save to a temp file from GetTempFileName and copy it
' over the source, while PageNumberingSub saves straight back to the source path. Layout, text and
' switches come from class-level fields shared across the partial class, such as pageNumbering*,
' AddTextfield*, TextfieldText and Fontcolor. Each routine catches its exceptions and only logs
' them, so callers get no failure signal.
Imports System.Reflection
Imports GdPicture14

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' The page count comes from the caller rather than from the document; it drives the loop and
    ''' is also printed as the total in the stamp.
    ''' </summary>
    Sub PageNumberingSub(ImportFileName As String, PageCountInPDF As Integer)
        Try
            Logging("Process PageNumberingSub in " + ImportFileName, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)


            Using gdpicturePDF = New GdPicturePDF()
                gdpicturePDF.LoadFromFile(ImportFileName, True)
                ' All coordinates passed to DrawText below are read in centimetres because of this
                ' unit setting.
                gdpicturePDF.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitCentimeter)

                ' GdPicture pages are 1-based, and DrawText writes to the currently selected page,
                ' so SelectPage must come first in each pass.
                For i = 1 To PageCountInPDF
                    gdpicturePDF.SelectPage(i)

                    Dim id As String
                    Dim Bold_font As String

                    ' id holds the resource name of the Helvetica Bold font that DrawText uses;
                    ' the font is added again on every page pass.
                    id = gdpicturePDF.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaBold)
                    Bold_font = gdpicturePDF.AddStandardFont(PdfStandardFont.PdfStandardFontHelveticaBoldOblique)

                    gdpicturePDF.SetTextSize(pageNumberingSize)

                    ' Example: with pre "Page", post "of", i = 2 and a count of 5 the stamp is
                    ' "Page 2 of 5"; without the max option it is "Page 2 of".
                    If pageNumberingMax = True Then
                        gdpicturePDF.DrawText(id, pageNumberingDistanceLeft, pageNumberingDistanceBottom, pageNumberingPre & " " & i & " " & pageNumberingPost & " " & PageCountInPDF)
                    Else
                        gdpicturePDF.DrawText(id, pageNumberingDistanceLeft, pageNumberingDistanceBottom, pageNumberingPre & " " & i & " " & pageNumberingPost)

                    End If
                Next

                gdpicturePDF.SaveToFile(ImportFileName)
                gdpicturePDF.CloseDocument()

            End Using

            Logging("End PageNumberingSub", Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging("Error in PageNumberingSub Sub: " + ex.Message, Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub

    Sub AddFlag(FileToProcess As String)
        Try
            Logging("AddFlag in PDF: " + FileToProcess, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
            Dim temppath As String
            ' GetTempFileName creates an empty temp file, which SaveToFile later overwrites, so
            ' the source is only replaced after a complete save.
            temppath = My.Computer.FileSystem.GetTempFileName

            Dim DocumentLoadedSuccessfully As GdPictureStatus = Nothing
            Using gdpicturePDF = New GdPicturePDF()
                DocumentLoadedSuccessfully = gdpicturePDF.LoadFromFileEx(FileToProcess, True)


                Dim PageCountInPDF As Integer
                PageCountInPDF = gdpicturePDF.GetPageCount()


                For i = 1 To PageCountInPDF
                    gdpicturePDF.SelectPage(i)
                    ' Every page gets both tags, so a later DeleteFlag call has to remove both
                    ' from every page as well.
                    gdpicturePDF.SetPagePrivateTag("IPA_New", "True")
                    gdpicturePDF.SetPagePrivateTag("IPA_Time", Now) 'setzt die aktuelle zeit als tag pro seite des dokuments
                Next
                DocumentLoadedSuccessfully = gdpicturePDF.SaveToFile(temppath, True)
                DocumentLoadedSuccessfully = gdpicturePDF.CloseDocument()
            End Using

            Try
                ' A status of 0 is GdPictureStatus.OK: the temp file then overwrites the source
                ' and is removed. Any other status removes only the temp file, and the source
                ' keeps its old content.
                If DocumentLoadedSuccessfully = 0 Then
                    My.Computer.FileSystem.CopyFile(temppath, FileToProcess, True)
                    My.Computer.FileSystem.DeleteFile(temppath)
                Else
                    Logging("AddFlag failed, kill by Deleting the PDF...)", Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
                    My.Computer.FileSystem.DeleteFile(temppath)
                End If
            Catch ex As Exception
                Logging("AddFlag error: " & ex.Message, Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
            End Try

            Logging("Ende AddFlag in PDF " & FileToProcess, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)

        Catch ex As Exception
            Logging("error in AddFlag: " + ex.Message, Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors AddFlag: it removes both page tags instead of setting them and uses the same
    ''' temp-file and status steps.
    ''' </summary>
    Sub DeleteFlag(FileToProcess As String)
        Try

            Logging("Deleting Flag in PDF: " + FileToProcess, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
            Dim temppath As String
            temppath = My.Computer.FileSystem.GetTempFileName

            Dim DocumentLoadedSuccessfully As GdPictureStatus = Nothing
            Using gdpicturePDF = New GdPicturePDF()
                DocumentLoadedSuccessfully = gdpicturePDF.LoadFromFileEx(FileToProcess, True)

                Dim PageCountInPDF As Integer
                PageCountInPDF = gdpicturePDF.GetPageCount()


                For i = 1 To PageCountInPDF
                    gdpicturePDF.SelectPage(i)
                    gdpicturePDF.DeletePagePrivateTag("IPA_New") 'löscht einfach nur die Flag
                    gdpicturePDF.DeletePagePrivateTag("IPA_Time")
                Next

                DocumentLoadedSuccessfully = gdpicturePDF.SaveToFile(temppath, True)
                DocumentLoadedSuccessfully = gdpicturePDF.CloseDocument()
            End Using

            Try
                ' The same rule as in AddFlag applies: only a 0 status from CloseDocument lets the
                ' temp copy replace the source.
                If DocumentLoadedSuccessfully = 0 Then
                    My.Computer.FileSystem.CopyFile(temppath, FileToProcess, True)
                    My.Computer.FileSystem.DeleteFile(temppath)
                Else
                    Logging("Deleting Flag failed! ", Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
                    My.Computer.FileSystem.DeleteFile(temppath)
                End If
            Catch ex As Exception
                Logging("error:" + ex.Message, Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)

            End Try

            Logging("Ende Deleting Flag in PDF " + FileToProcess, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)

        Catch ex As Exception
            Logging("error in DeleteFlag Sub: " + ex.Message, Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Every optional value defaults to an empty string and is passed on to ExchangeVariables to
    ''' fill placeholders in the field text.
    ''' </summary>
    Sub AddTextfieldSub(FileToProcess As String, Optional barcode1 As String = "", Optional barcode2 As String = "", Optional barcode3 As String = "", Optional barcode4 As String = "", Optional barcode5 As String = "", Optional barcode6 As String = "", Optional barcode7 As String = "", Optional foldercounter As String = "", Optional maincounter As String = "", Optional TotalPagecounter As String = "", Optional TextExtract1 As String = "", Optional TextExtract2 As String = "", Optional TextExtract3 As String = "", Optional TextExtract4 As String = "", Optional TextExtract5 As String = "", Optional TextExtract6 As String = "", Optional TextExtract7 As String = "", Optional Meta1 As String = "", Optional Meta2 As String = "", Optional Meta3 As String = "", Optional Meta4 As String = "", Optional Meta5 As String = "", Optional Meta6 As String = "", Optional Meta7 As String = "", Optional Meta8 As String = "", Optional Meta9 As String = "", Optional Meta10 As String = "", Optional TextExtractZone1 As String = "", Optional TextExtractZone2 As String = "", Optional TextExtractZone3 As String = "", Optional TextExtractZone4 As String = "", Optional TextExtractZone5 As String = "", Optional TextExtractZone6 As String = "", Optional TextExtractZone7 As String = "", Optional TMVar1 As String = "", Optional TMVar2 As String = "", Optional TMVar3 As String = "", Optional TMVar4 As String = "", Optional TMVar5 As String = "", Optional TMVar6 As String = "", Optional TMVar7 As String = "", Optional TMName As String = "", Optional TMAnker1 As String = "", Optional TMAnker2 As String = "", Optional PageCount As String = "", Optional AllBarcodesInDocument As String = "")
        Try

            'Textfeld für Standardinhalte
            Dim standardFont As String

            Logging("Add Textfield to PDF " + FileToProcess + " " & AddTextfield, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)

            ' The switch is tested only after it has been logged, so a disabled run still leaves a
            ' log line but no temp file and no change to the PDF.
            If AddTextfield = False Then
                Exit Sub
            End If

            Dim temppath As String
            temppath = My.Computer.FileSystem.GetTempFileName

            Using gdpicturePDF = New GdPicturePDF()
                gdpicturePDF.LoadFromFileEx(FileToProcess, True)
                gdpicturePDF.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitCentimeter)
                standardFont = gdpicturePDF.AddStandardFont(PdfStandardFont.PdfStandardFontTimesBold)

                Dim split() As String
                split = Fontcolor.Split(","c)

                ' The substituted text is stored back into the class field TextfieldText, which
                ' the drawing calls below read.
                TextfieldText = ExchangeVariables(TextfieldText, barcode1, barcode2, barcode3, barcode4, barcode5, barcode6, barcode7, "", "", PageCount, foldercounter, maincounter, TotalPagecounter, XST_NetworkUsername.ToString(), Meta1, Meta2, Meta3, Meta4, Meta5, Meta6, Meta7, Meta8, Meta9, Meta10, "", "", "", "", "", "", TextExtract1, TextExtract2, TextExtract3, TextExtract4, TextExtract5, TextExtract6, TextExtract7, Org_Filename, MailOriginalSender, MailOriginalReceiver, MailOriginalSubject, TextExtractZone1, TextExtractZone2, TextExtractZone3, TextExtractZone4, TextExtractZone5, TextExtractZone6, TextExtractZone7, TMVar1, TMVar2, TMVar3, TMVar4, TMVar5, TMVar6, TMVar7, TMName, TMAnker1, TMAnker2, "", AllBarcodesInDocument, Org_Filepath)

                ' Rotation 0 adds a named, filled text form field with font, size and colour; any
                ' other angle draws plain rotated text at the same position, with no field name or
                ' colour.
                If TextfieldRotation = 0 Then '0
                    If AddTextfieldEveryPage = True Then
                        Dim PageCountInPDF As Integer
                        PageCountInPDF = gdpicturePDF.GetPageCount()
                        For i = 1 To PageCountInPDF
                            Logging("Add Textfield to Page: " + i.ToString, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
                            gdpicturePDF.SelectPage(i)

                            ' The "_Page" suffix gives each page's field its own name, for example
                            ' "Stamp_Page3", so fields on different pages do not share one name.
                            gdpicturePDF.AddTextFormField(DistanceFromBottomLeftMM, DistanceFromBottomTopMM, TextFieldWidth, TextFieldHigh, ExchangeVariables(TextFieldName) + "_Page" + i.ToString, TextfieldText, True, standardFont, Fontsize, CByte(split(0)), CByte(split(1)), CByte(split(2)))
                        Next
                    Else
                        Logging("Add Textfield Only to First Page (if sections or multivalue is in it, it will be multiple) ", Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
                        ' No SelectPage call is made here, so the field goes onto the page that is
                        ' selected after loading.
                        gdpicturePDF.AddTextFormField(DistanceFromBottomLeftMM, DistanceFromBottomTopMM, TextFieldWidth, TextFieldHigh, ExchangeVariables(TextFieldName), TextfieldText, True, standardFont, Fontsize, CByte(split(0)), CByte(split(1)), CByte(split(2)))
                    End If

                Else 'Free Text
                    If AddTextfieldEveryPage = True Then
                        Dim PageCountInPDF As Integer
                        PageCountInPDF = gdpicturePDF.GetPageCount()
                        For i = 1 To PageCountInPDF
                            Logging("Add Textfield to Page: " + i.ToString, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
                            gdpicturePDF.SelectPage(i)

                            gdpicturePDF.DrawRotatedText("Arial", DistanceFromBottomLeftMM, DistanceFromBottomTopMM, TextfieldText, TextfieldRotation)
                        Next
                    Else
                        Logging("Add Textfield Free Text only to First Page ", Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
                        gdpicturePDF.DrawRotatedText("Arial", DistanceFromBottomLeftMM, DistanceFromBottomTopMM, TextfieldText, TextfieldRotation)
                    End If
                End If

                gdpicturePDF.SaveToFile(temppath, True)
                gdpicturePDF.CloseDocument()
            End Using

            ' Unlike AddFlag, no GdPicture status is checked: if no exception occurred, the source
            ' is deleted and replaced by the temp copy.
            My.Computer.FileSystem.DeleteFile(FileToProcess)
            My.Computer.FileSystem.CopyFile(temppath, FileToProcess, True)
            My.Computer.FileSystem.DeleteFile(temppath)

            Logging("Add Textfield to PDF end " + FileToProcess, Enums.LogSeverity.INFO, MethodInfo.GetCurrentMethod().Name)
        Catch ex As Exception
            ' The error is only logged and the Sub returns normally, so the caller cannot tell
            ' whether the field was added.
            Logging("error in Add Textfield: " + ex.Message, Enums.LogSeverity.ERR, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub
End Class
