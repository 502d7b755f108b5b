' OMR zones on a form (OMRZonesWindow, opened from Form1's OMR template button): load a scanned form through the
' window's file dialog, draw the anchor and a tick-box zone with the mouse on the viewer, confirm; the zones go as
' JSON into Form1.OmrKonfig (saved in the folder configuration) and come back when the window opens again.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Convert2PDF_Admin
Imports Newtonsoft.Json.Linq

Public Class OmrZonesTests
    Implements IDisposable

    ''' <summary>
    ''' Holds the temp files this test created. xUnit makes a new instance for each test and calls
    ''' Dispose afterwards, so each test deletes only its own files.
    ''' </summary>
    Private ReadOnly made As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In made
            File.Delete(f)
        Next
    End Sub

    ''' <summary>A white 640x480 form with a black anchor block and one ticked box.</summary>
    Private Function ScannedForm() As String
        ' The GUID gives each file a unique name, so runs and tests never share a file.
        Dim p = Path.Combine(Path.GetTempPath(), "c2pdf013_omr_" & Guid.NewGuid().ToString("N") & ".png")
        made.Add(p)
        Using bmp As New Bitmap(640, 480), g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' The anchor block covers page pixels 40 to 70. The tick box outline covers 300 to
            ' 340, and its filled inside (305 to 335) makes the box read as ticked.
            g.FillRectangle(Brushes.Black, 40, 40, 30, 30)
            g.DrawRectangle(Pens.Black, 300, 200, 40, 40)
            g.FillRectangle(Brushes.Black, 305, 205, 30, 30)
            bmp.Save(p, Imaging.ImageFormat.Png)
        End Using
        Return p
    End Function

    ''' <summary>A mouse drag over a rectangle of the shown page (page pixels), as the viewer shows it.</summary>
    Private Shared Sub Drag(v As Control, r As Rectangle)
        ' Page pixels are mapped the way a width-fitted, vertically centred page is shown. For
        ' example, a client 1280 wide gives z = 2, so page point (35,35) lands at (70, oy+70). oy
        ' is half the leftover height and never below zero.
        Dim z = v.ClientSize.Width / 640.0, oy = Math.Max(0, CInt((v.ClientSize.Height - 480 * z) / 2))
        Dim at = Function(x As Integer, y As Integer) New MouseEventArgs(MouseButtons.Left, 1, CInt(x * z), oy + CInt(y * z), 0)
        ' The viewer's protected mouse handlers are called by reflection in the order a real drag
        ' raises them: down, move, up.
        For Each s In {Tuple.Create("OnMouseDown", at(r.Left, r.Top)), Tuple.Create("OnMouseMove", at(r.Right, r.Bottom)), Tuple.Create("OnMouseUp", at(r.Right, r.Bottom))}
            v.GetType().GetMethod(s.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {s.Item2})
        Next
    End Sub

    <Fact>
    Public Sub ZonesDrawnOnALoadedFormAreKeptInTheConfiguration()
        Dim scan = ScannedForm()
        Dim main = DefaultForm1()
        ' Form1's default instance is shared, so OmrKonfig is cleared to make the window open with
        ' no stored zones.
        main.OmrKonfig = ""
        Using w As New OMRZonesWindow()
            w.Show()
            Assert.False(w.btnAddOmrZoneSquare.Enabled)
            ' Answers the window's file dialog with the scan path.
            Using New DialogAnswers(scan)
                w.LoadPdfButton.PerformClick()
            End Using
            Assert.Equal(1, w.Viewer.PageCount)
            Assert.False(w.btnAddOmrZoneSquare.Enabled)
            w.btnAddAnchor.PerformClick()
            ' The anchor rectangle (35 to 75) encloses the black block (40 to 70) with a 5 pixel
            ' margin. Drawing it is what enables the zone button.
            Drag(w.Viewer, New Rectangle(35, 35, 40, 40))
            Assert.True(w.btnAddOmrZoneSquare.Enabled)
            w.btnAddOmrZoneSquare.PerformClick()
            Drag(w.Viewer, New Rectangle(295, 195, 50, 50))
            Assert.Equal(1, w.lstZones.Items.Count)
            ' The third column shows whether the zone was found ticked.
            Assert.Equal("TRUE", w.lstZones.Items(0).SubItems(2).Text)
            w.btnOk.PerformClick()
        End Using
        Dim zones = JArray.Parse(main.OmrKonfig)
        Assert.Single(zones)
        Assert.Equal("1", CStr(zones(0)("Nr")))
        Assert.Equal("TRUE", CStr(zones(0)("isSquare")))
        Assert.Equal("FALSE", CStr(zones(0)("isOval")))
        ' Only the first five characters are compared, so X=295 or any other X starting with 29
        ' passes. This allows for rounding through the zoom.
        Assert.StartsWith("{X=29", CStr(zones(0)("Rects")).Substring(0, 5))
        Assert.Contains("Width=", CStr(zones(0)("AnchorRect")))
        ' The loaded file's bytes are stored unchanged as Base64.
        Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(scan)), CStr(zones(0)("RotateImageBase64")))

        ' Opening the window again reads the zones back from OmrKonfig, and the stored anchor is
        ' enough to enable the zone button.
        Using w As New OMRZonesWindow()
            w.Show()
            Assert.Equal(1, w.lstZones.Items.Count)
            Assert.Equal(CStr(zones(0)("ZoneName")), w.lstZones.Items(0).SubItems(1).Text)
            Assert.True(w.btnAddOmrZoneSquare.Enabled)
        End Using
        main.OmrKonfig = ""
    End Sub

    <Fact>
    Public Sub AFileThatIsNoImageLeavesTheZoneButtonsOff()
        Dim bad = Path.Combine(Path.GetTempPath(), "c2pdf013_omr_" & Guid.NewGuid().ToString("N") & ".png")
        made.Add(bad)
        ' Plain text under a .png name, to check that loading fails without an exception.
        File.WriteAllText(bad, "this is no scan")
        DefaultForm1().OmrKonfig = ""
        Using w As New OMRZonesWindow()
            w.Show()
            Using New DialogAnswers(bad)
                w.LoadPdfButton.PerformClick()
            End Using
            Assert.Equal(0, w.Viewer.PageCount)
            Assert.False(w.btnAddOmrZoneSquare.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ConfirmingAStoredConfigurationWithoutLoadingAnImageKeepsTheAnchorImage()
        Dim stored = Convert.ToBase64String(File.ReadAllBytes(ScannedForm()))
        Dim main = DefaultForm1()
        ' A configuration written by hand in the same JSON shape the window saves.
        main.OmrKonfig = New JArray(New JObject From {{"Nr", "1"}, {"ZoneName", "Zone 1"}, {"isSquare", "TRUE"}, {"isOval", "FALSE"}, {"isNumber", "FALSE"},
            {"ValueIfSelected", "True"}, {"ValueIfNOTSelected", "False"}, {"Rects", "{X=300,Y=200,Width=40,Height=40}"},
            {"AnchorRect", "{X=35,Y=35,Width=40,Height=40}"}, {"RotateImageBase64", stored}}).ToString()
        Using w As New OMRZonesWindow()
            w.Show()
            Assert.Equal(1, w.lstZones.Items.Count)
            w.btnOk.PerformClick()
        End Using
        ' Confirming without loading an image must keep the stored anchor image, not overwrite it.
        Assert.Equal(stored, CStr(JArray.Parse(main.OmrKonfig)(0)("RotateImageBase64")))
        main.OmrKonfig = ""
    End Sub

End Class
