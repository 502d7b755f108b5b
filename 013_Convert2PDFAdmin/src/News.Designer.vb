<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class News
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(News))
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.pbxOK = New System.Windows.Forms.PictureBox()
        Me.chbDoNot = New System.Windows.Forms.CheckBox()
        CType(Me.pbxOK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'WebBrowser1
        '
        resources.ApplyResources(Me.WebBrowser1, "WebBrowser1")
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Url = New System.Uri("", System.UriKind.Relative)
        '
        'pbxOK
        '
        resources.ApplyResources(Me.pbxOK, "pbxOK")
        Me.pbxOK.Name = "pbxOK"
        Me.pbxOK.TabStop = False
        '
        'chbDoNot
        '
        resources.ApplyResources(Me.chbDoNot, "chbDoNot")
        Me.chbDoNot.Checked = True
        Me.chbDoNot.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbDoNot.Name = "chbDoNot"
        Me.chbDoNot.UseVisualStyleBackColor = True
        '
        'News
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.chbDoNot)
        Me.Controls.Add(Me.pbxOK)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.Splitter1)
        Me.Name = "News"
        CType(Me.pbxOK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Splitter1 As Splitter
    Friend WithEvents chbDoNotShowAgain As CheckBox
    Friend WithEvents WebBrowser1 As WebBrowser
    Friend WithEvents pbxOK As PictureBox
    Friend WithEvents chbDoNot As CheckBox
End Class
