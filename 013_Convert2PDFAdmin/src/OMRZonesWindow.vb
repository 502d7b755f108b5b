' Lets a user define recognition zones on a sample page. A chosen image or document is loaded into
' a GdPicture viewer, the user draws an anchor rectangle, and then draws square or oval OMR zones
' or handwritten number zones, each read once so the user can confirm it before it is kept. Every
' zone is a row of lstZones with nine columns (number, name, square, oval and number flags,
' checked and unchecked values, rectangle text, region ID) plus a matching viewer region. On load,
' rows and the anchor are restored from the JSON in Form1.OmrKonfig, and OK writes the rows back
' there, adding the anchor rectangle and a Base64 copy of the template page to the first entry.
' When a page is loaded, the anchor is searched for on it and every stored zone is shifted by the
' offset between the found and the stored anchor position, and zone buttons stay disabled until an
' anchor exists.
Imports GdPicture14
Imports Newtonsoft.Json
Imports zalratec
Imports System.IO
Imports pelvozo.logging

Public Class OMRZonesWindow
    ''' <summary>
    ''' Receives one ZoneDefinition for each zone drawn in this session; rows restored from JSON are
    ''' not added here, and the JSON written by btnOk_Click is built from lstZones.
    ''' </summary>
    Dim DefinedOmrZones As New List(Of ZoneDefinition)
    ''' <summary>
    ''' Handle of the GdPicture image shown in the viewer; 0 means no image is held, which
    ''' CloseGDPicture checks before releasing.
    ''' </summary>
    Dim m_ImageID As Integer
    Dim m_GdPictureImaging As New GdPictureImaging
    ''' <summary>
    ''' Number given to the next new row in column 0; NumberZones leaves it at one more than the row
    ''' count.
    ''' </summary>
    Dim ZoneNumber As Integer
    ''' <summary>
    ''' Set to "Square", "Oval", "Number" or "Test" by the zone buttons and read by Viewer_MouseUp
    ''' to choose how the drawn rectangle is checked; reset to "" once a zone is finished or
    ''' rejected.
    ''' </summary>
    Dim ZoneType As String
    ''' <summary>
    ''' Folder passed to ICR.Get_Handwritten as its resource location.
    ''' </summary>
    Dim ResourceFolder
    ''' <summary>
    ''' Path of the file chosen in LoadPdfButton_Click, empty until one loads; btnOk_Click encodes
    ''' this file as the template when set.
    ''' </summary>
    Dim ActualShownFile As String = ""
    ''' <summary>
    ''' Target of the TIFF conversion used when a file cannot be opened directly as an image;
    ''' Form_Closing deletes the file at this path.
    ''' </summary>
    Dim tempfile As String = ""
    ''' <summary>
    ''' True from a click on btnAddAnchor until the next mouse-up, so that the next drawn rectangle
    ''' becomes the anchor instead of a zone.
    ''' </summary>
    Dim setAnchor As Boolean = False
    ''' <summary>
    ''' Base64 of the template page read from the first JSON entry; decoded in LoadPdfButton_Click
    ''' to build the anchor template.
    ''' </summary>
    Dim strTemplatefileBase64 As String
    ''' <summary>
    ''' Template built in LoadPdfButton_Click from the stored page and anchor rectangle;
    ''' btnFindAnchor_Click searches with this same template.
    ''' </summary>
    Dim anchorTemplate As IntPtr
    ''' <summary>
    ''' Anchor position and size in document coordinates of the template page; while it IsEmpty (all
    ''' fields zero) the zone buttons are kept disabled.
    ''' </summary>
    Dim rectAnchor As Rectangle
    ''' <summary>
    ''' Column index CompareBySortIndex sorts by: 8 for region ID and 0 for zone number.
    ''' </summary>
    Dim SortIndex As Integer = 0

    Public Sub New()
        InitializeComponent()
        ZoneNumber = 1
        ' Passed unchanged to ICR.Get_Handwritten for every number or test zone.
        ResourceFolder = Application.StartupPath & "\Reources"
    End Sub

    ''' <summary>
    ''' Registers the GdPicture key with LicenseManager; any exception is ignored, so the form still
    ''' opens if registration throws.
    ''' </summary>
    Public Sub LicenseGD()
        Try
            Dim manager As LicenseManager = New LicenseManager
            manager.RegisterKEY("GDPICTURE-LICENSE-KEY")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OMRZonesWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LicenseGD()
            ' An empty configuration starts a new definition: no rows are added, rectAnchor stays
            ' empty and the zone buttons are disabled below.
            If String.IsNullOrEmpty(Form1.OmrKonfig) = False Then
                Dim D As Object
                ' Deserialized without a target type, so entries are indexed by key; the keys must
                ' be those btnOk_Click writes from the column header texts, so they only
                ' round-trip if the headers read Nr, ZoneName, isSquare, isOval, isNumber,
                ' ValueIfSelected, ValueIfNOTSelected and Rects.
                D = JsonConvert.DeserializeObject(Form1.OmrKonfig)
                Dim Z As Integer = 1
                For Each Entry In D
                    Dim Item As New ListViewItem
                    Item.Text = Entry("Nr")

                    Dim SubZoneName As New ListViewItem.ListViewSubItem
                    SubZoneName.Text = Entry("ZoneName")
                    Item.SubItems.Add(SubZoneName)

                    Dim SubQuadratisch As New ListViewItem.ListViewSubItem
                    SubQuadratisch.Text = Entry("isSquare")
                    Item.SubItems.Add(SubQuadratisch)

                    Dim SubOval As New ListViewItem.ListViewSubItem
                    SubOval.Text = Entry("isOval")
                    Item.SubItems.Add(SubOval)

                    Dim SubNum As New ListViewItem.ListViewSubItem
                    SubNum.Text = Entry("isNumber")
                    Item.SubItems.Add(SubNum)

                    Dim SubValueChecked As New ListViewItem.ListViewSubItem
                    SubValueChecked.Text = Entry("ValueIfSelected")
                    Item.SubItems.Add(SubValueChecked)

                    Dim SubValueUnchecked As New ListViewItem.ListViewSubItem
                    SubValueUnchecked.Text = Entry("ValueIfNOTSelected")
                    Item.SubItems.Add(SubValueUnchecked)

                    Dim SubZoneDetails As New ListViewItem.ListViewSubItem
                    ' Holds Rectangle.ToString text such as "{X=10,Y=20,Width=30,Height=40}",
                    ' which LoadPdfButton_Click later splits on "=" to rebuild the rectangle.
                    SubZoneDetails.Text = Entry("Rects")
                    Item.SubItems.Add(SubZoneDetails)

                    Dim SubRegionID As New ListViewItem.ListViewSubItem
                    ' Column 8 receives the load position (1, 2, 3 …) as region ID, which matches
                    ' the order in which LoadPdfButton_Click adds the regions after sorting by
                    ' this column.
                    SubRegionID.Text = Z.ToString
                    Item.SubItems.Add(SubRegionID)

                    lstZones.Items.Add(Item)

                    ' Only the first entry carries AnchorRect and RotateImageBase64, because
                    ' btnOk_Click writes them only for zone 1.
                    If Z = 1 Then
                        Try
                            ' "{X=100,Y=50,Width=80,Height=40}" splits into "{X", "100,Y",
                            ' "50,Width", "80,Height", "40}", and Val reads the leading digits of
                            ' parts 1 to 4, giving 100, 50, 80 and 40.
                            Dim sp = CStr(Entry("AnchorRect")).Split("="c)
                            rectAnchor = New Rectangle(Val(sp(1)), Val(sp(2)), Val(sp(3)), Val(sp(4)))
                            ' If either key is missing or the text does not split into five parts,
                            ' the exception is swallowed and rectAnchor stays empty.
                            strTemplatefileBase64 = Entry("RotateImageBase64")
                        Catch ex As Exception

                        End Try
                    End If
                    Z = Z + 1
                Next
            End If
            ' Zones can only be placed relative to an anchor, so zone creation stays off until one
            ' is restored or drawn.
            If rectAnchor.IsEmpty Then
                btnAddOmrZoneSquare.Enabled = False
                btnAddOmrZoneOval.Enabled = False
                btnAddNumberZone.Enabled = False
                btnShowAnchorZone.Enabled = False
            End If
        Catch ex As Exception
            Form1.Logging("Fehler bei Formular Load: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a page, converting it when needed, deskews and shows it, and then, if the viewer
    ''' regions do not match the rows, rebuilds every zone region at the position of the anchor
    ''' found on this page.
    ''' </summary>
    Private Sub LoadPdfButton_Click(sender As Object, e As EventArgs) Handles LoadPdfButton.Click
        ActualShownFile = ""
        Dim stat As GdPictureStatus = m_GdPictureImaging.GetStat()
        ' Creates a new empty temporary file on each click; only the last path is kept in
        ' tempfile.
        tempfile = System.IO.Path.GetTempFileName()

        Try
            ' The loop body runs once and always ends at Exit While; it exists so the cancel check
            ' can leave with Exit Sub.
            While True
                Dim ofd As New OpenFileDialog
                ofd.Filter = "TIFFs|*.TIF;*.TIFF|JPEGs|*.JPG;*.JPEG|PNGs|*.PNG|PDF|*.PDF"
                ofd.Multiselect = False
                ofd.ShowDialog()
                ' A cancelled dialog leaves FileName empty, so the method returns before the
                ' current image is released.
                If String.IsNullOrEmpty(ofd.FileName) Then
                    Exit Sub
                End If
                ' Releases the previous image handle before m_ImageID is overwritten with the new
                ' one.
                CloseGDPicture()
                Dim fl As FileInfo = New FileInfo(ofd.FileName)
                ' Size is measured in decimal megabytes: 25,000,000 bytes gives 25 and is
                ' rejected, while 20,000,000 bytes gives exactly 20 and is accepted.
                If fl.Length > 0 AndAlso fl.Length / 1000000.0 > 20 Then
                    MsgBox("Die Datei darf eine Datengröße von 20 MB nicht überschreiten.")
                Else
                    m_ImageID = m_GdPictureImaging.CreateGdPictureImageFromFile(ofd.FileName)
                    stat = m_GdPictureImaging.GetStat()
                    If stat <> GdPictureStatus.OK Then
                        ' Das Bild ließ sich nicht laden. Versuchen Sie das Dokument zu konvertieren
                        Dim Converter As New GdPictureDocumentConverter
                        ' The converter detects the format itself and writes a TIFF to tempfile;
                        ' ActualShownFile still receives the original path, not the converted
                        ' file.
                        stat = Converter.LoadFromFile(ofd.FileName, DocumentFormat.DocumentFormatUNKNOWN)
                        stat = Converter.SaveAsTIFF(tempfile, TiffCompression.TiffCompressionAUTO)
                        If stat = GdPictureStatus.OK Then
                            m_ImageID = m_GdPictureImaging.CreateGdPictureImageFromFile(tempfile)
                            stat = m_GdPictureImaging.GetStat()
                        End If
                    End If
                    ' A handle of 0 is treated as a failure even when the status reads OK.
                    If stat = GdPictureStatus.OK AndAlso m_ImageID <> 0 Then
                        ' Deskewing changes the loaded image in place, so the anchor search and
                        ' all region coordinates below refer to the straightened page.
                        stat = m_GdPictureImaging.AutoDeskew(m_ImageID)
                        ActualShownFile = ofd.FileName
                        Viewer.DisplayFromGdPictureImage(m_ImageID)
                        Viewer.ZoomMode = CType(2, ViewerZoomMode)
                        Viewer.MouseMode = CType(1, ViewerMouseMode)
                        btnAddAnchor.Enabled = True
                        btnAddOmrZoneSquare.Enabled = True
                        btnAddOmrZoneOval.Enabled = True
                        btnAddNumberZone.Enabled = True
                        btnShowAnchorZone.Enabled = True
                    Else
                        ' Only "de" and "en" show a message; any other value of
                        ' Form1.Anzeigesprache gives no feedback.
                        Select Case Form1.Anzeigesprache
                            Case "de"
                                MsgBox("Das Bild ließ sich nicht laden.")
                            Case "en"
                                MsgBox("The image could not be loaded.")
                        End Select
                    End If
                End If
                Exit While
            End While
            Dim ZoneCount = lstZones.Items.Count

            ' GD-Zonen überarbeiten (nach verschieben, löschen etc)
            ' => weil Reihenfolge der Zonen entscheident für Zuordnung Nr ist und der Regionenname ändert sich nicht also IDs immer gleich
            If (Viewer.RegionCount = ZoneCount) = False Then
                Viewer.RemoveAllRegions()

                Dim sortiert As New List(Of ListViewItem)
                ' Sorting by the region ID column makes AddRegion run in the order the regions
                ' were first created; the comparison is on the cell text, not its numeric value.
                SortIndex = 8
                For Each Z As ListViewItem In lstZones.Items
                    sortiert.Add(Z)
                Next
                sortiert.Sort(AddressOf CompareBySortIndex)
                lstZones.Items.Clear()
                lstZones.Items.AddRange(sortiert.ToArray)

                ' Set base location for anchor (top-left corner)
                Dim baseAnchorX As Integer = 0, baseAnchorY As Integer = 0, xStart As Integer = 0, xEnd As Integer = 0

                Dim skewAngle As Double = 0
                If lstZones.Items.Count > 0 Then
                    ' The search area reaches twice the anchor size beyond each side: an anchor of
                    ' 80×40 at (100,50) is searched for in a 400×200 area starting at (-60,-30).
                    Dim omrSearchAreaAnchorOver_X = rectAnchor.Width * 2
                    Dim omrSearchAreaAnchorOver_Y = rectAnchor.Height * 2
                    ' Invalid Base64 makes ConvertBase64ToByteArray return Nothing, the image
                    ' creation then fails, and the status check logs the failure instead of
                    ' searching.
                    Dim anchorTemplateimageID As Integer = m_GdPictureImaging.CreateGdPictureImageFromByteArray(ConvertBase64ToByteArray(strTemplatefileBase64))
                    stat = m_GdPictureImaging.GetStat()
                    If stat = GdPictureStatus.OK Then
                        anchorTemplate = m_GdPictureImaging.CreateAnchorTemplate(anchorTemplateimageID, rectAnchor.Left, rectAnchor.Top, rectAnchor.Width, rectAnchor.Height)
                        ' On success FindAnchor writes the found top-left corner into baseAnchorX
                        ' and baseAnchorY; otherwise they keep their starting value of 0.
                        stat = m_GdPictureImaging.FindAnchor(m_ImageID, anchorTemplate, CType(0, OMRMode), rectAnchor.Left - omrSearchAreaAnchorOver_X, rectAnchor.Top - omrSearchAreaAnchorOver_Y, rectAnchor.Width + 2 * omrSearchAreaAnchorOver_X, rectAnchor.Height + 2 * omrSearchAreaAnchorOver_Y, baseAnchorX, baseAnchorY, xStart, xEnd, skewAngle)
                    Else
                        Form1.Logging("Fehler beim Suchen des Ankers", "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
                    End If

                    ' The difference between the found and the stored anchor position moves every
                    ' zone: stored at (100,50) and found at (112,47) gives a shift of (12,-3).
                    Dim InputImageXShifted = baseAnchorX - rectAnchor.Left
                    Dim InputImageYShifted = baseAnchorY - rectAnchor.Top

                    For Each Z As ListViewItem In lstZones.Items
                        ' Column 7 holds Rectangle.ToString text and is parsed the same way as
                        ' AnchorRect at load.
                        Dim Koord = Z.SubItems(7).Text.Split("=")
                        Dim Rect As New Rectangle(Val(Koord(1)), Val(Koord(2)), Val(Koord(3)), Val(Koord(4)))
                        ' Each region is named after column 1, so btnDeleteZone_Click can remove
                        ' it with RemoveRegionByName.
                        Viewer.AddRegion(Z.SubItems(1).Text, Rect.Left + InputImageXShifted, Rect.Top + InputImageYShifted, Rect.Width, Rect.Height, CType(13, ForegroundMixMode), Color.Yellow)
                    Next
                End If


                '' neu sortieren der ListView (sonst falsche Zuordnung Number und gd-rect)
                Dim sortiert2 As New List(Of ListViewItem)
                ' Sorting again by column 0 restores the displayed order after the region ID sort
                ' above.
                SortIndex = 0
                For Each Z As ListViewItem In lstZones.Items
                    sortiert2.Add(Z)
                Next
                sortiert2.Sort(AddressOf CompareBySortIndex)
                lstZones.Items.Clear()
                lstZones.Items.AddRange(sortiert2.ToArray)
            End If
            ' Button colours and states reflect whether an anchor exists once loading is finished.
            If rectAnchor.IsEmpty Then
                btnAddOmrZoneSquare.Enabled = False
                btnAddOmrZoneOval.Enabled = False
                btnAddNumberZone.Enabled = False
                btnAddAnchor.BackColor = Color.LightGray
                btnShowAnchorZone.Enabled = False
            Else
                btnAddAnchor.BackColor = Color.LightGreen
                btnShowAnchorZone.Enabled = True
            End If
        Catch ex As Exception
            Form1.Logging("Formular PDF laden: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Orders two rows by the text in column SortIndex; List.Sort calls it, so SortIndex must be
    ''' set before each sort.
    ''' </summary>
    Private Function CompareBySortIndex(ByVal c1 As ListViewItem, ByVal c2 As ListViewItem) As Integer
        Return c1.SubItems(SortIndex).Text.CompareTo(c2.SubItems(SortIndex).Text)
    End Function

    ''' <summary>
    ''' Releases the current image when one is held and empties the viewer, so a new page can be
    ''' loaded.
    ''' </summary>
    Private Sub CloseGDPicture()
        If (m_ImageID <> 0) Then
            m_GdPictureImaging.ReleaseGdPictureImage(m_ImageID)
            m_ImageID = 0
        End If
        Viewer.CloseDocument()

    End Sub

    ''' <summary>
    ''' The zone buttons only select the zone type and enable the viewer; the zone is created in
    ''' Viewer_MouseUp after the user draws a rectangle.
    ''' </summary>
    Private Sub btnOmrZoneSquare_Click(sender As Object, e As EventArgs) Handles btnAddOmrZoneSquare.Click
        Try
            ZoneType = "Square"
            Viewer.Enabled = True
        Catch ex As Exception
            Form1.Logging("Add Omr Zone Square " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub btnAddOmrZoneOval_Click(sender As Object, e As EventArgs) Handles btnAddOmrZoneOval.Click
        Try
            ZoneType = "Oval"
            Viewer.Enabled = True
        Catch ex As Exception
            Form1.Logging("Add Omr Zone Oval " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub btnAddNumberZone_Click(sender As Object, e As EventArgs) Handles btnAddNumberZone.Click
        Try
            ZoneType = "Number"
            Viewer.Enabled = True
        Catch ex As Exception
            Form1.Logging("Add Number Zone " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Test reads handwriting in the next drawn rectangle and shows the text without creating a
    ''' zone.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        ZoneType = "Test"
        Viewer.Enabled = True
    End Sub

    ''' <summary>
    ''' Handles the end of a drag in the viewer, either saving it as the anchor or checking, naming
    ''' and adding a zone.
    ''' </summary>
    Private Sub Viewer_MouseUp(sender As Object, e As MouseEventArgs) Handles Viewer.MouseUp
        Try
            ' Anker definieren
            If setAnchor Then
                Dim anchorLeft, anchorTop, anchorWidth, anchorHeight As Integer
                Try
                    ' A plain click without a rectangle leaves rectAnchor unchanged, but anchor
                    ' mode still ends below.
                    If Viewer.IsRect Then
                        Viewer.GetRectCoordinatesOnDocument(anchorLeft, anchorTop, anchorWidth, anchorHeight)
                        rectAnchor = New Rectangle(anchorLeft, anchorTop, anchorWidth, anchorHeight)
                        ' btnAddAnchor_Click has just removed all regions, so this becomes the
                        ' first region, which lstZones_SelectedIndexChanged allows for by adding
                        ' one to the region ID.
                        Viewer.AddRegion("Anchor", anchorLeft, anchorTop, anchorWidth, anchorHeight, CType(13, ForegroundMixMode), Color.FromArgb(50, 0, 0, 255))

                    End If
                Catch ex As Exception
                    Form1.Logging("Error Determining Anchor : " + ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
                End Try
                ' Anchor mode lasts for one mouse-up only, even when no rectangle was drawn.
                setAnchor = False
                Viewer.Enabled = False
                If Not rectAnchor.IsEmpty Then
                    btnAddOmrZoneSquare.Enabled = True
                    btnAddOmrZoneOval.Enabled = True
                    btnAddNumberZone.Enabled = True
                    btnAddAnchor.BackColor = Color.LightGreen
                    btnShowAnchorZone.Enabled = True
                End If
                Exit Sub
            End If

            ' New Code for Zones distinguish between omr square, omr oval, icr, and test
            If Viewer.IsRect Then
                'I get the coordinates of the ROI
                Dim x, y, roiWidth, roiHeight As Integer
                ' Document coordinates of the drawn rectangle, independent of zoom and scroll.
                Viewer.GetRectCoordinatesOnDocument(x, y, roiWidth, roiHeight)

                'initialisiere ROI
                Dim rects(1) As Rectangle
                ' Declares elements 0 and 1; only element 0 is filled, and a count of 1 is passed
                ' to detection.
                Dim result As New OperationalResult(Of String)
                rects(0).X = x
                rects(0).Y = y
                rects(0).Width = roiWidth
                rects(0).Height = roiHeight

                'Prüfung create Omr Zone Square or Oval
                Dim dMarks

                If ZoneType = "Square" Then
                    ' dMarks is only set for square and oval zones; number zones leave it Nothing
                    ' and use result instead.
                    dMarks = m_GdPictureImaging.OMRDetectMarks(m_ImageID, rects, 1)
                ElseIf ZoneType = "Oval" Then
                    dMarks = m_GdPictureImaging.OMRDetectOvalMarks(m_ImageID, rects, 1)
                ElseIf ZoneType = "Number" Then
                    ' The handwriting reader receives the file path and the rectangle as its
                    ' ToString text.
                    result = ICR.Get_Handwritten(ActualShownFile, rects(0).ToString, CType(6, OCRSpecialContext), ResourceFolder)
                ElseIf ZoneType = "Test" Then
                    result = ICR.Get_Handwritten(ActualShownFile, rects(0).ToString, CType(6, OCRSpecialContext), ResourceFolder)
                    MsgBox(result.Result)
                    Exit Sub
                End If

                ' The mark result for the drawn rectangle is shown; answering No discards the
                ' rectangle, ends zone mode and renumbers the rows.
                If IsNothing(dMarks) = False Then
                    Select Case Form1.Anzeigesprache
                        Case "de"
                            Dim Dialog = MessageBox.Show("Es ist " & Str(dMarks(0)) & " =True Zeichen im Rahmen?", "", MessageBoxButtons.YesNo)
                            If Dialog = DialogResult.No Then
                                Viewer.Enabled = False
                                ZoneType = ""
                                Viewer.ClearRect()
                                NumberZones()
                                Exit Sub
                            End If
                        Case "en"
                            Dim Dialog = MessageBox.Show("There are " & Str(dMarks(0)) & " =True Sings?", "", MessageBoxButtons.YesNo)
                            If Dialog = DialogResult.No Then
                                Viewer.Enabled = False
                                ZoneType = ""
                                Viewer.ClearRect()
                                NumberZones()
                                Exit Sub
                            End If
                    End Select
                End If

                ' For number zones the recognised text is shown for confirmation; No discards the
                ' rectangle as above.
                If result.Success Then
                    Select Case Form1.Anzeigesprache
                        Case "de"
                            Dim Dialog = MessageBox.Show("Es ist " & result.Result & " im Rahmen, ist das korrekt?", "", MessageBoxButtons.YesNo)
                            If Dialog = DialogResult.No Then
                                Viewer.Enabled = False
                                ZoneType = ""
                                Viewer.ClearRect()
                                NumberZones()
                                Exit Sub
                            End If
                        Case "en"
                            Dim Dialog = MessageBox.Show("There is " & result.Result & " in the frame, is that correct?", "", MessageBoxButtons.YesNo)
                            If Dialog = DialogResult.No Then
                                Viewer.Enabled = False
                                ZoneType = ""
                                Viewer.ClearRect()
                                NumberZones()
                                Exit Sub
                            End If
                    End Select
                End If

                ' Zonenname (Erkennungsname)
                Dim ZoneName As String
                ' Asks again until the name is new or the answer is empty; Cancel or an empty
                ' answer ends the loop too, with ZoneName empty.
                Do
                    ZoneName = "Zonenname"
                    Select Case Form1.Anzeigesprache
                        Case "de"
                            ZoneName = InputBox("Bitte diese Zone mit einem Namen versehen:")
                        Case "en"
                            ZoneName = InputBox("Zonenname")
                    End Select
                    If String.IsNullOrEmpty(ZoneName) Then
                        Exit Do
                    ElseIf lstZones.Items.Count > 0 AndAlso lstZones.FindItemWithText(ZoneName, True, 0, False) IsNot Nothing Then
                        Select Case Form1.Anzeigesprache
                            Case "de"
                                MsgBox("Zonenname bereits vergeben")
                            Case "en"
                                MsgBox("Zone Name already assigned")
                        End Select
                    Else
                        Exit Do
                    End If
                Loop

                ' Wahrheitswert
                Dim ValueChecked As String = ""
                Dim Valueunchecked As String = ""

                ' Checked and unchecked values are only asked for mark zones; cancelling either
                ' prompt returns before the zone is added, with the viewer still enabled and
                ' ZoneType unchanged.
                If IsNothing(dMarks) = False Then
                    Select Case Form1.Anzeigesprache
                        Case "de"
                            ValueChecked = InputBox("Wahrheitswert eintragen:", , "Wahrheitswert")
                            If String.IsNullOrEmpty(ValueChecked) Then
                                Exit Sub
                            End If
                        Case "en"
                            ValueChecked = InputBox("Enter truth value:", , "True", -1, -1)
                            If String.IsNullOrEmpty(ValueChecked) Then
                                Exit Sub
                            End If
                    End Select

                    Select Case Form1.Anzeigesprache
                        Case "de"
                            Valueunchecked = InputBox("Valueunchecked:", , "Falsch")
                            If String.IsNullOrEmpty(Valueunchecked) Then
                                Exit Sub
                            End If
                        Case "en"
                            Valueunchecked = InputBox("Enter value if unchecked:", , "False", -1, -1)
                            If String.IsNullOrEmpty(Valueunchecked) Then
                                Exit Sub
                            End If
                    End Select
                End If

                Dim NewZone As New ZoneDefinition
                ' The displayed number comes from the ListView; this field is always set to 0
                ' here.
                NewZone.ZoneNumber = 0
                NewZone.ZoneName = ZoneName
                If ZoneType = "Square" Then
                    NewZone.isSquare = True
                End If
                If ZoneType = "Oval" Then
                    NewZone.isOval = True
                End If
                If ZoneType = "Number" Then
                    NewZone.isNumber = True
                End If
                ' Coordinates are stored as drawn on the current page, without any anchor shift.
                NewZone.Rects = rects(0)
                NewZone.ValueIfNOTSelected = Valueunchecked
                NewZone.ValueIfSelected = ValueChecked
                DefinedOmrZones.Add(NewZone)

                ' The ID returned by AddRegion is stored in column 8 and later used to recolour
                ' this region.
                Dim RegionID = Viewer.AddRegion(ZoneName, x, y, roiWidth, roiHeight, CType(13, ForegroundMixMode), Color.FromArgb(50, 255, 255, 0))
                ' listview befüllen

                Dim Item As New ListViewItem
                ' Column 0 receives the running number, and NumberZones below rewrites all numbers
                ' in display order.
                Item.Text = ZoneNumber
                Item.SubItems.Add(ZoneName)

                If ZoneType = "Square" Then
                    Item.SubItems.Add("TRUE")
                Else
                    Item.SubItems.Add("FALSE")
                End If
                If ZoneType = "Oval" Then
                    Item.SubItems.Add("TRUE")
                Else
                    Item.SubItems.Add("FALSE")
                End If
                If ZoneType = "Number" Then
                    Item.SubItems.Add("TRUE")
                Else
                    Item.SubItems.Add("FALSE")
                End If

                Item.SubItems.Add(ValueChecked)
                Item.SubItems.Add(Valueunchecked)
                ' Rectangle.ToString here produces the same "{X=…,Y=…,Width=…,Height=…}" text that
                ' the load paths split on "=".
                Item.SubItems.Add(rects(0).ToString)
                Item.SubItems.Add(RegionID)

                lstZones.Items.Add(Item)

                Viewer.Enabled = False
                ZoneType = ""
                NumberZones()
            End If

            ' Removes the drawn rectangle outline; paths that leave with Exit Sub above skip this
            ' step.
            Viewer.ClearRect()
        Catch ex As Exception
            Form1.Logging("Fehler beim Aufziehen des Rahmens: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub btnDeleteZone_Click(sender As Object, e As EventArgs) Handles btnDeleteZone.Click
        Try
            ' With nothing selected SelectedItems(0) throws and the exception is only logged; the
            ' button is disabled in that state anyway.
            Dim ZoneName As String = lstZones.SelectedItems(0).SubItems(1).Text
            ' Zone names are kept unique when zones are drawn, so removing by name affects only
            ' this zone's region.
            Viewer.RemoveRegionByName(ZoneName)
            lstZones.SelectedItems(0).Remove()
            btnDeleteZone.Enabled = False
            btnMoveUp.Enabled = False
            btnMoveDown.Enabled = False
            NumberZones()
        Catch ex As Exception
            Form1.Logging("Delete Zone: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub lstZones_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstZones.SelectedIndexChanged
        Try
            'Alle Regionen in Gelb
            For Each Zone As ListViewItem In lstZones.Items
                ' Every region is first set back to yellow; a non-numeric column 8 throws and ends
                ' the whole handler.
                Dim RegionID As Integer = CInt(Zone.SubItems(8).Text)
                Viewer.SetRegionColor(RegionID, Color.FromArgb(50, 255, 255, 0))
            Next

            If lstZones.SelectedItems.Count > 0 Then
                btnDeleteZone.Enabled = True
                btnMoveUp.Enabled = True
                btnMoveDown.Enabled = True
                '' Ursprüngliche Zielzone rot + 1 weil immer erste Zone anchor ist
                If Viewer.RegionCount = lstZones.Items.Count + 1 Then
                    Viewer.SetRegionColor(lstZones.SelectedItems(0).SubItems(8).Text + 1, Color.FromArgb(50, 255, 0, 0))
                Else
                    Viewer.SetRegionColor(lstZones.SelectedItems(0).SubItems(8).Text, Color.FromArgb(50, 255, 0, 0))
                End If
            Else
                btnDeleteZone.Enabled = False
                btnMoveUp.Enabled = False
                btnMoveDown.Enabled = False
            End If
            ' Refresh makes the colour changes visible at once.
            Viewer.Refresh()
        Catch ex As Exception
            Form1.Logging("Change Selected Index from Zone List: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Renumbers column 0 as 1 to n in display order and leaves ZoneNumber at n + 1 for the next
    ''' new row; column 8 is not changed.
    ''' </summary>
    Private Sub NumberZones()
        Try
            ZoneNumber = 1
            For Each Item As ListViewItem In lstZones.Items
                Item.SubItems(0).Text = ZoneNumber.ToString
                ZoneNumber += 1
            Next
        Catch ex As Exception
            Form1.Logging("Numbering Zones: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the name and both values of the selected row; cancelling any of the three prompts
    ''' changes nothing, because all cells are written only at the end.
    ''' </summary>
    Private Sub lstZones_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lstZones.MouseDoubleClick
        Try
            If lstZones.SelectedItems.Count > 0 Then
                Dim NewName As String = ""
                Select Case Form1.Anzeigesprache
                    Case "de"
                        NewName = InputBox("Bitte Neuen Namen der Zone eingeben:")
                    Case "en"
                        NewName = InputBox("Please enter the new name of the zone:")
                End Select
                If String.IsNullOrEmpty(NewName) Then
                    Exit Sub
                End If

                Dim NewValueChecked As String = ""
                Select Case Form1.Anzeigesprache
                    Case "de"
                        NewValueChecked = InputBox("Bitte neuen Wahrheitswert eingeben:", , "True")
                    Case "en"
                        NewValueChecked = InputBox("Please enter a new truth value:", , "True")
                End Select
                If String.IsNullOrEmpty(NewValueChecked) Then
                    Exit Sub
                End If

                Dim NewValueUnchecked As String = ""
                Select Case Form1.Anzeigesprache
                    Case "de"
                        NewValueUnchecked = InputBox("Bitte neuen Wert eingeben, wenn NICHT ausgewählt" + vbCr + "Eingabefeld leer lassen, wenn kein Wert eingetragen werden soll:", , "False")
                    Case "en"
                        NewValueUnchecked = InputBox("New value if unchecked entered, leave the input field empty if no value should be entered:", , "False")
                End Select
                If String.IsNullOrEmpty(NewValueUnchecked) Then
                    Exit Sub
                End If

                ' Only the ListView cells change; the viewer region keeps the name it was created
                ' with.
                lstZones.SelectedItems(0).SubItems(1).Text = NewName
                lstZones.SelectedItems(0).SubItems(5).Text = NewValueChecked
                lstZones.SelectedItems(0).SubItems(6).Text = NewValueUnchecked
            End If
        Catch ex As Exception
            Form1.Logging("Double click on Zone List " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub btnMoveUp_Click(sender As Object, e As EventArgs) Handles btnMoveUp.Click
        Try
            If lstZones.SelectedItems.Count > 0 Then
                ' If we selected the top item, bail.
                If lstZones.SelectedItems(0).Index = 0 Then Exit Sub

                ' Save the selected item.
                Dim i As Integer = lstZones.SelectedItems(0).Index
                Dim selected_item As ListViewItem = lstZones.SelectedItems(0)

                ' Remove the item from the list.
                lstZones.Items.Remove(selected_item)

                ' Re-insert the item above its current spot.
                lstZones.Items.Insert(i - 1, selected_item)

                ' Only column 0 is renumbered; the region ID in column 8 moves with the row, so
                ' the row and its region stay paired.
                NumberZones()
            End If
        Catch ex As Exception
            Form1.Logging("Move up " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub btnMoveDown_Click(sender As Object, e As EventArgs) Handles btnMoveDown.Click
        Try
            If lstZones.SelectedItems.Count > 0 Then
                ' If we selected the bottom item, bail.
                If lstZones.SelectedItems(0).Index + 1 = lstZones.Items.Count Then Exit Sub

                ' Save the selected item.
                Dim i As Integer = lstZones.SelectedItems(0).Index
                ' Index is saved first for the same reason as in btnMoveUp_Click; the bottom check
                ' above keeps i + 1 within the list.
                Dim selected_item As ListViewItem = lstZones.SelectedItems(0)

                ' Remove the item from the list.
                lstZones.Items.Remove(selected_item)

                ' Re-insert the item below its current spot.
                lstZones.Items.Insert(i + 1, selected_item)

                NumberZones()
            End If
        Catch ex As Exception
            Form1.Logging("Move down " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            ' Collects one dictionary per row, keyed by column header text, then serializes the
            ' list as indented JSON into Form1.OmrKonfig and closes the form.
            Dim k As New List(Of Dictionary(Of String, String))

            If lstZones.Items.Count > 0 Then
                Dim ZoneNr As Integer = 1
                For Each Zone As Object In lstZones.Items
                    Dim obj As New Dictionary(Of String, String)
                    ' Columns 0 to 7 are saved; the region ID in column 8 is not, and is
                    ' reassigned from the row position on the next load.
                    For i As Integer = 0 To 7
                        Dim ColName As String = lstZones.Columns(i).Text
                        Dim ColValue As String = Zone.SubItems(i).Text.ToString
                        obj.Add(ColName, ColValue)
                    Next

                    If ZoneNr = 1 Then
                        obj.Add("AnchorRect", rectAnchor.ToString) ' Koord und Maße Anchor
                        ' When a page was loaded in this session, that file is encoded as the new
                        ' template, since the anchor rectangle refers to it; otherwise the
                        ' template read at load is kept.
                        Dim strfileBase64 As String = If(ActualShownFile = "", strTemplatefileBase64, ConvertFileToBase64(ActualShownFile))
                        obj.Add("RotateImageBase64", strfileBase64) ' anchor file
                    End If
                    k.Add(obj)
                    ZoneNr = ZoneNr + 1
                Next
            End If
            Dim S As String = JsonConvert.SerializeObject(k, Newtonsoft.Json.Formatting.Indented)
            If S = "{}" Then S = ""
            ' OMRZonesWindow_Load reads this value the next time the form opens.
            Form1.OmrKonfig = S

            Me.Close()
        Catch ex As Exception
            Form1.Logging("Bestätigen " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Frees the viewer document and the current image, then deletes the temporary conversion file
    ''' if it exists.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Viewer.CloseDocument()
            ' release image
            m_GdPictureImaging.ReleaseGdPictureImage(m_ImageID)
            If String.IsNullOrEmpty(tempfile) = False AndAlso System.IO.File.Exists(tempfile) Then
                System.IO.File.Delete(tempfile)
            End If
        Catch ex As Exception
            Form1.Logging("Formular geschlossen: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' All regions are removed so the anchor becomes the first region; zone regions vanish from the
    ''' viewer until the next page load rebuilds them.
    ''' </summary>
    Private Sub btnAddAnchor_Click(sender As Object, e As EventArgs) Handles btnAddAnchor.Click
        Try
            Viewer.Enabled = True
            Viewer.RemoveAllRegions()
            setAnchor = True
        Catch ex As Exception
            Form1.Logging("Fehler bei Anker hinzufügen: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the whole file as Base64, or "" after logging when the file cannot be read.
    ''' </summary>
    Function ConvertFileToBase64(fileName As String) As String
        Try
            ConvertFileToBase64 = Convert.ToBase64String(System.IO.File.ReadAllBytes(fileName))
        Catch ex As Exception
            Form1.Logging("File into Base64 konvertieren: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
            ConvertFileToBase64 = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the decoded bytes, or Nothing after logging when the text is not valid Base64.
    ''' </summary>
    Function ConvertBase64ToByteArray(strBase64 As String) As Byte()
        Try
            Return Convert.FromBase64String(strBase64)
        Catch ex As Exception
            Form1.Logging("Base64 in Bytearray konvertieren: " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reapplies the zoom mode whenever the form is resized, so the page fits the new viewer size.
    ''' </summary>
    Private Sub OmrZoneEdit(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Try
            Viewer.ZoomMode = CType(2, ViewerZoomMode)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the anchor display: more regions than rows means the anchor region is shown and is
    ''' removed; otherwise the anchor is searched for again with the template from the last rebuild
    ''' and drawn where it is found.
    ''' </summary>
    Private Sub btnFindAnchor_Click(sender As Object, e As EventArgs) Handles btnShowAnchorZone.Click
        Try
            If Not rectAnchor.IsEmpty Then
                If Viewer.RegionCount > lstZones.Items.Count Then
                    Viewer.RemoveRegionByName("Anchor")
                    btnShowAnchorZone.BackColor = Color.LightGray
                Else

                    Dim baseAnchorX As Integer = 0, baseAnchorY As Integer = 0, xStart As Integer = 0, xEnd As Integer = 0
                    Dim skewAngle As Double = 0
                    Dim omrSearchAreaAnchorOver_X = rectAnchor.Width * 2
                    Dim omrSearchAreaAnchorOver_Y = rectAnchor.Height * 2
                    Dim stat As GdPictureStatus
                    ' Uses the same search area as LoadPdfButton_Click, twice the anchor size
                    ' beyond each side.
                    stat = m_GdPictureImaging.FindAnchor(m_ImageID, anchorTemplate, CType(0, OMRMode), rectAnchor.Left - omrSearchAreaAnchorOver_X, rectAnchor.Top - omrSearchAreaAnchorOver_Y, rectAnchor.Width + 2 * omrSearchAreaAnchorOver_X, rectAnchor.Height + 2 * omrSearchAreaAnchorOver_Y, baseAnchorX, baseAnchorY, xStart, xEnd, skewAngle)

                    Dim InputImageXShifted = baseAnchorX - rectAnchor.Left
                    Dim InputImageYShifted = baseAnchorY - rectAnchor.Top

                    ' The shift applied to the stored rectangle puts the region exactly at the
                    ' found position, baseAnchorX and baseAnchorY.
                    Viewer.AddRegion("Anchor", rectAnchor.Left + InputImageXShifted, rectAnchor.Top + InputImageYShifted, rectAnchor.Width, rectAnchor.Height, CType(13, ForegroundMixMode), Color.FromArgb(50, 0, 0, 255))

                    btnShowAnchorZone.BackColor = Color.LightBlue
                End If
            End If
        Catch ex As Exception
            Form1.Logging("Fehler beim Suche Anchor : " & ex.Message, "OMRZonesWindow", Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
