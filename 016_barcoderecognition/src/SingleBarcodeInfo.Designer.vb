<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SingleBarcodeInfo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.InfoGroup = New System.Windows.Forms.GroupBox()
        Me.InfoText = New System.Windows.Forms.RichTextBox()
        Me.InfoGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'InfoGroup
        '
        Me.InfoGroup.Controls.Add(Me.InfoText)
        Me.InfoGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoGroup.Location = New System.Drawing.Point(0, 0)
        Me.InfoGroup.Name = "GroupBoxBarcodeInfo"
        Me.InfoGroup.Size = New System.Drawing.Size(454, 122)
        Me.InfoGroup.TabIndex = 0
        Me.InfoGroup.TabStop = False
        '
        'InfoText
        '
        Me.InfoText.BackColor = System.Drawing.SystemColors.Menu
        Me.InfoText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoText.Location = New System.Drawing.Point(3, 16)
        Me.InfoText.Name = "Text_BarcodeInfo"
        Me.InfoText.ReadOnly = True
        Me.InfoText.Size = New System.Drawing.Size(448, 103)
        Me.InfoText.TabIndex = 0
        Me.InfoText.Text = ""
        '
        'SingleBarcodeInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.InfoGroup)
        Me.Name = "SingleBarcodeInfo"
        Me.Size = New System.Drawing.Size(454, 122)
        Me.InfoGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

End Sub
    Friend WithEvents InfoGroup As System.Windows.Forms.GroupBox
    Friend WithEvents InfoText As System.Windows.Forms.RichTextBox
End Class
