<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoggingView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoggingView))
        Me.dgv1 = New System.Windows.Forms.DataGridView()
        Me._Application = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._Date = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._Process = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._empty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._Comment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ddlProcess = New System.Windows.Forms.ComboBox()
        Me.btnReload = New System.Windows.Forms.Button()
        Me.txbSearchText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnDeleteLogfile = New System.Windows.Forms.Button()
        CType(Me.dgv1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgv1
        '
        Me.dgv1.AllowUserToAddRows = False
        Me.dgv1.AllowUserToDeleteRows = False
        Me.dgv1.AllowUserToOrderColumns = True
        resources.ApplyResources(Me.dgv1, "dgv1")
        Me.dgv1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me._Application, Me._Date, Me._Process, Me._empty, Me._Comment})
        Me.dgv1.Name = "dgv1"
        Me.dgv1.ReadOnly = True
        '
        '_Application
        '
        resources.ApplyResources(Me._Application, "_Application")
        Me._Application.Name = "_Application"
        Me._Application.ReadOnly = True
        '
        '_Date
        '
        resources.ApplyResources(Me._Date, "_Date")
        Me._Date.Name = "_Date"
        Me._Date.ReadOnly = True
        '
        '_Process
        '
        resources.ApplyResources(Me._Process, "_Process")
        Me._Process.Name = "_Process"
        Me._Process.ReadOnly = True
        '
        '_empty
        '
        resources.ApplyResources(Me._empty, "_empty")
        Me._empty.Name = "_empty"
        Me._empty.ReadOnly = True
        '
        '_Comment
        '
        resources.ApplyResources(Me._Comment, "_Comment")
        Me._Comment.Name = "_Comment"
        Me._Comment.ReadOnly = True
        '
        'ddlProcess
        '
        Me.ddlProcess.FormattingEnabled = True
        resources.ApplyResources(Me.ddlProcess, "ddlProcess")
        Me.ddlProcess.Name = "ddlProcess"
        '
        'btnReload
        '
        resources.ApplyResources(Me.btnReload, "btnReload")
        Me.btnReload.Name = "btnReload"
        Me.btnReload.UseVisualStyleBackColor = True
        '
        'txbSearchText
        '
        resources.ApplyResources(Me.txbSearchText, "txbSearchText")
        Me.txbSearchText.Name = "txbSearchText"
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
        'btnDeleteLogfile
        '
        resources.ApplyResources(Me.btnDeleteLogfile, "btnDeleteLogfile")
        Me.btnDeleteLogfile.Name = "btnDeleteLogfile"
        Me.btnDeleteLogfile.UseVisualStyleBackColor = True
        '
        'LoggingView
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnDeleteLogfile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txbSearchText)
        Me.Controls.Add(Me.btnReload)
        Me.Controls.Add(Me.ddlProcess)
        Me.Controls.Add(Me.dgv1)
        Me.Name = "LoggingView"
        CType(Me.dgv1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents dgv1 As DataGridView
    Friend WithEvents ddlProcess As ComboBox
    Friend WithEvents btnReload As Button
    Friend WithEvents txbSearchText As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnDeleteLogfile As Button
    Friend WithEvents _Application As DataGridViewTextBoxColumn
    Friend WithEvents _Date As DataGridViewTextBoxColumn
    Friend WithEvents _Process As DataGridViewTextBoxColumn
    Friend WithEvents _empty As DataGridViewTextBoxColumn
    Friend WithEvents _Comment As DataGridViewTextBoxColumn
End Class
