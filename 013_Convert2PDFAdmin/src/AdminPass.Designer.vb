<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdminPass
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdminPass))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txbUsername = New System.Windows.Forms.TextBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.txbPassword = New System.Windows.Forms.TextBox()
        Me.txbCloudserver = New System.Windows.Forms.TextBox()
        Me.lblCloudserver = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txbUsername
        '
        resources.ApplyResources(Me.txbUsername, "txbUsername")
        Me.txbUsername.Name = "txbUsername"
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'txbPassword
        '
        resources.ApplyResources(Me.txbPassword, "txbPassword")
        Me.txbPassword.Name = "txbPassword"
        '
        'txbCloudserver
        '
        resources.ApplyResources(Me.txbCloudserver, "txbCloudserver")
        Me.txbCloudserver.Name = "txbCloudserver"
        '
        'lblCloudserver
        '
        resources.ApplyResources(Me.lblCloudserver, "lblCloudserver")
        Me.lblCloudserver.Name = "lblCloudserver"
        '
        'AdminPass
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txbCloudserver)
        Me.Controls.Add(Me.lblCloudserver)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.txbPassword)
        Me.Controls.Add(Me.txbUsername)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "AdminPass"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txbUsername As TextBox
    Friend WithEvents btnOk As Button
    Friend WithEvents txbPassword As TextBox
    Friend WithEvents txbCloudserver As TextBox
    Friend WithEvents lblCloudserver As Label
End Class
