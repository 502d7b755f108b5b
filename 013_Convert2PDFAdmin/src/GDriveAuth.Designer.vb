<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class GDriveAuth
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GDriveAuth))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnAuthorize = New System.Windows.Forms.Button()
        Me.txbGDriveClientkey = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txbGDriveClientID = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txbGDriveApplicationName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txbGDriveUsername = New System.Windows.Forms.TextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'btnAuthorize
        '
        resources.ApplyResources(Me.btnAuthorize, "btnAuthorize")
        Me.btnAuthorize.Name = "btnAuthorize"
        Me.btnAuthorize.UseVisualStyleBackColor = True
        '
        'txbGDriveClientkey
        '
        resources.ApplyResources(Me.txbGDriveClientkey, "txbGDriveClientkey")
        Me.txbGDriveClientkey.Name = "txbGDriveClientkey"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txbGDriveClientID
        '
        resources.ApplyResources(Me.txbGDriveClientID, "txbGDriveClientID")
        Me.txbGDriveClientID.Name = "txbGDriveClientID"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txbGDriveApplicationName
        '
        resources.ApplyResources(Me.txbGDriveApplicationName, "txbGDriveApplicationName")
        Me.txbGDriveApplicationName.Name = "txbGDriveApplicationName"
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
        'txbGDriveUsername
        '
        resources.ApplyResources(Me.txbGDriveUsername, "txbGDriveUsername")
        Me.txbGDriveUsername.Name = "txbGDriveUsername"
        '
        'LinkLabel1
        '
        resources.ApplyResources(Me.LinkLabel1, "LinkLabel1")
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.TabStop = True
        '
        'GDriveAuth
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txbGDriveUsername)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txbGDriveClientID)
        Me.Controls.Add(Me.txbGDriveClientkey)
        Me.Controls.Add(Me.btnAuthorize)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txbGDriveApplicationName)
        Me.Name = "GDriveAuth"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label3 As Label
    Friend WithEvents btnAuthorize As Button
    Friend WithEvents txbGDriveClientkey As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txbGDriveClientID As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txbGDriveApplicationName As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txbGDriveUsername As TextBox
    Friend WithEvents LinkLabel1 As LinkLabel
End Class
