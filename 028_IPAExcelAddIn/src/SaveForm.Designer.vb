<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FIlenameBox = New System.Windows.Forms.TextBox()
        Me.DoctypeCBX = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RaumCBX = New System.Windows.Forms.ComboBox()
        Me.BoxCBX = New System.Windows.Forms.ComboBox()
        Me.AkteCBX = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PdfSaveBtn = New System.Windows.Forms.Button()
        Me.DOCXSaveBtn = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lgn_btn = New System.Windows.Forms.Button()
        Me.user_txbx = New System.Windows.Forms.TextBox()
        Me.passwd_txbx = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Dokumentenname:"
        '
        'FIlenameBox
        '
        Me.FIlenameBox.Location = New System.Drawing.Point(109, 71)
        Me.FIlenameBox.Name = "FIlenameBox"
        Me.FIlenameBox.Size = New System.Drawing.Size(240, 20)
        Me.FIlenameBox.TabIndex = 1
        '
        'DoctypeCBX
        '
        Me.DoctypeCBX.FormattingEnabled = True
        Me.DoctypeCBX.Location = New System.Drawing.Point(109, 97)
        Me.DoctypeCBX.Name = "DoctypeCBX"
        Me.DoctypeCBX.Size = New System.Drawing.Size(240, 21)
        Me.DoctypeCBX.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Dokumententyp:"
        '
        'RaumCBX
        '
        Me.RaumCBX.FormattingEnabled = True
        Me.RaumCBX.Location = New System.Drawing.Point(109, 124)
        Me.RaumCBX.Name = "RaumCBX"
        Me.RaumCBX.Size = New System.Drawing.Size(240, 21)
        Me.RaumCBX.TabIndex = 4
        '
        'BoxCBX
        '
        Me.BoxCBX.FormattingEnabled = True
        Me.BoxCBX.Location = New System.Drawing.Point(109, 151)
        Me.BoxCBX.Name = "BoxCBX"
        Me.BoxCBX.Size = New System.Drawing.Size(240, 21)
        Me.BoxCBX.TabIndex = 5
        '
        'AkteCBX
        '
        Me.AkteCBX.FormattingEnabled = True
        Me.AkteCBX.Location = New System.Drawing.Point(109, 178)
        Me.AkteCBX.Name = "AkteCBX"
        Me.AkteCBX.Size = New System.Drawing.Size(240, 21)
        Me.AkteCBX.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 127)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Raum:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 154)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(28, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Box:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 181)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Akte:"
        '
        'PdfSaveBtn
        '
        Me.PdfSaveBtn.Location = New System.Drawing.Point(21, 344)
        Me.PdfSaveBtn.Name = "PdfSaveBtn"
        Me.PdfSaveBtn.Size = New System.Drawing.Size(340, 23)
        Me.PdfSaveBtn.TabIndex = 10
        Me.PdfSaveBtn.Text = "Als PDF speichern"
        Me.PdfSaveBtn.UseVisualStyleBackColor = True
        '
        'DOCXSaveBtn
        '
        Me.DOCXSaveBtn.Location = New System.Drawing.Point(21, 373)
        Me.DOCXSaveBtn.Name = "DOCXSaveBtn"
        Me.DOCXSaveBtn.Size = New System.Drawing.Size(340, 23)
        Me.DOCXSaveBtn.TabIndex = 11
        Me.DOCXSaveBtn.Text = "Als XLSX speichern"
        Me.DOCXSaveBtn.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.IPA_ExcelAddIn.My.Resources.Resources.Logo_IPA_Suite_2000x506
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(349, 82)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 12
        Me.PictureBox1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.passwd_txbx)
        Me.GroupBox1.Controls.Add(Me.user_txbx)
        Me.GroupBox1.Controls.Add(Me.FIlenameBox)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.DoctypeCBX)
        Me.GroupBox1.Controls.Add(Me.RaumCBX)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.BoxCBX)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.AkteCBX)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 100)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(359, 209)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Eigenschaften"
        '
        'lgn_btn
        '
        Me.lgn_btn.Location = New System.Drawing.Point(21, 315)
        Me.lgn_btn.Name = "lgn_btn"
        Me.lgn_btn.Size = New System.Drawing.Size(340, 23)
        Me.lgn_btn.TabIndex = 14
        Me.lgn_btn.Text = "Login"
        Me.lgn_btn.UseVisualStyleBackColor = True
        '
        'user_txbx
        '
        Me.user_txbx.Location = New System.Drawing.Point(109, 19)
        Me.user_txbx.Name = "user_txbx"
        Me.user_txbx.Size = New System.Drawing.Size(240, 20)
        Me.user_txbx.TabIndex = 10
        '
        'passwd_txbx
        '
        Me.passwd_txbx.Location = New System.Drawing.Point(109, 45)
        Me.passwd_txbx.Name = "passwd_txbx"
        Me.passwd_txbx.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.passwd_txbx.Size = New System.Drawing.Size(240, 20)
        Me.passwd_txbx.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Username:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(53, 13)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Passwort:"
        '
        'SaveForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(373, 408)
        Me.Controls.Add(Me.lgn_btn)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.DOCXSaveBtn)
        Me.Controls.Add(Me.PdfSaveBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SaveForm"
        Me.Text = "IPA-Suite ExcelAddIn"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents FIlenameBox As TextBox
    Friend WithEvents DoctypeCBX As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents RaumCBX As ComboBox
    Friend WithEvents BoxCBX As ComboBox
    Friend WithEvents AkteCBX As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents PdfSaveBtn As Button
    Friend WithEvents DOCXSaveBtn As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents passwd_txbx As TextBox
    Friend WithEvents user_txbx As TextBox
    Friend WithEvents lgn_btn As Button

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class PropertiesSaveForm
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
            Me.Label1 = New System.Windows.Forms.Label()
            Me.FIlenameBox = New System.Windows.Forms.TextBox()
            Me.DoctypeCBX = New System.Windows.Forms.ComboBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.RaumCBX = New System.Windows.Forms.ComboBox()
            Me.BoxCBX = New System.Windows.Forms.ComboBox()
            Me.AkteCBX = New System.Windows.Forms.ComboBox()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Label5 = New System.Windows.Forms.Label()
            Me.PdfSaveBtn = New System.Windows.Forms.Button()
            Me.DOCXSaveBtn = New System.Windows.Forms.Button()
            Me.PictureBox1 = New System.Windows.Forms.PictureBox()
            Me.GroupBox1 = New System.Windows.Forms.GroupBox()
            CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupBox1.SuspendLayout()
            Me.SuspendLayout()
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(6, 22)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(97, 13)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "Mappenname:"
            '
            'FIlenameBox
            '
            Me.FIlenameBox.Location = New System.Drawing.Point(109, 19)
            Me.FIlenameBox.Name = "FIlenameBox"
            Me.FIlenameBox.Size = New System.Drawing.Size(240, 20)
            Me.FIlenameBox.TabIndex = 1
            '
            'DoctypeCBX
            '
            Me.DoctypeCBX.FormattingEnabled = True
            Me.DoctypeCBX.Location = New System.Drawing.Point(109, 45)
            Me.DoctypeCBX.Name = "DoctypeCBX"
            Me.DoctypeCBX.Size = New System.Drawing.Size(240, 21)
            Me.DoctypeCBX.TabIndex = 2
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(6, 48)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(85, 13)
            Me.Label2.TabIndex = 3
            Me.Label2.Text = "Dokumententyp:"
            '
            'RaumCBX
            '
            Me.RaumCBX.FormattingEnabled = True
            Me.RaumCBX.Location = New System.Drawing.Point(109, 72)
            Me.RaumCBX.Name = "RaumCBX"
            Me.RaumCBX.Size = New System.Drawing.Size(240, 21)
            Me.RaumCBX.TabIndex = 4
            '
            'BoxCBX
            '
            Me.BoxCBX.FormattingEnabled = True
            Me.BoxCBX.Location = New System.Drawing.Point(109, 99)
            Me.BoxCBX.Name = "BoxCBX"
            Me.BoxCBX.Size = New System.Drawing.Size(240, 21)
            Me.BoxCBX.TabIndex = 5
            '
            'AkteCBX
            '
            Me.AkteCBX.FormattingEnabled = True
            Me.AkteCBX.Location = New System.Drawing.Point(109, 126)
            Me.AkteCBX.Name = "AkteCBX"
            Me.AkteCBX.Size = New System.Drawing.Size(240, 21)
            Me.AkteCBX.TabIndex = 6
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(6, 75)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(38, 13)
            Me.Label3.TabIndex = 7
            Me.Label3.Text = "Raum:"
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(6, 102)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(28, 13)
            Me.Label4.TabIndex = 8
            Me.Label4.Text = "Box:"
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.Location = New System.Drawing.Point(6, 129)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(32, 13)
            Me.Label5.TabIndex = 9
            Me.Label5.Text = "Akte:"
            '
            'PdfSaveBtn
            '
            Me.PdfSaveBtn.Location = New System.Drawing.Point(21, 280)
            Me.PdfSaveBtn.Name = "PdfSaveBtn"
            Me.PdfSaveBtn.Size = New System.Drawing.Size(340, 23)
            Me.PdfSaveBtn.TabIndex = 10
            Me.PdfSaveBtn.Text = "Als PDF speichern"
            Me.PdfSaveBtn.UseVisualStyleBackColor = True
            '
            'DOCXSaveBtn
            '
            Me.DOCXSaveBtn.Location = New System.Drawing.Point(21, 309)
            Me.DOCXSaveBtn.Name = "DOCXSaveBtn"
            Me.DOCXSaveBtn.Size = New System.Drawing.Size(340, 23)
            Me.DOCXSaveBtn.TabIndex = 11
            Me.DOCXSaveBtn.Text = "Als XLSX speichern"
            Me.DOCXSaveBtn.UseVisualStyleBackColor = True
            '
            'PictureBox1
            '
            Me.PictureBox1.Image = Global.IPA_ExcelAddIn.My.Resources.Resources.Logo_IPA_Suite_2000x506
            Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
            Me.PictureBox1.Name = "PictureBox1"
            Me.PictureBox1.Size = New System.Drawing.Size(349, 82)
            Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
            Me.PictureBox1.TabIndex = 12
            Me.PictureBox1.TabStop = False
            '
            'GroupBox1
            '
            Me.GroupBox1.Controls.Add(Me.FIlenameBox)
            Me.GroupBox1.Controls.Add(Me.Label1)
            Me.GroupBox1.Controls.Add(Me.DoctypeCBX)
            Me.GroupBox1.Controls.Add(Me.RaumCBX)
            Me.GroupBox1.Controls.Add(Me.Label5)
            Me.GroupBox1.Controls.Add(Me.BoxCBX)
            Me.GroupBox1.Controls.Add(Me.Label4)
            Me.GroupBox1.Controls.Add(Me.AkteCBX)
            Me.GroupBox1.Controls.Add(Me.Label3)
            Me.GroupBox1.Controls.Add(Me.Label2)
            Me.GroupBox1.Location = New System.Drawing.Point(12, 100)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(359, 174)
            Me.GroupBox1.TabIndex = 13
            Me.GroupBox1.TabStop = False
            Me.GroupBox1.Text = "Eigenschaften"
            '
            'SaveForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(373, 343)
            Me.Controls.Add(Me.GroupBox1)
            Me.Controls.Add(Me.PictureBox1)
            Me.Controls.Add(Me.DOCXSaveBtn)
            Me.Controls.Add(Me.PdfSaveBtn)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "SaveForm"
            Me.Text = "IPA-Suite ExcelAddIn"
            CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupBox1.ResumeLayout(False)
            Me.GroupBox1.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents Label1 As Label
        Friend WithEvents FIlenameBox As TextBox
        Friend WithEvents DoctypeCBX As ComboBox
        Friend WithEvents Label2 As Label
        Friend WithEvents RaumCBX As ComboBox
        Friend WithEvents BoxCBX As ComboBox
        Friend WithEvents AkteCBX As ComboBox
        Friend WithEvents Label3 As Label
        Friend WithEvents Label4 As Label
        Friend WithEvents Label5 As Label
        Friend WithEvents PdfSaveBtn As Button
        Friend WithEvents DOCXSaveBtn As Button
        Friend WithEvents PictureBox1 As PictureBox
        Friend WithEvents GroupBox1 As GroupBox
    End Class
End Class
