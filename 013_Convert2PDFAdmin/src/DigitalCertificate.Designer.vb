<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DigitalCertificate
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DigitalCertificate))
        Me.btndsSignatureStamp = New System.Windows.Forms.Button()
        Me.txbdsImageSignature = New System.Windows.Forms.TextBox()
        Me.txbdsHeight = New System.Windows.Forms.TextBox()
        Me.txbdsWidth = New System.Windows.Forms.TextBox()
        Me.txbdsDestYBottomLeft = New System.Windows.Forms.TextBox()
        Me.txbdsDestXBottomLeft = New System.Windows.Forms.TextBox()
        Me.txbdsContactInfo = New System.Windows.Forms.TextBox()
        Me.txbdsSignaturePassword = New System.Windows.Forms.TextBox()
        Me.btndsSelectPFX = New System.Windows.Forms.Button()
        Me.txbdsPfxFile = New System.Windows.Forms.TextBox()
        Me.Label186 = New System.Windows.Forms.Label()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.Label184 = New System.Windows.Forms.Label()
        Me.Label183 = New System.Windows.Forms.Label()
        Me.chbdsValidationMark = New System.Windows.Forms.CheckBox()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.Label178 = New System.Windows.Forms.Label()
        Me.Label179 = New System.Windows.Forms.Label()
        Me.txbdsSignerName = New System.Windows.Forms.TextBox()
        Me.Label180 = New System.Windows.Forms.Label()
        Me.chbdsSignatureWithStamp = New System.Windows.Forms.CheckBox()
        Me.txbdsLocation = New System.Windows.Forms.TextBox()
        Me.txbdsReason = New System.Windows.Forms.TextBox()
        Me.Label181 = New System.Windows.Forms.Label()
        Me.Label182 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ofddsSelectPFX = New System.Windows.Forms.OpenFileDialog()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ddldsCertificationLevel = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'btndsSignatureStamp
        '
        resources.ApplyResources(Me.btndsSignatureStamp, "btndsSignatureStamp")
        Me.btndsSignatureStamp.Name = "btndsSignatureStamp"
        Me.btndsSignatureStamp.UseVisualStyleBackColor = True
        '
        'txbdsImageSignature
        '
        resources.ApplyResources(Me.txbdsImageSignature, "txbdsImageSignature")
        Me.txbdsImageSignature.Name = "txbdsImageSignature"
        '
        'txbdsHeight
        '
        resources.ApplyResources(Me.txbdsHeight, "txbdsHeight")
        Me.txbdsHeight.Name = "txbdsHeight"
        '
        'txbdsWidth
        '
        resources.ApplyResources(Me.txbdsWidth, "txbdsWidth")
        Me.txbdsWidth.Name = "txbdsWidth"
        '
        'txbdsDestYBottomLeft
        '
        resources.ApplyResources(Me.txbdsDestYBottomLeft, "txbdsDestYBottomLeft")
        Me.txbdsDestYBottomLeft.Name = "txbdsDestYBottomLeft"
        '
        'txbdsDestXBottomLeft
        '
        resources.ApplyResources(Me.txbdsDestXBottomLeft, "txbdsDestXBottomLeft")
        Me.txbdsDestXBottomLeft.Name = "txbdsDestXBottomLeft"
        '
        'txbdsContactInfo
        '
        resources.ApplyResources(Me.txbdsContactInfo, "txbdsContactInfo")
        Me.txbdsContactInfo.Name = "txbdsContactInfo"
        '
        'txbdsSignaturePassword
        '
        resources.ApplyResources(Me.txbdsSignaturePassword, "txbdsSignaturePassword")
        Me.txbdsSignaturePassword.Name = "txbdsSignaturePassword"
        '
        'btndsSelectPFX
        '
        resources.ApplyResources(Me.btndsSelectPFX, "btndsSelectPFX")
        Me.btndsSelectPFX.Name = "btndsSelectPFX"
        Me.btndsSelectPFX.UseVisualStyleBackColor = True
        '
        'txbdsPfxFile
        '
        resources.ApplyResources(Me.txbdsPfxFile, "txbdsPfxFile")
        Me.txbdsPfxFile.Name = "txbdsPfxFile"
        '
        'Label186
        '
        resources.ApplyResources(Me.Label186, "Label186")
        Me.Label186.Name = "Label186"
        '
        'Label185
        '
        resources.ApplyResources(Me.Label185, "Label185")
        Me.Label185.Name = "Label185"
        '
        'Label184
        '
        resources.ApplyResources(Me.Label184, "Label184")
        Me.Label184.Name = "Label184"
        '
        'Label183
        '
        resources.ApplyResources(Me.Label183, "Label183")
        Me.Label183.Name = "Label183"
        '
        'chbdsValidationMark
        '
        resources.ApplyResources(Me.chbdsValidationMark, "chbdsValidationMark")
        Me.chbdsValidationMark.Checked = True
        Me.chbdsValidationMark.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbdsValidationMark.Name = "chbdsValidationMark"
        Me.chbdsValidationMark.UseVisualStyleBackColor = True
        '
        'Label177
        '
        resources.ApplyResources(Me.Label177, "Label177")
        Me.Label177.Name = "Label177"
        '
        'Label178
        '
        resources.ApplyResources(Me.Label178, "Label178")
        Me.Label178.Name = "Label178"
        '
        'Label179
        '
        resources.ApplyResources(Me.Label179, "Label179")
        Me.Label179.Name = "Label179"
        '
        'txbdsSignerName
        '
        resources.ApplyResources(Me.txbdsSignerName, "txbdsSignerName")
        Me.txbdsSignerName.Name = "txbdsSignerName"
        '
        'Label180
        '
        resources.ApplyResources(Me.Label180, "Label180")
        Me.Label180.Name = "Label180"
        '
        'chbdsSignatureWithStamp
        '
        resources.ApplyResources(Me.chbdsSignatureWithStamp, "chbdsSignatureWithStamp")
        Me.chbdsSignatureWithStamp.Checked = True
        Me.chbdsSignatureWithStamp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbdsSignatureWithStamp.Name = "chbdsSignatureWithStamp"
        Me.chbdsSignatureWithStamp.UseVisualStyleBackColor = True
        '
        'txbdsLocation
        '
        resources.ApplyResources(Me.txbdsLocation, "txbdsLocation")
        Me.txbdsLocation.Name = "txbdsLocation"
        '
        'txbdsReason
        '
        resources.ApplyResources(Me.txbdsReason, "txbdsReason")
        Me.txbdsReason.Name = "txbdsReason"
        '
        'Label181
        '
        resources.ApplyResources(Me.Label181, "Label181")
        Me.Label181.Name = "Label181"
        '
        'Label182
        '
        resources.ApplyResources(Me.Label182, "Label182")
        Me.Label182.Name = "Label182"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ofddsSelectPFX
        '
        Me.ofddsSelectPFX.FileName = "OpenFileDialog1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'ddldsCertificationLevel
        '
        Me.ddldsCertificationLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddldsCertificationLevel.FormattingEnabled = True
        Me.ddldsCertificationLevel.Items.AddRange(New Object() {resources.GetString("ddldsCertificationLevel.Items"), resources.GetString("ddldsCertificationLevel.Items1"), resources.GetString("ddldsCertificationLevel.Items2"), resources.GetString("ddldsCertificationLevel.Items3")})
        resources.ApplyResources(Me.ddldsCertificationLevel, "ddldsCertificationLevel")
        Me.ddldsCertificationLevel.Name = "ddldsCertificationLevel"
        '
        'DigitalCertificate
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ddldsCertificationLevel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btndsSignatureStamp)
        Me.Controls.Add(Me.txbdsImageSignature)
        Me.Controls.Add(Me.txbdsHeight)
        Me.Controls.Add(Me.txbdsWidth)
        Me.Controls.Add(Me.txbdsDestYBottomLeft)
        Me.Controls.Add(Me.txbdsDestXBottomLeft)
        Me.Controls.Add(Me.txbdsContactInfo)
        Me.Controls.Add(Me.txbdsSignaturePassword)
        Me.Controls.Add(Me.btndsSelectPFX)
        Me.Controls.Add(Me.txbdsPfxFile)
        Me.Controls.Add(Me.Label186)
        Me.Controls.Add(Me.Label185)
        Me.Controls.Add(Me.Label184)
        Me.Controls.Add(Me.Label183)
        Me.Controls.Add(Me.chbdsValidationMark)
        Me.Controls.Add(Me.Label177)
        Me.Controls.Add(Me.Label178)
        Me.Controls.Add(Me.Label179)
        Me.Controls.Add(Me.txbdsSignerName)
        Me.Controls.Add(Me.Label180)
        Me.Controls.Add(Me.chbdsSignatureWithStamp)
        Me.Controls.Add(Me.txbdsLocation)
        Me.Controls.Add(Me.txbdsReason)
        Me.Controls.Add(Me.Label181)
        Me.Controls.Add(Me.Label182)
        Me.Name = "DigitalCertificate"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btndsSignatureStamp As Button
    Friend WithEvents txbdsImageSignature As TextBox
    Friend WithEvents txbdsHeight As TextBox
    Friend WithEvents txbdsWidth As TextBox
    Friend WithEvents txbdsDestYBottomLeft As TextBox
    Friend WithEvents txbdsDestXBottomLeft As TextBox
    Friend WithEvents txbdsContactInfo As TextBox
    Friend WithEvents txbdsSignaturePassword As TextBox
    Friend WithEvents btndsSelectPFX As Button
    Friend WithEvents txbdsPfxFile As TextBox
    Friend WithEvents Label186 As Label
    Friend WithEvents Label185 As Label
    Friend WithEvents Label184 As Label
    Friend WithEvents Label183 As Label
    Friend WithEvents chbdsValidationMark As CheckBox
    Friend WithEvents Label177 As Label
    Friend WithEvents Label178 As Label
    Friend WithEvents Label179 As Label
    Friend WithEvents txbdsSignerName As TextBox
    Friend WithEvents Label180 As Label
    Friend WithEvents chbdsSignatureWithStamp As CheckBox
    Friend WithEvents txbdsLocation As TextBox
    Friend WithEvents txbdsReason As TextBox
    Friend WithEvents Label181 As Label
    Friend WithEvents Label182 As Label
    Friend WithEvents btnSave As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents ofddsSelectPFX As OpenFileDialog
    Friend WithEvents Label2 As Label
    Friend WithEvents ddldsCertificationLevel As ComboBox
End Class
