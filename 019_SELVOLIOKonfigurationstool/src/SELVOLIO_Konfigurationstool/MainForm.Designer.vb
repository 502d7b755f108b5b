Namespace SELVOLIO_Konfigurationstool
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
    Inherits Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private ReadOnly _btnSqlKonfiguration As Button
    Private ReadOnly _txtBasisordner As TextBox
    Private ReadOnly _txtEmailNachrichten As TextBox
    Private ReadOnly _txtConfigDatei As TextBox
    Private ReadOnly _btnBasisordner As Button
    Private ReadOnly _btnConfigDatei As Button
    Private ReadOnly _btnNeuEinlesen As Button
    Private ReadOnly _btnSpeichern As Button
    Private ReadOnly _grid As DataGridView
    Private ReadOnly _lblStatus As Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(800, 450)
        Text = "Form1"
    End Sub
End Class
End Namespace
