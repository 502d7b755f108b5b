' A maximized dialog that loads a template's placeholder fields from a file, lets the user set for
' each field whether its value is a fixed value, a prompt text or a standard variable, and writes
' the result back to the same file. On Load, LadeDaten reads the config through
' SerializedTemplateConfigService and splits each stored value with TemplateWertParser.Parse into
' source, value and variable. It then fills a BindingList shown in the grid. The grid event
' handlers keep the Wert and Standardvariable cells consistent with the chosen source. Saving
' commits pending edits, validates every row, rebuilds each stored value with
' TemplateWertParser.BuildValue and closes with DialogResult.OK; any exception keeps the dialog
' open and shows the message.
Imports System.ComponentModel

Namespace FendeTro
Public Class TemplateEditorForm
    Inherits Form

    Private ReadOnly _templateFilePath As String

    ''' <summary>
    ''' The grid's data source; rows are edited in place and read back in list order when saving.
    ''' </summary>
    Private ReadOnly _bindingList As BindingList(Of TemplateEditorRow)
    ''' <summary>
    ''' Names offered in the Standardvariable combo column; LadeDaten appends names found in the
    ''' file but missing here, so the combo can hold those cell values.
    ''' </summary>
    Private ReadOnly _standardVariablen As List(Of String)

    ''' <summary>
    ''' These indexes must match the order in which the columns are added to the grid; every grid
    ''' handler compares e.ColumnIndex against them.
    ''' </summary>
    Private Const ColIndexText As Integer = 0
    Private Const ColIndexQuelle As Integer = 1
    Private Const ColIndexWert As Integer = 2
    Private Const ColIndexStandardvariable As Integer = 3

    Public Sub New(templateFilePath As String)
        MyBase.New()
        WindowState = FormWindowState.Maximized

        ' Rejects a null, empty or blank path before any control is built.
        If String.IsNullOrWhiteSpace(templateFilePath) Then
            Throw New ArgumentException("Ungueltiger Dateipfad.")
        End If
        Me.Icon = My.Resources.selvolio


        _templateFilePath = templateFilePath

        _bindingList = New BindingList(Of TemplateEditorRow)()
        _standardVariablen = StandardVariablen.GetNamen()

        AutoScaleMode = AutoScaleMode.Dpi
        Font = New Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Point)
        Text = "Template bearbeiten"
        StartPosition = FormStartPosition.CenterParent
        Width = 1400
        Height = 850
        MinimumSize = New Size(1100, 650)

        Dim root As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 4,
            .Padding = New Padding(8)
        }
        ' Row heights: 42 for the path label, 190 for the variable list, the remaining space for
        ' the grid, 48 for the button bar.
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 42))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 190))
        root.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        root.RowStyles.Add(New RowStyle(SizeType.Absolute, 48))

        _lblDatei = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Text = _templateFilePath
        }

        Dim helpPanel As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .Margin = New Padding(0, 0, 0, 8)
        }
        helpPanel.ColumnStyles.Clear()
        helpPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))

        _lstVariablen = New ListBox() With {
            .Dock = DockStyle.Fill,
            .HorizontalScrollbar = True,
            .DisplayMember = "Text"
        }

        ' The help list is display only: it shows each variable's ToString text and is not bound
        ' to the grid.
        For Each info In StandardVariablen.GetAlle()
            _lstVariablen.Items.Add(info.ToString())
        Next

        helpPanel.Controls.Add(_lstVariablen, 0, 0)

        _grid = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .EditMode = DataGridViewEditMode.EditOnEnter,
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        }
        _grid.RowTemplate.Height = 28
        _grid.ColumnHeadersHeight = 32
        ' With AutoGenerateColumns off, only the four columns added below are shown, each bound to
        ' a row property through DataPropertyName.
        _grid.DataSource = _bindingList

        AddHandler _grid.CurrentCellDirtyStateChanged, AddressOf Grid_CurrentCellDirtyStateChanged
        AddHandler _grid.CellValueChanged, AddressOf Grid_CellValueChanged
        AddHandler _grid.CellBeginEdit, AddressOf Grid_CellBeginEdit
        AddHandler _grid.CellFormatting, AddressOf Grid_CellFormatting
        AddHandler _grid.DataError, AddressOf Grid_DataError

        Dim colText As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "Text",
            .HeaderText = "Text",
            .ReadOnly = True,
            .Width = 260
        }

        ' The enum values themselves are the combo items, so the cell value has the same type as
        ' TemplateEditorRow.Quelle.
        Dim colQuelle As New DataGridViewComboBoxColumn() With {
            .DataPropertyName = "Quelle",
            .HeaderText = "Quelle",
            .Width = 160,
            .DataSource = [Enum].GetValues(GetType(TemplateWertQuelle)),
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
            .FlatStyle = FlatStyle.Standard
        }

        Dim colWert As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "Wert",
            .HeaderText = "Wert",
            .Width = 620
        }

        Dim colStd As New DataGridViewComboBoxColumn() With {
            .DataPropertyName = "Standardvariable",
            .HeaderText = "Standardvariable",
            .Width = 240,
            .DataSource = _standardVariablen.ToList(),
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
            .FlatStyle = FlatStyle.Standard
        }

        _grid.Columns.Add(colText)
        _grid.Columns.Add(colQuelle)
        _grid.Columns.Add(colWert)
        _grid.Columns.Add(colStd)

        Dim buttons As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 1
        }

        buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 140))
        buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 140))

        _lblStatus = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft
        }

        _btnSpeichern = New Button() With {
            .Text = "Speichern",
            .Dock = DockStyle.Fill
        }

        _btnAbbrechen = New Button() With {
            .Text = "Abbrechen",
            .Dock = DockStyle.Fill
        }

        AddHandler _btnSpeichern.Click, AddressOf BtnSpeichern_Click
        AddHandler _btnAbbrechen.Click, AddressOf BtnAbbrechen_Click

        buttons.Controls.Add(_lblStatus, 0, 0)
        buttons.Controls.Add(_btnSpeichern, 1, 0)
        buttons.Controls.Add(_btnAbbrechen, 2, 0)

        root.Controls.Add(_lblDatei, 0, 0)
        root.Controls.Add(helpPanel, 0, 1)
        root.Controls.Add(_grid, 0, 2)
        root.Controls.Add(buttons, 0, 3)

        Controls.Add(root)

        ' Loading is deferred to Load, so every control exists and an error message can be shown
        ' with this form as owner.
        AddHandler Load, AddressOf TemplateEditorForm_Load
    End Sub

    Private Sub TemplateEditorForm_Load(sender As Object, e As EventArgs)
        LadeDaten()
    End Sub

    Private Sub LadeDaten()
        Try
            Dim config = SerializedTemplateConfigService.Load(_templateFilePath)

            ' Cleared only after the config loaded successfully, so a failed load leaves the list
            ' unchanged.
            _bindingList.Clear()

            For Each feld As SerializedTemplateFeld In config.Felder
                ' These defaults are the row's values unless Parse replaces them.
                Dim quelle As TemplateWertQuelle = TemplateWertQuelle.FesterWert
                Dim wert As String = String.Empty
                Dim standardvariable As String = String.Empty

                TemplateWertParser.Parse(feld.Wert, quelle, wert, standardvariable)

                Dim row As New TemplateEditorRow With {
                    .Text = If(feld.Text, String.Empty),
                    .Quelle = quelle,
                    .Wert = wert,
                    .Standardvariable = standardvariable
                }

                ' Example: a field referring to a name that GetNamen did not return is added to
                ' the list, and the column is rebound once for each such new name.
                If row.Quelle = TemplateWertQuelle.Standardvariable AndAlso
                   Not String.IsNullOrWhiteSpace(row.Standardvariable) AndAlso
                   Not _standardVariablen.Contains(row.Standardvariable) Then

                    _standardVariablen.Add(row.Standardvariable)
                    AktualisiereStandardvariablenSpalte()
                End If

                _bindingList.Add(row)
            Next

            ' Read-only flags can only be set once the rows exist in the grid, so this runs after
            ' the loop.
            AktualisiereGridZeilenStatus()

            If _bindingList.Count = 0 Then
                SetzeStatus("Keine Platzhalterfelder gefunden.")
            Else
                SetzeStatus("Platzhalterfelder geladen: " & _bindingList.Count.ToString())
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Fehler beim Laden", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetzeStatus("Fehler beim Laden.")
        End Try
    End Sub

    Private Sub BtnSpeichern_Click(sender As Object, e As EventArgs)
        Try
            ' Ohne diese Aktion werden die Feldänderungen nicht übernommen.
            _grid.EndEdit()

            ' Validate commits a value still held by the focused control before the rows are read.
            Me.Validate()

            ' Throws on the first invalid row; the catch below shows the message and nothing is
            ' written.
            ValidiereDaten()

            Dim config As New SerializedTemplateConfig()

            For Each zeile In _bindingList
                config.Felder.Add(New SerializedTemplateFeld With {
                    .Text = TrimOrEmpty(zeile.Text),
                    .Wert = TemplateWertParser.BuildValue(zeile.Quelle, zeile.Wert, zeile.Standardvariable)
                })
            Next

            SerializedTemplateConfigService.Save(_templateFilePath, config)

            SetzeStatus("Template gespeichert.")

            ' Callers can tell a successful save from a cancel by this result.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Template konnte nicht gespeichert werden", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetzeStatus("Speichern fehlgeschlagen.")
        End Try
    End Sub

    Private Sub BtnAbbrechen_Click(sender As Object, e As EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Committing on every dirty change makes a combo selection raise CellValueChanged right away
    ''' instead of only when the cell loses focus.
    ''' </summary>
    Private Sub Grid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        If _grid.IsCurrentCellDirty Then
            _grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Only a change of Quelle is handled; it clears the field that does not belong to the new
    ''' source.
    ''' </summary>
    Private Sub Grid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex <> ColIndexQuelle Then Exit Sub

        Dim zeile As TemplateEditorRow = TryCast(_grid.Rows(e.RowIndex).DataBoundItem, TemplateEditorRow)
        If zeile Is Nothing Then Exit Sub

        ' Example: switching a row from FesterWert with Wert "abc" to Standardvariable clears
        ' "abc" and, if no variable is set yet, selects the first known name. Switching to Prompt
        ' keeps Wert as the prompt text.
        Select Case zeile.Quelle
            Case TemplateWertQuelle.Prompt
                zeile.Standardvariable = String.Empty

            Case TemplateWertQuelle.Standardvariable
                zeile.Wert = String.Empty

                If String.IsNullOrWhiteSpace(zeile.Standardvariable) AndAlso _standardVariablen.Count > 0 Then
                    zeile.Standardvariable = _standardVariablen(0)
                End If

            Case Else
                zeile.Standardvariable = String.Empty
        End Select

        ' TemplateEditorRow raises no change notifications, so values set directly in code only
        ' show after the grid repaints.
        _grid.Refresh()
        ' The read-only flags depend on Quelle and must be recomputed after it changes.
        AktualisiereGridZeilenStatus()
    End Sub

    ''' <summary>
    ''' Cancelling the edit here enforces the same rule as the ReadOnly flags: Wert is locked for
    ''' Standardvariable rows, Standardvariable for all others.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        If e.RowIndex < 0 Then Exit Sub

        Dim zeile As TemplateEditorRow = TryCast(_grid.Rows(e.RowIndex).DataBoundItem, TemplateEditorRow)
        If zeile Is Nothing Then Exit Sub

        If e.ColumnIndex = ColIndexWert AndAlso zeile.Quelle = TemplateWertQuelle.Standardvariable Then
            e.Cancel = True
            Exit Sub
        End If

        If e.ColumnIndex = ColIndexStandardvariable AndAlso zeile.Quelle <> TemplateWertQuelle.Standardvariable Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Grays out whichever cell the current source locks, using the same conditions as
    ''' Grid_CellBeginEdit.
    ''' </summary>
    Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.RowIndex < 0 Then Exit Sub

        Dim zeile As TemplateEditorRow = TryCast(_grid.Rows(e.RowIndex).DataBoundItem, TemplateEditorRow)
        If zeile Is Nothing Then Exit Sub

        If e.ColumnIndex = ColIndexWert AndAlso zeile.Quelle = TemplateWertQuelle.Standardvariable Then
            e.CellStyle.BackColor = Color.Gainsboro
            e.CellStyle.ForeColor = Color.DimGray
        End If

        If e.ColumnIndex = ColIndexStandardvariable AndAlso zeile.Quelle <> TemplateWertQuelle.Standardvariable Then
            e.CellStyle.BackColor = Color.Gainsboro
            e.CellStyle.ForeColor = Color.DimGray
        End If
    End Sub

    ''' <summary>
    ''' Handling this event suppresses the grid's default error dialog, for example for a cell value
    ''' missing from a combo list.
    ''' </summary>
    Private Sub Grid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Walks the grid rows rather than the binding list because ReadOnly is a property of each
    ''' cell.
    ''' </summary>
    Private Sub AktualisiereGridZeilenStatus()
        For Each row As DataGridViewRow In _grid.Rows
            Dim zeile As TemplateEditorRow = TryCast(row.DataBoundItem, TemplateEditorRow)
            If zeile Is Nothing Then Continue For

            row.Cells(ColIndexText).ReadOnly = True
            row.Cells(ColIndexQuelle).ReadOnly = False

            ' ReadOnly nur für die Zelle, die gerade nicht passt.
            row.Cells(ColIndexWert).ReadOnly = (zeile.Quelle = TemplateWertQuelle.Standardvariable)
            row.Cells(ColIndexStandardvariable).ReadOnly = (zeile.Quelle <> TemplateWertQuelle.Standardvariable)
        Next
    End Sub

    ''' <summary>
    ''' Setting DataSource to Nothing first forces the combo column to reread its items from the new
    ''' copy of the list.
    ''' </summary>
    Private Sub AktualisiereStandardvariablenSpalte()
        Dim col As DataGridViewComboBoxColumn = TryCast(_grid.Columns(ColIndexStandardvariable), DataGridViewComboBoxColumn)
        If col IsNot Nothing Then
            col.DataSource = Nothing
            col.DataSource = _standardVariablen.ToList()
        End If
    End Sub

    ''' <summary>
    ''' Each rule throws an Exception whose message the save handler shows; only the first failing
    ''' row is reported.
    ''' </summary>
    Private Sub ValidiereDaten()
        For Each zeile In _bindingList
            If String.IsNullOrWhiteSpace(zeile.Text) Then
                Throw New Exception("Mindestens ein Feld ist ohne Text. Template-Plan ist unvollständig.")
            End If

            Select Case zeile.Quelle
                Case TemplateWertQuelle.Prompt
                    If String.IsNullOrWhiteSpace(zeile.Wert) Then
                        Throw New Exception("Das Feld hat die Quelle Eingabefenster, braucht aber einen Eingabefenster-Text. Feld: " & zeile.Text)
                    End If

                    ' A prompt text containing ## or %% anywhere is rejected.
                    If zeile.Wert.Contains("##") OrElse zeile.Wert.Contains("%%") Then
                        Throw New Exception("Der Eingabefenster-Text darf selbst keine Platzhalter enthalten. Feld: " & zeile.Text)
                    End If

                Case TemplateWertQuelle.Standardvariable
                    If String.IsNullOrWhiteSpace(zeile.Standardvariable) Then
                        Throw New Exception("Das Feld hat die Quelle Standardvariable, braucht aber eine Standardvariable. Feld: " & zeile.Text)
                    End If

                    If zeile.Standardvariable.Contains("##") OrElse zeile.Standardvariable.Contains("%%") Then
                        Throw New Exception("Die Standardvariable darf nicht selbst mit ## oder %% gekapselt sein. Feld: " & zeile.Text)
                    End If

                Case TemplateWertQuelle.FesterWert
                    ' Checks the trimmed value, so " ##Name" starts with ## and is rejected, while
                    ' "a%%b" passes because it neither starts with ## nor ends with %%.
                    If TrimOrEmpty(zeile.Wert).StartsWith("##", StringComparison.Ordinal) OrElse
                       TrimOrEmpty(zeile.Wert).EndsWith("%%", StringComparison.Ordinal) Then
                        Throw New Exception("Die Quelle muss auf Eingabefenster umgestellt werden, wenn der Wert als Platzhalter gekapselt ist. Feld: " & zeile.Text)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Returns an empty string for Nothing, otherwise the value with leading and trailing
    ''' whitespace removed.
    ''' </summary>
    Private Function TrimOrEmpty(value As String) As String
        If value Is Nothing Then
            Return String.Empty
        End If

        Return value.Trim()
    End Function

    Private Sub SetzeStatus(text As String)
        _lblStatus.Text = text
    End Sub

End Class

''' <summary>
''' One editable grid row: the field text, its value source, and the fixed or prompt value or the
''' chosen standard variable. It has no change notification, so code that changes a row must refresh
''' the grid itself.
''' </summary>
Public Class TemplateEditorRow

    Public Property Text As String = String.Empty

    ''' <summary>
    ''' New rows start as fixed values, the same default LadeDaten uses before parsing.
    ''' </summary>
    Public Property Quelle As TemplateWertQuelle = TemplateWertQuelle.FesterWert

    Public Property Wert As String = String.Empty

    Public Property Standardvariable As String = String.Empty

End Class
End Namespace
