<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Dialog1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog1))
        Me.ButtonPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ModeComboBox = New System.Windows.Forms.ComboBox()
        Me.ModeLabel = New System.Windows.Forms.Label()
        Me.LeftPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ModeRowPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LeftSpacerLabel = New System.Windows.Forms.Label()
        Me.ModeTextLabel = New System.Windows.Forms.Label()
        Me.ModeSuffixLabel = New System.Windows.Forms.Label()
        Me.ValueRowPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ValueSpacerLabel = New System.Windows.Forms.Label()
        Me.ValueTextLabel = New System.Windows.Forms.Label()
        Me.ValueSuffixLabel = New System.Windows.Forms.Label()
        Me.DescriptionPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.SettingsPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SettingsInnerPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ContrastPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ContrastTextBox = New System.Windows.Forms.TextBox()
        Me.ContrastScrollBar = New System.Windows.Forms.HScrollBar()
        Me.ContrastColonLabel = New System.Windows.Forms.Label()
        Me.ContrastTitleLabel = New System.Windows.Forms.Label()
        Me.ContrastUnitLabel = New System.Windows.Forms.Label()
        Me.ThresholdPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ThresholdTitleLabel = New System.Windows.Forms.Label()
        Me.ThresholdColonLabel = New System.Windows.Forms.Label()
        Me.ThresholdScrollBar = New System.Windows.Forms.HScrollBar()
        Me.ThresholdUnitLabel = New System.Windows.Forms.Label()
        Me.ThresholdTextBox = New System.Windows.Forms.TextBox()
        Me.SmoothingPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SmoothingTextBox = New System.Windows.Forms.TextBox()
        Me.SmoothingColonLabel = New System.Windows.Forms.Label()
        Me.SmoothingTitleLabel = New System.Windows.Forms.Label()
        Me.SmoothingUnitLabel = New System.Windows.Forms.Label()
        Me.SmoothingScrollBar = New System.Windows.Forms.HScrollBar()
        Me.SpareButtonPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SpareOkButton = New System.Windows.Forms.Button()
        Me.SpareCancelButton = New System.Windows.Forms.Button()
        Me.ButtonPanel.SuspendLayout()
        Me.LeftPanel.SuspendLayout()
        Me.ModeRowPanel.SuspendLayout()
        Me.ValueRowPanel.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.SettingsPanel.SuspendLayout()
        Me.SettingsInnerPanel.SuspendLayout()
        Me.ContrastPanel.SuspendLayout()
        Me.ThresholdPanel.SuspendLayout()
        Me.SmoothingPanel.SuspendLayout()
        Me.SpareButtonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPanel.ColumnCount = 2
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonPanel.Location = New System.Drawing.Point(475, 186)
        Me.ButtonPanel.Name = "TableLayoutPanel1"
        Me.ButtonPanel.RowCount = 1
        Me.ButtonPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Size = New System.Drawing.Size(146, 29)
        Me.ButtonPanel.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(76, 3)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        '
        'ModeComboBox
        '
        Me.ModeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModeComboBox.FormattingEnabled = True
        Me.ModeComboBox.Items.AddRange(New Object() {"local differentiation of Gaussian-weighted average* + average", "Global threshol", "Otsu threshold"})
        Me.ModeComboBox.Location = New System.Drawing.Point(93, 34)
        Me.ModeComboBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ModeComboBox.Name = "thresholdMode"
        Me.ModeComboBox.Size = New System.Drawing.Size(265, 21)
        Me.ModeComboBox.TabIndex = 1
        '
        'ModeLabel
        '
        Me.ModeLabel.AutoSize = True
        Me.ModeLabel.Location = New System.Drawing.Point(10, 37)
        Me.ModeLabel.Name = "Label1"
        Me.ModeLabel.Size = New System.Drawing.Size(61, 13)
        Me.ModeLabel.TabIndex = 2
        Me.ModeLabel.Text = "Threshold:"
        '
        'LeftPanel
        '
        Me.LeftPanel.ColumnCount = 2
        Me.LeftPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LeftPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LeftPanel.Controls.Add(Me.ModeRowPanel, 0, 1)
        Me.LeftPanel.Controls.Add(Me.ValueRowPanel, 1, 0)
        Me.LeftPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftPanel.Location = New System.Drawing.Point(0, 0)
        Me.LeftPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LeftPanel.Name = "TableLayoutPanel2"
        Me.LeftPanel.RowCount = 2
        Me.LeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.LeftPanel.Size = New System.Drawing.Size(200, 100)
        Me.LeftPanel.TabIndex = 0
        '
        'ModeRowPanel
        '
        Me.ModeRowPanel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ModeRowPanel.ColumnCount = 5
        Me.ModeRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 79.27928!))
        Me.ModeRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.72072!))
        Me.ModeRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 225.0!))
        Me.ModeRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ModeRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 98.0!))
        Me.ModeRowPanel.Controls.Add(Me.LeftSpacerLabel, 1, 0)
        Me.ModeRowPanel.Controls.Add(Me.ModeTextLabel, 0, 0)
        Me.ModeRowPanel.Controls.Add(Me.ModeSuffixLabel, 3, 0)
        Me.ModeRowPanel.Location = New System.Drawing.Point(3, 43)
        Me.ModeRowPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ModeRowPanel.Name = "TableLayoutPanel4"
        Me.ModeRowPanel.RowCount = 1
        Me.ModeRowPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ModeRowPanel.Size = New System.Drawing.Size(94, 34)
        Me.ModeRowPanel.TabIndex = 2
        '
        'LeftSpacerLabel
        '
        Me.LeftSpacerLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LeftSpacerLabel.AutoSize = True
        Me.LeftSpacerLabel.Location = New System.Drawing.Point(-213, 10)
        Me.LeftSpacerLabel.Name = "Label3"
        Me.LeftSpacerLabel.Size = New System.Drawing.Size(1, 13)
        Me.LeftSpacerLabel.TabIndex = 2
        Me.LeftSpacerLabel.Text = ":"
        '
        'ModeTextLabel
        '
        Me.ModeTextLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ModeTextLabel.AutoSize = True
        Me.ModeTextLabel.Location = New System.Drawing.Point(3, 10)
        Me.ModeTextLabel.Name = "Label4"
        Me.ModeTextLabel.Size = New System.Drawing.Size(1, 13)
        Me.ModeTextLabel.TabIndex = 1
        Me.ModeTextLabel.Text = "C"
        '
        'ModeSuffixLabel
        '
        Me.ModeSuffixLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ModeSuffixLabel.AutoSize = True
        Me.ModeSuffixLabel.Location = New System.Drawing.Point(-44, 10)
        Me.ModeSuffixLabel.Name = "Label5"
        Me.ModeSuffixLabel.Size = New System.Drawing.Size(13, 13)
        Me.ModeSuffixLabel.TabIndex = 4
        Me.ModeSuffixLabel.Text = "="
        '
        'ValueRowPanel
        '
        Me.ValueRowPanel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ValueRowPanel.ColumnCount = 5
        Me.ValueRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 81.81818!))
        Me.ValueRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.18182!))
        Me.ValueRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 216.0!))
        Me.ValueRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.ValueRowPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.ValueRowPanel.Controls.Add(Me.ValueSpacerLabel, 1, 0)
        Me.ValueRowPanel.Controls.Add(Me.ValueTextLabel, 0, 0)
        Me.ValueRowPanel.Controls.Add(Me.ValueSuffixLabel, 3, 0)
        Me.ValueRowPanel.Location = New System.Drawing.Point(103, 2)
        Me.ValueRowPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ValueRowPanel.Name = "TableLayoutPanel5"
        Me.ValueRowPanel.RowCount = 1
        Me.ValueRowPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ValueRowPanel.Size = New System.Drawing.Size(94, 16)
        Me.ValueRowPanel.TabIndex = 1
        '
        'ValueSpacerLabel
        '
        Me.ValueSpacerLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ValueSpacerLabel.AutoSize = True
        Me.ValueSpacerLabel.Location = New System.Drawing.Point(-205, 1)
        Me.ValueSpacerLabel.Name = "Label2"
        Me.ValueSpacerLabel.Size = New System.Drawing.Size(1, 13)
        Me.ValueSpacerLabel.TabIndex = 2
        Me.ValueSpacerLabel.Text = ":"
        '
        'ValueTextLabel
        '
        Me.ValueTextLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ValueTextLabel.AutoSize = True
        Me.ValueTextLabel.Location = New System.Drawing.Point(3, 1)
        Me.ValueTextLabel.Name = "Label32"
        Me.ValueTextLabel.Size = New System.Drawing.Size(1, 13)
        Me.ValueTextLabel.TabIndex = 1
        Me.ValueTextLabel.Text = "minimum" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "difference"
        '
        'ValueSuffixLabel
        '
        Me.ValueSuffixLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ValueSuffixLabel.AutoSize = True
        Me.ValueSuffixLabel.Location = New System.Drawing.Point(-35, 1)
        Me.ValueSuffixLabel.Name = "Label30"
        Me.ValueSuffixLabel.Size = New System.Drawing.Size(25, 13)
        Me.ValueSuffixLabel.TabIndex = 4
        Me.ValueSuffixLabel.Text = "Max"
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DescriptionPanel.ColumnCount = 5
        Me.DescriptionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 79.27928!))
        Me.DescriptionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.72072!))
        Me.DescriptionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 225.0!))
        Me.DescriptionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.DescriptionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 98.0!))
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel, 0, 0)
        Me.DescriptionPanel.Location = New System.Drawing.Point(3, 80)
        Me.DescriptionPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DescriptionPanel.Name = "TableLayoutPanel12"
        Me.DescriptionPanel.RowCount = 1
        Me.DescriptionPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.DescriptionPanel.Size = New System.Drawing.Size(471, 34)
        Me.DescriptionPanel.TabIndex = 0
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 10)
        Me.DescriptionLabel.Name = "Label31"
        Me.DescriptionLabel.Size = New System.Drawing.Size(54, 13)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Smoothing"
        '
        'SettingsPanel
        '
        Me.SettingsPanel.ColumnCount = 1
        Me.SettingsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SettingsPanel.Controls.Add(Me.SettingsInnerPanel, 0, 0)
        Me.SettingsPanel.Location = New System.Drawing.Point(10, 68)
        Me.SettingsPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SettingsPanel.Name = "TableLayoutPanel7"
        Me.SettingsPanel.RowCount = 1
        Me.SettingsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SettingsPanel.Size = New System.Drawing.Size(450, 147)
        Me.SettingsPanel.TabIndex = 3
        '
        'SettingsInnerPanel
        '
        Me.SettingsInnerPanel.ColumnCount = 1
        Me.SettingsInnerPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SettingsInnerPanel.Controls.Add(Me.ContrastPanel, 0, 2)
        Me.SettingsInnerPanel.Controls.Add(Me.ThresholdPanel, 0, 0)
        Me.SettingsInnerPanel.Controls.Add(Me.SmoothingPanel, 0, 1)
        Me.SettingsInnerPanel.Location = New System.Drawing.Point(3, 2)
        Me.SettingsInnerPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SettingsInnerPanel.Name = "TableLayoutPanel8"
        Me.SettingsInnerPanel.RowCount = 3
        Me.SettingsInnerPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 53.24675!))
        Me.SettingsInnerPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 46.75325!))
        Me.SettingsInnerPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.SettingsInnerPanel.Size = New System.Drawing.Size(440, 131)
        Me.SettingsInnerPanel.TabIndex = 3
        '
        'ContrastPanel
        '
        Me.ContrastPanel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContrastPanel.ColumnCount = 5
        Me.ContrastPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.78992!))
        Me.ContrastPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.21008!))
        Me.ContrastPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 192.0!))
        Me.ContrastPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 37.0!))
        Me.ContrastPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.ContrastPanel.Controls.Add(Me.ContrastTextBox, 4, 0)
        Me.ContrastPanel.Controls.Add(Me.ContrastScrollBar, 2, 0)
        Me.ContrastPanel.Controls.Add(Me.ContrastColonLabel, 1, 0)
        Me.ContrastPanel.Controls.Add(Me.ContrastTitleLabel, 0, 0)
        Me.ContrastPanel.Controls.Add(Me.ContrastUnitLabel, 3, 0)
        Me.ContrastPanel.Location = New System.Drawing.Point(3, 98)
        Me.ContrastPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ContrastPanel.Name = "TableLayoutPanel11"
        Me.ContrastPanel.RowCount = 1
        Me.ContrastPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ContrastPanel.Size = New System.Drawing.Size(416, 28)
        Me.ContrastPanel.TabIndex = 3
        Me.ContrastPanel.Visible = False
        '
        'ContrastTextBox
        '
        Me.ContrastTextBox.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContrastTextBox.Enabled = False
        Me.ContrastTextBox.Location = New System.Drawing.Point(325, 4)
        Me.ContrastTextBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ContrastTextBox.Name = "TextBox7"
        Me.ContrastTextBox.Size = New System.Drawing.Size(75, 20)
        Me.ContrastTextBox.TabIndex = 5
        Me.ContrastTextBox.Text = "whitelevel"
        '
        'ContrastScrollBar
        '
        Me.ContrastScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContrastScrollBar.LargeChange = 1
        Me.ContrastScrollBar.Location = New System.Drawing.Point(93, 1)
        Me.ContrastScrollBar.Maximum = 255
        Me.ContrastScrollBar.Name = "HScrollBar1"
        Me.ContrastScrollBar.Size = New System.Drawing.Size(191, 26)
        Me.ContrastScrollBar.TabIndex = 3
        Me.ContrastScrollBar.Value = 50
        '
        'ContrastColonLabel
        '
        Me.ContrastColonLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContrastColonLabel.AutoSize = True
        Me.ContrastColonLabel.Location = New System.Drawing.Point(73, 7)
        Me.ContrastColonLabel.Name = "Label11"
        Me.ContrastColonLabel.Size = New System.Drawing.Size(13, 13)
        Me.ContrastColonLabel.TabIndex = 2
        Me.ContrastColonLabel.Text = ":"
        '
        'ContrastTitleLabel
        '
        Me.ContrastTitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContrastTitleLabel.AutoSize = True
        Me.ContrastTitleLabel.Location = New System.Drawing.Point(3, 1)
        Me.ContrastTitleLabel.Name = "Label12"
        Me.ContrastTitleLabel.Size = New System.Drawing.Size(49, 26)
        Me.ContrastTitleLabel.TabIndex = 1
        Me.ContrastTitleLabel.Text = "minimum" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "difference"
        '
        'ContrastUnitLabel
        '
        Me.ContrastUnitLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContrastUnitLabel.AutoSize = True
        Me.ContrastUnitLabel.Location = New System.Drawing.Point(288, 7)
        Me.ContrastUnitLabel.Name = "Label13"
        Me.ContrastUnitLabel.Size = New System.Drawing.Size(25, 13)
        Me.ContrastUnitLabel.TabIndex = 4
        Me.ContrastUnitLabel.Text = "Max"
        '
        'ThresholdPanel
        '
        Me.ThresholdPanel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThresholdPanel.ColumnCount = 5
        Me.ThresholdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 77.04918!))
        Me.ThresholdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.95082!))
        Me.ThresholdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 194.0!))
        Me.ThresholdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.ThresholdPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.ThresholdPanel.Controls.Add(Me.ThresholdTitleLabel, 0, 0)
        Me.ThresholdPanel.Controls.Add(Me.ThresholdColonLabel, 1, 0)
        Me.ThresholdPanel.Controls.Add(Me.ThresholdScrollBar, 2, 0)
        Me.ThresholdPanel.Controls.Add(Me.ThresholdUnitLabel, 3, 0)
        Me.ThresholdPanel.Controls.Add(Me.ThresholdTextBox, 4, 0)
        Me.ThresholdPanel.Location = New System.Drawing.Point(3, 11)
        Me.ThresholdPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ThresholdPanel.Name = "TableLayoutPanel9"
        Me.ThresholdPanel.RowCount = 1
        Me.ThresholdPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ThresholdPanel.Size = New System.Drawing.Size(416, 28)
        Me.ThresholdPanel.TabIndex = 0
        '
        'ThresholdTitleLabel
        '
        Me.ThresholdTitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThresholdTitleLabel.AutoSize = True
        Me.ThresholdTitleLabel.Location = New System.Drawing.Point(3, 7)
        Me.ThresholdTitleLabel.Name = "Label6"
        Me.ThresholdTitleLabel.Size = New System.Drawing.Size(54, 13)
        Me.ThresholdTitleLabel.TabIndex = 0
        Me.ThresholdTitleLabel.Text = "Smoothing"
        '
        'ThresholdColonLabel
        '
        Me.ThresholdColonLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThresholdColonLabel.AutoSize = True
        Me.ThresholdColonLabel.Location = New System.Drawing.Point(73, 7)
        Me.ThresholdColonLabel.Name = "Label7"
        Me.ThresholdColonLabel.Size = New System.Drawing.Size(13, 13)
        Me.ThresholdColonLabel.TabIndex = 1
        Me.ThresholdColonLabel.Text = ":"
        '
        'ThresholdScrollBar
        '
        Me.ThresholdScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThresholdScrollBar.LargeChange = 1
        Me.ThresholdScrollBar.Location = New System.Drawing.Point(90, 1)
        Me.ThresholdScrollBar.Maximum = 254
        Me.ThresholdScrollBar.Minimum = 1
        Me.ThresholdScrollBar.Name = "HScrollBar2"
        Me.ThresholdScrollBar.Size = New System.Drawing.Size(190, 26)
        Me.ThresholdScrollBar.TabIndex = 2
        Me.ThresholdScrollBar.Value = 128
        '
        'ThresholdUnitLabel
        '
        Me.ThresholdUnitLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThresholdUnitLabel.AutoSize = True
        Me.ThresholdUnitLabel.Location = New System.Drawing.Point(287, 7)
        Me.ThresholdUnitLabel.Name = "Label8"
        Me.ThresholdUnitLabel.Size = New System.Drawing.Size(25, 13)
        Me.ThresholdUnitLabel.TabIndex = 3
        Me.ThresholdUnitLabel.Text = "Max"
        '
        'ThresholdTextBox
        '
        Me.ThresholdTextBox.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ThresholdTextBox.Enabled = False
        Me.ThresholdTextBox.Location = New System.Drawing.Point(325, 4)
        Me.ThresholdTextBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ThresholdTextBox.Name = "TextBox1"
        Me.ThresholdTextBox.Size = New System.Drawing.Size(75, 20)
        Me.ThresholdTextBox.TabIndex = 4
        '
        'SmoothingPanel
        '
        Me.SmoothingPanel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SmoothingPanel.ColumnCount = 5
        Me.SmoothingPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 75.63025!))
        Me.SmoothingPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.36975!))
        Me.SmoothingPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 191.0!))
        Me.SmoothingPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.SmoothingPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.SmoothingPanel.Controls.Add(Me.SmoothingTextBox, 4, 0)
        Me.SmoothingPanel.Controls.Add(Me.SmoothingColonLabel, 1, 0)
        Me.SmoothingPanel.Controls.Add(Me.SmoothingTitleLabel, 0, 0)
        Me.SmoothingPanel.Controls.Add(Me.SmoothingUnitLabel, 3, 0)
        Me.SmoothingPanel.Controls.Add(Me.SmoothingScrollBar, 2, 0)
        Me.SmoothingPanel.Location = New System.Drawing.Point(3, 57)
        Me.SmoothingPanel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SmoothingPanel.Name = "TableLayoutPanel6"
        Me.SmoothingPanel.RowCount = 1
        Me.SmoothingPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SmoothingPanel.Size = New System.Drawing.Size(416, 28)
        Me.SmoothingPanel.TabIndex = 2
        Me.SmoothingPanel.Visible = False
        '
        'SmoothingTextBox
        '
        Me.SmoothingTextBox.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SmoothingTextBox.Enabled = False
        Me.SmoothingTextBox.Location = New System.Drawing.Point(325, 4)
        Me.SmoothingTextBox.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SmoothingTextBox.Name = "TextBox2"
        Me.SmoothingTextBox.Size = New System.Drawing.Size(75, 20)
        Me.SmoothingTextBox.TabIndex = 5
        Me.SmoothingTextBox.Text = "bias"
        '
        'SmoothingColonLabel
        '
        Me.SmoothingColonLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SmoothingColonLabel.AutoSize = True
        Me.SmoothingColonLabel.Location = New System.Drawing.Point(74, 7)
        Me.SmoothingColonLabel.Name = "Label15"
        Me.SmoothingColonLabel.Size = New System.Drawing.Size(13, 13)
        Me.SmoothingColonLabel.TabIndex = 2
        Me.SmoothingColonLabel.Text = ":"
        '
        'SmoothingTitleLabel
        '
        Me.SmoothingTitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SmoothingTitleLabel.AutoSize = True
        Me.SmoothingTitleLabel.Location = New System.Drawing.Point(3, 1)
        Me.SmoothingTitleLabel.Name = "Label16"
        Me.SmoothingTitleLabel.Size = New System.Drawing.Size(46, 26)
        Me.SmoothingTitleLabel.TabIndex = 1
        Me.SmoothingTitleLabel.Text = "C"
        '
        'SmoothingUnitLabel
        '
        Me.SmoothingUnitLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SmoothingUnitLabel.AutoSize = True
        Me.SmoothingUnitLabel.Location = New System.Drawing.Point(287, 7)
        Me.SmoothingUnitLabel.Name = "Label17"
        Me.SmoothingUnitLabel.Size = New System.Drawing.Size(13, 13)
        Me.SmoothingUnitLabel.TabIndex = 4
        Me.SmoothingUnitLabel.Text = "="
        '
        'SmoothingScrollBar
        '
        Me.SmoothingScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SmoothingScrollBar.LargeChange = 1
        Me.SmoothingScrollBar.Location = New System.Drawing.Point(93, 1)
        Me.SmoothingScrollBar.Maximum = 5
        Me.SmoothingScrollBar.Name = "HScrollBar3"
        Me.SmoothingScrollBar.Size = New System.Drawing.Size(190, 26)
        Me.SmoothingScrollBar.TabIndex = 3
        Me.SmoothingScrollBar.Value = 2
        '
        'SpareButtonPanel
        '
        Me.SpareButtonPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SpareButtonPanel.ColumnCount = 2
        Me.SpareButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SpareButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.SpareButtonPanel.Controls.Add(Me.SpareOkButton, 0, 0)
        Me.SpareButtonPanel.Location = New System.Drawing.Point(0, 0)
        Me.SpareButtonPanel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SpareButtonPanel.Name = "TableLayoutPanel10"
        Me.SpareButtonPanel.RowCount = 1
        Me.SpareButtonPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.SpareButtonPanel.Size = New System.Drawing.Size(200, 100)
        Me.SpareButtonPanel.TabIndex = 0
        '
        'SpareOkButton
        '
        Me.SpareOkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SpareOkButton.Location = New System.Drawing.Point(11, 36)
        Me.SpareOkButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SpareOkButton.Name = "Button4"
        Me.SpareOkButton.Size = New System.Drawing.Size(78, 28)
        Me.SpareOkButton.TabIndex = 0
        Me.SpareOkButton.Text = "OK"
        '
        'SpareCancelButton
        '
        Me.SpareCancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.SpareCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SpareCancelButton.Location = New System.Drawing.Point(88, 4)
        Me.SpareCancelButton.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SpareCancelButton.Name = "Button5"
        Me.SpareCancelButton.Size = New System.Drawing.Size(78, 28)
        Me.SpareCancelButton.TabIndex = 1
        Me.SpareCancelButton.Text = "Cancel"
        '
        'Dialog1
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(631, 225)
        Me.Controls.Add(Me.SettingsPanel)
        Me.Controls.Add(Me.ModeLabel)
        Me.Controls.Add(Me.ModeComboBox)
        Me.Controls.Add(Me.ButtonPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Threshold parameters"
        Me.ButtonPanel.ResumeLayout(False)
        Me.LeftPanel.ResumeLayout(False)
        Me.ModeRowPanel.ResumeLayout(False)
        Me.ModeRowPanel.PerformLayout()
        Me.ValueRowPanel.ResumeLayout(False)
        Me.ValueRowPanel.PerformLayout()
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        Me.SettingsPanel.ResumeLayout(False)
        Me.SettingsInnerPanel.ResumeLayout(False)
        Me.ContrastPanel.ResumeLayout(False)
        Me.ContrastPanel.PerformLayout()
        Me.ThresholdPanel.ResumeLayout(False)
        Me.ThresholdPanel.PerformLayout()
        Me.SmoothingPanel.ResumeLayout(False)
        Me.SmoothingPanel.PerformLayout()
        Me.SpareButtonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonPanel As TableLayoutPanel
    Friend WithEvents OkButton As Button
    Friend WithEvents CancelButton As Button
    Friend WithEvents ModeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ModeLabel As System.Windows.Forms.Label
    Friend WithEvents LeftPanel As TableLayoutPanel
    Friend WithEvents ModeRowPanel As TableLayoutPanel
    Friend WithEvents LeftSpacerLabel As Label
    Friend WithEvents ModeTextLabel As Label
    Friend WithEvents ModeSuffixLabel As Label
    Friend WithEvents ValueRowPanel As TableLayoutPanel
    Friend WithEvents ValueSpacerLabel As Label
    Friend WithEvents ValueTextLabel As Label
    Friend WithEvents ValueSuffixLabel As Label
    Friend WithEvents DescriptionPanel As TableLayoutPanel
    Friend WithEvents DescriptionLabel As Label
    Friend WithEvents SettingsPanel As TableLayoutPanel
    Friend WithEvents SettingsInnerPanel As TableLayoutPanel
    Friend WithEvents ThresholdPanel As TableLayoutPanel
    Friend WithEvents ThresholdTitleLabel As Label
    Friend WithEvents ThresholdColonLabel As Label
    Friend WithEvents ThresholdScrollBar As HScrollBar
    Friend WithEvents ThresholdUnitLabel As Label
    Friend WithEvents ThresholdTextBox As TextBox
    Friend WithEvents SpareButtonPanel As TableLayoutPanel
    Friend WithEvents SpareOkButton As Button
    Friend WithEvents SpareCancelButton As Button
    Friend WithEvents ContrastPanel As TableLayoutPanel
    Friend WithEvents ContrastTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ContrastScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents ContrastColonLabel As System.Windows.Forms.Label
    Friend WithEvents ContrastTitleLabel As System.Windows.Forms.Label
    Friend WithEvents ContrastUnitLabel As System.Windows.Forms.Label
    Friend WithEvents SmoothingPanel As TableLayoutPanel
    Friend WithEvents SmoothingTextBox As TextBox
    Friend WithEvents SmoothingColonLabel As Label
    Friend WithEvents SmoothingTitleLabel As Label
    Friend WithEvents SmoothingUnitLabel As Label
    Friend WithEvents SmoothingScrollBar As HScrollBar
End Class
