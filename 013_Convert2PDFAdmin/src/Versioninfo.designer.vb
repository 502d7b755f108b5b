<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Versioninfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Versioninfo))
        Me.txbInfo = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txbInfo
        '
        Me.txbInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txbInfo.Font = New System.Drawing.Font("Verdana", 10.0!)
        Me.txbInfo.Location = New System.Drawing.Point(0, 0)
        Me.txbInfo.Multiline = True
        Me.txbInfo.Name = "txbInfo"
        Me.txbInfo.ReadOnly = True
        Me.txbInfo.Size = New System.Drawing.Size(584, 489)
        Me.txbInfo.TabIndex = 0
        '
        'Versioninfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(584, 489)
        Me.Controls.Add(Me.txbInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Versioninfo"
        Me.Text = "Versioninfo"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txbInfo As TextBox
End Class
