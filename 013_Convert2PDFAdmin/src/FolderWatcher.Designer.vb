<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FolderWatcher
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FolderWatcher))
        dgv = New DataGridView()
        Pfad = New DataGridViewTextBoxColumn()
        Prozessordner = New DataGridViewTextBoxColumn()
        Label1 = New Label()
        CType(dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' dgv
        ' 
        resources.ApplyResources(dgv, "dgv")
        dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgv.Columns.AddRange(New DataGridViewColumn() {Pfad, Prozessordner})
        dgv.Name = "dgv"
        ' 
        ' Pfad
        ' 
        resources.ApplyResources(Pfad, "Pfad")
        Pfad.Name = "Pfad"
        ' 
        ' Prozessordner
        ' 
        resources.ApplyResources(Prozessordner, "Prozessordner")
        Prozessordner.Name = "Prozessordner"
        ' 
        ' Label1
        ' 
        resources.ApplyResources(Label1, "Label1")
        Label1.Name = "Label1"
        ' 
        ' FolderWatcher
        ' 
        resources.ApplyResources(Me, "$this")
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.White
        Controls.Add(Label1)
        Controls.Add(dgv)
        Name = "FolderWatcher"
        CType(dgv, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents dgv As DataGridView
    Public WithEvents Label1 As Label
    Friend WithEvents Pfad As DataGridViewTextBoxColumn
    Friend WithEvents Prozessordner As DataGridViewTextBoxColumn
End Class
