<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelvoLio_Helper
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelvoLio_Helper))
        Me.txbSelvoLioComment = New System.Windows.Forms.TextBox()
        Me.Label141 = New System.Windows.Forms.Label()
        Me.txbSelvoLioFilename = New System.Windows.Forms.TextBox()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.txbSelvoLioReference = New System.Windows.Forms.TextBox()
        Me.Label139 = New System.Windows.Forms.Label()
        Me.btnSetSelvoLioImportFolder = New System.Windows.Forms.Button()
        Me.ddlSelvoLioReferenceVariables = New System.Windows.Forms.ComboBox()
        Me.Label145 = New System.Windows.Forms.Label()
        Me.txbSelvoLioImportFolder = New System.Windows.Forms.TextBox()
        Me.btnStore = New System.Windows.Forms.Button()
        Me.fbdSelvoLioImportFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ddlSelvoLioFilenameVariables = New System.Windows.Forms.ComboBox()
        Me.ddlSelvoLioCommentVariables = New System.Windows.Forms.ComboBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'txbSelvoLioComment
        '
        resources.ApplyResources(Me.txbSelvoLioComment, "txbSelvoLioComment")
        Me.txbSelvoLioComment.Name = "txbSelvoLioComment"
        '
        'Label141
        '
        resources.ApplyResources(Me.Label141, "Label141")
        Me.Label141.Name = "Label141"
        '
        'txbSelvoLioFilename
        '
        resources.ApplyResources(Me.txbSelvoLioFilename, "txbSelvoLioFilename")
        Me.txbSelvoLioFilename.Name = "txbSelvoLioFilename"
        '
        'Label140
        '
        resources.ApplyResources(Me.Label140, "Label140")
        Me.Label140.Name = "Label140"
        '
        'txbSelvoLioReference
        '
        resources.ApplyResources(Me.txbSelvoLioReference, "txbSelvoLioReference")
        Me.txbSelvoLioReference.Name = "txbSelvoLioReference"
        '
        'Label139
        '
        resources.ApplyResources(Me.Label139, "Label139")
        Me.Label139.Name = "Label139"
        '
        'btnSetSelvoLioImportFolder
        '
        resources.ApplyResources(Me.btnSetSelvoLioImportFolder, "btnSetSelvoLioImportFolder")
        Me.btnSetSelvoLioImportFolder.Name = "btnSetSelvoLioImportFolder"
        Me.btnSetSelvoLioImportFolder.UseVisualStyleBackColor = True
        '
        'ddlSelvoLioReferenceVariables
        '
        Me.ddlSelvoLioReferenceVariables.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ddlSelvoLioReferenceVariables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlSelvoLioReferenceVariables.FormattingEnabled = True
        Me.ddlSelvoLioReferenceVariables.Items.AddRange(New Object() {resources.GetString("ddlSelvoLioReferenceVariables.Items"), resources.GetString("ddlSelvoLioReferenceVariables.Items1"), resources.GetString("ddlSelvoLioReferenceVariables.Items2"), resources.GetString("ddlSelvoLioReferenceVariables.Items3"), resources.GetString("ddlSelvoLioReferenceVariables.Items4"), resources.GetString("ddlSelvoLioReferenceVariables.Items5"), resources.GetString("ddlSelvoLioReferenceVariables.Items6"), resources.GetString("ddlSelvoLioReferenceVariables.Items7"), resources.GetString("ddlSelvoLioReferenceVariables.Items8"), resources.GetString("ddlSelvoLioReferenceVariables.Items9"), resources.GetString("ddlSelvoLioReferenceVariables.Items10"), resources.GetString("ddlSelvoLioReferenceVariables.Items11"), resources.GetString("ddlSelvoLioReferenceVariables.Items12"), resources.GetString("ddlSelvoLioReferenceVariables.Items13"), resources.GetString("ddlSelvoLioReferenceVariables.Items14")})
        resources.ApplyResources(Me.ddlSelvoLioReferenceVariables, "ddlSelvoLioReferenceVariables")
        Me.ddlSelvoLioReferenceVariables.Name = "ddlSelvoLioReferenceVariables"
        '
        'Label145
        '
        resources.ApplyResources(Me.Label145, "Label145")
        Me.Label145.Name = "Label145"
        '
        'txbSelvoLioImportFolder
        '
        resources.ApplyResources(Me.txbSelvoLioImportFolder, "txbSelvoLioImportFolder")
        Me.txbSelvoLioImportFolder.Name = "txbSelvoLioImportFolder"
        '
        'btnStore
        '
        resources.ApplyResources(Me.btnStore, "btnStore")
        Me.btnStore.Name = "btnStore"
        Me.btnStore.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ddlSelvoLioFilenameVariables
        '
        Me.ddlSelvoLioFilenameVariables.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ddlSelvoLioFilenameVariables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlSelvoLioFilenameVariables.FormattingEnabled = True
        Me.ddlSelvoLioFilenameVariables.Items.AddRange(New Object() {resources.GetString("ddlSelvoLioFilenameVariables.Items"), resources.GetString("ddlSelvoLioFilenameVariables.Items1"), resources.GetString("ddlSelvoLioFilenameVariables.Items2"), resources.GetString("ddlSelvoLioFilenameVariables.Items3"), resources.GetString("ddlSelvoLioFilenameVariables.Items4"), resources.GetString("ddlSelvoLioFilenameVariables.Items5"), resources.GetString("ddlSelvoLioFilenameVariables.Items6"), resources.GetString("ddlSelvoLioFilenameVariables.Items7"), resources.GetString("ddlSelvoLioFilenameVariables.Items8"), resources.GetString("ddlSelvoLioFilenameVariables.Items9"), resources.GetString("ddlSelvoLioFilenameVariables.Items10"), resources.GetString("ddlSelvoLioFilenameVariables.Items11"), resources.GetString("ddlSelvoLioFilenameVariables.Items12"), resources.GetString("ddlSelvoLioFilenameVariables.Items13"), resources.GetString("ddlSelvoLioFilenameVariables.Items14")})
        resources.ApplyResources(Me.ddlSelvoLioFilenameVariables, "ddlSelvoLioFilenameVariables")
        Me.ddlSelvoLioFilenameVariables.Name = "ddlSelvoLioFilenameVariables"
        '
        'ddlSelvoLioCommentVariables
        '
        Me.ddlSelvoLioCommentVariables.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ddlSelvoLioCommentVariables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlSelvoLioCommentVariables.FormattingEnabled = True
        Me.ddlSelvoLioCommentVariables.Items.AddRange(New Object() {resources.GetString("ddlSelvoLioCommentVariables.Items"), resources.GetString("ddlSelvoLioCommentVariables.Items1"), resources.GetString("ddlSelvoLioCommentVariables.Items2"), resources.GetString("ddlSelvoLioCommentVariables.Items3"), resources.GetString("ddlSelvoLioCommentVariables.Items4"), resources.GetString("ddlSelvoLioCommentVariables.Items5"), resources.GetString("ddlSelvoLioCommentVariables.Items6"), resources.GetString("ddlSelvoLioCommentVariables.Items7"), resources.GetString("ddlSelvoLioCommentVariables.Items8"), resources.GetString("ddlSelvoLioCommentVariables.Items9"), resources.GetString("ddlSelvoLioCommentVariables.Items10"), resources.GetString("ddlSelvoLioCommentVariables.Items11"), resources.GetString("ddlSelvoLioCommentVariables.Items12"), resources.GetString("ddlSelvoLioCommentVariables.Items13"), resources.GetString("ddlSelvoLioCommentVariables.Items14")})
        resources.ApplyResources(Me.ddlSelvoLioCommentVariables, "ddlSelvoLioCommentVariables")
        Me.ddlSelvoLioCommentVariables.Name = "ddlSelvoLioCommentVariables"
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        resources.ApplyResources(Me.CheckBox2, "CheckBox2")
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'SelvoLio_Helper
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.ddlSelvoLioCommentVariables)
        Me.Controls.Add(Me.ddlSelvoLioFilenameVariables)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStore)
        Me.Controls.Add(Me.txbSelvoLioComment)
        Me.Controls.Add(Me.Label141)
        Me.Controls.Add(Me.txbSelvoLioFilename)
        Me.Controls.Add(Me.Label140)
        Me.Controls.Add(Me.txbSelvoLioReference)
        Me.Controls.Add(Me.Label139)
        Me.Controls.Add(Me.btnSetSelvoLioImportFolder)
        Me.Controls.Add(Me.ddlSelvoLioReferenceVariables)
        Me.Controls.Add(Me.Label145)
        Me.Controls.Add(Me.txbSelvoLioImportFolder)
        Me.Name = "SelvoLio_Helper"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txbSelvoLioComment As TextBox
    Friend WithEvents Label141 As Label
    Friend WithEvents txbSelvoLioFilename As TextBox
    Friend WithEvents Label140 As Label
    Friend WithEvents txbSelvoLioReference As TextBox
    Friend WithEvents Label139 As Label
    Friend WithEvents btnSetSelvoLioImportFolder As Button
    Friend WithEvents ddlSelvoLioReferenceVariables As ComboBox
    Friend WithEvents Label145 As Label
    Friend WithEvents txbSelvoLioImportFolder As TextBox
    Friend WithEvents btnStore As Button
    Friend WithEvents fbdSelvoLioImportFolder As FolderBrowserDialog
    Friend WithEvents Label1 As Label
    Friend WithEvents ddlSelvoLioFilenameVariables As ComboBox
    Friend WithEvents ddlSelvoLioCommentVariables As ComboBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
End Class
