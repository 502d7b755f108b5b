<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.RemoveLinesFirstMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FillHolesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FillHolesHorizontalMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FillHolesVerticalMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RemoveLinesSecondMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HideBarcodeOutlinesCheckBox = New System.Windows.Forms.CheckBox
        Me.Scale300MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProcessMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.DespeckleMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.DespeckleMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DespeckleMoreMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MedianMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SmoothMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeskewMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DilateMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ErodeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RemoveIsolatedDotsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScaleMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.Scale50MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Scale75MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Scale150MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Scale200MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ThresholdSettingsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Rotate90MenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScanBarcodesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckBlankMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrivateTagMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckPrivateTagMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeletePrivateTagMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Command2 = New System.Windows.Forms.Button
        Me.Command3 = New System.Windows.Forms.Button
        Me.ImageInfoLabel = New System.Windows.Forms.Label
        Me.OneDBarcodesCheckBox = New System.Windows.Forms.CheckBox
        Me.DataMatrixCheckBox = New System.Windows.Forms.CheckBox
        Me.QRCheckBox = New System.Windows.Forms.CheckBox
        Me.DpiTextBox = New System.Windows.Forms.TextBox
        Me.DpiLabel = New System.Windows.Forms.Label
        Me.ReadTypesLabel = New System.Windows.Forms.Label
        Me.OneDOptionsPanel = New System.Windows.Forms.Panel
        Me.RetryInvertedCheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType1048576CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType524288CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType262144CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType131072CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType65536CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType32768CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType16384CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType4096CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType256CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType128CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType64CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType32CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType16CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType8CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType4CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType2CheckBox = New System.Windows.Forms.CheckBox
        Me.Barcode1DType1CheckBox = New System.Windows.Forms.CheckBox
        Me.ScanCountLabel = New System.Windows.Forms.Label
        Me.MaxBarcodesUpDown = New System.Windows.Forms.NumericUpDown
        Me.ExhaustiveScanCheckBox = New System.Windows.Forms.CheckBox
        Me.NextPageButton = New System.Windows.Forms.Button
        Me.PreviousPageButton = New System.Windows.Forms.Button
        Me.OneDHeaderLabel = New System.Windows.Forms.Label
        Me.TypesHeaderLabel = New System.Windows.Forms.Label
        Me.OneDTitleLabel = New System.Windows.Forms.Label
        Me.PageInfoLabel = New System.Windows.Forms.Label
        Me.Viewer = New GdPicture14.GdViewer
        Me.Pdf417CheckBox = New System.Windows.Forms.CheckBox
        Me.MicroQRCheckBox = New System.Windows.Forms.CheckBox
        Me.ViewerLayout = New System.Windows.Forms.TableLayoutPanel
        Me.ToolbarLayout = New System.Windows.Forms.TableLayoutPanel
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox
        Me.PatchCodeCheckBox = New System.Windows.Forms.CheckBox
        Me.OptionsLayout = New System.Windows.Forms.TableLayoutPanel
        Me.MainLayout = New System.Windows.Forms.TableLayoutPanel
        Me.MainMenu.SuspendLayout()
        Me.OneDOptionsPanel.SuspendLayout()
        CType(Me.MaxBarcodesUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ViewerLayout.SuspendLayout()
        Me.ToolbarLayout.SuspendLayout()
        Me.OptionsGroupBox.SuspendLayout()
        Me.OptionsLayout.SuspendLayout()
        Me.MainLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'RemoveLinesFirstMenuItem
        '
        Me.RemoveLinesFirstMenuItem.Name = "RemoveLinesFirstMenuItem"
        Me.RemoveLinesFirstMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.RemoveLinesFirstMenuItem.Text = "Remove horizontal lines"
        '
        'FillHolesMenuItem
        '
        Me.FillHolesMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FillHolesHorizontalMenuItem, Me.FillHolesVerticalMenuItem})
        Me.FillHolesMenuItem.Name = "FillHolesMenuItem"
        Me.FillHolesMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.FillHolesMenuItem.Text = "Fill holes"
        '
        'FillHolesHorizontalMenuItem
        '
        Me.FillHolesHorizontalMenuItem.Name = "FillHolesHorizontalMenuItem"
        Me.FillHolesHorizontalMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.FillHolesHorizontalMenuItem.Text = "Horizontal"
        '
        'FillHolesVerticalMenuItem
        '
        Me.FillHolesVerticalMenuItem.Name = "FillHolesVerticalMenuItem"
        Me.FillHolesVerticalMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.FillHolesVerticalMenuItem.Text = "Vertical"
        '
        'RemoveLinesSecondMenuItem
        '
        Me.RemoveLinesSecondMenuItem.Name = "RemoveLinesSecondMenuItem"
        Me.RemoveLinesSecondMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.RemoveLinesSecondMenuItem.Text = "Remove vertical lines"
        '
        'HideBarcodeOutlinesCheckBox
        '
        Me.HideBarcodeOutlinesCheckBox.AutoSize = True
        Me.HideBarcodeOutlinesCheckBox.Location = New System.Drawing.Point(170, 45)
        Me.HideBarcodeOutlinesCheckBox.Name = "HideBarcodeOutlinesCheckBox"
        Me.HideBarcodeOutlinesCheckBox.Size = New System.Drawing.Size(191, 17)
        Me.HideBarcodeOutlinesCheckBox.TabIndex = 20
        Me.HideBarcodeOutlinesCheckBox.Text = "Display only (no mask on barcodes)"
        Me.HideBarcodeOutlinesCheckBox.UseVisualStyleBackColor = True
        '
        'Scale300MenuItem
        '
        Me.Scale300MenuItem.Name = "Scale300MenuItem"
        Me.Scale300MenuItem.Size = New System.Drawing.Size(105, 22)
        Me.Scale300MenuItem.Text = "300 dpi"
        '
        'MainMenu
        '
        Me.MainMenu.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.ProcessMenu, Me.ScanBarcodesMenuItem, Me.CheckBlankMenuItem, Me.PrivateTagMenu})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Padding = New System.Windows.Forms.Padding(4, 1, 0, 1)
        Me.MainMenu.Size = New System.Drawing.Size(1032, 24)
        Me.MainMenu.TabIndex = 18
        Me.MainMenu.Text = "MainMenu"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenMenuItem, Me.CloseMenuItem, Me.ExitMenuItem})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Size = New System.Drawing.Size(37, 22)
        Me.FileMenu.Text = "File"
        '
        'OpenMenuItem
        '
        Me.OpenMenuItem.Name = "OpenMenuItem"
        Me.OpenMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.OpenMenuItem.Text = "Open"
        '
        'CloseMenuItem
        '
        Me.CloseMenuItem.Name = "CloseMenuItem"
        Me.CloseMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.CloseMenuItem.Text = "Close"
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.Name = "ExitMenuItem"
        Me.ExitMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.ExitMenuItem.Text = "Exit"
        '
        'ProcessMenu
        '
        Me.ProcessMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DespeckleMenu, Me.MedianMenuItem, Me.SmoothMenuItem, Me.DeskewMenuItem, Me.DilateMenuItem, Me.ErodeMenuItem, Me.RemoveIsolatedDotsMenuItem, Me.FillHolesMenuItem, Me.RemoveLinesSecondMenuItem, Me.RemoveLinesFirstMenuItem, Me.ScaleMenu, Me.ThresholdSettingsMenuItem, Me.Rotate90MenuItem})
        Me.ProcessMenu.Name = "ProcessMenu"
        Me.ProcessMenu.Size = New System.Drawing.Size(128, 22)
        Me.ProcessMenu.Text = "Process"
        '
        'DespeckleMenu
        '
        Me.DespeckleMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DespeckleMenuItem, Me.DespeckleMoreMenuItem})
        Me.DespeckleMenu.Name = "DespeckleMenu"
        Me.DespeckleMenu.Size = New System.Drawing.Size(200, 22)
        Me.DespeckleMenu.Text = "Remove dust"
        '
        'DespeckleMenuItem
        '
        Me.DespeckleMenuItem.Name = "DespeckleMenuItem"
        Me.DespeckleMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DespeckleMenuItem.Text = "Less"
        '
        'DespeckleMoreMenuItem
        '
        Me.DespeckleMoreMenuItem.Name = "DespeckleMoreMenuItem"
        Me.DespeckleMoreMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DespeckleMoreMenuItem.Text = "More"
        '
        'MedianMenuItem
        '
        Me.MedianMenuItem.Name = "MedianMenuItem"
        Me.MedianMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.MedianMenuItem.Text = "Median (1)"
        '
        'SmoothMenuItem
        '
        Me.SmoothMenuItem.Name = "SmoothMenuItem"
        Me.SmoothMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.SmoothMenuItem.Text = "Smooth"
        '
        'DeskewMenuItem
        '
        Me.DeskewMenuItem.Name = "DeskewMenuItem"
        Me.DeskewMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.DeskewMenuItem.Text = "Deskew"
        '
        'DilateMenuItem
        '
        Me.DilateMenuItem.Name = "DilateMenuItem"
        Me.DilateMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.DilateMenuItem.Text = "Dilate"
        '
        'ErodeMenuItem
        '
        Me.ErodeMenuItem.Name = "ErodeMenuItem"
        Me.ErodeMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.ErodeMenuItem.Text = "Erode"
        '
        'RemoveIsolatedDotsMenuItem
        '
        Me.RemoveIsolatedDotsMenuItem.Name = "RemoveIsolatedDotsMenuItem"
        Me.RemoveIsolatedDotsMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.RemoveIsolatedDotsMenuItem.Text = "Remove isolated dots"
        '
        'ScaleMenu
        '
        Me.ScaleMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Scale50MenuItem, Me.Scale75MenuItem, Me.Scale150MenuItem, Me.Scale200MenuItem, Me.Scale300MenuItem})
        Me.ScaleMenu.Name = "ScaleMenu"
        Me.ScaleMenu.Size = New System.Drawing.Size(200, 22)
        Me.ScaleMenu.Text = "Scale"
        '
        'Scale50MenuItem
        '
        Me.Scale50MenuItem.Name = "Scale50MenuItem"
        Me.Scale50MenuItem.Size = New System.Drawing.Size(105, 22)
        Me.Scale50MenuItem.Text = "50 dpi"
        '
        'Scale75MenuItem
        '
        Me.Scale75MenuItem.Name = "Scale75MenuItem"
        Me.Scale75MenuItem.Size = New System.Drawing.Size(105, 22)
        Me.Scale75MenuItem.Text = "75 dpi"
        '
        'Scale150MenuItem
        '
        Me.Scale150MenuItem.Name = "Scale150MenuItem"
        Me.Scale150MenuItem.Size = New System.Drawing.Size(105, 22)
        Me.Scale150MenuItem.Text = "150 dpi"
        '
        'Scale200MenuItem
        '
        Me.Scale200MenuItem.Name = "Scale200MenuItem"
        Me.Scale200MenuItem.Size = New System.Drawing.Size(105, 22)
        Me.Scale200MenuItem.Text = "200 dpi"
        '
        'ThresholdSettingsMenuItem
        '
        Me.ThresholdSettingsMenuItem.Name = "ThresholdSettingsMenuItem"
        Me.ThresholdSettingsMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.ThresholdSettingsMenuItem.Text = "Threshold"
        '
        'Rotate90MenuItem
        '
        Me.Rotate90MenuItem.Name = "Rotate90MenuItem"
        Me.Rotate90MenuItem.Size = New System.Drawing.Size(200, 22)
        Me.Rotate90MenuItem.Text = "Rotate 90° CW"
        '
        'ScanBarcodesMenuItem
        '
        Me.ScanBarcodesMenuItem.Name = "ScanBarcodesMenuItem"
        Me.ScanBarcodesMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.ScanBarcodesMenuItem.Text = "Scan barcodes"
        '
        'CheckBlankMenuItem
        '
        Me.CheckBlankMenuItem.Name = "CheckBlankMenuItem"
        Me.CheckBlankMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.CheckBlankMenuItem.Text = "Blank?"
        '
        'PrivateTagMenu
        '
        Me.PrivateTagMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckPrivateTagMenuItem, Me.DeletePrivateTagMenuItem})
        Me.PrivateTagMenu.Name = "PrivateTagMenu"
        Me.PrivateTagMenu.Size = New System.Drawing.Size(108, 22)
        Me.PrivateTagMenu.Text = "PDF"
        '
        'CheckPrivateTagMenuItem
        '
        Me.CheckPrivateTagMenuItem.Name = "CheckPrivateTagMenuItem"
        Me.CheckPrivateTagMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.CheckPrivateTagMenuItem.Text = "Check searchable"
        '
        'DeletePrivateTagMenuItem
        '
        Me.DeletePrivateTagMenuItem.Name = "DeletePrivateTagMenuItem"
        Me.DeletePrivateTagMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.DeletePrivateTagMenuItem.Text = "Re-create the searchable PDF"
        Me.DeletePrivateTagMenuItem.Visible = False
        '
        'TitleLabel
        '
        Me.TitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TitleLabel.Location = New System.Drawing.Point(356, 10)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(301, 13)
        Me.TitleLabel.TabIndex = 17
        Me.TitleLabel.Text = "Detected barcodes and patchcodes are hilighted on the image."
        '
        'Command2
        '
        Me.Command2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Command2.BackColor = System.Drawing.SystemColors.Control
        Me.Command2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command2.Location = New System.Drawing.Point(977, 5)
        Me.Command2.Name = "Command2"
        Me.Command2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command2.Size = New System.Drawing.Size(33, 24)
        Me.Command2.TabIndex = 15
        Me.Command2.Text = "+"
        Me.Command2.UseVisualStyleBackColor = False
        '
        'Command3
        '
        Me.Command3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Command3.BackColor = System.Drawing.SystemColors.Control
        Me.Command3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Command3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Command3.Location = New System.Drawing.Point(929, 5)
        Me.Command3.Name = "Command3"
        Me.Command3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Command3.Size = New System.Drawing.Size(33, 24)
        Me.Command3.TabIndex = 16
        Me.Command3.Text = "-"
        Me.Command3.UseVisualStyleBackColor = False
        '
        'ImageInfoLabel
        '
        Me.ImageInfoLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ImageInfoLabel.AutoSize = True
        Me.ImageInfoLabel.Location = New System.Drawing.Point(3, 10)
        Me.ImageInfoLabel.Name = "ImageInfoLabel"
        Me.ImageInfoLabel.Size = New System.Drawing.Size(65, 13)
        Me.ImageInfoLabel.TabIndex = 21
        Me.ImageInfoLabel.Text = "Bit depth = "
        '
        'OneDBarcodesCheckBox
        '
        Me.OneDBarcodesCheckBox.AutoSize = True
        Me.OneDBarcodesCheckBox.Location = New System.Drawing.Point(411, 47)
        Me.OneDBarcodesCheckBox.Name = "OneDBarcodesCheckBox"
        Me.OneDBarcodesCheckBox.Size = New System.Drawing.Size(118, 17)
        Me.OneDBarcodesCheckBox.TabIndex = 22
        Me.OneDBarcodesCheckBox.Text = "Detect 1D barcodes"
        Me.OneDBarcodesCheckBox.UseVisualStyleBackColor = True
        '
        'DataMatrixCheckBox
        '
        Me.DataMatrixCheckBox.AutoSize = True
        Me.DataMatrixCheckBox.Location = New System.Drawing.Point(585, 47)
        Me.DataMatrixCheckBox.Name = "DataMatrixCheckBox"
        Me.DataMatrixCheckBox.Size = New System.Drawing.Size(128, 17)
        Me.DataMatrixCheckBox.TabIndex = 23
        Me.DataMatrixCheckBox.Text = "Detect datamatrixes"
        Me.DataMatrixCheckBox.UseVisualStyleBackColor = True
        '
        'QRCheckBox
        '
        Me.QRCheckBox.AutoSize = True
        Me.QRCheckBox.Location = New System.Drawing.Point(411, 70)
        Me.QRCheckBox.Name = "QRCheckBox"
        Me.QRCheckBox.Size = New System.Drawing.Size(122, 17)
        Me.QRCheckBox.TabIndex = 24
        Me.QRCheckBox.Text = "Detect QR codes"
        Me.QRCheckBox.UseVisualStyleBackColor = True
        '
        'DpiTextBox
        '
        Me.DpiTextBox.Location = New System.Drawing.Point(818, 46)
        Me.DpiTextBox.Name = "DpiTextBox"
        Me.DpiTextBox.Size = New System.Drawing.Size(41, 20)
        Me.DpiTextBox.TabIndex = 25
        Me.DpiTextBox.Text = "200"
        '
        'DpiLabel
        '
        Me.DpiLabel.AutoSize = True
        Me.DpiLabel.Location = New System.Drawing.Point(777, 46)
        Me.DpiLabel.Name = "DpiLabel"
        Me.DpiLabel.Size = New System.Drawing.Size(28, 13)
        Me.DpiLabel.TabIndex = 26
        Me.DpiLabel.Text = "dpi :"
        '
        'ReadTypesLabel
        '
        Me.ReadTypesLabel.AutoSize = True
        Me.ReadTypesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReadTypesLabel.Location = New System.Drawing.Point(759, 26)
        Me.ReadTypesLabel.Name = "ReadTypesLabel"
        Me.ReadTypesLabel.Size = New System.Drawing.Size(111, 13)
        Me.ReadTypesLabel.TabIndex = 29
        Me.ReadTypesLabel.Text = "Geometric rendering"
        '
        'OneDOptionsPanel
        '
        Me.OneDOptionsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.OneDOptionsPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.OneDOptionsPanel.Controls.Add(Me.RetryInvertedCheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType1048576CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType524288CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType262144CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType131072CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType65536CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType32768CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType16384CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType4096CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType256CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType128CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType64CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType32CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType16CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType8CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType4CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType2CheckBox)
        Me.OneDOptionsPanel.Controls.Add(Me.Barcode1DType1CheckBox)
        Me.OneDOptionsPanel.Location = New System.Drawing.Point(3, 19)
        Me.OneDOptionsPanel.Name = "OneDOptionsPanel"
        Me.OneDOptionsPanel.Size = New System.Drawing.Size(1020, 104)
        Me.OneDOptionsPanel.TabIndex = 30
        '
        'RetryInvertedCheckBox
        '
        Me.RetryInvertedCheckBox.AutoSize = True
        Me.RetryInvertedCheckBox.Location = New System.Drawing.Point(332, 80)
        Me.RetryInvertedCheckBox.Name = "RetryInvertedCheckBox"
        Me.RetryInvertedCheckBox.Size = New System.Drawing.Size(171, 17)
        Me.RetryInvertedCheckBox.TabIndex = 18
        Me.RetryInvertedCheckBox.Text = "Re-try with inverted threshold"
        Me.RetryInvertedCheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType1048576CheckBox
        '
        Me.Barcode1DType1048576CheckBox.AutoSize = True
        Me.Barcode1DType1048576CheckBox.Location = New System.Drawing.Point(117, 76)
        Me.Barcode1DType1048576CheckBox.Name = "Barcode1DType1048576CheckBox"
        Me.Barcode1DType1048576CheckBox.Size = New System.Drawing.Size(51, 17)
        Me.Barcode1DType1048576CheckBox.TabIndex = 17
        Me.Barcode1DType1048576CheckBox.Text = "ADD2"
        Me.Barcode1DType1048576CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType524288CheckBox
        '
        Me.Barcode1DType524288CheckBox.AutoSize = True
        Me.Barcode1DType524288CheckBox.Location = New System.Drawing.Point(17, 76)
        Me.Barcode1DType524288CheckBox.Name = "Barcode1DType524288CheckBox"
        Me.Barcode1DType524288CheckBox.Size = New System.Drawing.Size(51, 17)
        Me.Barcode1DType524288CheckBox.TabIndex = 16
        Me.Barcode1DType524288CheckBox.Text = "ADD5"
        Me.Barcode1DType524288CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType262144CheckBox
        '
        Me.Barcode1DType262144CheckBox.AutoSize = True
        Me.Barcode1DType262144CheckBox.Location = New System.Drawing.Point(332, 53)
        Me.Barcode1DType262144CheckBox.Name = "Barcode1DType262144CheckBox"
        Me.Barcode1DType262144CheckBox.Size = New System.Drawing.Size(55, 17)
        Me.Barcode1DType262144CheckBox.TabIndex = 15
        Me.Barcode1DType262144CheckBox.Text = "UPC-E"
        Me.Barcode1DType262144CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType131072CheckBox
        '
        Me.Barcode1DType131072CheckBox.AutoSize = True
        Me.Barcode1DType131072CheckBox.Location = New System.Drawing.Point(17, 53)
        Me.Barcode1DType131072CheckBox.Name = "Barcode1DType131072CheckBox"
        Me.Barcode1DType131072CheckBox.Size = New System.Drawing.Size(54, 17)
        Me.Barcode1DType131072CheckBox.TabIndex = 14
        Me.Barcode1DType131072CheckBox.Text = "EAN8"
        Me.Barcode1DType131072CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType65536CheckBox
        '
        Me.Barcode1DType65536CheckBox.AutoSize = True
        Me.Barcode1DType65536CheckBox.Location = New System.Drawing.Point(223, 53)
        Me.Barcode1DType65536CheckBox.Name = "Barcode1DType65536CheckBox"
        Me.Barcode1DType65536CheckBox.Size = New System.Drawing.Size(55, 17)
        Me.Barcode1DType65536CheckBox.TabIndex = 13
        Me.Barcode1DType65536CheckBox.Text = "UPC-A"
        Me.Barcode1DType65536CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType32768CheckBox
        '
        Me.Barcode1DType32768CheckBox.AutoSize = True
        Me.Barcode1DType32768CheckBox.Location = New System.Drawing.Point(117, 53)
        Me.Barcode1DType32768CheckBox.Name = "Barcode1DType32768CheckBox"
        Me.Barcode1DType32768CheckBox.Size = New System.Drawing.Size(60, 17)
        Me.Barcode1DType32768CheckBox.TabIndex = 12
        Me.Barcode1DType32768CheckBox.Text = "EAN13"
        Me.Barcode1DType32768CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType16384CheckBox
        '
        Me.Barcode1DType16384CheckBox.AutoSize = True
        Me.Barcode1DType16384CheckBox.Location = New System.Drawing.Point(429, 53)
        Me.Barcode1DType16384CheckBox.Name = "Barcode1DType16384CheckBox"
        Me.Barcode1DType16384CheckBox.Size = New System.Drawing.Size(63, 17)
        Me.Barcode1DType16384CheckBox.TabIndex = 11
        Me.Barcode1DType16384CheckBox.Text = "Code93"
        Me.Barcode1DType16384CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType4096CheckBox
        '
        Me.Barcode1DType4096CheckBox.AutoSize = True
        Me.Barcode1DType4096CheckBox.Location = New System.Drawing.Point(429, 30)
        Me.Barcode1DType4096CheckBox.Name = "Barcode1DType4096CheckBox"
        Me.Barcode1DType4096CheckBox.Size = New System.Drawing.Size(69, 17)
        Me.Barcode1DType4096CheckBox.TabIndex = 9
        Me.Barcode1DType4096CheckBox.Text = "Code128"
        Me.Barcode1DType4096CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType256CheckBox
        '
        Me.Barcode1DType256CheckBox.AutoSize = True
        Me.Barcode1DType256CheckBox.Location = New System.Drawing.Point(332, 30)
        Me.Barcode1DType256CheckBox.Name = "Barcode1DType256CheckBox"
        Me.Barcode1DType256CheckBox.Size = New System.Drawing.Size(96, 17)
        Me.Barcode1DType256CheckBox.TabIndex = 8
        Me.Barcode1DType256CheckBox.Text = "DataLogic 2of5"
        Me.Barcode1DType256CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType128CheckBox
        '
        Me.Barcode1DType128CheckBox.AutoSize = True
        Me.Barcode1DType128CheckBox.Location = New System.Drawing.Point(223, 30)
        Me.Barcode1DType128CheckBox.Name = "Barcode1DType128CheckBox"
        Me.Barcode1DType128CheckBox.Size = New System.Drawing.Size(73, 17)
        Me.Barcode1DType128CheckBox.TabIndex = 7
        Me.Barcode1DType128CheckBox.Text = "BCD Matrix"
        Me.Barcode1DType128CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType64CheckBox
        '
        Me.Barcode1DType64CheckBox.AutoSize = True
        Me.Barcode1DType64CheckBox.Location = New System.Drawing.Point(117, 30)
        Me.Barcode1DType64CheckBox.Name = "Barcode1DType64CheckBox"
        Me.Barcode1DType64CheckBox.Size = New System.Drawing.Size(72, 17)
        Me.Barcode1DType64CheckBox.TabIndex = 6
        Me.Barcode1DType64CheckBox.Text = "Codabar"
        Me.Barcode1DType64CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType32CheckBox
        '
        Me.Barcode1DType32CheckBox.AutoSize = True
        Me.Barcode1DType32CheckBox.Location = New System.Drawing.Point(17, 30)
        Me.Barcode1DType32CheckBox.Name = "Barcode1DType32CheckBox"
        Me.Barcode1DType32CheckBox.Size = New System.Drawing.Size(63, 17)
        Me.Barcode1DType32CheckBox.TabIndex = 5
        Me.Barcode1DType32CheckBox.Text = "Code39"
        Me.Barcode1DType32CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType16CheckBox
        '
        Me.Barcode1DType16CheckBox.AutoSize = True
        Me.Barcode1DType16CheckBox.Location = New System.Drawing.Point(429, 7)
        Me.Barcode1DType16CheckBox.Name = "Barcode1DType16CheckBox"
        Me.Barcode1DType16CheckBox.Size = New System.Drawing.Size(75, 17)
        Me.Barcode1DType16CheckBox.TabIndex = 4
        Me.Barcode1DType16CheckBox.Text = "Matrix 2of5"
        Me.Barcode1DType16CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType8CheckBox
        '
        Me.Barcode1DType8CheckBox.AutoSize = True
        Me.Barcode1DType8CheckBox.Location = New System.Drawing.Point(332, 7)
        Me.Barcode1DType8CheckBox.Name = "Barcode1DType8CheckBox"
        Me.Barcode1DType8CheckBox.Size = New System.Drawing.Size(65, 17)
        Me.Barcode1DType8CheckBox.TabIndex = 3
        Me.Barcode1DType8CheckBox.Text = "IATA 2of5"
        Me.Barcode1DType8CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType4CheckBox
        '
        Me.Barcode1DType4CheckBox.AutoSize = True
        Me.Barcode1DType4CheckBox.Location = New System.Drawing.Point(223, 7)
        Me.Barcode1DType4CheckBox.Name = "Barcode1DType4CheckBox"
        Me.Barcode1DType4CheckBox.Size = New System.Drawing.Size(100, 17)
        Me.Barcode1DType4CheckBox.TabIndex = 2
        Me.Barcode1DType4CheckBox.Text = "Interleaved 2of5"
        Me.Barcode1DType4CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType2CheckBox
        '
        Me.Barcode1DType2CheckBox.AutoSize = True
        Me.Barcode1DType2CheckBox.Location = New System.Drawing.Point(117, 7)
        Me.Barcode1DType2CheckBox.Name = "Barcode1DType2CheckBox"
        Me.Barcode1DType2CheckBox.Size = New System.Drawing.Size(86, 17)
        Me.Barcode1DType2CheckBox.TabIndex = 1
        Me.Barcode1DType2CheckBox.Text = "Inverted 2of5"
        Me.Barcode1DType2CheckBox.UseVisualStyleBackColor = True
        '
        'Barcode1DType1CheckBox
        '
        Me.Barcode1DType1CheckBox.AutoSize = True
        Me.Barcode1DType1CheckBox.Location = New System.Drawing.Point(17, 7)
        Me.Barcode1DType1CheckBox.Name = "Barcode1DType1CheckBox"
        Me.Barcode1DType1CheckBox.Size = New System.Drawing.Size(89, 17)
        Me.Barcode1DType1CheckBox.TabIndex = 0
        Me.Barcode1DType1CheckBox.Text = "Industrial 2of5"
        Me.Barcode1DType1CheckBox.UseVisualStyleBackColor = True
        '
        'ScanCountLabel
        '
        Me.ScanCountLabel.AutoSize = True
        Me.ScanCountLabel.Location = New System.Drawing.Point(19, 70)
        Me.ScanCountLabel.Name = "ScanCountLabel"
        Me.ScanCountLabel.Size = New System.Drawing.Size(127, 13)
        Me.ScanCountLabel.TabIndex = 20
        Me.ScanCountLabel.Text = "Maximum barcodes count"
        '
        'MaxBarcodesUpDown
        '
        Me.MaxBarcodesUpDown.Location = New System.Drawing.Point(30, 89)
        Me.MaxBarcodesUpDown.Name = "MaxBarcodesUpDown"
        Me.MaxBarcodesUpDown.Size = New System.Drawing.Size(57, 20)
        Me.MaxBarcodesUpDown.TabIndex = 19
        Me.MaxBarcodesUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ExhaustiveScanCheckBox
        '
        Me.ExhaustiveScanCheckBox.AutoSize = True
        Me.ExhaustiveScanCheckBox.Checked = True
        Me.ExhaustiveScanCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ExhaustiveScanCheckBox.Location = New System.Drawing.Point(22, 45)
        Me.ExhaustiveScanCheckBox.Name = "ExhaustiveScanCheckBox"
        Me.ExhaustiveScanCheckBox.Size = New System.Drawing.Size(132, 17)
        Me.ExhaustiveScanCheckBox.TabIndex = 31
        Me.ExhaustiveScanCheckBox.Text = "Complex scan mode."
        Me.ExhaustiveScanCheckBox.UseVisualStyleBackColor = True
        '
        'NextPageButton
        '
        Me.NextPageButton.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.NextPageButton.Location = New System.Drawing.Point(860, 5)
        Me.NextPageButton.Name = "NextPageButton"
        Me.NextPageButton.Size = New System.Drawing.Size(55, 24)
        Me.NextPageButton.TabIndex = 32
        Me.NextPageButton.Text = "Next >"
        Me.NextPageButton.UseVisualStyleBackColor = True
        '
        'PreviousPageButton
        '
        Me.PreviousPageButton.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PreviousPageButton.Location = New System.Drawing.Point(709, 5)
        Me.PreviousPageButton.Name = "PreviousPageButton"
        Me.PreviousPageButton.Size = New System.Drawing.Size(55, 24)
        Me.PreviousPageButton.TabIndex = 33
        Me.PreviousPageButton.Text = "< Prev"
        Me.PreviousPageButton.UseVisualStyleBackColor = True
        '
        'OneDHeaderLabel
        '
        Me.OneDHeaderLabel.AutoSize = True
        Me.OneDHeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OneDHeaderLabel.Location = New System.Drawing.Point(9, 26)
        Me.OneDHeaderLabel.Name = "OneDHeaderLabel"
        Me.OneDHeaderLabel.Size = New System.Drawing.Size(90, 13)
        Me.OneDHeaderLabel.TabIndex = 34
        Me.OneDHeaderLabel.Text = "Detection mode"
        '
        'TypesHeaderLabel
        '
        Me.TypesHeaderLabel.AutoSize = True
        Me.TypesHeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TypesHeaderLabel.Location = New System.Drawing.Point(399, 26)
        Me.TypesHeaderLabel.Name = "TypesHeaderLabel"
        Me.TypesHeaderLabel.Size = New System.Drawing.Size(109, 13)
        Me.TypesHeaderLabel.TabIndex = 35
        Me.TypesHeaderLabel.Text = "Datamatrix settings"
        '
        'OneDTitleLabel
        '
        Me.OneDTitleLabel.AutoSize = True
        Me.OneDTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OneDTitleLabel.Location = New System.Drawing.Point(3, 0)
        Me.OneDTitleLabel.Name = "OneDTitleLabel"
        Me.OneDTitleLabel.Size = New System.Drawing.Size(107, 13)
        Me.OneDTitleLabel.TabIndex = 36
        Me.OneDTitleLabel.Text = "Barcode settings"
        '
        'PageInfoLabel
        '
        Me.PageInfoLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PageInfoLabel.AutoSize = True
        Me.PageInfoLabel.Location = New System.Drawing.Point(797, 10)
        Me.PageInfoLabel.Name = "PageInfoLabel"
        Me.PageInfoLabel.Size = New System.Drawing.Size(57, 13)
        Me.PageInfoLabel.TabIndex = 37
        Me.PageInfoLabel.Text = "Page = "
        '
        'Viewer
        '
        Me.Viewer.AllowDrop = True
        Me.Viewer.AllowDropFile = False
        Me.Viewer.AnimateGIF = False
        Me.Viewer.AnnotationDropShadow = False
        Me.Viewer.AnnotationEnableMultiSelect = True
        Me.Viewer.AnnotationResizeRotateHandlesColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Viewer.AnnotationResizeRotateHandlesScale = 1.0!
        Me.Viewer.AnnotationSelectionLineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Viewer.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.Viewer.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.Viewer.BackColor = System.Drawing.Color.Black
        Me.Viewer.BackgroundImage = Nothing
        Me.Viewer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Viewer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Viewer.ClipAnnotsToPageBounds = True
        Me.Viewer.ClipRegionsToPageBounds = True
        Me.Viewer.ContinuousViewMode = True
        Me.Viewer.Cursor = System.Windows.Forms.Cursors.Default
        Me.Viewer.DisplayQuality = GdPicture14.DisplayQuality.DisplayQualityHighQualityBicubic
        Me.Viewer.DisplayQualityAuto = False
        Me.Viewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Viewer.DocumentAlignment = GdPicture14.ViewerDocumentAlignment.DocumentAlignmentMiddleCenter
        Me.Viewer.DocumentPosition = GdPicture14.ViewerDocumentPosition.DocumentPositionMiddleCenter
        Me.Viewer.DrawPageBorders = True
        Me.Viewer.EnableDeferredPainting = True
        Me.Viewer.EnabledProgressBar = True
        Me.Viewer.EnableFuzzySearch = False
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
        Me.Viewer.Location = New System.Drawing.Point(3, 129)
        Me.Viewer.LockViewer = False
        Me.Viewer.MagnifierHeight = 90
        Me.Viewer.MagnifierWidth = 160
        Me.Viewer.MagnifierZoomX = 2.0!
        Me.Viewer.MagnifierZoomY = 2.0!
        Me.Viewer.MouseButtonForMouseMode = GdPicture14.MouseButton.MouseButtonLeft
        Me.Viewer.MouseMode = GdPicture14.ViewerMouseMode.MouseModeAreaSelection
        Me.Viewer.MouseWheelMode = GdPicture14.ViewerMouseWheelMode.MouseWheelModeZoom
        Me.Viewer.Name = "Viewer"
        Me.Viewer.PageBordersColor = System.Drawing.Color.Black
        Me.Viewer.PageBordersPenSize = 1
        Me.Viewer.PageDisplayMode = GdPicture14.PageDisplayMode.SinglePageView
        Me.Viewer.PdfDisplayFormField = True
        Me.Viewer.PdfEnableFileLinks = True
        Me.Viewer.PdfEnableLinks = True
        Me.Viewer.PdfIncreaseTextContrast = True
        Me.Viewer.PdfShowDialogForPassword = True
        Me.Viewer.PdfShowOpenFileDialogForDecryption = True
        Me.Viewer.PdfVerifyDigitalCertificates = False
        Me.Viewer.PreserveViewRotation = True
        Me.Viewer.RectBorderColor = System.Drawing.Color.Maroon
        Me.Viewer.RectBorderSize = 1
        Me.Viewer.RectIsEditable = True
        Me.Viewer.RegionsAreEditable = True
        Me.Viewer.RenderGdPictureAnnots = True
        Me.Viewer.ScrollBars = True
        Me.Viewer.ScrollLargeChange = CType(50, Short)
        Me.Viewer.ScrollSmallChange = CType(1, Short)
        Me.Viewer.SilentMode = False
        Me.Viewer.Size = New System.Drawing.Size(1026, 407)
        Me.Viewer.TabIndex = 19
        Me.Viewer.ViewRotation = System.Drawing.RotateFlipType.RotateNoneFlipNone
        Me.Viewer.Zoom = 0R
        Me.Viewer.ZoomCenterAtMousePosition = False
        Me.Viewer.ZoomMode = GdPicture14.ViewerZoomMode.ZoomModeFitToViewer
        Me.Viewer.ZoomStep = 25
        '
        'Pdf417CheckBox
        '
        Me.Pdf417CheckBox.AutoSize = True
        Me.Pdf417CheckBox.Location = New System.Drawing.Point(585, 69)
        Me.Pdf417CheckBox.Name = "Pdf417CheckBox"
        Me.Pdf417CheckBox.Size = New System.Drawing.Size(117, 17)
        Me.Pdf417CheckBox.TabIndex = 38
        Me.Pdf417CheckBox.Text = "Detect PDF417 code"
        Me.Pdf417CheckBox.UseVisualStyleBackColor = True
        '
        'MicroQRCheckBox
        '
        Me.MicroQRCheckBox.AutoSize = True
        Me.MicroQRCheckBox.Location = New System.Drawing.Point(411, 93)
        Me.MicroQRCheckBox.Name = "MicroQRCheckBox"
        Me.MicroQRCheckBox.Size = New System.Drawing.Size(151, 17)
        Me.MicroQRCheckBox.TabIndex = 39
        Me.MicroQRCheckBox.Text = "Detect Micro QR codes"
        Me.MicroQRCheckBox.UseVisualStyleBackColor = True
        Me.MicroQRCheckBox.Visible = False
        '
        'ViewerLayout
        '
        Me.ViewerLayout.ColumnCount = 1
        Me.ViewerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 1032.0!))
        Me.ViewerLayout.Controls.Add(Me.OneDOptionsPanel, 0, 1)
        Me.ViewerLayout.Controls.Add(Me.Viewer, 0, 2)
        Me.ViewerLayout.Controls.Add(Me.ToolbarLayout, 0, 3)
        Me.ViewerLayout.Controls.Add(Me.OneDTitleLabel, 0, 0)
        Me.ViewerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewerLayout.Location = New System.Drawing.Point(3, 124)
        Me.ViewerLayout.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ViewerLayout.Name = "ViewerLayout"
        Me.ViewerLayout.RowCount = 4
        Me.ViewerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.ViewerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ViewerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ViewerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.ViewerLayout.Size = New System.Drawing.Size(1026, 578)
        Me.ViewerLayout.TabIndex = 40
        '
        'ToolbarLayout
        '
        Me.ToolbarLayout.ColumnCount = 7
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 63.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 51.0!))
        Me.ToolbarLayout.Controls.Add(Me.ImageInfoLabel, 0, 0)
        Me.ToolbarLayout.Controls.Add(Me.TitleLabel, 1, 0)
        Me.ToolbarLayout.Controls.Add(Me.PreviousPageButton, 2, 0)
        Me.ToolbarLayout.Controls.Add(Me.PageInfoLabel, 3, 0)
        Me.ToolbarLayout.Controls.Add(Me.NextPageButton, 4, 0)
        Me.ToolbarLayout.Controls.Add(Me.Command3, 5, 0)
        Me.ToolbarLayout.Controls.Add(Me.Command2, 6, 0)
        Me.ToolbarLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolbarLayout.Location = New System.Drawing.Point(3, 541)
        Me.ToolbarLayout.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ToolbarLayout.Name = "ToolbarLayout"
        Me.ToolbarLayout.RowCount = 1
        Me.ToolbarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.Size = New System.Drawing.Size(1026, 34)
        Me.ToolbarLayout.TabIndex = 37
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Controls.Add(Me.PatchCodeCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.ReadTypesLabel)
        Me.OptionsGroupBox.Controls.Add(Me.HideBarcodeOutlinesCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.DpiTextBox)
        Me.OptionsGroupBox.Controls.Add(Me.MicroQRCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.OneDBarcodesCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.Pdf417CheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.DataMatrixCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.ScanCountLabel)
        Me.OptionsGroupBox.Controls.Add(Me.QRCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.MaxBarcodesUpDown)
        Me.OptionsGroupBox.Controls.Add(Me.DpiLabel)
        Me.OptionsGroupBox.Controls.Add(Me.TypesHeaderLabel)
        Me.OptionsGroupBox.Controls.Add(Me.ExhaustiveScanCheckBox)
        Me.OptionsGroupBox.Controls.Add(Me.OneDHeaderLabel)
        Me.OptionsGroupBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.OptionsGroupBox.Location = New System.Drawing.Point(3, 2)
        Me.OptionsGroupBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionsGroupBox.Name = "OptionsGroupBox"
        Me.OptionsGroupBox.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionsGroupBox.Size = New System.Drawing.Size(1020, 114)
        Me.OptionsGroupBox.TabIndex = 41
        Me.OptionsGroupBox.TabStop = False
        '
        'PatchCodeCheckBox
        '
        Me.PatchCodeCheckBox.AutoSize = True
        Me.PatchCodeCheckBox.Location = New System.Drawing.Point(585, 90)
        Me.PatchCodeCheckBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PatchCodeCheckBox.Name = "PatchCodeCheckBox"
        Me.PatchCodeCheckBox.Size = New System.Drawing.Size(117, 17)
        Me.PatchCodeCheckBox.TabIndex = 40
        Me.PatchCodeCheckBox.Text = "Detect PatchCodes"
        Me.PatchCodeCheckBox.UseVisualStyleBackColor = True
        Me.PatchCodeCheckBox.Visible = False
        '
        'OptionsLayout
        '
        Me.OptionsLayout.ColumnCount = 1
        Me.OptionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OptionsLayout.Controls.Add(Me.OptionsGroupBox, 0, 0)
        Me.OptionsLayout.Dock = System.Windows.Forms.DockStyle.Left
        Me.OptionsLayout.Location = New System.Drawing.Point(3, 2)
        Me.OptionsLayout.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionsLayout.Name = "OptionsLayout"
        Me.OptionsLayout.RowCount = 1
        Me.OptionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.OptionsLayout.Size = New System.Drawing.Size(1026, 118)
        Me.OptionsLayout.TabIndex = 42
        '
        'MainLayout
        '
        Me.MainLayout.ColumnCount = 1
        Me.MainLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.MainLayout.Controls.Add(Me.OptionsLayout, 0, 0)
        Me.MainLayout.Controls.Add(Me.ViewerLayout, 0, 1)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 24)
        Me.MainLayout.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MainLayout.Name = "MainLayout"
        Me.MainLayout.RowCount = 2
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 17.35053!))
        Me.MainLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 82.64948!))
        Me.MainLayout.Size = New System.Drawing.Size(1032, 704)
        Me.MainLayout.TabIndex = 43
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1032, 728)
        Me.Controls.Add(Me.MainLayout)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Barcode recognition demo by Solvaro"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.OneDOptionsPanel.ResumeLayout(False)
        Me.OneDOptionsPanel.PerformLayout()
        CType(Me.MaxBarcodesUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ViewerLayout.ResumeLayout(False)
        Me.ViewerLayout.PerformLayout()
        Me.ToolbarLayout.ResumeLayout(False)
        Me.ToolbarLayout.PerformLayout()
        Me.OptionsGroupBox.ResumeLayout(False)
        Me.OptionsGroupBox.PerformLayout()
        Me.OptionsLayout.ResumeLayout(False)
        Me.MainLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Viewer As GdPicture14.GdViewer
    Friend WithEvents RemoveLinesFirstMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FillHolesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FillHolesHorizontalMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FillHolesVerticalMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveLinesSecondMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HideBarcodeOutlinesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Scale300MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProcessMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DespeckleMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DespeckleMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DespeckleMoreMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeskewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DilateMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ErodeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveIsolatedDotsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Scale50MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Scale75MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Scale150MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Scale200MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Command2 As System.Windows.Forms.Button
    Public WithEvents Command3 As System.Windows.Forms.Button
    Friend WithEvents ImageInfoLabel As System.Windows.Forms.Label
    Friend WithEvents OneDBarcodesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DataMatrixCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ScanBarcodesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QRCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DpiTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DpiLabel As System.Windows.Forms.Label
    Friend WithEvents ReadTypesLabel As System.Windows.Forms.Label
    Friend WithEvents MedianMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThresholdSettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SmoothMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OneDOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents Barcode1DType1CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ExhaustiveScanCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType2CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType1048576CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType524288CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType262144CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType131072CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType65536CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType32768CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType16384CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType4096CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType256CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType128CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType64CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType32CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType16CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType8CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Barcode1DType4CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NextPageButton As System.Windows.Forms.Button
    Friend WithEvents PreviousPageButton As System.Windows.Forms.Button
    Friend WithEvents RetryInvertedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OneDHeaderLabel As System.Windows.Forms.Label
    Friend WithEvents TypesHeaderLabel As System.Windows.Forms.Label
    Friend WithEvents OneDTitleLabel As System.Windows.Forms.Label
    Friend WithEvents PageInfoLabel As System.Windows.Forms.Label
    Friend WithEvents ScanCountLabel As System.Windows.Forms.Label
    Friend WithEvents MaxBarcodesUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Rotate90MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Pdf417CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MicroQRCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ViewerLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolbarLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OptionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PatchCodeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBlankMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrivateTagMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeletePrivateTagMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckPrivateTagMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
