Namespace FendeTro
Partial Class TemplateEditorForm

    Private ReadOnly _grid As DataGridView
    Private ReadOnly _lblDatei As Label
    Private ReadOnly _lstVariablen As ListBox

    Private ReadOnly _txtHinweis As TextBox
    Private ReadOnly _btnSpeichern As Button
    Private ReadOnly _btnAbbrechen As Button

    Private ReadOnly _lblStatus As Label

End Class
End Namespace
