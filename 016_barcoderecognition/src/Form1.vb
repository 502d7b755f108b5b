' A Windows Forms front end that loads an image or one PDF page into a GdPicture image held by an
' integer id, lets the user clean that image with imaging filters, and scans it for barcodes.
' Opening a file first releases the previous image, then either loads a bitmap directly or renders
' one PDF page at the DPI typed into the form; the page buttons re-render PDF pages or leave
' paging to the viewer for other files. Each filter and scan works in place on the id in
' _LoadedImageId, then redraws the viewer and refreshes the status labels, and a rectangle drawn
' in the viewer becomes the region of interest. Recognition runs each checked reader in a fixed
' order, builds one result panel per hit, outlines hits in red on the image and opens a results
' window. Thresholding previews a cloned bitonal copy and swaps it in only when the settings
' dialog returns OK.
Option Strict Off
Option Explicit On

Imports GdPicture14
Imports System.IO
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imaging engine used for every pixel operation, ROI setting and barcode reader in this form;
    ''' all of them act on image ids it hands out.
    ''' </summary>
    Dim GdPictureDocument As GdPicture14.GdPictureImaging
    ''' <summary>
    ''' PDF engine; it holds the open PDF between page renders, so it stays loaded until UnloadImage
    ''' closes it.
    ''' </summary>
    Dim GdPicturePDF As GdPicture14.GdPicturePDF
    ''' <summary>
    ''' Id of the image shown in the viewer; 0 means no image. It is released and reset to 0 before
    ''' a new image or page replaces it.
    ''' </summary>
    Private _LoadedImageId As Integer
    ''' <summary>
    ''' Decides whether paging and page status go through the PDF engine or through the viewer;
    ''' UnloadImage resets it to DocumentTypeUnknown.
    ''' </summary>
    Private LoadedDocument As GdPicture14.DocumentType
    ''' <summary>
    ''' Threshold settings read by doThreshold: the type picks the conversion method (0, 1 or 2) and
    ''' the value is its main parameter, 128 by default.
    ''' </summary>
    Public _thresholdType As Integer
    Public _thresholdValue As Integer
    ''' <summary>
    ''' Only the type 2 conversion reads the smoothing kernel and the minimum contrast difference.
    ''' </summary>
    Public _smoothKernel As Integer
    Public _contrastMinDif As Integer
    ''' <summary>
    ''' Id of the bitonal preview image built by doThreshold; it is a separate clone, so the loaded
    ''' image is untouched until the dialog is accepted.
    ''' </summary>
    Dim ThresholdedImageId As Integer

    ''' <summary>
    ''' Both engine objects are created before InitializeComponent, so no control event raised
    ''' during form setup finds them missing.
    ''' </summary>
    Sub New()
        'creer l'objet
        GdPictureDocument = New GdPicture14.GdPictureImaging
        ' Default threshold value for the global conversion, the midpoint of the 0 to 255 byte
        ' range.
        GdPicturePDF = New GdPicture14.GdPicturePDF
        _thresholdValue = 128
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Registers the GdPicture licence and sets the initial UI state when the form loads.
    ''' </summary>
    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' An exception thrown during registration is caught and dropped, so the form still
        ' finishes loading.
        Try
            Dim myLicenseManager As New GdPicture14.LicenseManager()
            myLicenseManager.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")
        Catch loadException As Exception
        End Try
        ' Type 0 selects the global ConvertTo1Bpp path in doThreshold.
        _thresholdType = 0
        ' The 1D options stay hidden until OneDBarcodesCheckBox is checked; its CheckedChanged
        ' handler toggles them.
        OneDOptionsPanel.Visible = False
        OneDTitleLabel.Visible = False
    End Sub

    ''' <summary>
    ''' Zooms the viewer in one step; Command3 below zooms out. Neither changes the image itself.
    ''' </summary>
    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        Viewer.ZoomIN()
    End Sub

    Private Sub Command3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command3.Click
        Viewer.ZoomOUT()
    End Sub

    Private Sub ExitMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Straightens the current image in place; the viewer still shows the same id, so Redraw is
    ''' enough to show the change.
    ''' </summary>
    Private Sub DeskewMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeskewMenuItem.Click
        GdPictureDocument.AutoDeskew(_LoadedImageId)
        Viewer.Redraw()

        display_status()
    End Sub

    ''' <summary>
    ''' Shows a file picker, owned by the given window when one is passed, and returns the chosen
    ''' path, or an empty string when the user cancels.
    ''' </summary>
    Private Function OpenFileDialog1(ByVal owner As System.Windows.Forms.IWin32Window) As String
        Dim Dialog1 = New OpenFileDialog
        If IsNothing(owner) Then
            Dialog1.ShowDialog()
        Else
            Dialog1.ShowDialog(owner)
        End If
        Return Dialog1.FileName
    End Function

    ''' <summary>
    ''' Replaces the current image with a bitmap rendering of one PDF page. The old image is
    ''' released first, so no two renders are held at once.
    ''' </summary>
    Private Sub RenderPdfPage(ByVal page As Integer)
        If _LoadedImageId <> 0 Then
            GdPictureDocument.ReleaseGdPictureImage(_LoadedImageId)
            _LoadedImageId = 0
        End If
        ' Page numbers start at 1, as LoadFile's first call shows.
        GdPicturePDF.SelectPage(page)
        ' Val reads the leading number of the DPI box, so "200dpi" gives 200 and text with no
        ' leading number gives 0.
        _LoadedImageId = GdPicturePDF.RenderPageToGdPictureImageEx(CSng(Val(DpiTextBox.Text)), True, 0)
    End Sub

    ''' <summary>
    ''' Opens a file chosen by the user. A PDF is opened in the PDF engine and its first page
    ''' rendered; any other file is loaded straight into an image.
    ''' </summary>
    Private Sub LoadFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenMenuItem.Click
        ' to handle resets etc.
        UnloadImage()
        ' Zoom is set to fit before loading, so the new page fills the viewer whatever zoom the
        ' last document used.
        Viewer.ZoomMode = ViewerZoomMode.ZoomModeFitToViewer
        Dim openfilename = OpenFileDialog1(Me)
        ' The unload above has already run, so cancelling the picker leaves the viewer empty.
        If openfilename <> "" Then
            ' Path.GetExtension keeps the file's case and "=" compares binary here, so "scan.PDF"
            ' takes the bitmap branch.
            If Path.GetExtension(openfilename) = ".pdf" Then
                ' If the PDF fails to load, _LoadedImageId stays 0 after the unload, so the
                ' display step below is skipped.
                If GdPicturePDF.LoadFromFile(openfilename, False) = GdPicture14.GdPictureStatus.OK Then
                    LoadedDocument = GdPicture14.DocumentType.DocumentTypePDF
                    RenderPdfPage(1)
                End If
            Else
                LoadedDocument = GdPicture14.DocumentType.DocumentTypeBitmap
                ' An id of 0 from this call is what the check below treats as a failed load.
                _LoadedImageId = GdPictureDocument.CreateGdPictureImageFromFile(openfilename)
            End If
            ' Shared by both branches: the image is shown and the status refreshed only when a
            ' valid image id exists.
            If _LoadedImageId <> 0 Then
                Viewer.DisplayFromGdPictureImage(_LoadedImageId)
                display_status()
            End If
        End If
    End Sub

    Private Sub CloseMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseMenuItem.Click
        UnloadImage()
    End Sub

    ''' <summary>
    ''' Releases the current image and clears the viewer, then closes the PDF engine if a PDF was
    ''' open, leaving the form in its no-document state.
    ''' </summary>
    Private Sub UnloadImage()
        If _LoadedImageId <> 0 Then
            GdPictureDocument.ReleaseGdPictureImage(_LoadedImageId)
            Viewer.CloseDocument()
            _LoadedImageId = 0
        End If
        ' The PDF engine is closed only when a PDF was loaded, since bitmaps never open it.
        If LoadedDocument = GdPicture14.DocumentType.DocumentTypePDF Then
            GdPicturePDF.CloseDocument()
        End If
        LoadedDocument = GdPicture14.DocumentType.DocumentTypeUnknown
    End Sub

    ''' <summary>
    ''' Runs a bitonal dilation on the image, limited to the rectangle drawn in the viewer when one
    ''' exists.
    ''' </summary>
    Private Sub DilateMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DilateMenuItem.Click
        DrawRectToROI()
        GdPictureDocument.FxBitonalDilate4(_LoadedImageId)
        Viewer.Redraw()

        display_status()
    End Sub

    ''' <summary>
    ''' Copies the viewer's selection rectangle into the imaging engine's ROI so that the next
    ''' operation acts only inside it; with no rectangle the ROI is reset to the whole image.
    ''' </summary>
    Private Sub DrawRectToROI()
        Dim x1, y1, x2, y2 As Integer
        If Viewer.IsRect() Then
            ' The coordinates come in document pixels, not screen pixels, so the ROI follows the
            ' image whatever the zoom.
            Viewer.GetRectCoordinatesOnDocument(x1, y1, x2, y2)
            GdPictureDocument.SetROI(x1, y1, x2, y2)
        Else
            GdPictureDocument.ResetROI()
            x1 = 0 : y1 = 0 : x2 = 0 : y2 = 0
        End If
    End Sub

    Private Sub ErodeMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ErodeMenuItem.Click
        DrawRectToROI()
        GdPictureDocument.FxBitonalErode4(_LoadedImageId)
        Viewer.Redraw()

        display_status()
    End Sub

    Private Sub RemoveIsolatedDotsMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveIsolatedDotsMenuItem.Click
        DrawRectToROI()
        GdPictureDocument.FxBitonalRemoveIsolatedDots4(_LoadedImageId)
        Viewer.Redraw()

        display_status()
    End Sub

    ''' <summary>
    ''' Resamples the image to 200 percent with bicubic interpolation, so a 1000 x 800 image becomes
    ''' 2000 x 1600. The other Scale handlers differ only in the percentage.
    ''' </summary>
    Private Sub Scale200MenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scale200MenuItem.Click
        GdPictureDocument.Scale(_LoadedImageId, 200, InterpolationMode.HighQualityBicubic)
        Viewer.Redraw()

        display_status()
    End Sub

    Private Sub Scale300MenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scale300MenuItem.Click
        GdPictureDocument.Scale(_LoadedImageId, 300, InterpolationMode.HighQualityBicubic)
        Viewer.Redraw()
        display_status()
    End Sub

    ''' <summary>
    ''' Writes the page position and the image's bit depth and vertical DPI into the status labels,
    ''' or "No image." when no image is loaded.
    ''' </summary>
    Private Sub display_status()
        If _LoadedImageId <> 0 Then
            ' A rendered PDF page is a single image, so page numbers come from the PDF engine; for
            ' other files the viewer's own page count is used.
            If LoadedDocument = GdPicture14.DocumentType.DocumentTypePDF Then
                PageInfoLabel.Text = GdPicturePDF.GetCurrentPage().ToString() + " / " + GdPicturePDF.GetPageCount().ToString()
            Else
                PageInfoLabel.Text = Viewer.CurrentPage.ToString() + " / " + Viewer.PageCount.ToString()
            End If
            ' Str puts a leading space before non-negative numbers, so a 1-bit image shows as "Bit
            ' depth =  1" with two spaces.
            ImageInfoLabel.Text = "Bit depth = " + Str(GdPictureDocument.GetBitDepth(_LoadedImageId)) + " | dpi = " + Str(GdPictureDocument.GetVerticalResolution(_LoadedImageId))
        Else
            PageInfoLabel.Text = "No image."
            ImageInfoLabel.Text = ""
        End If
    End Sub

    Private Sub Scale150MenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scale150MenuItem.Click
        GdPictureDocument.Scale(_LoadedImageId, 150, InterpolationMode.HighQualityBicubic)
        Viewer.Redraw()
        display_status()
    End Sub

    Private Sub Scale75MenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scale75MenuItem.Click
        GdPictureDocument.Scale(_LoadedImageId, 75, InterpolationMode.HighQualityBicubic)
        Viewer.Redraw()
        display_status()
    End Sub

    Private Sub Scale50MenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scale50MenuItem.Click
        GdPictureDocument.Scale(_LoadedImageId, 50, InterpolationMode.HighQualityBicubic)
        Viewer.Redraw()
        display_status()
    End Sub

    ''' <summary>
    ''' Chooses the filter by bit depth: 1-bit images use the bitonal despeckle, every other depth
    ''' uses the general one. DespeckleMore below follows the same rule.
    ''' </summary>
    Private Sub DespeckleMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DespeckleMenuItem.Click
        If GdPictureDocument.GetBitDepth(_LoadedImageId) = 1 Then
            GdPictureDocument.FxBitonalDespeckle(_LoadedImageId, False)
        Else
            GdPictureDocument.FxDespeckle(_LoadedImageId)
        End If
        Viewer.Redraw()
        display_status()
    End Sub

    Private Sub DespeckleMoreMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DespeckleMoreMenuItem.Click
        If GdPictureDocument.GetBitDepth(_LoadedImageId) = 1 Then
            GdPictureDocument.FxBitonalDespeckleMore(_LoadedImageId, False)
        Else
            GdPictureDocument.FxDespeckleMore(_LoadedImageId)
        End If
        Viewer.Redraw()
        display_status()
    End Sub

    ''' <summary>
    ''' Fills horizontal holes in a bitonal image, inside the drawn rectangle when one exists; the
    ''' vertical variant below works the same way.
    ''' </summary>
    Private Sub FillHolesHorizontalMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FillHolesHorizontalMenuItem.Click
        DrawRectToROI()
        GdPictureDocument.FxBitonalFillHolesH(_LoadedImageId)
        Viewer.Redraw()
        display_status()
    End Sub

    Private Sub FillHolesVerticalMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FillHolesVerticalMenuItem.Click
        DrawRectToROI()
        GdPictureDocument.FxBitonalFillHolesV(_LoadedImageId)
        Viewer.Redraw()
        display_status()
    End Sub

    ''' <summary>
    ''' Runs each checked barcode reader over the current image, or over the drawn rectangle, in the
    ''' order 1D, Data Matrix, QR, Micro QR, PDF417, patch code. Each section scans, turns every hit
    ''' into a result panel, optionally outlines it in red and clears its reader. When anything was
    ''' found the panels are shown in a results window.
    ''' </summary>
    Private Sub doBarcodeRecognition()

        ' With no reader checked the method returns before touching the ROI or the image.
        If OneDBarcodesCheckBox.Checked = False And DataMatrixCheckBox.Checked = False And QRCheckBox.Checked = False And Pdf417CheckBox.Checked = False And MicroQRCheckBox.Checked = False And PatchCodeCheckBox.Checked = False Then
            MessageBox.Show("No barcode type selected.")

            Return
        End If

        ' One panel list per reader; BarcodeResults receives all six in this order, empty ones
        ' included.
        Dim b1DResults As List(Of SingleBarcodeInfo) = New List(Of SingleBarcodeInfo)
        Dim bDMResults As List(Of SingleBarcodeInfo) = New List(Of SingleBarcodeInfo)
        Dim QRResults As List(Of SingleBarcodeInfo) = New List(Of SingleBarcodeInfo)
        Dim PDF417Results As List(Of SingleBarcodeInfo) = New List(Of SingleBarcodeInfo)
        Dim MicroQRResults As List(Of SingleBarcodeInfo) = New List(Of SingleBarcodeInfo)
        Dim PatchCodeResults As List(Of SingleBarcodeInfo) = New List(Of SingleBarcodeInfo)
        ' Barcodes and patch codes are counted separately, but either count being non-zero is
        ' enough to open the results window.
        Dim barcodeCounter As Integer = 0
        Dim patchcodeCounter As Integer = 0

        Dim ROIX As Integer, ROIY As Integer, ROIW As Integer, ROIH As Integer, foundCount As Integer

        ' Upper limit on barcodes still to find. Only the 1D, Data Matrix and PDF417 sections
        ' subtract their finds: with 5, two 1D hits leave 3 for Data Matrix, and one Data Matrix
        ' hit leaves 2 for QR, Micro QR and PDF417.
        Dim maxCount = System.Convert.ToInt32(MaxBarcodesUpDown.Value)

        'Defining Region of Interest
        If (Viewer.IsRect()) Then
            Viewer.GetRectCoordinatesOnDocument(ROIX, ROIY, ROIW, ROIH)
            ' The reader positions are shifted by ROIX and ROIY when outlines are drawn below;
            ' with no rectangle both are 0, so positions are used as reported.
            GdPictureDocument.SetROI(ROIX, ROIY, ROIW, ROIH)
        Else
            GdPictureDocument.ResetROI()
            ROIX = 0 : ROIY = 0 : ROIW = 0 : ROIH = 0
        End If

        If OneDBarcodesCheckBox.Checked Then

            'Set 1D barcode reader settings
            Dim searchtypes As GdPicture14.Barcode1DReaderType
            ' searchtypes starts at 0 and each checked box ORs in one symbology flag; with none
            ' checked it stays 0.
            If Barcode1DType1CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderIndustrial2of5
            If Barcode1DType2CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderInverted2of5
            If Barcode1DType4CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderInterleaved2of5
            If Barcode1DType8CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderIata2of5
            If Barcode1DType16CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderMatrix2of5
            If Barcode1DType32CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderCode39
            If Barcode1DType64CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderCodabar
            If Barcode1DType128CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderBcdMatrix
            If Barcode1DType256CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderDataLogic2of5
            If Barcode1DType4096CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderCode128
            If Barcode1DType16384CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderCODE93
            If Barcode1DType32768CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderEAN13
            If Barcode1DType65536CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderUPCA
            If Barcode1DType131072CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderEAN8
            If Barcode1DType262144CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderUPCE
            If Barcode1DType524288CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderADD5
            If Barcode1DType1048576CheckBox.Checked Then searchtypes = searchtypes Or Barcode1DReaderType.Barcode1DReaderADD2
            ' Set scan mode
            Dim scanmode As Barcode1DReaderScanMode
            ' Exhaustive scan trades speed for quality; the same checkbox sets the mode of every
            ' 2D reader below.
            If ExhaustiveScanCheckBox.Checked = True Then
                scanmode = Barcode1DReaderScanMode.BestQuality
            Else
                scanmode = Barcode1DReaderScanMode.BestSpeed
            End If

            'Do recognition
            GdPictureDocument.Barcode1DReaderDoScan(_LoadedImageId, scanmode, searchtypes, False, maxCount)
            ' foundCount is reused by every section and overwritten by each reader's own count.
            foundCount = GdPictureDocument.Barcode1DReaderGetBarcodeCount()

            'If detection fails, retry with inverted colors
            If foundCount = 0 AndAlso RetryInvertedCheckBox.Checked Then
                ' This retry runs only when the first pass found nothing and the retry box is
                ' checked; it passes True for the fourth argument and 0 where the first pass
                ' passed maxCount.
                GdPictureDocument.Barcode1DReaderDoScan(_LoadedImageId, scanmode, searchtypes, True, 0)
                foundCount = GdPictureDocument.Barcode1DReaderGetBarcodeCount()
            End If

            'Save results
            Dim i As Integer

            ' Result indexes run from 1 to the count, as do all the reader getters below.
            If foundCount > 0 Then
                For i = 1 To GdPictureDocument.Barcode1DReaderGetBarcodeCount()
                    Dim resultNode As SingleBarcodeInfo

                    barcodeCounter += 1
                    resultNode = New SingleBarcodeInfo()

                    ' Panel title is "index/total", e.g. the second of three hits reads "2/3".
                    resultNode.InfoGroup.Text = i.ToString() + "/" + GdPictureDocument.Barcode1DReaderGetBarcodeCount().ToString()

                    resultNode.InfoText.Text += "- Type : "
                    resultNode.InfoText.Text += GdPictureDocument.Barcode1DReaderGetBarcodeType(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Value : "
                    resultNode.InfoText.Text += GdPictureDocument.Barcode1DReaderGetBarcodeValue(i)
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Has Checksum : "
                    resultNode.InfoText.Text += GdPictureDocument.Barcode1DReaderBarcodeHasChecksum(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- SkewAngle : "
                    resultNode.InfoText.Text += Str(GdPictureDocument.Barcode1DReaderGetBarcodeSkewAngle(i))
                    resultNode.InfoText.Text += " °" + vbLf
                    b1DResults.Add(resultNode)
                Next i
                ' Reduces the limit left for the later readers by the number of 1D hits.
                maxCount -= foundCount
            End If

            'draw the results on the image
            If Not HideBarcodeOutlinesCheckBox.Checked Then
                ' Outlines are read from the reader before it is cleared, since clearing discards
                ' its positions.
                Dim counter As Integer = GdPictureDocument.Barcode1DReaderGetBarcodeCount()
                For i = 1 To counter
                    Dim ulx, urx, blx, brx, uly, ury, bly, bry As Integer
                    'Retrieving barcode position
                    ulx = GdPictureDocument.Barcode1DReaderGetBarcodeX1(i) + ROIX
                    urx = GdPictureDocument.Barcode1DReaderGetBarcodeX2(i) + ROIX
                    blx = GdPictureDocument.Barcode1DReaderGetBarcodeX3(i) + ROIX
                    brx = GdPictureDocument.Barcode1DReaderGetBarcodeX4(i) + ROIX
                    uly = GdPictureDocument.Barcode1DReaderGetBarcodeY1(i) + ROIY
                    ury = GdPictureDocument.Barcode1DReaderGetBarcodeY2(i) + ROIY
                    bly = GdPictureDocument.Barcode1DReaderGetBarcodeY3(i) + ROIY
                    bry = GdPictureDocument.Barcode1DReaderGetBarcodeY4(i) + ROIY

                    ' The four lines are drawn into the image's own pixels, so the outlines stay
                    ' in the image for later scans, filters and thresholding.
                    GdPictureDocument.DrawLine(_LoadedImageId, ulx, uly, urx, ury, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, urx, ury, blx, bly, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, blx, bly, brx, bry, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, brx, bry, ulx, uly, 1, Color.Red, True)
                Next i
            End If

            ' Clears the 1D reader's results once they have been read, so nothing is carried over
            ' into the next run.
            GdPictureDocument.Barcode1DReaderClear()

        End If ' OneDBarcodesCheckBox.Checked

        'Detect data matrix barcodes
        If DataMatrixCheckBox.Checked = True Then

            'Set Datamatrix reader settings
            Dim scanmode As BarcodeDataMatrixReaderScanMode
            ' Data Matrix follows the same scan, collect, outline and clear steps as the 1D
            ' section, with no inverted retry.
            If ExhaustiveScanCheckBox.Checked = True Then
                scanmode = BarcodeDataMatrixReaderScanMode.BestQuality
            Else
                scanmode = BarcodeDataMatrixReaderScanMode.BestSpeed
            End If

            ' Do recognition
            GdPictureDocument.BarcodeDataMatrixReaderDoScan(_LoadedImageId, scanmode, maxCount)
            ' Data Matrix panels also report rows and columns.
            foundCount = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeCount()

            'Save results
            Dim i As Integer

            If foundCount > 0 Then
                For i = 1 To GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeCount()
                    Dim resultNode As SingleBarcodeInfo

                    barcodeCounter += 1
                    resultNode = New SingleBarcodeInfo()

                    resultNode.InfoGroup.Text = i.ToString() + "/" + GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeCount().ToString()

                    resultNode.InfoText.Text += "- Type : Datamatrix"
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Rows : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeRows(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Columns : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeColumns(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Value : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeValue(i)
                    resultNode.InfoText.Text += vbLf

                    bDMResults.Add(resultNode)
                Next i
                ' Reduces the limit left for QR, Micro QR and PDF417 by the number of Data Matrix
                ' hits.
                maxCount -= foundCount
            End If

            'draw the results on the image
            If Not HideBarcodeOutlinesCheckBox.Checked Then
                Dim counter As Integer = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeCount()
                For i = 1 To counter
                    Dim ulx, urx, blx, brx, uly, ury, bly, bry As Integer
                    'Retrieving barcode position
                    ulx = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeX1(i) + ROIX
                    urx = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeX2(i) + ROIX
                    blx = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeX3(i) + ROIX
                    brx = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeX4(i) + ROIX
                    uly = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeY1(i) + ROIY
                    ury = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeY2(i) + ROIY
                    bly = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeY3(i) + ROIY
                    bry = GdPictureDocument.BarcodeDataMatrixReaderGetBarcodeY4(i) + ROIY

                    GdPictureDocument.DrawLine(_LoadedImageId, ulx, uly, urx, ury, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, urx, ury, blx, bly, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, blx, bly, brx, bry, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, brx, bry, ulx, uly, 1, Color.Red, True)
                Next i
            End If

            GdPictureDocument.BarcodeDataMatrixReaderClear()

        End If ' DataMatrixCheckBox.Checked

        'Detect QR codes
        If QRCheckBox.Checked = True Then

            'Set QR reader settings
            Dim scanmode As BarcodeQRReaderScanMode
            ' QR section, with the same steps; its panels report confidence and version.
            If ExhaustiveScanCheckBox.Checked = True Then
                scanmode = BarcodeQRReaderScanMode.BestQuality
            Else
                scanmode = BarcodeQRReaderScanMode.BestSpeed
            End If

            ' Do recognition
            GdPictureDocument.BarcodeQRReaderDoScan(_LoadedImageId, scanmode, maxCount)
            foundCount = GdPictureDocument.BarcodeQRReaderGetBarcodeCount()

            'Save results
            Dim i As Integer

            ' This section does not subtract its hits from maxCount, so Micro QR and PDF417
            ' receive the same limit QR did.
            If foundCount > 0 Then
                For i = 1 To GdPictureDocument.BarcodeQRReaderGetBarcodeCount()
                    Dim resultNode As SingleBarcodeInfo

                    barcodeCounter += 1
                    resultNode = New SingleBarcodeInfo()

                    resultNode.InfoGroup.Text = i.ToString() + "/" + GdPictureDocument.BarcodeQRReaderGetBarcodeCount().ToString()

                    resultNode.InfoText.Text += "- Type : QR code"
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Confidence : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeQRReaderGetBarcodeConfidence(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Version : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeQRReaderGetVersion(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Value : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeQRReaderGetBarcodeValue(i)
                    resultNode.InfoText.Text += vbLf

                    QRResults.Add(resultNode)
                Next i
            End If

            'draw the results on the image
            If Not HideBarcodeOutlinesCheckBox.Checked Then
                Dim counter As Integer = GdPictureDocument.BarcodeQRReaderGetBarcodeCount()
                For i = 1 To counter
                    Dim ulx, urx, blx, brx, uly, ury, bly, bry As Integer
                    'Retrieving barcode position
                    ulx = GdPictureDocument.BarcodeQRReaderGetBarcodeX1(i) + ROIX
                    urx = GdPictureDocument.BarcodeQRReaderGetBarcodeX2(i) + ROIX
                    blx = GdPictureDocument.BarcodeQRReaderGetBarcodeX3(i) + ROIX
                    brx = GdPictureDocument.BarcodeQRReaderGetBarcodeX4(i) + ROIX
                    uly = GdPictureDocument.BarcodeQRReaderGetBarcodeY1(i) + ROIY
                    ury = GdPictureDocument.BarcodeQRReaderGetBarcodeY2(i) + ROIY
                    bly = GdPictureDocument.BarcodeQRReaderGetBarcodeY3(i) + ROIY
                    bry = GdPictureDocument.BarcodeQRReaderGetBarcodeY4(i) + ROIY

                    GdPictureDocument.DrawLine(_LoadedImageId, ulx, uly, urx, ury, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, urx, ury, blx, bly, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, blx, bly, brx, bry, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, brx, bry, ulx, uly, 1, Color.Red, True)
                Next i
            End If

            GdPictureDocument.BarcodeQRReaderClear()

        End If 'QRCheckBox.Checked

        'Detect Micro QR codes
        If MicroQRCheckBox.Checked = True Then

            'Set Micro QR reader settings
            Dim scanmode As BarcodeQRReaderScanMode
            ' The Micro QR reader uses the QR scan mode type for its mode.
            If ExhaustiveScanCheckBox.Checked = True Then
                scanmode = BarcodeQRReaderScanMode.BestQuality
            Else
                scanmode = BarcodeQRReaderScanMode.BestSpeed
            End If

            ' Do recognition
            GdPictureDocument.BarcodeMicroQRReaderDoScan(_LoadedImageId, scanmode, maxCount)
            ' As with QR, Micro QR hits leave maxCount unchanged.
            foundCount = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeCount()

            'Save results
            Dim i As Integer

            If foundCount > 0 Then
                For i = 1 To GdPictureDocument.BarcodeMicroQRReaderGetBarcodeCount()
                    Dim resultNode As SingleBarcodeInfo

                    barcodeCounter += 1
                    resultNode = New SingleBarcodeInfo()

                    resultNode.InfoGroup.Text = i.ToString() + "/" + GdPictureDocument.BarcodeMicroQRReaderGetBarcodeCount().ToString()

                    resultNode.InfoText.Text += "- Type : Micro QR code"
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Confidence : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeMicroQRReaderGetBarcodeConfidence(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Version : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeMicroQRReaderGetVersion(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Value : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodeMicroQRReaderGetBarcodeValue(i)
                    resultNode.InfoText.Text += vbLf

                    MicroQRResults.Add(resultNode)
                Next i
            End If

            'draw the results on the image
            If Not HideBarcodeOutlinesCheckBox.Checked Then
                Dim counter As Integer = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeCount()
                For i = 1 To counter
                    Dim ulx, urx, blx, brx, uly, ury, bly, bry As Integer
                    'Retrieving barcode position
                    ulx = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeX1(i) + ROIX
                    urx = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeX2(i) + ROIX
                    blx = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeX3(i) + ROIX
                    brx = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeX4(i) + ROIX
                    uly = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeY1(i) + ROIY
                    ury = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeY2(i) + ROIY
                    bly = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeY3(i) + ROIY
                    bry = GdPictureDocument.BarcodeMicroQRReaderGetBarcodeY4(i) + ROIY

                    GdPictureDocument.DrawLine(_LoadedImageId, ulx, uly, urx, ury, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, urx, ury, blx, bly, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, blx, bly, brx, bry, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, brx, bry, ulx, uly, 1, Color.Red, True)
                Next i
            End If

            GdPictureDocument.BarcodeMicroQRReaderClear()

        End If

        'Detect PDF417 codes
        If Pdf417CheckBox.Checked = True Then

            'Set PDF417 reader settings
            Dim scanmode As BarcodePDF417ReaderScanMode
            ' PDF417 section; its panels report rows, columns and confidence.
            If ExhaustiveScanCheckBox.Checked = True Then
                scanmode = BarcodePDF417ReaderScanMode.BestQuality
            Else
                scanmode = BarcodePDF417ReaderScanMode.BestSpeed
            End If

            ' Do recognition
            GdPictureDocument.BarcodePDF417ReaderDoScan(_LoadedImageId, scanmode, maxCount)
            foundCount = GdPictureDocument.BarcodePDF417ReaderGetBarcodeCount()

            'Save results
            Dim i As Integer

            If foundCount > 0 Then
                For i = 1 To GdPictureDocument.BarcodePDF417ReaderGetBarcodeCount()
                    Dim resultNode As SingleBarcodeInfo

                    barcodeCounter += 1
                    resultNode = New SingleBarcodeInfo()

                    resultNode.InfoGroup.Text = i.ToString() + "/" + GdPictureDocument.BarcodePDF417ReaderGetBarcodeCount().ToString()

                    resultNode.InfoText.Text += "- Type : PDF417"
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Rows : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodePDF417ReaderGetBarcodeRows(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Columns : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodePDF417ReaderGetBarcodeColumns(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Confidence : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodePDF417ReaderGetBarcodeConfidence(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    resultNode.InfoText.Text += "- Value : "
                    resultNode.InfoText.Text += GdPictureDocument.BarcodePDF417ReaderGetBarcodeValue(i)
                    resultNode.InfoText.Text += vbLf

                    PDF417Results.Add(resultNode)
                Next i
                ' This is the last subtraction; the patch code reader below takes no limit.
                maxCount -= foundCount
            End If

            'draw the results on the image
            If Not HideBarcodeOutlinesCheckBox.Checked Then
                Dim counter As Integer = GdPictureDocument.BarcodePDF417ReaderGetBarcodeCount()
                For i = 1 To counter
                    Dim ulx, urx, blx, brx, uly, ury, bly, bry As Integer
                    'Retrieving barcode position
                    ulx = GdPictureDocument.BarcodePDF417ReaderGetBarcodeX1(i) + ROIX
                    urx = GdPictureDocument.BarcodePDF417ReaderGetBarcodeX2(i) + ROIX
                    blx = GdPictureDocument.BarcodePDF417ReaderGetBarcodeX3(i) + ROIX
                    brx = GdPictureDocument.BarcodePDF417ReaderGetBarcodeX4(i) + ROIX
                    uly = GdPictureDocument.BarcodePDF417ReaderGetBarcodeY1(i) + ROIY
                    ury = GdPictureDocument.BarcodePDF417ReaderGetBarcodeY2(i) + ROIY
                    bly = GdPictureDocument.BarcodePDF417ReaderGetBarcodeY3(i) + ROIY
                    bry = GdPictureDocument.BarcodePDF417ReaderGetBarcodeY4(i) + ROIY

                    GdPictureDocument.DrawLine(_LoadedImageId, ulx, uly, urx, ury, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, urx, ury, blx, bly, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, blx, bly, brx, bry, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, brx, bry, ulx, uly, 1, Color.Red, True)
                Next i
            End If

            GdPictureDocument.BarcodePDF417ReaderClear()

        End If ' Pdf417CheckBox.Checked

        'Detect PatchCodes
        If PatchCodeCheckBox.Checked = True Then

            'Do recognition
            GdPictureDocument.PatchCodeReaderDoScan(_LoadedImageId)
            ' The patch code reader takes only the image id, so the scan mode and maxCount play no
            ' part here.
            foundCount = GdPictureDocument.PatchCodeReaderGetCodeCount()

            'Save results
            Dim i As Integer

            If foundCount > 0 Then
                For i = 1 To GdPictureDocument.PatchCodeReaderGetCodeCount()
                    Dim resultNode As SingleBarcodeInfo

                    ' Patch codes add to their own counter rather than barcodeCounter.
                    patchcodeCounter += 1
                    resultNode = New SingleBarcodeInfo()

                    resultNode.InfoGroup.Text = i.ToString & "/" & GdPictureDocument.PatchCodeReaderGetCodeCount.ToString

                    resultNode.InfoText.Text += "- Type : "
                    resultNode.InfoText.Text += GdPictureDocument.PatchCodeReaderGetCodeType(i).ToString()
                    resultNode.InfoText.Text += vbLf

                    ' A second line feed leaves a blank line after the type, since patch code
                    ' panels carry only the type.
                    resultNode.InfoText.Text += vbLf

                    PatchCodeResults.Add(resultNode)
                Next i
            End If

            'draw the results on the image
            If Not HideBarcodeOutlinesCheckBox.Checked Then
                ' Patch code corners are read and outlined the same way as the barcode corners.
                Dim counter As Integer = GdPictureDocument.PatchCodeReaderGetCodeCount()
                For i = 1 To counter
                    Dim ulx, urx, blx, brx, uly, ury, bly, bry As Integer
                    'Retrieving barcode position
                    ulx = GdPictureDocument.PatchCodeReaderGetCodeX1(i) + ROIX
                    urx = GdPictureDocument.PatchCodeReaderGetCodeX2(i) + ROIX
                    blx = GdPictureDocument.PatchCodeReaderGetCodeX3(i) + ROIX
                    brx = GdPictureDocument.PatchCodeReaderGetCodeX4(i) + ROIX
                    uly = GdPictureDocument.PatchCodeReaderGetCodeY1(i) + ROIY
                    ury = GdPictureDocument.PatchCodeReaderGetCodeY2(i) + ROIY
                    bly = GdPictureDocument.PatchCodeReaderGetCodeY3(i) + ROIY
                    bry = GdPictureDocument.PatchCodeReaderGetCodeY4(i) + ROIY

                    GdPictureDocument.DrawLine(_LoadedImageId, ulx, uly, urx, ury, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, urx, ury, blx, bly, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, blx, bly, brx, bry, 1, Color.Red, True)
                    GdPictureDocument.DrawLine(_LoadedImageId, brx, bry, ulx, uly, 1, Color.Red, True)
                Next i
            End If

            ' Clears the patch code reader's results after use.
            GdPictureDocument.PatchCodeReaderClear()

        End If 'PatchCodeCheckBox.Checked

        ' The results window opens if either counter is non-zero; otherwise a single message
        ' reports that nothing was found.
        If patchcodeCounter > 0 Or barcodeCounter > 0 Then

            Dim frmresult As BarcodeResults
            ' The six panel lists go to the window in the same order as the sections above.
            frmresult = New BarcodeResults(b1DResults, bDMResults, QRResults, PDF417Results, MicroQRResults, PatchCodeResults)
            frmresult.Show()
        Else
            MessageBox.Show("No barcode detected.")
        End If

        ' One Redraw at the end shows every outline drawn by all the sections.
        Viewer.Redraw()
        display_status()
    End Sub


    ''' <summary>
    ''' Releasing the mouse after drawing a rectangle runs recognition inside it at once.
    ''' </summary>
    Private Sub Viewer_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Viewer.MouseUp
        If Viewer.IsRect() Then
            doBarcodeRecognition()
            ' The rectangle is cleared after the scan, so a later mouse-up with no new rectangle
            ' does not scan again.
            Viewer.ClearRect()
        End If
    End Sub

    ''' <summary>
    ''' Scans the whole image, or the drawn rectangle if one is still set.
    ''' </summary>
    Private Sub ScanBarcodesMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScanBarcodesMenuItem.Click
        doBarcodeRecognition()
    End Sub

    ''' <summary>
    ''' Applies a median filter, with 1 as the second argument, to the whole current image.
    ''' </summary>
    Private Sub MedianMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MedianMenuItem.Click
        GdPictureDocument.FxMedian(_LoadedImageId, 1)
        Viewer.Redraw()
        display_status()
    End Sub

    Private Sub SmoothMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SmoothMenuItem.Click

        ' Smoothing runs on the current image in place, like the other filters.
        GdPictureDocument.FxSmooth(_LoadedImageId)
        Viewer.Redraw()

        display_status()
    End Sub

    ''' <summary>
    ''' Shows the 1D symbology options and their title only while 1D scanning is checked.
    ''' </summary>
    Private Sub OneDBarcodesCheckBox_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OneDBarcodesCheckBox.CheckedChanged
        OneDOptionsPanel.Visible = (OneDBarcodesCheckBox.Checked)
        OneDTitleLabel.Visible = OneDOptionsPanel.Visible
    End Sub

    ''' <summary>
    ''' For a PDF, renders the next page and displays the new image id; other files are paged by the
    ''' viewer itself.
    ''' </summary>
    Private Sub NextPageButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextPageButton.Click
        If (LoadedDocument = GdPicture14.DocumentType.DocumentTypePDF) Then
            ' The new page number is the PDF engine's current page plus 1; RenderPdfPage releases
            ' the old image first.
            RenderPdfPage(GdPicturePDF.GetCurrentPage() + 1)
            Viewer.DisplayFromGdPictureImage(_LoadedImageId)
        Else
            Viewer.DisplayNextPage()
        End If
        display_status()
    End Sub

    ''' <summary>
    ''' Mirror of the next-page handler, using the current page minus 1.
    ''' </summary>
    Private Sub PreviousPageButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PreviousPageButton.Click
        If (LoadedDocument = GdPicture14.DocumentType.DocumentTypePDF) Then
            RenderPdfPage(GdPicturePDF.GetCurrentPage() - 1)
            Viewer.DisplayFromGdPictureImage(_LoadedImageId)
        Else
            Viewer.DisplayPreviousPage()
        End If
        display_status()
    End Sub
    ''' <summary>
    ''' Rotates the image 90 degrees with no flip.
    ''' </summary>
    Private Sub Rotate90MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Rotate90MenuItem.Click
        GdPictureDocument.Rotate(_LoadedImageId, RotateFlipType.Rotate90FlipNone)
        Viewer.Redraw()
        display_status()
    End Sub

    ''' <summary>
    ''' Removes vertical lines; the handler below removes horizontal ones.
    ''' </summary>
    Private Sub RemoveLinesSecondMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveLinesSecondMenuItem.Click
        GdPictureDocument.RemoveLines(_LoadedImageId, LineRemoveOrientation.Vertical)
        Viewer.Redraw()

        display_status()
    End Sub

    Private Sub RemoveLinesFirstMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveLinesFirstMenuItem.Click
        GdPictureDocument.RemoveLines(_LoadedImageId, LineRemoveOrientation.Horizontal)
        Viewer.Redraw()

        display_status()
    End Sub

    ''' <summary>
    ''' Opens the threshold dialog for a non-bitonal image and, on OK, replaces the loaded image
    ''' with the thresholded preview.
    ''' </summary>
    Private Sub ThresholdSettingsMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ThresholdSettingsMenuItem.Click

        ' A 1-bit image is already bitonal, so the dialog is not shown.
        If GdPictureDocument.GetBitDepth(_LoadedImageId) = 1 Then
            MessageBox.Show("Threshold already applied.")
            Return
        End If

        If _LoadedImageId = 0 Then Return
        Dim fr As Form1 = Me
        ' The dialog is given this form, through which it can reach the public threshold fields
        ' and doThreshold.
        Dim newfrm As Dialog1 = New Dialog1(fr)
        Dim result = newfrm.ShowDialog()
        If result = DialogResult.OK Then
            ' The swap needs both ids: the original is released, replaced by a clone of the
            ' preview, and the preview is then released.
            If _LoadedImageId <> 0 And ThresholdedImageId <> 0 Then
                'replace the loaded image with the thresholded image
                GdPictureDocument.ReleaseGdPictureImage(_LoadedImageId)
                _LoadedImageId = GdPictureDocument.CreateClonedGdPictureImage(ThresholdedImageId)
                GdPictureDocument.ReleaseGdPictureImage(ThresholdedImageId)
            End If
        End If

        ' Shows the loaded image again; after a cancel this replaces any preview still on screen
        ' with the unchanged original.
        If Viewer.DisplayFromGdPictureImage(_LoadedImageId) <> GdPicture14.GdPictureStatus.OK Then
            MessageBox.Show("Display Error")
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh bitonal preview from the loaded image using the current threshold fields and
    ''' shows it, leaving the loaded image unchanged. Public so that code holding this form can
    ''' change the settings and refresh the preview.
    ''' </summary>
    Public Sub doThreshold()

        ' Lets pending window messages run before the conversion starts.
        Application.DoEvents()

        'Release the test thresholded image if necessary
        If ThresholdedImageId <> 0 Then
            ' The earlier preview is released before a new clone replaces it, so at most one
            ' preview is held.
            GdPictureDocument.ReleaseGdPictureImage(ThresholdedImageId)
        End If

        'Clone the document into the test thresholded image
        If _LoadedImageId <> 0 Then
            ' A clone is converted so the original keeps its bit depth until the dialog is
            ' accepted.
            ThresholdedImageId = GdPictureDocument.CreateClonedGdPictureImage(_LoadedImageId)
            ' A 0 id means the clone failed; the engine status is shown and no conversion is
            ' tried.
            If ThresholdedImageId = 0 Then
                MessageBox.Show("Error on prepare image. Status: " + GdPictureDocument.GetStat().ToString())
                Return
            End If
        End If

        'Convert Test image to appropriate depth on a bitonal image
        Select Case _thresholdType
            Case 0
                ' Type 0 uses one global threshold; CByte throws an overflow exception if the
                ' value is outside 0 to 255.
                GdPictureDocument.ConvertTo1Bpp(ThresholdedImageId, CByte(_thresholdValue))
            Case 1
                ' Type 1 passes the value unchanged to the AT conversion.
                GdPictureDocument.ConvertTo1BppAT(ThresholdedImageId, _thresholdValue)
            Case 2
                ' Type 2 uses the Sauvola method, with the value scaled down by 100, so 35 becomes
                ' 0.35. A type other than 0, 1 or 2 leaves the clone unconverted.
                GdPictureDocument.ConvertTo1BppSauvola(ThresholdedImageId, _thresholdValue / 100.0F, _contrastMinDif, _smoothKernel)
        End Select

        'get Error if any
        If GdPictureDocument.GetStat() = GdPictureStatus.OK Then
            'Display the test image
            If Viewer.DisplayFromGdPictureImage(ThresholdedImageId) <> GdPictureStatus.OK Then MessageBox.Show("Display Error")
        Else
            ' GetStat reports the status of the last engine call, here the conversion.
            MessageBox.Show("AdvImaging Error: " + GdPictureDocument.GetStat().ToString())
        End If
    End Sub

    ''' <summary>
    ''' Reports the ratio of black pixels in the current image.
    ''' </summary>
    Private Sub CheckBlankMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CheckBlankMenuItem.Click
        Dim blackPixelRatio As Single
        ' blackPixelRatio is filled through IsBlank's last argument; the returned blank result is
        ' not used.
        GdPictureDocument.IsBlank(_LoadedImageId, 0.0F, False, False, blackPixelRatio)
        MsgBox("The proportion of black pixels is: " & blackPixelRatio & " pixels.")
    End Sub

    ''' <summary>
    ''' When the current PDF page carries a non-blank "IsRecreated" private tag, removes the tag and
    ''' saves the PDF over its own file, keeping a ".backup" copy so the file can be restored if the
    ''' save fails.
    ''' </summary>
    Private Sub DeletePrivateTagMenuItem_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles DeletePrivateTagMenuItem.Click
        Try
            ' A blank or missing tag value means there is nothing to remove, and the file is left
            ' alone.
            If Not String.IsNullOrWhiteSpace(GdPicturePDF.GetPagePrivateTag("IsRecreated")) Then
                GdPicturePDF.DeletePagePrivateTag("IsRecreated")
                Dim inputPDF As String = GdPicturePDF.GetInputFilePath()
                ' The backup sits next to the input as "<input>.backup"; any older backup is
                ' deleted so the copy below can create it.
                Dim backupFile As String = inputPDF & ".backup"
                If File.Exists(backupFile) Then
                    File.Delete(backupFile)
                End If
                File.Copy(inputPDF, backupFile)
                ' The viewer is closed before the save writes over the input file.
                Viewer.CloseDocument()
                ' The document is saved back to its own input path, and the PDF engine is closed
                ' straight after, whatever the result.
                Dim statusRecreate As GdPictureStatus = GdPicturePDF.SaveToFile(inputPDF, True)
                GdPicturePDF.CloseDocument()
                If statusRecreate <> GdPictureStatus.OK Then
                    MsgBox("Saving issue : " & statusRecreate.ToString & " (" & CInt(statusRecreate) & ")")
                    ' On failure the backup is copied over the input, overwriting whatever the
                    ' failed save left.
                    If File.Exists(backupFile) Then
                        File.Copy(backupFile, inputPDF, True)
                    End If
                Else
                    ' On success the saved file is reopened in the viewer from disk; the backup
                    ' file is kept.
                    Viewer.DisplayFromFile(inputPDF)
                    MsgBox("PDF re-created !")
                End If
            Else
                MsgBox("No need re-create. The PDF was not recreated.")
            End If
        Catch ex As Exception
            ' Any exception from the tag, file or save steps ends up here as a message box.
            MsgBox("Re-creating Fail : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the current PDF page carries a non-blank "isSearchable" private tag.
    ''' </summary>
    Private Sub CheckPrivateTagMenuItem_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles CheckPrivateTagMenuItem.Click
        Try
            If Not String.IsNullOrWhiteSpace(GdPicturePDF.GetPagePrivateTag("isSearchable")) Then
                MsgBox("Already searchable.")
            Else
                MsgBox("Not yet searchable.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
