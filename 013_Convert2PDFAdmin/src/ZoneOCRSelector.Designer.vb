<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ZoneOCRSelector
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZoneOCRSelector))
        Me.txbSelectedOCRZone = New System.Windows.Forms.TextBox()
        Me.btnTestResult = New System.Windows.Forms.Button()
        Me.btnSaveZone = New System.Windows.Forms.Button()
        Me.btnLoadPDF = New System.Windows.Forms.Button()
        Me.GdViewer1 = New GdPicture14.GdViewer()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.fbdStoreConfig = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblDPI = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txbPattern = New System.Windows.Forms.TextBox()
        Me.txbGroup = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.btnForward = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.lblPageNumber = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblPageCount = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txbCharWhitelist = New System.Windows.Forms.TextBox()
        Me.btnCapitalLetters = New System.Windows.Forms.Button()
        Me.btnSmallLetters = New System.Windows.Forms.Button()
        Me.btnAddDigits = New System.Windows.Forms.Button()
        Me.btnAddUmlauts = New System.Windows.Forms.Button()
        Me.chbDeleteBlanks = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacters = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnReplaceCharacters = New System.Windows.Forms.Button()
        Me.ddlOCRZoneLanguage = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chbIsBlank = New System.Windows.Forms.CheckBox()
        Me.txbBlankConfidence = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txbSelectedOCRZone
        '
        resources.ApplyResources(Me.txbSelectedOCRZone, "txbSelectedOCRZone")
        Me.txbSelectedOCRZone.Name = "txbSelectedOCRZone"
        '
        'btnTestResult
        '
        resources.ApplyResources(Me.btnTestResult, "btnTestResult")
        Me.btnTestResult.Name = "btnTestResult"
        Me.btnTestResult.UseVisualStyleBackColor = True
        '
        'btnSaveZone
        '
        resources.ApplyResources(Me.btnSaveZone, "btnSaveZone")
        Me.btnSaveZone.Name = "btnSaveZone"
        Me.btnSaveZone.UseVisualStyleBackColor = True
        '
        'btnLoadPDF
        '
        resources.ApplyResources(Me.btnLoadPDF, "btnLoadPDF")
        Me.btnLoadPDF.Name = "btnLoadPDF"
        Me.btnLoadPDF.UseVisualStyleBackColor = True
        '
        'GdViewer1
        '
        Me.GdViewer1.AllowDropFile = False
        resources.ApplyResources(Me.GdViewer1, "GdViewer1")
        Me.GdViewer1.AnimateGIF = False
        Me.GdViewer1.AnnotationDropShadow = False
        Me.GdViewer1.AnnotationEnableMultiSelect = True
        Me.GdViewer1.AnnotationResizeRotateHandlesColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.GdViewer1.AnnotationResizeRotateHandlesScale = 1.0!
        Me.GdViewer1.AnnotationSelectionLineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GdViewer1.BackColor = System.Drawing.Color.Black
        Me.GdViewer1.BackgroundImage = CType(Nothing, System.Drawing.Bitmap)
        Me.GdViewer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.GdViewer1.ClipAnnotsToPageBounds = True
        Me.GdViewer1.ClipRegionsToPageBounds = True
        Me.GdViewer1.ContinuousViewMode = True
        Me.GdViewer1.Cursor = System.Windows.Forms.Cursors.Default
        Me.GdViewer1.DisplayQuality = GdPicture14.DisplayQuality.DisplayQualityAutomatic
        Me.GdViewer1.DisplayQualityAuto = False
        Me.GdViewer1.DocumentAlignment = GdPicture14.ViewerDocumentAlignment.DocumentAlignmentMiddleCenter
        Me.GdViewer1.DocumentPosition = GdPicture14.ViewerDocumentPosition.DocumentPositionMiddleCenter
        Me.GdViewer1.DrawPageBorders = True
        Me.GdViewer1.EnableDeferredPainting = True
        Me.GdViewer1.EnabledProgressBar = True
        Me.GdViewer1.EnableFuzzySearch = False
        Me.GdViewer1.EnableICM = False
        Me.GdViewer1.EnableMenu = True
        Me.GdViewer1.EnableMouseWheel = True
        Me.GdViewer1.EnableTextSelection = True
        Me.GdViewer1.ForceScrollBars = False
        Me.GdViewer1.ForceTemporaryMode = False
        Me.GdViewer1.ForeColor = System.Drawing.Color.Black
        Me.GdViewer1.Gamma = 1.0!
        Me.GdViewer1.HQAnnotationRendering = True
        Me.GdViewer1.IgnoreDocumentResolution = False
        Me.GdViewer1.KeepDocumentPosition = False
        Me.GdViewer1.LockViewer = False
        Me.GdViewer1.MagnifierHeight = 90
        Me.GdViewer1.MagnifierWidth = 160
        Me.GdViewer1.MagnifierZoomX = 2.0!
        Me.GdViewer1.MagnifierZoomY = 2.0!
        Me.GdViewer1.MouseButtonForMouseMode = GdPicture14.MouseButton.MouseButtonLeft
        Me.GdViewer1.MouseMode = GdPicture14.ViewerMouseMode.MouseModeAreaZooming
        Me.GdViewer1.MouseWheelMode = GdPicture14.ViewerMouseWheelMode.MouseWheelModeZoom
        Me.GdViewer1.Name = "GdViewer1"
        Me.GdViewer1.PageBordersColor = System.Drawing.Color.Black
        Me.GdViewer1.PageBordersPenSize = 1
        Me.GdViewer1.PageDisplayMode = GdPicture14.PageDisplayMode.MultiplePagesView
        Me.GdViewer1.PdfDisplayFormField = True
        Me.GdViewer1.PdfEnableFileLinks = True
        Me.GdViewer1.PdfEnableLinks = True
        Me.GdViewer1.PdfIncreaseTextContrast = False
        Me.GdViewer1.PdfShowDialogForPassword = True
        Me.GdViewer1.PdfShowOpenFileDialogForDecryption = True
        Me.GdViewer1.PdfVerifyDigitalCertificates = False
        Me.GdViewer1.PreserveViewRotation = True
        Me.GdViewer1.RectBorderColor = System.Drawing.Color.Black
        Me.GdViewer1.RectBorderSize = 1
        Me.GdViewer1.RectIsEditable = True
        Me.GdViewer1.RegionsAreEditable = True
        Me.GdViewer1.RenderGdPictureAnnots = True
        Me.GdViewer1.ScrollBars = True
        Me.GdViewer1.ScrollLargeChange = CType(50, Short)
        Me.GdViewer1.ScrollSmallChange = CType(1, Short)
        Me.GdViewer1.SilentMode = True
        Me.GdViewer1.ViewRotation = System.Drawing.RotateFlipType.RotateNoneFlipNone
        Me.GdViewer1.Zoom = 1.0R
        Me.GdViewer1.ZoomCenterAtMousePosition = False
        Me.GdViewer1.ZoomMode = GdPicture14.ViewerZoomMode.ZoomMode100
        Me.GdViewer1.ZoomStep = 25
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lblDPI
        '
        resources.ApplyResources(Me.lblDPI, "lblDPI")
        Me.lblDPI.Name = "lblDPI"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'txbPattern
        '
        resources.ApplyResources(Me.txbPattern, "txbPattern")
        Me.txbPattern.Name = "txbPattern"
        '
        'txbGroup
        '
        resources.ApplyResources(Me.txbGroup, "txbGroup")
        Me.txbGroup.Name = "txbGroup"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'lblFilename
        '
        resources.ApplyResources(Me.lblFilename, "lblFilename")
        Me.lblFilename.Name = "lblFilename"
        '
        'btnForward
        '
        resources.ApplyResources(Me.btnForward, "btnForward")
        Me.btnForward.Name = "btnForward"
        Me.btnForward.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        resources.ApplyResources(Me.btnBack, "btnBack")
        Me.btnBack.Name = "btnBack"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'lblPageNumber
        '
        resources.ApplyResources(Me.lblPageNumber, "lblPageNumber")
        Me.lblPageNumber.Name = "lblPageNumber"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'lblPageCount
        '
        resources.ApplyResources(Me.lblPageCount, "lblPageCount")
        Me.lblPageCount.Name = "lblPageCount"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txbCharWhitelist
        '
        resources.ApplyResources(Me.txbCharWhitelist, "txbCharWhitelist")
        Me.txbCharWhitelist.Name = "txbCharWhitelist"
        '
        'btnCapitalLetters
        '
        resources.ApplyResources(Me.btnCapitalLetters, "btnCapitalLetters")
        Me.btnCapitalLetters.Name = "btnCapitalLetters"
        Me.btnCapitalLetters.UseVisualStyleBackColor = True
        '
        'btnSmallLetters
        '
        resources.ApplyResources(Me.btnSmallLetters, "btnSmallLetters")
        Me.btnSmallLetters.Name = "btnSmallLetters"
        Me.btnSmallLetters.UseVisualStyleBackColor = True
        '
        'btnAddDigits
        '
        resources.ApplyResources(Me.btnAddDigits, "btnAddDigits")
        Me.btnAddDigits.Name = "btnAddDigits"
        Me.btnAddDigits.UseVisualStyleBackColor = True
        '
        'btnAddUmlauts
        '
        resources.ApplyResources(Me.btnAddUmlauts, "btnAddUmlauts")
        Me.btnAddUmlauts.Name = "btnAddUmlauts"
        Me.btnAddUmlauts.UseVisualStyleBackColor = True
        '
        'chbDeleteBlanks
        '
        resources.ApplyResources(Me.chbDeleteBlanks, "chbDeleteBlanks")
        Me.chbDeleteBlanks.Name = "chbDeleteBlanks"
        Me.chbDeleteBlanks.UseVisualStyleBackColor = True
        '
        'txbReplaceCharacters
        '
        resources.ApplyResources(Me.txbReplaceCharacters, "txbReplaceCharacters")
        Me.txbReplaceCharacters.Name = "txbReplaceCharacters"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'btnReplaceCharacters
        '
        resources.ApplyResources(Me.btnReplaceCharacters, "btnReplaceCharacters")
        Me.btnReplaceCharacters.Name = "btnReplaceCharacters"
        Me.btnReplaceCharacters.UseVisualStyleBackColor = True
        '
        'ddlOCRZoneLanguage
        '
        resources.ApplyResources(Me.ddlOCRZoneLanguage, "ddlOCRZoneLanguage")
        Me.ddlOCRZoneLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlOCRZoneLanguage.FormattingEnabled = True
        Me.ddlOCRZoneLanguage.Items.AddRange(New Object() {resources.GetString("ddlOCRZoneLanguage.Items"), resources.GetString("ddlOCRZoneLanguage.Items1"), resources.GetString("ddlOCRZoneLanguage.Items2"), resources.GetString("ddlOCRZoneLanguage.Items3"), resources.GetString("ddlOCRZoneLanguage.Items4"), resources.GetString("ddlOCRZoneLanguage.Items5"), resources.GetString("ddlOCRZoneLanguage.Items6"), resources.GetString("ddlOCRZoneLanguage.Items7"), resources.GetString("ddlOCRZoneLanguage.Items8"), resources.GetString("ddlOCRZoneLanguage.Items9"), resources.GetString("ddlOCRZoneLanguage.Items10"), resources.GetString("ddlOCRZoneLanguage.Items11"), resources.GetString("ddlOCRZoneLanguage.Items12"), resources.GetString("ddlOCRZoneLanguage.Items13"), resources.GetString("ddlOCRZoneLanguage.Items14"), resources.GetString("ddlOCRZoneLanguage.Items15"), resources.GetString("ddlOCRZoneLanguage.Items16"), resources.GetString("ddlOCRZoneLanguage.Items17"), resources.GetString("ddlOCRZoneLanguage.Items18"), resources.GetString("ddlOCRZoneLanguage.Items19"), resources.GetString("ddlOCRZoneLanguage.Items20"), resources.GetString("ddlOCRZoneLanguage.Items21"), resources.GetString("ddlOCRZoneLanguage.Items22"), resources.GetString("ddlOCRZoneLanguage.Items23"), resources.GetString("ddlOCRZoneLanguage.Items24"), resources.GetString("ddlOCRZoneLanguage.Items25"), resources.GetString("ddlOCRZoneLanguage.Items26"), resources.GetString("ddlOCRZoneLanguage.Items27"), resources.GetString("ddlOCRZoneLanguage.Items28"), resources.GetString("ddlOCRZoneLanguage.Items29"), resources.GetString("ddlOCRZoneLanguage.Items30"), resources.GetString("ddlOCRZoneLanguage.Items31"), resources.GetString("ddlOCRZoneLanguage.Items32"), resources.GetString("ddlOCRZoneLanguage.Items33"), resources.GetString("ddlOCRZoneLanguage.Items34"), resources.GetString("ddlOCRZoneLanguage.Items35"), resources.GetString("ddlOCRZoneLanguage.Items36"), resources.GetString("ddlOCRZoneLanguage.Items37"), resources.GetString("ddlOCRZoneLanguage.Items38"), resources.GetString("ddlOCRZoneLanguage.Items39"), resources.GetString("ddlOCRZoneLanguage.Items40"), resources.GetString("ddlOCRZoneLanguage.Items41"), resources.GetString("ddlOCRZoneLanguage.Items42"), resources.GetString("ddlOCRZoneLanguage.Items43"), resources.GetString("ddlOCRZoneLanguage.Items44"), resources.GetString("ddlOCRZoneLanguage.Items45"), resources.GetString("ddlOCRZoneLanguage.Items46"), resources.GetString("ddlOCRZoneLanguage.Items47"), resources.GetString("ddlOCRZoneLanguage.Items48"), resources.GetString("ddlOCRZoneLanguage.Items49"), resources.GetString("ddlOCRZoneLanguage.Items50"), resources.GetString("ddlOCRZoneLanguage.Items51"), resources.GetString("ddlOCRZoneLanguage.Items52"), resources.GetString("ddlOCRZoneLanguage.Items53"), resources.GetString("ddlOCRZoneLanguage.Items54"), resources.GetString("ddlOCRZoneLanguage.Items55"), resources.GetString("ddlOCRZoneLanguage.Items56"), resources.GetString("ddlOCRZoneLanguage.Items57"), resources.GetString("ddlOCRZoneLanguage.Items58"), resources.GetString("ddlOCRZoneLanguage.Items59"), resources.GetString("ddlOCRZoneLanguage.Items60"), resources.GetString("ddlOCRZoneLanguage.Items61"), resources.GetString("ddlOCRZoneLanguage.Items62"), resources.GetString("ddlOCRZoneLanguage.Items63"), resources.GetString("ddlOCRZoneLanguage.Items64"), resources.GetString("ddlOCRZoneLanguage.Items65"), resources.GetString("ddlOCRZoneLanguage.Items66"), resources.GetString("ddlOCRZoneLanguage.Items67"), resources.GetString("ddlOCRZoneLanguage.Items68"), resources.GetString("ddlOCRZoneLanguage.Items69"), resources.GetString("ddlOCRZoneLanguage.Items70"), resources.GetString("ddlOCRZoneLanguage.Items71"), resources.GetString("ddlOCRZoneLanguage.Items72"), resources.GetString("ddlOCRZoneLanguage.Items73"), resources.GetString("ddlOCRZoneLanguage.Items74"), resources.GetString("ddlOCRZoneLanguage.Items75"), resources.GetString("ddlOCRZoneLanguage.Items76"), resources.GetString("ddlOCRZoneLanguage.Items77"), resources.GetString("ddlOCRZoneLanguage.Items78"), resources.GetString("ddlOCRZoneLanguage.Items79"), resources.GetString("ddlOCRZoneLanguage.Items80"), resources.GetString("ddlOCRZoneLanguage.Items81"), resources.GetString("ddlOCRZoneLanguage.Items82"), resources.GetString("ddlOCRZoneLanguage.Items83"), resources.GetString("ddlOCRZoneLanguage.Items84"), resources.GetString("ddlOCRZoneLanguage.Items85"), resources.GetString("ddlOCRZoneLanguage.Items86"), resources.GetString("ddlOCRZoneLanguage.Items87"), resources.GetString("ddlOCRZoneLanguage.Items88"), resources.GetString("ddlOCRZoneLanguage.Items89"), resources.GetString("ddlOCRZoneLanguage.Items90"), resources.GetString("ddlOCRZoneLanguage.Items91"), resources.GetString("ddlOCRZoneLanguage.Items92"), resources.GetString("ddlOCRZoneLanguage.Items93"), resources.GetString("ddlOCRZoneLanguage.Items94"), resources.GetString("ddlOCRZoneLanguage.Items95"), resources.GetString("ddlOCRZoneLanguage.Items96"), resources.GetString("ddlOCRZoneLanguage.Items97"), resources.GetString("ddlOCRZoneLanguage.Items98"), resources.GetString("ddlOCRZoneLanguage.Items99"), resources.GetString("ddlOCRZoneLanguage.Items100"), resources.GetString("ddlOCRZoneLanguage.Items101"), resources.GetString("ddlOCRZoneLanguage.Items102"), resources.GetString("ddlOCRZoneLanguage.Items103"), resources.GetString("ddlOCRZoneLanguage.Items104"), resources.GetString("ddlOCRZoneLanguage.Items105"), resources.GetString("ddlOCRZoneLanguage.Items106"), resources.GetString("ddlOCRZoneLanguage.Items107"), resources.GetString("ddlOCRZoneLanguage.Items108"), resources.GetString("ddlOCRZoneLanguage.Items109"), resources.GetString("ddlOCRZoneLanguage.Items110"), resources.GetString("ddlOCRZoneLanguage.Items111"), resources.GetString("ddlOCRZoneLanguage.Items112"), resources.GetString("ddlOCRZoneLanguage.Items113"), resources.GetString("ddlOCRZoneLanguage.Items114"), resources.GetString("ddlOCRZoneLanguage.Items115"), resources.GetString("ddlOCRZoneLanguage.Items116")})
        Me.ddlOCRZoneLanguage.Name = "ddlOCRZoneLanguage"
        Me.ddlOCRZoneLanguage.Sorted = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'chbIsBlank
        '
        resources.ApplyResources(Me.chbIsBlank, "chbIsBlank")
        Me.chbIsBlank.Name = "chbIsBlank"
        Me.chbIsBlank.UseVisualStyleBackColor = True
        '
        'txbBlankConfidence
        '
        resources.ApplyResources(Me.txbBlankConfidence, "txbBlankConfidence")
        Me.txbBlankConfidence.Name = "txbBlankConfidence"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'ZoneOCRSelector
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txbBlankConfidence)
        Me.Controls.Add(Me.chbIsBlank)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ddlOCRZoneLanguage)
        Me.Controls.Add(Me.btnReplaceCharacters)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txbReplaceCharacters)
        Me.Controls.Add(Me.chbDeleteBlanks)
        Me.Controls.Add(Me.btnAddUmlauts)
        Me.Controls.Add(Me.btnAddDigits)
        Me.Controls.Add(Me.btnSmallLetters)
        Me.Controls.Add(Me.btnCapitalLetters)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txbCharWhitelist)
        Me.Controls.Add(Me.lblPageCount)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblPageNumber)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.lblFilename)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txbGroup)
        Me.Controls.Add(Me.txbPattern)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblDPI)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GdViewer1)
        Me.Controls.Add(Me.btnTestResult)
        Me.Controls.Add(Me.btnSaveZone)
        Me.Controls.Add(Me.btnLoadPDF)
        Me.Controls.Add(Me.txbSelectedOCRZone)
        Me.Name = "ZoneOCRSelector"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txbSelectedOCRZone As System.Windows.Forms.TextBox
    Friend WithEvents btnTestResult As System.Windows.Forms.Button
    Friend WithEvents btnSaveZone As System.Windows.Forms.Button
    Friend WithEvents btnLoadPDF As System.Windows.Forms.Button
    Friend WithEvents GdViewer1 As GdPicture14.GdViewer
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents fbdStoreConfig As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblDPI As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txbPattern As System.Windows.Forms.TextBox
    Friend WithEvents txbGroup As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblFilename As System.Windows.Forms.Label
    Friend WithEvents btnForward As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents lblPageNumber As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblPageCount As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txbCharWhitelist As System.Windows.Forms.TextBox
    Friend WithEvents btnCapitalLetters As System.Windows.Forms.Button
    Friend WithEvents btnSmallLetters As System.Windows.Forms.Button
    Friend WithEvents btnAddDigits As System.Windows.Forms.Button
    Friend WithEvents btnAddUmlauts As System.Windows.Forms.Button
    Friend WithEvents chbDeleteBlanks As System.Windows.Forms.CheckBox
    Friend WithEvents txbReplaceCharacters As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnReplaceCharacters As System.Windows.Forms.Button
    Friend WithEvents ddlOCRZoneLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chbIsBlank As System.Windows.Forms.CheckBox
    Friend WithEvents txbBlankConfidence As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
End Class
