<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PrintButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.DataTextBox = New System.Windows.Forms.TextBox()
        Me.FooterLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'PrintButton
        '
        resources.ApplyResources(Me.PrintButton, "btnaddbar")
        Me.PrintButton.Name = "btnaddbar"
        Me.PrintButton.UseVisualStyleBackColor = True
        '
        'TitleLabel
        '
        resources.ApplyResources(Me.TitleLabel, "lblnumdossier")
        Me.TitleLabel.Name = "lblnumdossier"
        '
        'DataTextBox
        '
        resources.ApplyResources(Me.DataTextBox, "txtbar")
        Me.DataTextBox.Name = "txtbar"
        '
        'FooterLabel
        '
        resources.ApplyResources(Me.FooterLabel, "Label2")
        Me.FooterLabel.Name = "Label2"
        '
        'Form1
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.FooterLabel)
        Me.Controls.Add(Me.PrintButton)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.DataTextBox)
        Me.Name = "Form1"
        Me.Opacity = 0.9R
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PrintButton As Button
    Friend WithEvents TitleLabel As Label
    Friend WithEvents DataTextBox As TextBox
    Friend WithEvents FooterLabel As Label
End Class
