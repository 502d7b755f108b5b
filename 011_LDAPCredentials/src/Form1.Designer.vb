<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.EnvironmentSelector = New System.Windows.Forms.ComboBox()
        Me.UsernameTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.UsernameLabel = New System.Windows.Forms.Label()
        Me.SubmitButton = New System.Windows.Forms.Button()
        Me.LdapLabel = New System.Windows.Forms.Label()
        Me.LdapTextBox = New System.Windows.Forms.TextBox()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.DomainTextBox = New System.Windows.Forms.TextBox()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.EnvironmentLabel = New System.Windows.Forms.Label()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'EnvironmentSelector
        '
        Me.EnvironmentSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EnvironmentSelector.FormattingEnabled = True
        Me.EnvironmentSelector.Items.AddRange(New Object() {"SO", "BR", "FIN", "LEG", "PE"})
        Me.EnvironmentSelector.Location = New System.Drawing.Point(107, 47)
        Me.EnvironmentSelector.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.EnvironmentSelector.Name = "ComboBox1"
        Me.EnvironmentSelector.Size = New System.Drawing.Size(285, 24)
        Me.EnvironmentSelector.TabIndex = 0
        '
        'UsernameTextBox
        '
        Me.UsernameTextBox.Location = New System.Drawing.Point(107, 127)
        Me.UsernameTextBox.Name = "txbUsername"
        Me.UsernameTextBox.Size = New System.Drawing.Size(285, 23)
        Me.UsernameTextBox.TabIndex = 2
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(107, 156)
        Me.PasswordTextBox.Name = "txbPass"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.Size = New System.Drawing.Size(285, 23)
        Me.PasswordTextBox.TabIndex = 3
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(11, 159)
        Me.PasswordLabel.Name = "Label1"
        Me.PasswordLabel.Size = New System.Drawing.Size(69, 16)
        Me.PasswordLabel.TabIndex = 3
        Me.PasswordLabel.Text = "Password:"
        '
        'UsernameLabel
        '
        Me.UsernameLabel.AutoSize = True
        Me.UsernameLabel.Location = New System.Drawing.Point(11, 130)
        Me.UsernameLabel.Name = "Label2"
        Me.UsernameLabel.Size = New System.Drawing.Size(72, 16)
        Me.UsernameLabel.TabIndex = 4
        Me.UsernameLabel.Text = "Username:"
        '
        'SubmitButton
        '
        Me.SubmitButton.Location = New System.Drawing.Point(450, 266)
        Me.SubmitButton.Name = "Button1"
        Me.SubmitButton.Size = New System.Drawing.Size(113, 53)
        Me.SubmitButton.TabIndex = 5
        Me.SubmitButton.Text = "Save"
        Me.SubmitButton.UseVisualStyleBackColor = True
        '
        'LdapLabel
        '
        Me.LdapLabel.AutoSize = True
        Me.LdapLabel.Location = New System.Drawing.Point(11, 210)
        Me.LdapLabel.Name = "Label4"
        Me.LdapLabel.Size = New System.Drawing.Size(90, 16)
        Me.LdapLabel.TabIndex = 8
        Me.LdapLabel.Text = "LDAP Server:"
        '
        'LdapTextBox
        '
        Me.LdapTextBox.Location = New System.Drawing.Point(107, 207)
        Me.LdapTextBox.Name = "txbLDAP"
        Me.LdapTextBox.Size = New System.Drawing.Size(456, 23)
        Me.LdapTextBox.TabIndex = 4
        '
        'DomainLabel
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Location = New System.Drawing.Point(11, 101)
        Me.DomainLabel.Name = "Label5"
        Me.DomainLabel.Size = New System.Drawing.Size(56, 16)
        Me.DomainLabel.TabIndex = 10
        Me.DomainLabel.Text = "Domain:"
        '
        'DomainTextBox
        '
        Me.DomainTextBox.Location = New System.Drawing.Point(107, 98)
        Me.DomainTextBox.Name = "txbDomain"
        Me.DomainTextBox.Size = New System.Drawing.Size(285, 23)
        Me.DomainTextBox.TabIndex = 1
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(104, 233)
        Me.InfoLabel.Name = "Label3"
        Me.InfoLabel.Size = New System.Drawing.Size(292, 16)
        Me.InfoLabel.TabIndex = 11
        Me.InfoLabel.Text = "(LDAP Server must be in the format LDAP:// + IP/URL)"
        '
        'EnvironmentLabel
        '
        Me.EnvironmentLabel.AutoSize = True
        Me.EnvironmentLabel.Location = New System.Drawing.Point(12, 50)
        Me.EnvironmentLabel.Name = "Label6"
        Me.EnvironmentLabel.Size = New System.Drawing.Size(89, 16)
        Me.EnvironmentLabel.TabIndex = 12
        Me.EnvironmentLabel.Text = "Account type:"
        '
        'DeleteButton
        '
        Me.DeleteButton.Enabled = False
        Me.DeleteButton.Location = New System.Drawing.Point(419, 325)
        Me.DeleteButton.Name = "Button2"
        Me.DeleteButton.Size = New System.Drawing.Size(144, 29)
        Me.DeleteButton.TabIndex = 13
        Me.DeleteButton.Text = "Delete Credentials"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(615, 364)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.EnvironmentLabel)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.DomainLabel)
        Me.Controls.Add(Me.DomainTextBox)
        Me.Controls.Add(Me.LdapLabel)
        Me.Controls.Add(Me.LdapTextBox)
        Me.Controls.Add(Me.SubmitButton)
        Me.Controls.Add(Me.UsernameLabel)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.UsernameTextBox)
        Me.Controls.Add(Me.EnvironmentSelector)
        Me.Font = New System.Drawing.Font("Courier New", 10.0!)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "Form1"
        Me.Text = "Set credentials"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EnvironmentSelector As System.Windows.Forms.ComboBox
    Friend WithEvents UsernameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UsernameLabel As System.Windows.Forms.Label
    Friend WithEvents SubmitButton As System.Windows.Forms.Button
    Friend WithEvents LdapLabel As System.Windows.Forms.Label
    Friend WithEvents LdapTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents DomainTextBox As System.Windows.Forms.TextBox
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents EnvironmentLabel As System.Windows.Forms.Label
    Friend WithEvents DeleteButton As System.Windows.Forms.Button

End Class
