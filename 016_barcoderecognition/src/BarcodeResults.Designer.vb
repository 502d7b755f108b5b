<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BarcodeResults
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BarcodeResults))
        Me.Show1DButton = New System.Windows.Forms.Button()
        Me.Show2DButton = New System.Windows.Forms.Button()
        Me.ShowQRButton = New System.Windows.Forms.Button()
        Me.ShowPDF417Button = New System.Windows.Forms.Button()
        Me.ShowMicroQRButton = New System.Windows.Forms.Button()
        Me.ShowPatchCodeButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ResultCountLabel = New System.Windows.Forms.Label()
        Me.ResultsPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'Show1DButton
        '
        Me.Show1DButton.Enabled = False
        Me.Show1DButton.Location = New System.Drawing.Point(526, 26)
        Me.Show1DButton.Name = "btnSingle"
        Me.Show1DButton.Size = New System.Drawing.Size(226, 68)
        Me.Show1DButton.TabIndex = 0
        Me.Show1DButton.Text = "1D Barcodes"
        Me.Show1DButton.UseVisualStyleBackColor = True
        '
        'Show2DButton
        '
        Me.Show2DButton.Enabled = False
        Me.Show2DButton.Location = New System.Drawing.Point(526, 100)
        Me.Show2DButton.Name = "btn2D"
        Me.Show2DButton.Size = New System.Drawing.Size(226, 68)
        Me.Show2DButton.TabIndex = 1
        Me.Show2DButton.Text = "2D Barcodes"
        Me.Show2DButton.UseVisualStyleBackColor = True
        '
        'ShowQRButton
        '
        Me.ShowQRButton.Enabled = False
        Me.ShowQRButton.Location = New System.Drawing.Point(526, 174)
        Me.ShowQRButton.Name = "btnQR"
        Me.ShowQRButton.Size = New System.Drawing.Size(226, 68)
        Me.ShowQRButton.TabIndex = 2
        Me.ShowQRButton.Text = "QR Barcodes"
        Me.ShowQRButton.UseVisualStyleBackColor = True
        '
        'ShowPDF417Button
        '
        Me.ShowPDF417Button.Enabled = False
        Me.ShowPDF417Button.Location = New System.Drawing.Point(526, 248)
        Me.ShowPDF417Button.Name = "btnPDF"
        Me.ShowPDF417Button.Size = New System.Drawing.Size(226, 68)
        Me.ShowPDF417Button.TabIndex = 3
        Me.ShowPDF417Button.Text = "PDF417 Barcodes"
        Me.ShowPDF417Button.UseVisualStyleBackColor = True
        '
        'ShowMicroQRButton
        '
        Me.ShowMicroQRButton.Enabled = False
        Me.ShowMicroQRButton.Location = New System.Drawing.Point(526, 322)
        Me.ShowMicroQRButton.Name = "btnMQR"
        Me.ShowMicroQRButton.Size = New System.Drawing.Size(226, 68)
        Me.ShowMicroQRButton.TabIndex = 4
        Me.ShowMicroQRButton.Text = "MicroQR Barcodes"
        Me.ShowMicroQRButton.UseVisualStyleBackColor = True
        '
        'ShowPatchCodeButton
        '
        Me.ShowPatchCodeButton.Enabled = False
        Me.ShowPatchCodeButton.Location = New System.Drawing.Point(526, 396)
        Me.ShowPatchCodeButton.Name = "btnPatchCode"
        Me.ShowPatchCodeButton.Size = New System.Drawing.Size(226, 68)
        Me.ShowPatchCodeButton.TabIndex = 5
        Me.ShowPatchCodeButton.Text = "Patch Codes"
        Me.ShowPatchCodeButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(17, 482)
        Me.CloseButton.Name = "btnOK"
        Me.CloseButton.Size = New System.Drawing.Size(735, 52)
        Me.CloseButton.TabIndex = 6
        Me.CloseButton.Text = "OK"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ResultCountLabel
        '
        Me.ResultCountLabel.AutoSize = True
        Me.ResultCountLabel.Location = New System.Drawing.Point(14, 9)
        Me.ResultCountLabel.Name = "lblTotal"
        Me.ResultCountLabel.Size = New System.Drawing.Size(170, 13)
        Me.ResultCountLabel.TabIndex = 8
        Me.ResultCountLabel.Text = "Total barcodes recognized are:"
        '
        'ResultsPanel
        '
        Me.ResultsPanel.AutoScroll = True
        Me.ResultsPanel.Location = New System.Drawing.Point(17, 26)
        Me.ResultsPanel.Name = "flpCodes"
        Me.ResultsPanel.Size = New System.Drawing.Size(503, 438)
        Me.ResultsPanel.TabIndex = 10
        '
        'BarcodeResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 546)
        Me.Controls.Add(Me.ResultsPanel)
        Me.Controls.Add(Me.ResultCountLabel)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ShowPatchCodeButton)
        Me.Controls.Add(Me.ShowMicroQRButton)
        Me.Controls.Add(Me.ShowPDF417Button)
        Me.Controls.Add(Me.ShowQRButton)
        Me.Controls.Add(Me.Show2DButton)
        Me.Controls.Add(Me.Show1DButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BarcodeResults"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "BarcodeResults"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Show1DButton As Button
    Friend WithEvents Show2DButton As Button
    Friend WithEvents ShowQRButton As Button
    Friend WithEvents ShowPDF417Button As Button
    Friend WithEvents ShowMicroQRButton As Button
    Friend WithEvents ShowPatchCodeButton As Button
    Friend WithEvents CloseButton As Button
    Friend WithEvents ResultCountLabel As Label
    Friend WithEvents ResultsPanel As FlowLayoutPanel
End Class
