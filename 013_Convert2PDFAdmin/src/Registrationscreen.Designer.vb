<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Registrationscreen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Registrationscreen))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblHostname = New System.Windows.Forms.Label()
        Me.lblDomainName = New System.Windows.Forms.Label()
        Me.llbRegistrationPage = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'lblHostname
        '
        resources.ApplyResources(Me.lblHostname, "lblHostname")
        Me.lblHostname.Name = "lblHostname"
        '
        'lblDomainName
        '
        resources.ApplyResources(Me.lblDomainName, "lblDomainName")
        Me.lblDomainName.Name = "lblDomainName"
        '
        'llbRegistrationPage
        '
        resources.ApplyResources(Me.llbRegistrationPage, "llbRegistrationPage")
        Me.llbRegistrationPage.Name = "llbRegistrationPage"
        Me.llbRegistrationPage.TabStop = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Registrationscreen
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.llbRegistrationPage)
        Me.Controls.Add(Me.lblDomainName)
        Me.Controls.Add(Me.lblHostname)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Registrationscreen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents lblHostname As Label
    Friend WithEvents lblDomainName As Label
    Friend WithEvents llbRegistrationPage As LinkLabel
    Friend WithEvents Label2 As Label
End Class
