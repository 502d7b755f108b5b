<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Seperator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Seperator))
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.ComputerNameLabel = New System.Windows.Forms.Label()
        Me.DateLabel = New System.Windows.Forms.Label()
        Me.BrowseFolderButton = New System.Windows.Forms.Button()
        Me.SelectedPathBox = New System.Windows.Forms.TextBox()
        Me.PathLabel = New System.Windows.Forms.Label()
        Me.UserNameBox = New System.Windows.Forms.TextBox()
        Me.ComputerNameBox = New System.Windows.Forms.TextBox()
        Me.DateBox = New System.Windows.Forms.TextBox()
        Me.TimeBox = New System.Windows.Forms.TextBox()
        Me.AddUserNameButton = New System.Windows.Forms.Button()
        Me.AddComputerNameButton = New System.Windows.Forms.Button()
        Me.AddDateButton = New System.Windows.Forms.Button()
        Me.AddTimeButton = New System.Windows.Forms.Button()
        Me.AddPathButton = New System.Windows.Forms.Button()
        Me.ContentBox = New System.Windows.Forms.TextBox()
        Me.ContentLabel = New System.Windows.Forms.Label()
        Me.SourceFolderDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.OutputLabel = New System.Windows.Forms.Label()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.OutputPathBox = New System.Windows.Forms.TextBox()
        Me.SaveFolderDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.GeneratePdfButton = New System.Windows.Forms.Button()
        Me.SecondContentLabel = New System.Windows.Forms.Label()
        Me.SecondContentBox = New System.Windows.Forms.TextBox()
        Me.BarcodeTypeBox = New System.Windows.Forms.ComboBox()
        Me.BarcodeTypeLabel = New System.Windows.Forms.Label()
        Me.FooterPictureBox = New System.Windows.Forms.PictureBox()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        resources.ApplyResources(Me.TitleLabel, "Label1")
        Me.TitleLabel.Name = "Label1"
        '
        'UserNameLabel
        '
        resources.ApplyResources(Me.UserNameLabel, "Label2")
        Me.UserNameLabel.Name = "Label2"
        '
        'ComputerNameLabel
        '
        resources.ApplyResources(Me.ComputerNameLabel, "Label3")
        Me.ComputerNameLabel.Name = "Label3"
        '
        'DateLabel
        '
        resources.ApplyResources(Me.DateLabel, "Label4")
        Me.DateLabel.Name = "Label4"
        '
        'BrowseFolderButton
        '
        resources.ApplyResources(Me.BrowseFolderButton, "Button1")
        Me.BrowseFolderButton.Name = "Button1"
        Me.BrowseFolderButton.UseVisualStyleBackColor = True
        '
        'SelectedPathBox
        '
        resources.ApplyResources(Me.SelectedPathBox, "TextBox1")
        Me.SelectedPathBox.Name = "TextBox1"
        '
        'PathLabel
        '
        resources.ApplyResources(Me.PathLabel, "Label5")
        Me.PathLabel.Name = "Label5"
        '
        'UserNameBox
        '
        resources.ApplyResources(Me.UserNameBox, "TextBox2")
        Me.UserNameBox.Name = "TextBox2"
        '
        'ComputerNameBox
        '
        resources.ApplyResources(Me.ComputerNameBox, "TextBox3")
        Me.ComputerNameBox.Name = "TextBox3"
        '
        'DateBox
        '
        resources.ApplyResources(Me.DateBox, "TextBox4")
        Me.DateBox.Name = "TextBox4"
        '
        'TimeBox
        '
        resources.ApplyResources(Me.TimeBox, "TextBox5")
        Me.TimeBox.Name = "TextBox5"
        '
        'AddUserNameButton
        '
        resources.ApplyResources(Me.AddUserNameButton, "Button2")
        Me.AddUserNameButton.Name = "Button2"
        Me.AddUserNameButton.UseVisualStyleBackColor = True
        '
        'AddComputerNameButton
        '
        resources.ApplyResources(Me.AddComputerNameButton, "Button3")
        Me.AddComputerNameButton.Name = "Button3"
        Me.AddComputerNameButton.UseVisualStyleBackColor = True
        '
        'AddDateButton
        '
        resources.ApplyResources(Me.AddDateButton, "Button4")
        Me.AddDateButton.Name = "Button4"
        Me.AddDateButton.UseVisualStyleBackColor = True
        '
        'AddTimeButton
        '
        resources.ApplyResources(Me.AddTimeButton, "Button5")
        Me.AddTimeButton.Name = "Button5"
        Me.AddTimeButton.UseVisualStyleBackColor = True
        '
        'AddPathButton
        '
        resources.ApplyResources(Me.AddPathButton, "Button6")
        Me.AddPathButton.Name = "Button6"
        Me.AddPathButton.UseVisualStyleBackColor = True
        '
        'ContentBox
        '
        resources.ApplyResources(Me.ContentBox, "TextBox6")
        Me.ContentBox.Name = "TextBox6"
        '
        'ContentLabel
        '
        resources.ApplyResources(Me.ContentLabel, "Label6")
        Me.ContentLabel.Name = "Label6"
        '
        'SourceFolderDialog
        '
        resources.ApplyResources(Me.SourceFolderDialog, "FolderBrowserDialog1")
        '
        'LogoPictureBox
        '
        resources.ApplyResources(Me.LogoPictureBox, "PictureBox1")
        Me.LogoPictureBox.Name = "PictureBox1"
        Me.LogoPictureBox.TabStop = False
        '
        'OutputLabel
        '
        resources.ApplyResources(Me.OutputLabel, "Label7")
        Me.OutputLabel.Name = "Label7"
        '
        'SaveButton
        '
        resources.ApplyResources(Me.SaveButton, "Button7")
        Me.SaveButton.Name = "Button7"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'OutputPathBox
        '
        resources.ApplyResources(Me.OutputPathBox, "TextBox7")
        Me.OutputPathBox.Name = "TextBox7"
        '
        'SaveFolderDialog
        '
        resources.ApplyResources(Me.SaveFolderDialog, "FolderBrowserDialog2")
        '
        'GeneratePdfButton
        '
        resources.ApplyResources(Me.GeneratePdfButton, "Button8")
        Me.GeneratePdfButton.Name = "Button8"
        Me.GeneratePdfButton.UseVisualStyleBackColor = True
        '
        'SecondContentLabel
        '
        resources.ApplyResources(Me.SecondContentLabel, "Label8")
        Me.SecondContentLabel.Name = "Label8"
        '
        'SecondContentBox
        '
        resources.ApplyResources(Me.SecondContentBox, "TextBox8")
        Me.SecondContentBox.Name = "TextBox8"
        '
        'BarcodeTypeBox
        '
        resources.ApplyResources(Me.BarcodeTypeBox, "ComboBox1")
        Me.BarcodeTypeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BarcodeTypeBox.FormattingEnabled = True
        Me.BarcodeTypeBox.Items.AddRange(New Object() {resources.GetString("ComboBox1.Items"), resources.GetString("ComboBox1.Items1"), resources.GetString("ComboBox1.Items2"), resources.GetString("ComboBox1.Items3")})
        Me.BarcodeTypeBox.Name = "ComboBox1"
        '
        'BarcodeTypeLabel
        '
        resources.ApplyResources(Me.BarcodeTypeLabel, "Label9")
        Me.BarcodeTypeLabel.Name = "Label9"
        '
        'FooterPictureBox
        '
        resources.ApplyResources(Me.FooterPictureBox, "PictureBox2")
        Me.FooterPictureBox.Name = "PictureBox2"
        Me.FooterPictureBox.TabStop = False
        '
        'Seperator
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.FooterPictureBox)
        Me.Controls.Add(Me.BarcodeTypeLabel)
        Me.Controls.Add(Me.BarcodeTypeBox)
        Me.Controls.Add(Me.SecondContentLabel)
        Me.Controls.Add(Me.SecondContentBox)
        Me.Controls.Add(Me.GeneratePdfButton)
        Me.Controls.Add(Me.OutputLabel)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.OutputPathBox)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.ContentLabel)
        Me.Controls.Add(Me.ContentBox)
        Me.Controls.Add(Me.AddPathButton)
        Me.Controls.Add(Me.AddTimeButton)
        Me.Controls.Add(Me.AddDateButton)
        Me.Controls.Add(Me.AddComputerNameButton)
        Me.Controls.Add(Me.AddUserNameButton)
        Me.Controls.Add(Me.TimeBox)
        Me.Controls.Add(Me.DateBox)
        Me.Controls.Add(Me.ComputerNameBox)
        Me.Controls.Add(Me.UserNameBox)
        Me.Controls.Add(Me.PathLabel)
        Me.Controls.Add(Me.BrowseFolderButton)
        Me.Controls.Add(Me.SelectedPathBox)
        Me.Controls.Add(Me.DateLabel)
        Me.Controls.Add(Me.ComputerNameLabel)
        Me.Controls.Add(Me.UserNameLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Name = "Seperator"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TitleLabel As Label
    Friend WithEvents UserNameLabel As Label
    Friend WithEvents ComputerNameLabel As Label
    Friend WithEvents DateLabel As Label
    Friend WithEvents BrowseFolderButton As Button
    Friend WithEvents SelectedPathBox As TextBox
    Friend WithEvents PathLabel As Label
    Friend WithEvents UserNameBox As TextBox
    Friend WithEvents ComputerNameBox As TextBox
    Friend WithEvents DateBox As TextBox
    Friend WithEvents TimeBox As TextBox
    Friend WithEvents AddUserNameButton As Button
    Friend WithEvents AddComputerNameButton As Button
    Friend WithEvents AddDateButton As Button
    Friend WithEvents AddTimeButton As Button
    Friend WithEvents AddPathButton As Button
    Friend WithEvents ContentBox As TextBox
    Friend WithEvents ContentLabel As Label
    Friend WithEvents SourceFolderDialog As FolderBrowserDialog
    Friend WithEvents LogoPictureBox As PictureBox
    Friend WithEvents OutputLabel As Label
    Friend WithEvents SaveButton As Button
    Friend WithEvents OutputPathBox As TextBox
    Friend WithEvents SaveFolderDialog As FolderBrowserDialog
    Friend WithEvents GeneratePdfButton As Button
    Friend WithEvents SecondContentLabel As Label
    Friend WithEvents SecondContentBox As TextBox
    Friend WithEvents BarcodeTypeBox As ComboBox
    Friend WithEvents BarcodeTypeLabel As Label
    Friend WithEvents FooterPictureBox As PictureBox
End Class
