<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OMRZonesWindow
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OMRZonesWindow))
        Me.Viewer = New GdPicture14.GdViewer()
        Me.LoadPdfButton = New System.Windows.Forms.Button()
        Me.btnAddOmrZoneSquare = New System.Windows.Forms.Button()
        Me.btnAddOmrZoneOval = New System.Windows.Forms.Button()
        Me.lstZones = New System.Windows.Forms.ListView()
        Me.colNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colZoneName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colQuadratisch = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colOval = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colNum = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColValueChecked = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColValueUnchecked = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColZoneDetails = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColRegionID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnDeleteZone = New System.Windows.Forms.Button()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnAddNumberZone = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnAddAnchor = New System.Windows.Forms.Button()
        Me.btnShowAnchorZone = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Viewer
        '
        Me.Viewer.AllowDropFile = False
        resources.ApplyResources(Me.Viewer, "gdv")
        Me.Viewer.AnimateGIF = False
        Me.Viewer.AnnotationDropShadow = False
        Me.Viewer.AnnotationEnableMultiSelect = True
        Me.Viewer.AnnotationResizeRotateHandlesColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Viewer.AnnotationResizeRotateHandlesScale = 1.0!
        Me.Viewer.AnnotationSelectionLineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Viewer.BackColor = System.Drawing.Color.Black
        Me.Viewer.BackgroundImage = Nothing
        Me.Viewer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Viewer.ClipAnnotsToPageBounds = True
        Me.Viewer.ClipRegionsToPageBounds = True
        Me.Viewer.ContinuousViewMode = True
        Me.Viewer.Cursor = System.Windows.Forms.Cursors.Default
        Me.Viewer.DisplayQuality = CType(4, GdPicture14.DisplayQuality)
        Me.Viewer.DisplayQualityAuto = False
        Me.Viewer.DocumentAlignment = CType(2, GdPicture14.ViewerDocumentAlignment)
        Me.Viewer.DocumentPosition = CType(2, GdPicture14.ViewerDocumentPosition)
        Me.Viewer.DrawPageBorders = True
        Me.Viewer.EnableDeferredPainting = True
        Me.Viewer.EnabledProgressBar = True
        Me.Viewer.EnableICM = False
        Me.Viewer.EnableMenu = True
        Me.Viewer.EnableMouseWheel = True
        Me.Viewer.EnableTextSelection = True
        Me.Viewer.ForceScrollBars = False
        Me.Viewer.ForceTemporaryMode = False
        Me.Viewer.ForeColor = System.Drawing.Color.Black
        Me.Viewer.Gamma = 1.0!
        Me.Viewer.HQAnnotationRendering = True
        Me.Viewer.IgnoreDocumentResolution = False
        Me.Viewer.KeepDocumentPosition = False
        Me.Viewer.LockViewer = False
        Me.Viewer.MagnifierHeight = 90
        Me.Viewer.MagnifierWidth = 160
        Me.Viewer.MagnifierZoomX = 2.0!
        Me.Viewer.MagnifierZoomY = 2.0!
        Me.Viewer.MouseButtonForMouseMode = CType(1, GdPicture14.MouseButton)
        Me.Viewer.MouseMode = CType(2, GdPicture14.ViewerMouseMode)
        Me.Viewer.MouseWheelMode = CType(0, GdPicture14.ViewerMouseWheelMode)
        Me.Viewer.Name = "gdv"
        Me.Viewer.PageBordersColor = System.Drawing.Color.Black
        Me.Viewer.PageBordersPenSize = 1
        Me.Viewer.PageDisplayMode = CType(1, GdPicture14.PageDisplayMode)
        Me.Viewer.PdfDisplayFormField = True
        Me.Viewer.PdfEnableFileLinks = True
        Me.Viewer.PdfEnableLinks = True
        Me.Viewer.PdfIncreaseTextContrast = False
        Me.Viewer.PdfShowDialogForPassword = True
        Me.Viewer.PdfShowOpenFileDialogForDecryption = True
        Me.Viewer.PdfVerifyDigitalCertificates = False
        Me.Viewer.PreserveViewRotation = True
        Me.Viewer.RectBorderColor = System.Drawing.Color.Black
        Me.Viewer.RectBorderSize = 1
        Me.Viewer.RectIsEditable = True
        Me.Viewer.RegionsAreEditable = True
        Me.Viewer.RenderGdPictureAnnots = True
        Me.Viewer.ScrollBars = True
        Me.Viewer.ScrollLargeChange = CType(50, Short)
        Me.Viewer.ScrollSmallChange = CType(1, Short)
        Me.Viewer.SilentMode = True
        Me.Viewer.ViewRotation = System.Drawing.RotateFlipType.RotateNoneFlipNone
        Me.Viewer.Zoom = 1.0R
        Me.Viewer.ZoomCenterAtMousePosition = False
        Me.Viewer.ZoomMode = CType(1, GdPicture14.ViewerZoomMode)
        Me.Viewer.ZoomStep = 25
        '
        'LoadPdfButton
        '
        resources.ApplyResources(Me.LoadPdfButton, "btnLoadPDF")
        Me.LoadPdfButton.Name = "btnLoadPDF"
        Me.LoadPdfButton.UseVisualStyleBackColor = True
        '
        'btnAddOmrZoneSquare
        '
        resources.ApplyResources(Me.btnAddOmrZoneSquare, "btnAddOmrZoneSquare")
        Me.btnAddOmrZoneSquare.Name = "btnAddOmrZoneSquare"
        Me.btnAddOmrZoneSquare.UseVisualStyleBackColor = True
        '
        'btnAddOmrZoneOval
        '
        resources.ApplyResources(Me.btnAddOmrZoneOval, "btnAddOmrZoneOval")
        Me.btnAddOmrZoneOval.Name = "btnAddOmrZoneOval"
        Me.btnAddOmrZoneOval.UseVisualStyleBackColor = True
        '
        'lstZones
        '
        Me.lstZones.AllowColumnReorder = True
        resources.ApplyResources(Me.lstZones, "lstZones")
        Me.lstZones.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colNumber, Me.colZoneName, Me.colQuadratisch, Me.colOval, Me.colNum, Me.ColValueChecked, Me.ColValueUnchecked, Me.ColZoneDetails, Me.ColRegionID})
        Me.lstZones.FullRowSelect = True
        Me.lstZones.GridLines = True
        Me.lstZones.HideSelection = False
        Me.lstZones.MultiSelect = False
        Me.lstZones.Name = "lstZones"
        Me.lstZones.UseCompatibleStateImageBehavior = False
        Me.lstZones.View = System.Windows.Forms.View.Details
        '
        'colNumber
        '
        resources.ApplyResources(Me.colNumber, "colNumber")
        '
        'colZoneName
        '
        resources.ApplyResources(Me.colZoneName, "colZoneName")
        '
        'colQuadratisch
        '
        resources.ApplyResources(Me.colQuadratisch, "colQuadratisch")
        '
        'colOval
        '
        resources.ApplyResources(Me.colOval, "colOval")
        '
        'colNum
        '
        resources.ApplyResources(Me.colNum, "colNum")
        '
        'ColValueChecked
        '
        resources.ApplyResources(Me.ColValueChecked, "ColValueChecked")
        '
        'ColValueUnchecked
        '
        resources.ApplyResources(Me.ColValueUnchecked, "ColValueUnchecked")
        '
        'ColZoneDetails
        '
        resources.ApplyResources(Me.ColZoneDetails, "ColZoneDetails")
        '
        'ColRegionID
        '
        resources.ApplyResources(Me.ColRegionID, "ColRegionID")
        '
        'btnDeleteZone
        '
        resources.ApplyResources(Me.btnDeleteZone, "btnDeleteZone")
        Me.btnDeleteZone.Name = "btnDeleteZone"
        Me.btnDeleteZone.UseVisualStyleBackColor = True
        '
        'btnMoveUp
        '
        resources.ApplyResources(Me.btnMoveUp, "btnMoveUp")
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.UseVisualStyleBackColor = True
        '
        'btnMoveDown
        '
        resources.ApplyResources(Me.btnMoveDown, "btnMoveDown")
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnAddNumberZone
        '
        resources.ApplyResources(Me.btnAddNumberZone, "btnAddNumberZone")
        Me.btnAddNumberZone.Name = "btnAddNumberZone"
        Me.btnAddNumberZone.UseVisualStyleBackColor = True
        '
        'btnTest
        '
        resources.ApplyResources(Me.btnTest, "btnTest")
        Me.btnTest.Name = "btnTest"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'btnAddAnchor
        '
        resources.ApplyResources(Me.btnAddAnchor, "btnAddAnchor")
        Me.btnAddAnchor.Name = "btnAddAnchor"
        Me.btnAddAnchor.UseVisualStyleBackColor = True
        '
        'btnShowAnchorZone
        '
        resources.ApplyResources(Me.btnShowAnchorZone, "btnShowAnchorZone")
        Me.btnShowAnchorZone.Name = "btnShowAnchorZone"
        Me.btnShowAnchorZone.UseVisualStyleBackColor = True
        '
        'OMRZonesWindow
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnShowAnchorZone)
        Me.Controls.Add(Me.btnAddAnchor)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnAddNumberZone)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnMoveDown)
        Me.Controls.Add(Me.btnMoveUp)
        Me.Controls.Add(Me.btnDeleteZone)
        Me.Controls.Add(Me.lstZones)
        Me.Controls.Add(Me.btnAddOmrZoneOval)
        Me.Controls.Add(Me.btnAddOmrZoneSquare)
        Me.Controls.Add(Me.LoadPdfButton)
        Me.Controls.Add(Me.Viewer)
        Me.Name = "OMRZonesWindow"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Viewer As GdPicture14.GdViewer
    Friend WithEvents LoadPdfButton As Button
    Friend WithEvents btnAddOmrZoneSquare As Button
    Friend WithEvents btnAddOmrZoneOval As Button
    Friend WithEvents lstZones As ListView
    Friend WithEvents colNumber As ColumnHeader
    Friend WithEvents colZoneName As ColumnHeader
    Friend WithEvents colQuadratisch As ColumnHeader
    Friend WithEvents colOval As ColumnHeader
    Friend WithEvents ColValueChecked As ColumnHeader
    Friend WithEvents ColValueUnchecked As ColumnHeader
    Friend WithEvents ColZoneDetails As ColumnHeader
    Friend WithEvents btnDeleteZone As Button
    Friend WithEvents btnMoveUp As Button
    Friend WithEvents btnMoveDown As Button
    Friend WithEvents ColRegionID As ColumnHeader
    Friend WithEvents btnOk As Button
    Friend WithEvents btnAddNumberZone As Button
    Friend WithEvents colNum As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnTest As Button
    Friend WithEvents btnAddAnchor As Button
    Friend WithEvents btnShowAnchorZone As Button
End Class
