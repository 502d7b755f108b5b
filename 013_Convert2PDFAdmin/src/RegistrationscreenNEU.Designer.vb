<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrationscreenNEU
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegistrationscreenNEU))
        Me.btnDeactivateLicense = New System.Windows.Forms.Button()
        Me.lblLicenseKey = New System.Windows.Forms.Label()
        Me.txbLicenseKey = New System.Windows.Forms.TextBox()
        Me.btnActivateLicense = New System.Windows.Forms.Button()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.btnActivateTrial = New System.Windows.Forms.Button()
        Me.btnActivateOffline = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.txbLicensedetails = New System.Windows.Forms.TextBox()
        Me.lblSelvoLioUpgrade = New System.Windows.Forms.Label()
        Me.btnSelvoLioUpgrade = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnDeactivateLicense
        '
        resources.ApplyResources(Me.btnDeactivateLicense, "btnDeactivateLicense")
        Me.btnDeactivateLicense.Name = "btnDeactivateLicense"
        Me.btnDeactivateLicense.UseVisualStyleBackColor = True
        '
        'lblLicenseKey
        '
        resources.ApplyResources(Me.lblLicenseKey, "lblLicenseKey")
        Me.lblLicenseKey.Name = "lblLicenseKey"
        '
        'txbLicenseKey
        '
        resources.ApplyResources(Me.txbLicenseKey, "txbLicenseKey")
        Me.txbLicenseKey.Name = "txbLicenseKey"
        '
        'btnActivateLicense
        '
        resources.ApplyResources(Me.btnActivateLicense, "btnActivateLicense")
        Me.btnActivateLicense.Name = "btnActivateLicense"
        Me.btnActivateLicense.UseVisualStyleBackColor = True
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.Name = "lblDescription"
        '
        'btnActivateTrial
        '
        resources.ApplyResources(Me.btnActivateTrial, "btnActivateTrial")
        Me.btnActivateTrial.Name = "btnActivateTrial"
        Me.btnActivateTrial.UseVisualStyleBackColor = True
        '
        'btnActivateOffline
        '
        resources.ApplyResources(Me.btnActivateOffline, "btnActivateOffline")
        Me.btnActivateOffline.Name = "btnActivateOffline"
        Me.btnActivateOffline.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'txbLicensedetails
        '
        resources.ApplyResources(Me.txbLicensedetails, "txbLicensedetails")
        Me.txbLicensedetails.Name = "txbLicensedetails"
        Me.txbLicensedetails.ReadOnly = True
        '
        'lblSelvoLioUpgrade
        '
        resources.ApplyResources(Me.lblSelvoLioUpgrade, "lblSelvoLioUpgrade")
        Me.lblSelvoLioUpgrade.ForeColor = System.Drawing.Color.Red
        Me.lblSelvoLioUpgrade.Name = "lblSelvoLioUpgrade"
        '
        'btnSelvoLioUpgrade
        '
        resources.ApplyResources(Me.btnSelvoLioUpgrade, "btnSelvoLioUpgrade")
        Me.btnSelvoLioUpgrade.Name = "btnSelvoLioUpgrade"
        Me.btnSelvoLioUpgrade.UseVisualStyleBackColor = True
        '
        'RegistrationscreenNEU
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.btnSelvoLioUpgrade)
        Me.Controls.Add(Me.lblSelvoLioUpgrade)
        Me.Controls.Add(Me.txbLicensedetails)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnActivateOffline)
        Me.Controls.Add(Me.btnActivateTrial)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.btnActivateLicense)
        Me.Controls.Add(Me.txbLicenseKey)
        Me.Controls.Add(Me.lblLicenseKey)
        Me.Controls.Add(Me.btnDeactivateLicense)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegistrationscreenNEU"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnDeactivateLicense As Button
    Friend WithEvents lblLicenseKey As Label
    Friend WithEvents txbLicenseKey As TextBox
    Friend WithEvents btnActivateLicense As Button
    Friend WithEvents lblDescription As Label
    Friend WithEvents btnActivateTrial As Button
    Friend WithEvents btnActivateOffline As Button
    Friend WithEvents btnHelp As Button
    Friend WithEvents txbLicensedetails As TextBox
    Friend WithEvents lblSelvoLioUpgrade As Label
    Friend WithEvents btnSelvoLioUpgrade As Button
End Class
