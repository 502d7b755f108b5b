''' <summary>
''' Shows a PDF or image file in a GdPicture viewer and outlines up to seven OCR zones whose
''' coordinates are read from pipe-separated text boxes on Form1, so the zones can be checked
''' against the page. Loading goes through btnLoadPDF_Click. A PDF is rendered one page at a time
''' into an image at 300 dpi, while any other file is handed to the viewer directly and its own
''' resolution is read back. The shared fields MyFile, ActualPage, dpi and PdfPageCount carry the
''' state between loading, paging and drawing; the page buttons change ActualPage and then either
''' reload the PDF page or let the viewer page itself. Each load or page change ends in
''' DrawOcrZones, which scales the stored coordinates by dpi and adds a coloured region for each
''' zone on the current page.
''' </summary>
Public Class ZoneOCRTester
    ''' <summary>
    ''' Path of the file currently shown; the paging buttons and both resolution readers reopen it
    ''' by this path.
    ''' </summary>
    Public MyFile As String
    ' ************************************************************************** 1 ********************************************************************
    Public OCRZone1left As Single
    Public OCRZone1top As Single
    Public OCRZone1width As Single
    Public OCRZone1height As Single
    Public OCRZone1Language As String
    ' ************************************************************************** 2 ********************************************************************
    Public OCRZone2left As Single
    Public OCRZone2top As Single
    Public OCRZone2width As Single
    Public OCRZone2height As Single
    Public OCRZone2Language As String
    ' ************************************************************************** 3 ********************************************************************
    Public OCRZone3left As Single
    Public OCRZone3top As Single
    Public OCRZone3width As Single
    Public OCRZone3height As Single
    Public OCRZone3Language As String
    ' ************************************************************************** 4 ********************************************************************
    Public OCRZone4left As Single
    Public OCRZone4top As Single
    Public OCRZone4width As Single
    Public OCRZone4height As Single
    Public OCRZone4Language As String
    ' ************************************************************************** 5 ********************************************************************
    Public OCRZone5left As Single
    Public OCRZone5top As Single
    Public OCRZone5width As Single
    Public OCRZone5height As Single
    Public OCRZone5Language As String
    ' ************************************************************************** 6 ********************************************************************
    Public OCRZone6left As Single
    Public OCRZone6top As Single
    Public OCRZone6width As Single
    Public OCRZone6height As Single
    Public OCRZone6Language As String
    ' ************************************************************************** 7 ********************************************************************
    Public OCRZone7left As Single
    Public OCRZone7top As Single
    Public OCRZone7width As Single
    Public OCRZone7height As Single
    Public OCRZone7Language As String

    Public Testresult As String = ""
    ''' <summary>
    ''' 1-based page now displayed. It is compared against the fifth field of each zone string to
    ''' decide which zones are drawn, and it is kept across reloads of the same file so the PDF
    ''' paging can re-render a different page.
    ''' </summary>
    Public ActualPage As Single = 1
    ''' <summary>
    ''' Resolution used to turn zone coordinates into pixels: fixed at 300 for a rendered PDF page,
    ''' otherwise the file's horizontal resolution.
    ''' </summary>
    Public dpi As Single
    Public PdfPageCount As Integer = 0 ' pages of a loaded PDF, shown one rendered page at a time

    ''' <summary>
    ''' Reopens the file last chosen, remembered in Form1.OCRZoneChosenFile, by calling the load
    ''' handler with an explicit name, which skips the file dialog and keeps ActualPage.
    ''' </summary>
    Private Sub ZoneOCRTester_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LicenseDG()
            If Form1.OCRZoneChosenFile <> "" Then
                btnLoadPDF_Click("", Nothing, Form1.OCRZoneChosenFile)
            End If
            ' Read after the load so it reflects what the viewer now holds; for a PDF that is the
            ' one rendered page image, while the PDF's own count is kept in PdfPageCount.
            lblPageCount.Text = GdViewer1.PageCount.ToString

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Registers the GdPicture license before any imaging call; Load calls it first so the later
    ''' loads run licensed.
    ''' </summary>
    Public Sub LicenseDG()
        Try
            Dim license = New GdPicture14.LicenseManager()
            license.RegisterKEY("YOUR-GDPICTURE-LICENSE-KEY")


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Serves both as the button handler and as a helper. With MyFilename empty it asks the user
    ''' for a file and restarts at page 1. With a name it reloads that file at the current
    ''' ActualPage, which is how the PDF paging buttons show another page.
    ''' </summary>
    Private Sub btnLoadPDF_Click(sender As Object, e As EventArgs, Optional MyFilename As String = "") Handles btnLoadPDF.Click
        Try

            Dim gdpictureImaging As GdPicture14.GdPictureImaging = New GdPicture14.GdPictureImaging()
            Dim gdpicturePDF As GdPicture14.GdPicturePDF = New GdPicture14.GdPicturePDF()

            If MyFilename = "" Then
                OpenFileDialog1.Filter = "PDF Dateien|*.pdf|Tiff Dateien|*.tif*|Alle Dateien|*.*"
                ' Cancelling leaves the current file, page and drawing unchanged.
                If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
                    Exit Sub
                End If
                MyFile = OpenFileDialog1.FileName
                ActualPage = 1
            Else
                MyFile = MyFilename
            End If
            lblFilename.Text = MyFile
            ' Remembered on Form1 so the next time this form loads it opens the same file.
            Form1.OCRZoneChosenFile = MyFile

            ' A successful LoadFromFile is what marks the file as a PDF; a TIFF or other image
            ' fails here and falls to the Else branch.
            If gdpicturePDF.LoadFromFile(MyFile, True) = GdPicture14.GdPictureStatus.OK Then

                Dim mypages As Single = gdpicturePDF.GetPageCount
                PdfPageCount = mypages

                ' Only the page in ActualPage is rasterised, at 300 dpi, and the PDF is closed
                ' again, so each page change goes back through this method.
                gdpicturePDF.SelectPage(ActualPage)
                Dim mypagetmp As Integer = gdpicturePDF.RenderPageToGdPictureImage(300, True, 0)
                GdViewer1.DisplayFromGdPictureImage(mypagetmp)
                gdpicturePDF.CloseDocument()
                ' Must match the render resolution above, since DrawOcrZones multiplies the zone
                ' values by it.
                dpi = 300
                lblDPI.Text = "300 dpi"
            Else
                ' Zero switches the Forward and Back buttons to the viewer's own paging.
                PdfPageCount = 0
                GdViewer1.DisplayFromFile(MyFile)
                ' Zones on an image are scaled by its stored horizontal resolution; the label also
                ' shows the vertical one from GetDPI2.
                dpi = GetDPI()
                lblDPI.Text = CStr(dpi) & " dpi" & GetDPI2()

            End If
            GdViewer1.Focus()
            GdViewer1.ZoomMode = GdPicture14.ViewerZoomMode.ZoomModeFitToViewer
            lblPageNumber.Text = ActualPage
            ' True lets DrawOcrZones refresh the per-zone page labels, which paging through a
            ' non-PDF file does not do.
            DrawOcrZones(dpi, ActualPage, True)


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens MyFile as a multipage TIFF image, selects its first page and returns the horizontal
    ''' resolution. If any call throws, the default 0 is returned, and zones scaled by it all end up
    ''' at the origin with zero size.
    ''' </summary>
    Private Function GetDPI()
        Dim mydpi As Integer
        Try
            Dim gdpictureImaging As GdPicture14.GdPictureImaging = New GdPicture14.GdPictureImaging()
            Dim tmpImageID As Integer
            tmpImageID = gdpictureImaging.TiffCreateMultiPageFromFile(MyFile)
            gdpictureImaging.SelectPage(tmpImageID, 1)
            mydpi = gdpictureImaging.GetHorizontalResolution(tmpImageID)

        Catch ex As Exception

        End Try
        Return mydpi
    End Function

    ''' <summary>
    ''' Same steps as GetDPI but returns the vertical resolution; it only feeds the dpi label and
    ''' never scales the zones.
    ''' </summary>
    Private Function GetDPI2()
        Dim mydpi As Integer
        Try
            Dim gdpictureImaging As GdPicture14.GdPictureImaging = New GdPicture14.GdPictureImaging()
            Dim tmpImageID As Integer
            tmpImageID = gdpictureImaging.TiffCreateMultiPageFromFile(MyFile)
            gdpictureImaging.SelectPage(tmpImageID, 1)
            mydpi = gdpictureImaging.GetVerticalResolution(tmpImageID)

        Catch ex As Exception

        End Try
        Return mydpi
    End Function

    ''' <summary>
    ''' For a PDF the page is clamped to the last page, so on page 3 of 3 it stays 3. The file is
    ''' then re-rendered through btnLoadPDF_Click, which also redraws the zones, hence the early
    ''' exit.
    ''' </summary>
    Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles btnForward.Click
        Try
            If PdfPageCount > 0 Then
                ActualPage = Math.Min(ActualPage + 1, PdfPageCount)
                btnLoadPDF_Click("", Nothing, MyFile)
                Exit Sub
            End If
            ' Non-PDF files are paged by the viewer itself, and ActualPage is read back from it so
            ' the zone filter matches the page shown.
            GdViewer1.DisplayNextPage()
            ActualPage = GdViewer1.CurrentPage
            lblPageNumber.Text = ActualPage
            DrawOcrZones(dpi, ActualPage, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of btnForward_Click: the PDF page is clamped at 1, so Back on page 1 re-renders page
    ''' 1.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Try
            If PdfPageCount > 0 Then
                ActualPage = Math.Max(ActualPage - 1, 1)
                btnLoadPDF_Click("", Nothing, MyFile)
                Exit Sub
            End If
            GdViewer1.DisplayPreviousPage()
            ActualPage = GdViewer1.CurrentPage
            lblPageNumber.Text = ActualPage
            DrawOcrZones(dpi, ActualPage, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles seven zones, each in its own Try block, so a missing or malformed zone string only
    ''' skips that zone. Resolution scales the values, and CorrectCoordinates only decides whether
    ''' the page labels are updated. The incoming page value is replaced by each zone's own page
    ''' field.
    ''' </summary>
    Private Sub DrawOcrZones(Resolution As Single, page As Integer, CorrectCoordinates As Boolean)
        'https://www.vbforums.com/showthread.php?671486-GdViewer-Ocr-how-to-output-the-text-after-adding-zone-with-in-the-view

        ' ************************************************************************************************************ 1 ******************************************************

        Try

            ' Expected format is left|top|width|height|page, and the first four are multiplied by
            ' the resolution. For example, 1.5|2|3|0.5|1 at 300 dpi becomes left 450, top 600,
            ' width 900 and height 150 pixels on page 1. Fewer than five fields, or a non-numeric
            ' field, throws and skips this zone.
            Dim arrZone = Form1.txbOCRZone1Coordinates.Text.Split("|")
            OCRZone1left = arrZone(0) * Resolution
            OCRZone1top = arrZone(1) * Resolution
            OCRZone1width = arrZone(2) * Resolution
            OCRZone1height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                ' Each zone has its own page label (Label3 to Label9), so the page a zone belongs
                ' to is visible even when it is not drawn on the current page.
                Label3.Text = "Page: " + CStr(page)
            End If

            ' Only zones assigned to the displayed page are drawn; with ActualPage 2, a zone whose
            ' fifth field is 1 gets its label updated but no region.
            If page = ActualPage Then

                ' Transparent fill with a one-pixel coloured border keeps the page readable
                ' underneath, and each zone has its own border colour to tell them apart.
                Dim region1 = GdViewer1.AddRegion("OCRZone1", OCRZone1left, OCRZone1top, OCRZone1width, OCRZone1height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)
                GdViewer1.SetRegionBorderWidth(region1, 1)
                GdViewer1.SetRegionBorderColor(region1, Color.Blue)
            End If


        Catch ex As Exception

        End Try

        ' ************************************************************************************************************ 2 ******************************************************

        Try

            ' Same parsing, label update and page test as zone 1; only the text box, label and
            ' colour differ, and the same holds for zones 3 to 7.
            Dim arrZone = Form1.txbOCRZone2Coordinates.Text.Split("|")
            OCRZone2left = arrZone(0) * Resolution
            OCRZone2top = arrZone(1) * Resolution
            OCRZone2width = arrZone(2) * Resolution
            OCRZone2height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                Label4.Text = "Page: " + CStr(page)
            End If
            If page = ActualPage Then

                Dim region1 = GdViewer1.AddRegion("OCRZone2", OCRZone2left, OCRZone2top, OCRZone2width, OCRZone2height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)
                GdViewer1.SetRegionBorderWidth(region1, 1)
                GdViewer1.SetRegionBorderColor(region1, Color.Red)
            End If

        Catch ex As Exception

        End Try

        ' ************************************************************************************************************ 3 ******************************************************


        Try

            Dim arrZone = Form1.txbOCRZone3Coordinates.Text.Split("|")
            OCRZone3left = arrZone(0) * Resolution
            OCRZone3top = arrZone(1) * Resolution
            OCRZone3width = arrZone(2) * Resolution
            OCRZone3height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                Label5.Text = "Page: " + CStr(page)
            End If
            If page = ActualPage Then

                Dim region2 = GdViewer1.AddRegion("OCRZone3", OCRZone3left, OCRZone3top, OCRZone3width, OCRZone3height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)
                GdViewer1.SetRegionBorderWidth(region2, 1)
                GdViewer1.SetRegionBorderColor(region2, Color.Black)
            End If

        Catch ex As Exception

        End Try

        ' ************************************************************************************************************ 4 ******************************************************

        Try

            Dim arrZone = Form1.txbOCRZone4Coordinates.Text.Split("|")
            OCRZone4left = arrZone(0) * Resolution
            OCRZone4top = arrZone(1) * Resolution
            OCRZone4width = arrZone(2) * Resolution
            OCRZone4height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                Label6.Text = "Page: " + CStr(page)
            End If
            If page = ActualPage Then

                Dim region4 = GdViewer1.AddRegion("OCRZone4", OCRZone4left, OCRZone4top, OCRZone4width, OCRZone4height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)
                GdViewer1.SetRegionBorderWidth(region4, 1)
                GdViewer1.SetRegionBorderColor(region4, Color.DarkCyan)
            End If

        Catch ex As Exception

        End Try


        ' ************************************************************************************************************ 5 ******************************************************

        Try

            Dim arrZone = Form1.txbOCRZone5Coordinates.Text.Split("|")
            OCRZone5left = arrZone(0) * Resolution
            OCRZone5top = arrZone(1) * Resolution
            OCRZone5width = arrZone(2) * Resolution
            OCRZone5height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                Label7.Text = "Page: " + CStr(page)
            End If
            If page = ActualPage Then

                Dim region5 = GdViewer1.AddRegion("OCRZone5", OCRZone5left, OCRZone5top, OCRZone5width, OCRZone5height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)
                GdViewer1.SetRegionBorderWidth(region5, 1)
                GdViewer1.SetRegionBorderColor(region5, Color.Orange)
            End If


        Catch ex As Exception

        End Try


        ' ************************************************************************************************************ 6 ******************************************************

        Try

            Dim arrZone = Form1.txbOCRZone6Coordinates.Text.Split("|")
            OCRZone6left = arrZone(0) * Resolution
            OCRZone6top = arrZone(1) * Resolution
            OCRZone6width = arrZone(2) * Resolution
            OCRZone6height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                Label8.Text = "Page: " + CStr(page)
            End If
            If page = ActualPage Then

                Dim region6 = GdViewer1.AddRegion("OCRZone6", OCRZone6left, OCRZone6top, OCRZone6width, OCRZone6height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)
                GdViewer1.SetRegionBorderWidth(region6, 1)
                GdViewer1.SetRegionBorderColor(region6, Color.Purple)
            End If


        Catch ex As Exception

        End Try


        ' ************************************************************************************************************ 7 ******************************************************

        Try

            ' Last of the seven blocks; a failure here still reaches the repaint below, as for
            ' every earlier zone.
            Dim arrZone = Form1.txbOCRZone7Coordinates.Text.Split("|")
            OCRZone7left = arrZone(0) * Resolution
            OCRZone7top = arrZone(1) * Resolution
            OCRZone7width = arrZone(2) * Resolution
            OCRZone7height = arrZone(3) * Resolution
            page = arrZone(4)

            If CorrectCoordinates = True Then
                Label9.Text = "Page: " + CStr(page)
            End If
            If page = ActualPage Then

                Dim region7 = GdViewer1.AddRegion("OCRZone7", OCRZone7left, OCRZone7top, OCRZone7width, OCRZone7height, GdPicture14.ForegroundMixMode.ForegroundMixModeMASKPEN, Color.Transparent)

                GdViewer1.SetRegionBorderWidth(region7, 1)
                GdViewer1.SetRegionBorderColor(region7, Color.HotPink)
            End If


        Catch ex As Exception

        End Try

        ' Runs once after all seven zone blocks, whichever of them failed, so the regions added
        ' above are shown with one repaint.
        GdViewer1.ClearRect()
        GdViewer1.Redraw()


    End Sub

End Class
