' Lets a user open a TIFF or PDF, draw a rectangle on one page, try OCR, MRZ reading or a blank
' check on it, and write the zone settings into one of seven zone slots on Form1. Loading puts the
' viewer into area-selection mode. The test handler reads the drawn rectangle in inches into
' _left/_top/_width/_height and enables saving. The save handler copies those values into the
' OCRZone fields and writes them, with page and blank confidence, into Form1. Test output is
' cleaned by character replacement, blank removal and TextExtraction, in that order.
Imports GdPicture14
Imports System.IO
Imports System.Text.RegularExpressions

Imports zalratec
Imports pelvozo.logging
Public Class ZoneOCRSelector

    ''' <summary>
    ''' Path of the displayed file, read by the DPI helpers and every OCR call; within this class it
    ''' is set only in btnLoadPDF_Click.
    ''' </summary>
    Public MyFile As String
    ''' <summary>
    ''' Working zone rectangle; the test handler fills these with inches from the viewer selection,
    ''' and save copies them into the OCRZone fields.
    ''' </summary>
    Public _top As Single
    Public _left As Single
    Public _width As Single
    Public _height As Single
    ''' <summary>
    ''' Committed zone rectangle; on file load it seeds the working fields, so values set here
    ''' before loading act as the starting zone until a test overwrites them.
    ''' </summary>
    Public OCRZoneleft As Single
    Public OCRZonetop As Single
    Public OCRZonewidth As Single
    Public OCRZoneheight As Single
    Public OCRZoneLanguage As String
    Public OCRZonePattern As String
    Public OCRZoneGroup As String
    ''' <summary>
    ''' Page shown in the viewer, kept as Single; it goes into the saved coordinate string and every
    ''' per-page OCR call, and here it is refreshed only by the forward and back buttons.
    ''' </summary>
    Public ActualPage As Single = 1
    ''' <summary>
    ''' Threshold for the blank check; save sets it to 0 when the blank option is unchecked, so the
    ''' sixth coordinate field then reads 0, e.g. "1.2|0.8|3|0.5|1|0".
    ''' </summary>
    Public BlankConfidence As Single = 99


    ''' <summary>
    ''' License registration runs first so the GdPicture viewer and imaging calls below run
    ''' licensed; any exception in this handler is swallowed, so the form opens even if loading the
    ''' file fails.
    ''' </summary>
    Private Sub ZoneOCRSelector_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LicenseDG()
            ' A path already stored in Form1.OCRZoneChosenFile is reopened without a dialog by
            ' passing it as the optional third argument.
            If Form1.OCRZoneChosenFile <> "" Then
                btnLoadPDF_Click("", Nothing, Form1.OCRZoneChosenFile)
            End If
            ' The blank-region check can be toggled only with an enterprise license.
            If Form1.IsEnterpriseLicense = False Then
                chbIsBlank.Enabled = False
            Else
                chbIsBlank.Enabled = True
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Registers the GdPicture key with a new LicenseManager; called from the load handler before
    ''' any viewer or imaging work, with errors ignored.
    ''' </summary>
    Public Sub LicenseDG()
        Try
            Dim LicMan As New LicenseManager
            LicMan.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Serves both the button and the programmatic load: with an empty third argument it asks via
    ''' the file dialog, otherwise it opens the given path directly.
    ''' </summary>
    Private Sub btnLoadPDF_Click(sender As Object, e As EventArgs, Optional ByVal myFileStandart As String = "") Handles btnLoadPDF.Click

        Try
            If myFileStandart = "" Then
                OpenFileDialog1.Filter = "tif files|*.tif;*.tiff|pdf files|*.pdf|All files|*.*"
                OpenFileDialog1.ShowDialog()
                MyFile = OpenFileDialog1.FileName
            Else
                MyFile = myFileStandart
            End If

            lblFilename.Text = MyFile
            ' Storing the path on Form1 lets the next opening of this form reload the same file.
            Form1.OCRZoneChosenFile = MyFile
            GdViewer1.DisplayFromFile(MyFile)
            GdViewer1.Focus()
            GdViewer1.ZoomMode = ViewerZoomMode.ZoomModeFitToViewer
            lblPageCount.Text = GdViewer1.PageCount.ToString()
            ' Area-selection mode lets the user drag the rectangle that IsRect and the
            ' GetRectCoordinatesOnDocument calls later read in the test handler.
            GdViewer1.MouseMode = ViewerMouseMode.MouseModeAreaSelection
            ' Resolution is read by GdPictureImaging from page 1, separately from the viewer; if a
            ' helper throws, it shows 0 for that axis.
            lblDPI.Text = GetDPI_X() & " x " & GetDPI_Y()
            ' Starts the working rectangle from the committed zone, so a save before any new test
            ' writes the earlier zone back.
            _left = OCRZoneleft
            _top = OCRZonetop
            _width = OCRZonewidth
            _height = OCRZoneheight
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens MyFile as a multipage image, selects page 1 and returns its horizontal DPI converted
    ''' with CInt, which rounds, e.g. 299.6 becomes 300. If any step throws, the default 0 is
    ''' returned. No return type is declared, so it returns Object.
    ''' </summary>
    Private Function GetDPI_X()
        Dim _dpi As Integer
        Try
            Dim _imaging As New GdPictureImaging
            Dim _imageID As Integer = _imaging.TiffCreateMultiPageFromFile(MyFile)
            _imaging.SelectPage(_imageID, 1)
            _dpi = CInt(_imaging.GetHorizontalResolution(_imageID))
        Catch ex As Exception

        End Try
        Return _dpi
    End Function

    ''' <summary>
    ''' Same as GetDPI_X but for the vertical resolution of page 1.
    ''' </summary>
    Private Function GetDPI_Y()
        Dim _dpi As Integer
        Try
            Dim _imaging As New GdPictureImaging
            Dim _imageID As Integer = _imaging.TiffCreateMultiPageFromFile(MyFile)
            _imaging.SelectPage(_imageID, 1)
            _dpi = CInt(_imaging.GetVerticalResolution(_imageID))
        Catch ex As Exception

        End Try
        Return _dpi
    End Function


    ''' <summary>
    ''' The page is read back from CurrentPage rather than counted up, so ActualPage always matches
    ''' what the viewer shows, even when it couldn't move.
    ''' </summary>
    Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles btnForward.Click
        Try
            GdViewer1.DisplayNextPage()
            ActualPage = GdViewer1.CurrentPage
            lblPageNumber.Text = ActualPage
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Try
            GdViewer1.DisplayPreviousPage()
            ActualPage = GdViewer1.CurrentPage
            lblPageNumber.Text = ActualPage
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends on every click, so repeated clicks repeat the letters; the whitelist text goes
    ''' unchanged to the OCR calls.
    ''' </summary>
    Private Sub btnCapitalLetters_Click(sender As Object, e As EventArgs) Handles btnCapitalLetters.Click
        txbCharWhitelist.Text = txbCharWhitelist.Text & "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    End Sub

    Private Sub btnSmallLetters_Click(sender As Object, e As EventArgs) Handles btnSmallLetters.Click
        txbCharWhitelist.Text = txbCharWhitelist.Text & "abcdefghijklmnopqrstuvwxyz"
    End Sub

    Private Sub btnAddDigits_Click(sender As Object, e As EventArgs) Handles btnAddDigits.Click
        txbCharWhitelist.Text = txbCharWhitelist.Text & "0123456789"
    End Sub

    Private Sub btnAddUmlauts_Click(sender As Object, e As EventArgs) Handles btnAddUmlauts.Click
        txbCharWhitelist.Text = txbCharWhitelist.Text & "äöüÄÖÜß"
    End Sub

    ''' <summary>
    ''' Opens the replacement dialog modally and clears its two text boxes after it closes, so the
    ''' next opening starts empty.
    ''' </summary>
    Private Sub btnReplaceCharacters_Click(sender As Object, e As EventArgs) Handles btnReplaceCharacters.Click
        Try
            ReplaceCharactersZoneOCR.ShowDialog()
            ReplaceCharactersZoneOCR.TextBox1.Text = ""
            ReplaceCharactersZoneOCR.TextBox2.Text = ""
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Commits the working rectangle and this form's settings into the Form1 slot named by
    ''' txbSelectedOCRZone, then closes the form.
    ''' </summary>
    Private Sub btnSaveZone_Click(sender As Object, e As EventArgs) Handles btnSaveZone.Click
        Try
            OCRZoneleft = _left
            OCRZonetop = _top
            OCRZonewidth = _width
            OCRZoneheight = _height
            ' Convert.ToSingle throws on non-numeric text; the catch below then skips the rest, so
            ' nothing is written and the form stays open.
            If chbIsBlank.Checked = True Then
                BlankConfidence = Convert.ToSingle(txbBlankConfidence.Text)
            Else
                BlankConfidence = 0
            End If
            ' The prefix makes the zone box text match a case label, e.g. "3" gives "PDFTRON3";
            ' any other text matches nothing, so nothing is written but the form still closes.
            Select Case "PDFTRON" & txbSelectedOCRZone.Text
                Case "PDFTRON1"
                    ' Pipe-separated left|top|width|height|page|confidence; a 1.5 x 0.5 inch zone
                    ' at (2, 1) on page 2 with the blank check off gives "2|1|1.5|0.5|2|0".
                    ' Singles are turned into text with the current culture's decimal separator.
                    ' The language is copied by SelectedIndex, not by text.
                    Form1.txbOCRZone1Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone1RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone1RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone1CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone1.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone1.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone1Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

                Case "PDFTRON2"
                    Form1.txbOCRZone2Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone2RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone2RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone2CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone2.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone2.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone2Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

                Case "PDFTRON3"
                    Form1.txbOCRZone3Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone3RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone3RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone3CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone3.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone3.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone3Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

                Case "PDFTRON4"
                    Form1.txbOCRZone4Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone4RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone4RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone4CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone4.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone4.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone4Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

                Case "PDFTRON5"
                    Form1.txbOCRZone5Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone5RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone5RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone5CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone5.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone5.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone5Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

                Case "PDFTRON6"
                    Form1.txbOCRZone6Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone6RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone6RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone6CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone6.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone6.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone6Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

                Case "PDFTRON7"
                    Form1.txbOCRZone7Coordinates.Text = OCRZoneleft & "|" & OCRZonetop & "|" & OCRZonewidth & "|" & OCRZoneheight & "|" & ActualPage & "|" & BlankConfidence.ToString
                    Form1.txbOCRZone7RegEx.Text = txbPattern.Text
                    Form1.txbOCRZone7RegExGroup.Text = txbGroup.Text
                    Form1.txbOCRZone7CharWhitelist.Text = txbCharWhitelist.Text
                    Form1.chbDeleteBlanksZone7.Checked = chbDeleteBlanks.Checked
                    Form1.txbReplaceCharacterZone7.Text = txbReplaceCharacters.Text
                    Form1.ddlOCRZone7Language.SelectedIndex = ddlOCRZoneLanguage.SelectedIndex

            End Select
            Me.Close()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs a trial on the current page and shows the outcome in a message box, along one of three
    ''' paths: MRZ, drawn rectangle, or whole page.
    ''' </summary>
    Private Sub btnTestResult_Click(sender As Object, e As EventArgs) Handles btnTestResult.Click
        Dim result As String = ""
        Try
            ' The MRZ path is taken when the zone 1 language entry contains "MRZ" and a rectangle
            ' is drawn; it exits early, skipping the OCR and post-processing below.
            If Form1.ddlOCRZone1Language.SelectedItem.ToString.Contains("MRZ") AndAlso GdViewer1.IsRect Then
                Dim x As Integer
                Dim y As Integer
                Dim w As Integer
                Dim h As Integer
                ' Here the rectangle comes as integer document coordinates, not inches; it is
                ' passed to MRZ.Get_MRZ as the Rectangle's ToString text, with the viewer's
                ' horizontal DPI and the temp folder below the start-up directory.
                GdViewer1.GetRectCoordinatesOnDocument(x, y, w, h)
                Dim rectFs As Rectangle() = New Rectangle(1) {}
                rectFs(0).X = x
                rectFs(0).Y = y
                rectFs(0).Width = w
                rectFs(0).Height = h

                Dim dpi = GdViewer1.HorizontalResolution
                Dim globalMRZResult = MRZ.Get_MRZ(MyFile, ActualPage, rectFs(0).ToString, dpi, System.Windows.Forms.Application.StartupPath & "\temp")

                If globalMRZResult.Success Then
                    MessageBox.Show(globalMRZResult.Result)
                    btnSaveZone.Enabled = True
                Else
                    MessageBox.Show("MRZ couldn't be detected!")
                End If
                Exit Sub
            End If
            ' Takes the language from the selected zone's drop-down on Form1, not from this form's
            ' own drop-down.
            Select Case "PDFTRON" & txbSelectedOCRZone.Text
                Case "PDFTRON1"
                    OCRZoneLanguage = Form1.ddlOCRZone1Language.SelectedItem
                Case "PDFTRON2"
                    OCRZoneLanguage = Form1.ddlOCRZone2Language.SelectedItem
                Case "PDFTRON3"
                    OCRZoneLanguage = Form1.ddlOCRZone3Language.SelectedItem
                Case "PDFTRON4"
                    OCRZoneLanguage = Form1.ddlOCRZone4Language.SelectedItem
                Case "PDFTRON5"
                    OCRZoneLanguage = Form1.ddlOCRZone5Language.SelectedItem
                Case "PDFTRON6"
                    OCRZoneLanguage = Form1.ddlOCRZone6Language.SelectedItem
                Case "PDFTRON7"
                    OCRZoneLanguage = Form1.ddlOCRZone7Language.SelectedItem
            End Select
            If GdViewer1.IsRect Then
                ' Fills the working rectangle in inches; these are the values a later save writes
                ' into Form1.
                GdViewer1.GetRectCoordinatesOnDocumentInches(_left, _top, _width, _height)
                If chbIsBlank.Checked = False Then
                    ' The extension compare is case-sensitive, so ".PDF" or ".TIF" falls to the
                    ' empty-result branch. PDF zones are sent with a fixed 200 before the
                    ' coordinates.
                    If System.IO.Path.GetExtension(MyFile) = ".pdf" Then
                        Dim _temp_result = OCR_functions.OCR_Zone_PicturePDF(MyFile, System.Windows.Forms.Application.StartupPath & "\temp", OCRZoneLanguage, "Zone", txbCharWhitelist.Text, ActualPage, 200, _left, _top, _width, _height, "")
                        ' The result text is taken only when Success and Finished are both False;
                        ' otherwise result stays empty.
                        If _temp_result.Success = False And _temp_result.Finished = False Then
                            result = _temp_result.Result
                        End If
                    ElseIf System.IO.Path.GetExtension(MyFile) = ".tif" Or System.IO.Path.GetExtension(MyFile) = ".tiff" Then
                        Dim _temp_result = OCR_functions.OCR_Zone_Tif(MyFile, System.Windows.Forms.Application.StartupPath & "\temp", OCRZoneLanguage, "Zone", txbCharWhitelist.Text, ActualPage, _left, _top, _width, _height, "")
                        If _temp_result.Success = False And _temp_result.Finished = False Then
                            result = _temp_result.Result
                        End If
                    Else
                        result = ""
                    End If
                    ' Rules are "~"-separated pairs written old<new, e.g. "O<0~l<1" turns "lO5"
                    ' into "105"; an entry without "<" throws at index 1 and ends in the outer
                    ' catch.
                    If txbReplaceCharacters.Text <> "" Then
                        Dim Replaces() As String = txbReplaceCharacters.Text.Split("~")
                        For a = 0 To Replaces.Length - 1
                            Dim itemsoftheReplacement() = Replaces(a).Split("<")
                            result = result.Replace(itemsoftheReplacement(0), itemsoftheReplacement(1))
                        Next
                    End If
                    ' Runs after the replacements, so spaces produced by a rule are removed too;
                    ' only the plain space character is affected.
                    If chbDeleteBlanks.Checked Then
                        result = result.Replace(" ", "")
                    End If
                    ' The pattern is applied last, to the already cleaned text.
                    If txbPattern.Text <> "" Then
                        result = TextExtraction(result, txbPattern.Text, txbGroup.Text)
                    End If
                    MessageBox.Show(result)
                Else
                    ' The blank test uses the inch rectangle and the threshold typed in the box;
                    ' non-numeric text throws and reaches the outer catch.
                    Dim _isblank = OCR_routines.CheckIfRoiOfImageIsBlank(MyFile, ActualPage, _left, _top, _width, _height, Convert.ToSingle(txbBlankConfidence.Text))
                    If _isblank.Success Then
                        If _isblank.Result = "True" Then
                            MessageBox.Show("Yes, it is considered as blank!")
                        Else
                            MessageBox.Show("No, it is not considered as blank.")
                        End If
                    Else
                        MessageBox.Show("There is an error. Detailed information can be found in the log.")
                        ' Failures are reported through the helper's own exception fields and
                        ' logged via Form1, not thrown.
                        Form1.Logging("Error in CheckIfRoiOfImageIsBlank: " & _isblank.HasException & " ExceptionMessage: " & _isblank.ExceptionMessage, "atest", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                End If
                ' Save is enabled after any rectangle test, including a blank test that reported
                ' an error.
                btnSaveZone.Enabled = True
                Exit Sub
            End If
            ' Without a drawn rectangle the working fields keep their earlier values and the whole
            ' page is processed: PDFs through Zone_sPDF, TIFFs through the OCR_Zone_Tif overload
            ' without coordinates.
            If System.IO.Path.GetExtension(MyFile) = ".pdf" Then
                Dim here = OCR_functions.Zone_sPDF(MyFile, ActualPage)
                If here.Success = False And here.Finished = False Then
                    result = here.Result
                End If
            ElseIf System.IO.Path.GetExtension(MyFile) = ".tif" Or System.IO.Path.GetExtension(MyFile) = ".tiff" Then
                Dim here = OCR_functions.OCR_Zone_Tif(MyFile, System.Windows.Forms.Application.StartupPath & "\temp", OCRZoneLanguage, "Zone", txbCharWhitelist.Text, ActualPage, "")
                If here.Success = False And here.Finished = False Then
                    result = here.Result
                End If
            Else
                result = ""
            End If
            ' Same post-processing chain as the rectangle path: replacements, then blank removal,
            ' then the pattern.
            If txbReplaceCharacters.Text <> "" Then
                Dim Replaces() As String = txbReplaceCharacters.Text.Split("~")
                For a = 0 To Replaces.Length - 1
                    Dim itemsoftheReplacement() = Replaces(a).Split("<")
                    result = result.Replace(itemsoftheReplacement(0), itemsoftheReplacement(1))
                Next
            End If
            If chbDeleteBlanks.Checked Then
                result = result.Replace(" ", "")
            End If
            If txbPattern.Text <> "" Then
                result = TextExtraction(result, txbPattern.Text, txbGroup.Text)
            End If
            MessageBox.Show(result)
            btnSaveZone.Enabled = True
        Catch ex As Exception
            ' Any exception, such as a malformed replacement rule or an empty zone 1 language
            ' selection, is logged with the "atest" level and shown to the user.
            Form1.Logging("Error in btnTestResult_Click: " & ex.Message, "atest", System.Reflection.MethodBase.GetCurrentMethod().Name)
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first regex match of pattern in str, or the group named in groups; returns ""
    ''' when nothing matches or the pattern is invalid, logging input, pattern and result through
    ''' Form1. No return type is declared, so it returns Object.
    ''' </summary>
    Public Function TextExtraction(str As String, pattern As String, Optional groups As String = "")
        Dim result As String = ""

        Try
            Form1.Logging("string to check with pattern: " & str, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Form1.Logging("pattern: " & pattern & " group: " & groups, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Dim _match = Regex.Match(str, pattern)
            If groups = "" Then
                If _match.Success Then
                    result = _match.Value
                End If
            Else
                If _match.Success Then
                    ' The string indexer takes group names, and numbered groups are reached by
                    ' their digit text, e.g. pattern "Nr\. (\d+)" with groups "1" on "Nr. 4711"
                    ' gives "4711"; an unknown name yields an empty value.
                    result = _match.Groups(groups).Value
                End If
            End If
            Form1.Logging("Result of pattern: " & result, "info", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Form1.Logging("Error in TextExtraction: " & ex.Message, "error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return result
    End Function

End Class
