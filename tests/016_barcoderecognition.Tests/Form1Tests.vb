' The barcode reader form (jobs: open an image or PDF, scan it for the chosen barcode families, threshold, filters,
' blank check). The form opens its file dialog and message boxes: the tests need a display (Xvfb, DISPLAY set),
' type the file name into the open dialog and close each message box, keeping its text.
' The pictures with barcodes are made here with ZXing.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports GdPicture14
Imports ZXing

Public Class Form1Tests

    ' Runs the action; the open dialog gets fileName and Open, any other new form is closed.
    ' Returns the texts of the message boxes that opened.
    Private Shared Function RunDialogs(main As Form, action As Action, Optional fileName As String = Nothing, Optional onForm As Func(Of Form, Boolean) = Nothing) As List(Of String)
        ' texts keeps the message box texts in the order they were closed. seen stops a form from
        ' being handled twice, because the timer ticks again while a closed form may still be
        ' listed as open.
        Dim texts As New List(Of String), seen As New HashSet(Of Form)
        ' This is a Windows Forms timer, so Tick runs on the UI thread. The modal dialogs that
        ' action opens run their own message loop, and that loop keeps raising Tick while action
        ' is blocked inside them.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot, because closing a form inside the
                                   ' loop changes Application.OpenForms. The form under test is
                                   ' always skipped.
                                   For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot main AndAlso Not seen.Contains(x)).ToList()
                                       seen.Add(f)
                                       ' The file open dialog is recognised only by having a
                                       ' button captioned "Open".
                                       Dim open = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Open")
                                       If open IsNot Nothing AndAlso fileName IsNot Nothing Then
                                           ' The file name is typed into every editable combo box
                                           ' of the dialog, which is where its name field is.
                                           For Each c In f.Controls.OfType(Of ComboBox)().Where(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                                               c.Text = fileName
                                           Next
                                           open.PerformClick()
                                       ElseIf onForm Is Nothing OrElse Not onForm(f) Then
                                           ' A message box form may keep its text in a private
                                           ' msgbox_text field. Without that field, the window
                                           ' caption is recorded instead.
                                           Dim fi = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                           texts.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
                                           ' Closing the box ends its modal loop, so action can go
                                           ' on.
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            ' The timer has to run before action starts, because action only returns after every
            ' dialog it opened is gone. The Using disposes the timer once action has finished.
            t.Start()
            action()
        End Using
        ' An empty list means no message box appeared, which the tests assert as New String() {}.
        Return texts
    End Function

    ''' <summary>
    ''' Reads a private instance field of Form1 by reflection. A wrong name makes GetField return
    ''' Nothing, and the GetValue call then fails.
    ''' </summary>
    Private Shared Function Field(Of T)(f As barcode_recognition.Form1, name As String) As T
        Return CType(GetType(barcode_recognition.Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), T)
    End Function

    ' A white picture of the given size, drawn on by draw, saved as a temporary PNG file.
    Private Shared Function SavePicture(width As Integer, height As Integer, draw As Action(Of Graphics)) As String
        ' A GUID makes the name unique, so parallel runs and leftover files never collide.
        Dim file = Path.Combine(Path.GetTempPath(), "bc016_" & Guid.NewGuid().ToString("N") & ".png")
        Using b As New Bitmap(width, height), g = Graphics.FromImage(b)
            ' The new bitmap starts out transparent, so it is cleared to white first.
            g.Clear(Color.White)
            draw(g)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ' A white picture with a QR code, a Data Matrix and a Code 128 at separate places.
    Private Shared Function MakePicture() As String
        Return SavePicture(1200, 800, Sub(g)
                                          Dim put = Sub(format As BarcodeFormat, value As String, x As Integer, y As Integer, w As Integer, h As Integer)
                                                        Dim writer As New BarcodeWriter With {.Format = format, .Options = New Common.EncodingOptions With {.Width = w, .Height = h, .Margin = 2}}
                                                        Using code = writer.Write(value)
                                                            g.DrawImage(code, x, y)
                                                        End Using
                                                    End Sub
                                          ' Here the QR code covers x 60 to 310 and y 60 to 310.
                                          ' Its middle row is therefore y = 60 + 250 / 2 = 185,
                                          ' the row the scan test inspects.
                                          put(BarcodeFormat.QR_CODE, "QR-016", 60, 60, 250, 250)
                                          ' The Data Matrix covers x 500 to 700 and y 60 to 260,
                                          ' and the Code 128 covers x 100 to 700 and y 500 to 650.
                                          ' None of the three areas overlap.
                                          put(BarcodeFormat.DATA_MATRIX, "DM-016", 500, 60, 200, 200)
                                          put(BarcodeFormat.CODE_128, "C128-016", 100, 500, 600, 150)
                                      End Sub)
    End Function

    ' What the viewer of the form shows now.
    Private Shared Function ViewerShows(f As barcode_recognition.Form1) As Bitmap
        Dim shown As New Bitmap(f.Viewer.Width, f.Viewer.Height)
        ' DrawToBitmap captures the control as it is rendered, at its current zoom and scroll
        ' position, not the stored image.
        f.Viewer.DrawToBitmap(shown, New Rectangle(Point.Empty, shown.Size))
        Return shown
    End Function

    ' Texts of all result entries of the results window, per family button.
    Private Shared Function ResultTexts() As String
        ' Single throws unless exactly one results window is open. That is why each call closes
        ' the window before the next scan.
        Dim r = Application.OpenForms.OfType(Of barcode_recognition.BarcodeResults)().Single()
        Dim all = ""
        ' Only the enabled family buttons are clicked. Each click fills ResultsPanel with the
        ' entries of that family.
        For Each b In {r.Show1DButton, r.Show2DButton, r.ShowQRButton}.Where(Function(x) x.Enabled)
            b.PerformClick()
            ' Entries of one family are joined with "|", but families are appended with no
            ' separator. Splitting on "|" therefore counts entries correctly only when one family
            ' has results.
            all &= String.Join("|", r.ResultsPanel.Controls.OfType(Of barcode_recognition.SingleBarcodeInfo)().Select(Function(s) s.InfoText.Text))
        Next
        r.Close()
        Return all
    End Function

    <Fact>
    Public Sub ScanReadsTheChosenFamiliesOfAnOpenedPicture()
        Dim file = MakePicture()
        Using f As New barcode_recognition.Form1()
            f.Show()
            ' The only dialog is the file dialog, so no message box is expected while loading.
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file))
            Assert.Contains("Bit depth", f.ImageInfoLabel.Text)
            f.OneDBarcodesCheckBox.Checked = True
            ' The checkbox with 4096 in its name is the one whose result the assertion below ties
            ' to Barcode1DReaderCode128.
            f.Barcode1DType4096CheckBox.Checked = True
            f.QRCheckBox.Checked = True
            f.DataMatrixCheckBox.Checked = True
            ' A limit of three matches the three codes on the picture.
            f.MaxBarcodesUpDown.Value = 3
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick()))
            Dim found = ResultTexts()
            Assert.Contains("Value : C128-016", found)
            Assert.Contains("Barcode1DReaderCode128", found)
            ' The QR entry puts its version and value on separate lines, joined by a bare
            ' linefeed.
            Assert.Contains("- Version : 1" & Microsoft.VisualBasic.vbLf & "- Value : QR-016", found)
            Assert.Contains("Value : DM-016", found)
            ' each code is outlined by a frame along its sides: on the QR code's middle row, red at its sides only
            Dim png = file & ".scanned.png"
            ' The form's private imaging object saves its loaded image, so the test can see what
            ' the scan drew on it.
            Field(Of GdPictureImaging)(f, "GdPictureDocument").SaveAsPNG(Field(Of Integer)(f, "_LoadedImageId"), png)
            Using scanned As New Bitmap(png)
                ' This samples row 185, the QR code's middle row, over x 60 to 309. A pixel counts
                ' as red when R > 150 and G < 100.
                Dim red = Enumerable.Range(60, 250).Where(Function(x) scanned.GetPixel(x, 185).R > 150 AndAlso scanned.GetPixel(x, 185).G < 100).ToList()
                Assert.NotEmpty(red)
                ' There is no red in x 151 to 219, the inside of the code, so the outline follows
                ' the sides and is not a filled box.
                Assert.DoesNotContain(red, Function(x) x > 150 AndAlso x < 220)
            End Using
            IO.File.Delete(png)

            ' only the chosen families are read (on the picture opened again: the scan outlined the codes in red)
            RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file)
            f.OneDBarcodesCheckBox.Checked = False
            f.DataMatrixCheckBox.Checked = False
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick()))
            found = ResultTexts()
            Assert.Contains("Value : QR-016", found)
            Assert.DoesNotContain("DM-016", found)
            Assert.DoesNotContain("C128-016", found)

            f.QRCheckBox.Checked = False
            ' With no family chosen, the scan gives one message box and nothing else.
            Assert.Equal({"No barcode type selected."}, RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick()))
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub TwoOneDCodesAreReportedOnceEachAndOutlinedInTheViewer()
        ' 1240 by 1754 pixels is an A4 page at 150 dpi.
        Dim file = SavePicture(1240, 1754, Sub(g)
                                               ' The two ITF codes of 14 digits are placed far
                                               ' apart, at (150, 200) and (400, 1200).
                                               For Each c In {Tuple.Create("12345678901231", 150, 200), Tuple.Create("98765432109876", 400, 1200)}
                                                   Dim writer As New BarcodeWriter With {.Format = BarcodeFormat.ITF, .Options = New Common.EncodingOptions With {.Width = 200, .Height = 80, .Margin = 10}}
                                                   Using code = writer.Write(c.Item1)
                                                       g.DrawImage(code, c.Item2, c.Item3)
                                                   End Using
                                               Next
                                           End Sub)
        Using f As New barcode_recognition.Form1()
            f.Show()
            RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file)
            f.OneDBarcodesCheckBox.Checked = True
            f.Barcode1DType4CheckBox.Checked = True
            ' The limit of five is above the two codes present, so a count of two shows that
            ' neither code is reported twice.
            f.MaxBarcodesUpDown.Value = 5
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick()))
            Dim found = ResultTexts().Split("|"c)
            Assert.Equal(2, found.Length)
            ' ...31 ends in the modulo-10 check digit of the rest, ...76 does not (printed without one)
            Assert.Contains("Has Checksum : True", found.Single(Function(t) t.Contains("Value : 12345678901231")))
            Assert.Contains("Has Checksum : False", found.Single(Function(t) t.Contains("Value : 98765432109876")))

            ' the viewer shows the image as the scan left it, with the red outlines
            Using shown = ViewerShows(f)
                ' Searches every pixel, mapping index i to x = i Mod width and y = i \ width, for
                ' one whose red exceeds its green by more than 40.
                Assert.Contains(Enumerable.Range(0, shown.Width * shown.Height), Function(i) shown.GetPixel(i Mod shown.Width, i \ shown.Width).R > shown.GetPixel(i Mod shown.Width, i \ shown.Width).G + 40)
            End Using
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ZoomedPageScrollsWithTheMouseWheelToItsLowerPart()
        ' The black band fills rows 900 to 1199, the lowest quarter of the page.
        Dim file = SavePicture(800, 1200, Sub(g) g.FillRectangle(Brushes.Black, 0, 900, 800, 300))
        Using f As New barcode_recognition.Form1()
            f.Show()
            RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file)
            Dim bottomShown = Function()
                                  Using shown = ViewerShows(f)
                                      ' Samples the middle column 5 pixels above the bottom of the
                                      ' client area. A dark pixel there means the black band is in
                                      ' view.
                                      Return shown.GetPixel(shown.Width \ 2, f.Viewer.ClientSize.Height - 5).R < 50
                                  End Using
                              End Function
            Assert.True(bottomShown())
            ' After four clicks of Command2 the bottom of the page is out of view and a vertical
            ' scroll bar appears.
            For n = 1 To 4 : f.Command2.PerformClick() : Next
            Assert.False(bottomShown())
            Assert.True(f.Viewer.VerticalScroll.Visible)
            ' OnMouseWheel is protected, so it is called by reflection to simulate the wheel
            ' without real input.
            Dim wheel = GetType(Control).GetMethod("OnMouseWheel", BindingFlags.NonPublic Or BindingFlags.Instance)
            For n = 1 To 100
                ' A delta of -120 is one notch downward. One hundred notches are enough to reach
                ' the end of the page.
                wheel.Invoke(f.Viewer, {New MouseEventArgs(MouseButtons.None, 0, 10, 10, -120)})
            Next
            Assert.True(bottomShown())
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub OpenedPdfIsRenderedAndScanned()
        Dim file = Path.Combine(Path.GetTempPath(), "bc016_" & Guid.NewGuid().ToString("N") & ".pdf")
        Dim pdf As New GdPicturePDF()
        pdf.NewPDF()
        pdf.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
        pdf.SetOrigin(PdfOrigin.PdfOriginTopLeft)
        pdf.NewPage(210, 297)
        pdf.DrawBarcodeQrCode("PDF-016", BarcodeQREncodingMode.BarcodeQREncodingModeUndefined, BarcodeQRErrorCorrectionLevel.BarcodeQRErrorCorrectionLevelM, 0, 1, 5, 30, 80, Color.Black, Color.White)
        pdf.SaveToFile(file, False)
        pdf.CloseDocument()
        Using f As New barcode_recognition.Form1()
            f.Show()
            ' The DPI is set before opening, so the PDF page is rendered at 150 dpi. The label
            ' prints two spaces after the equals sign.
            f.DpiTextBox.Text = "150"
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file))
            Assert.Equal("1 / 1", f.PageInfoLabel.Text)
            Assert.Contains("dpi =  150", f.ImageInfoLabel.Text)
            f.QRCheckBox.Checked = True
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick()))
            Assert.Contains("Value : PDF-016", ResultTexts())
            ' A PDF that has just been rendered and scanned reports that it is not yet searchable.
            Assert.Equal({"Not yet searchable."}, RunDialogs(f, Sub() f.CheckPrivateTagMenuItem.PerformClick()))
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub RecreateRemovesThePageTagAndKeepsABackup()
        Dim file = Path.Combine(Path.GetTempPath(), "bc016_" & Guid.NewGuid().ToString("N") & ".pdf")
        Dim pdf As New GdPicturePDF()
        pdf.NewPDF()
        pdf.SetMeasurementUnit(PdfMeasurementUnit.PdfMeasurementUnitMillimeter)
        pdf.NewPage(210, 297)
        ' The page carries the private tag that the delete command removes.
        pdf.SetPagePrivateTag("IsRecreated", "True")
        pdf.SaveToFile(file, False)
        pdf.CloseDocument()
        Using f As New barcode_recognition.Form1()
            f.Show()
            RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file)
            Dim msgs = RunDialogs(f, Sub() f.DeletePrivateTagMenuItem.PerformClick())
            Assert.Equal({"PDF re-created !"}, msgs)
        End Using
        Assert.True(IO.File.Exists(file & ".backup"))
        ' The same GdPicturePDF object reloads the file after the form is disposed. A tag that is
        ' no longer there reads as an empty string.
        Assert.Equal(GdPictureStatus.OK, pdf.LoadFromFile(file, False))
        Assert.Equal("", pdf.GetPagePrivateTag("IsRecreated"))
        pdf.CloseDocument()
        IO.File.Delete(file)
        IO.File.Delete(file & ".backup")
    End Sub

    <Fact>
    Public Sub FileThatIsNotAnImageLoadsNothing()
        Dim file = Path.Combine(Path.GetTempPath(), "bc016_" & Guid.NewGuid().ToString("N") & ".png")
        ' The file has a .png name but its content is plain text.
        IO.File.WriteAllText(file, "not a picture")
        Using f As New barcode_recognition.Form1()
            f.Show()
            Dim info = f.ImageInfoLabel.Text
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file))
            ' An image id of 0 and an unchanged info label show that nothing was loaded, and no
            ' message box appeared.
            Assert.Equal(0, Field(Of Integer)(f, "_LoadedImageId"))
            Assert.Equal(info, f.ImageInfoLabel.Text)
            f.QRCheckBox.Checked = True
            ' Scanning with no image gives a message and opens no results window.
            Assert.Equal({"No barcode detected."}, RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick()))
            Assert.Empty(Application.OpenForms.OfType(Of barcode_recognition.BarcodeResults)())
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ThresholdDialogMakesTheImageBitonalOnce()
        Dim file = MakePicture()
        Using f As New barcode_recognition.Form1()
            f.Show()
            RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file)
            Dim imaging = Field(Of GdPictureImaging)(f, "GdPictureDocument")
            Assert.NotEqual(1, imaging.GetBitDepth(Field(Of Integer)(f, "_LoadedImageId")))
            ' This handles the threshold dialog by pressing OK and returns True, so RunDialogs
            ' neither records nor closes it. Any other form falls through and is recorded.
            Dim ok = Function(d As Form)
                         Dim dlg = TryCast(d, barcode_recognition.Dialog1)
                         If dlg Is Nothing Then Return False
                         dlg.OkButton.PerformClick()
                         Return True
                     End Function
            Assert.Equal(New String() {}, RunDialogs(f, Sub() f.ThresholdSettingsMenuItem.PerformClick(), Nothing, ok))
            Assert.Equal(1, imaging.GetBitDepth(Field(Of Integer)(f, "_LoadedImageId")))
            ' On a second try the threshold is refused with a message, and the image stays at 1
            ' bit.
            Assert.Equal({"Threshold already applied."}, RunDialogs(f, Sub() f.ThresholdSettingsMenuItem.PerformClick(), Nothing, ok))

            ' the bitonal picture still gives its codes
            f.QRCheckBox.Checked = True
            RunDialogs(f, Sub() f.ScanBarcodesMenuItem.PerformClick())
            Assert.Contains("Value : QR-016", ResultTexts())
        End Using
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ProcessMenuChangesTheLoadedImageAndBlankCheckCountsBlackPixels()
        Dim file = MakePicture()
        Using f As New barcode_recognition.Form1()
            f.Show()
            RunDialogs(f, Sub() f.OpenMenuItem.PerformClick(), file)
            Dim imaging = Field(Of GdPictureImaging)(f, "GdPictureDocument")
            ' The id is read again after each step, so every assertion sees the id the form holds
            ' at that moment.
            Dim id = Function() Field(Of Integer)(f, "_LoadedImageId")
            f.Scale50MenuItem.PerformClick()
            ' Scaling to 50 % turns 1200 by 800 into 600 by 400, and the 90 degree turn then swaps
            ' this to 400 by 600.
            Assert.Equal({600, 400}, {imaging.GetWidth(id()), imaging.GetHeight(id())})
            f.Rotate90MenuItem.PerformClick()
            Assert.Equal({400, 600}, {imaging.GetWidth(id()), imaging.GetHeight(id())})

            Dim msg = RunDialogs(f, Sub() f.CheckBlankMenuItem.PerformClick()).Single()
            Assert.StartsWith("The proportion of black pixels is: ", msg)
            ' Word 6 of "The proportion of black pixels is: X" is the number. CSng parses it with
            ' the current culture.
            Dim ratio = CSng(msg.Split(" "c)(6))
            ' The range rules out both a blank page and an all-black page.
            Assert.InRange(ratio, 0.01F, 99.0F)
        End Using
        IO.File.Delete(file)
    End Sub

End Class
