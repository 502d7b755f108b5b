' Lets the user maintain a JSON configuration that assigns each process folder under a base
' directory a type and a per-folder template file. On load, the form first seeds the configuration
' file from a scan of the default base folder if the file is missing. It then loads the file and
' builds the grid by merging the scanned folder names with the stored entries. The grid rows live
' in a BindingList bound to the DataGridView. Changing a type, choosing a new base folder or
' creating a template saves immediately through JetztSpeichern, while the save button validates
' first and reports errors in a dialog. Template files are derived only from the folder name: they
' are copied from the type's base template and then edited in a separate modal form.
Imports System.ComponentModel

Namespace SELVOLIO_Konfigurationstool
Public Class MainForm

    ' Die Pfade werden mit Path.GetFullPath gebildet: Mono liest Backslashes nur in absoluten Pfaden als Trenner.
    Private Const StandardConfigPfad As String = "C:\sellenex\IPA-Suite\selvolio\SELVOLIO_ProzessordnerKonfiguration.json"
    Private Const TemplateOrdner As String = "C:\sellenex\IPA-Suite\selvolio"
    Private Const StandardBasisordner As String = "C:\ra\e-fach\"
    Private Const SqlConfigPfad As String = "C:\sellenex\IPA-Suite\selvolio\SELVOLIO_SqlKonfiguration.json"

    ''' <summary>
    ''' This is the only in-memory copy of the folder table. Every load or rescan clears and refills
    ''' it, and every save projects it back into ProzessordnerEintrag objects sorted by folder name.
    ''' </summary>
    Private ReadOnly _bindingList As BindingList(Of ProzessordnerEintragRow)
    ''' <summary>
    ''' These are the allowed type names, read once at construction. They serve as the combobox
    ''' items, the reference for validation in PruefeFachlicheEingaben and the target of
    ''' case-insensitive matching in NormalisiereTypWert.
    ''' </summary>
    Private ReadOnly _typWerte As List(Of String)

    ' Spaltenindizes
    Private Const ColIndexOrdner As Integer = 0
    Private Const ColIndexTyp As Integer = 1
    Private Const ColIndexSerializedPfad As Integer = 2
    Private Const ColIndexKonfigErstellen As Integer = 3
    Private Const ColIndexKonfigAnpassen As Integer = 4

    ''' <summary>
    ''' Builds the whole UI in code: a two-row main layout with a five-column, four-row header on
    ''' top and the grid filling the rest. Data is read only later, in the Load handler, once every
    ''' control exists.
    ''' </summary>
    Public Sub New()
        AutoScaleMode = AutoScaleMode.Dpi
        Font = New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point)

        Icon = My.Resources.selvolio
        Text = "SELVOLIO Konfigurationstool"
        StartPosition = FormStartPosition.CenterScreen
        Width = 1600
        Height = 900
        MinimumSize = New Size(1200, 700)

        _bindingList = New BindingList(Of ProzessordnerEintragRow)()
        ' The combobox column receives a separate copy of this list via ToList, so later changes
        ' to _typWerte would not reach the column.
        _typWerte = TypOptionen.GetStandardwerte()

        Dim mainLayout As New TableLayoutPanel()
        mainLayout.Dock = DockStyle.Fill
        mainLayout.ColumnCount = 1
        mainLayout.RowCount = 2
        mainLayout.Margin = New Padding(0)
        mainLayout.Padding = New Padding(8)
        mainLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        mainLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        Dim headerLayout As New TableLayoutPanel()
        headerLayout.Dock = DockStyle.Top
        headerLayout.AutoSize = True
        headerLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink
        headerLayout.ColumnCount = 5
        headerLayout.RowCount = 4
        headerLayout.Margin = New Padding(0)
        headerLayout.Padding = New Padding(0)
        headerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 180))
        headerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        headerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
        headerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160))
        headerLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
        ' The four header rows have a fixed 38-pixel height; only the second column stretches with
        ' the window width.
        headerLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 38))
        headerLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 38))
        headerLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 38))
        headerLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 38))

        Dim lblConfigDatei As New Label With {
            .Text = "Konfigurationsdatei:",
            .TextAlign = ContentAlignment.MiddleLeft,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }

        ' The default path is normalised with GetFullPath here. InitialerStart refills the box
        ' only if the text is blank.
        _txtConfigDatei = New TextBox With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6),
            .Text = System.IO.Path.GetFullPath(StandardConfigPfad)
        }

        _btnConfigDatei = New Button With {
            .Text = "Datei wählen...",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }
        AddHandler _btnConfigDatei.Click, AddressOf OnSelectConfigDateiClick

        Dim placeholderHeader4 As New Panel With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 0, 6)
        }

        Dim lblBasisordner As New Label With {
            .Text = "Standard e-fach Ordner:",
            .TextAlign = ContentAlignment.MiddleLeft,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }

        ' Left empty here; LadeDatenUndZeigeNeu fills it from the loaded configuration, with a
        ' default when the stored value is blank.
        _txtBasisordner = New TextBox With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }

        _btnBasisordner = New Button With {
            .Text = "Ordner wählen...",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }
        AddHandler _btnBasisordner.Click, AddressOf OnBasisordnerWaehlenClick

        _btnNeuEinlesen = New Button With {
            .Text = "Neu einlesen",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 0, 6)
        }
        AddHandler _btnNeuEinlesen.Click, AddressOf OnNeuEinlesenClick

        Dim lblEmailNachrichten As New Label With {
            .Text = "E-Mail-Adresse für Nachrichten:",
            .TextAlign = ContentAlignment.MiddleLeft,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }

        ' Uses a fixed width instead of Dock; it spans the text and button columns through
        ' SetColumnSpan below.
        _txtEmailNachrichten = New TextBox With {
            .Width = 400,
            .Margin = New Padding(0, 0, 0, 6)
        }

        _lblStatus = New Label With {
            .TextAlign = ContentAlignment.MiddleLeft,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0)
        }

        _btnSpeichern = New Button With {
            .Text = "Änderungen speichern",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0)
        }
        AddHandler _btnSpeichern.Click, AddressOf OnSpeichernClick

        _btnSqlKonfiguration = New Button With {
            .Text = "SQL-Konfiguration",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }
        AddHandler _btnSqlKonfiguration.Click, AddressOf OnSqlKonfigurationClick

        ' Grid layout: row 0 holds the config path, row 1 the base folder and rescan, row 2 the
        ' e-mail address, row 3 the status and save button; the SQL button occupies column 4 of
        ' row 0.
        headerLayout.Controls.Add(lblConfigDatei, 0, 0)
        headerLayout.Controls.Add(_txtConfigDatei, 1, 0)
        headerLayout.Controls.Add(_btnConfigDatei, 2, 0)
        headerLayout.Controls.Add(placeholderHeader4, 3, 0)

        headerLayout.Controls.Add(lblBasisordner, 0, 1)
        headerLayout.Controls.Add(_txtBasisordner, 1, 1)
        headerLayout.Controls.Add(_btnBasisordner, 2, 1)
        headerLayout.Controls.Add(_btnNeuEinlesen, 3, 1)
        headerLayout.Controls.Add(_btnSqlKonfiguration, 4, 0)
        headerLayout.Controls.Add(_btnNeuEinlesen, 3, 1)

        headerLayout.Controls.Add(lblEmailNachrichten, 0, 2)
        headerLayout.Controls.Add(_txtEmailNachrichten, 1, 2)
        headerLayout.SetColumnSpan(_txtEmailNachrichten, 2)

        ' The status label spans the first three columns so that longer messages, such as
        ' auto-save errors, have room next to the save button.
        headerLayout.Controls.Add(_lblStatus, 0, 3)
        headerLayout.SetColumnSpan(_lblStatus, 3)

        headerLayout.Controls.Add(_btnSpeichern, 4, 3)

        ' With AutoGenerateColumns off, only the five columns added below appear. The two button
        ' columns have no DataPropertyName and are therefore not bound to row properties.
        _grid = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .EditMode = DataGridViewEditMode.EditOnEnter,
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None,
            .ColumnHeadersHeight = 32,
            .DataSource = _bindingList,
            .Margin = New Padding(0)
        }
        _grid.RowTemplate.Height = 28
        AddHandler _grid.CellContentClick, AddressOf OnGridCellContentClick
        AddHandler _grid.DataError, AddressOf OnGridDataError
        ' The dirty-state handler commits a combobox choice at once, so CellValueChanged fires
        ' when the user picks a type rather than when the cell is left.
        AddHandler _grid.CurrentCellDirtyStateChanged, AddressOf OnGridCurrentCellDirtyStateChanged
        AddHandler _grid.CellValueChanged, AddressOf OnGridCellValueChanged

        Dim colOrdner As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = NameOf(ProzessordnerEintragRow.OrdnerName),
            .HeaderText = "Prozessordner",
            .ReadOnly = True,
            .Width = 80
        }

        ' A bound Typ value outside this list makes the grid raise DataError. To prevent this,
        ' rows are filled through NormalisiereTypWert, which maps stored types to list entries or
        ' an empty string.
        Dim colTyp As New DataGridViewComboBoxColumn() With {
            .DataPropertyName = NameOf(ProzessordnerEintragRow.Typ),
            .HeaderText = "Typ",
            .Width = 180,
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
            .FlatStyle = FlatStyle.Standard,
            .DataSource = _typWerte.ToList()
        }

        Dim colSerializedPfad As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = NameOf(ProzessordnerEintragRow.SerializedDocumentTemplatePfad),
            .HeaderText = "serialized document template-Pfad",
            .Width = 520
        }

        ' UseColumnTextForButtonValue gives every row the same caption. OnGridCellContentClick
        ' tells the two buttons apart only by column index.
        Dim colKonfigErstellen As New DataGridViewButtonColumn() With {
            .HeaderText = "",
            .Text = "Konfig. erstellen",
            .UseColumnTextForButtonValue = True,
            .Width = 170
        }

        Dim colKonfigAnpassen As New DataGridViewButtonColumn() With {
            .HeaderText = "",
            .Text = "Konfig. anpassen",
            .UseColumnTextForButtonValue = True,
            .Width = 170
        }

        _grid.Columns.Add(colOrdner)
        _grid.Columns.Add(colTyp)
        _grid.Columns.Add(colSerializedPfad)
        _grid.Columns.Add(colKonfigErstellen)
        _grid.Columns.Add(colKonfigAnpassen)

        mainLayout.Controls.Add(headerLayout, 0, 0)
        mainLayout.Controls.Add(_grid, 0, 1)

        Controls.Add(mainLayout)
        ' Loading is deferred to the Load event so that dialogs shown on failure have a created
        ' owner window.
        AddHandler Load, AddressOf OnMainFormLoad
    End Sub

    ''' <summary>
    ''' Order matters: InitialerStart may create the file that LadeDatenUndZeigeNeu reads
    ''' immediately afterwards.
    ''' </summary>
    Private Sub OnMainFormLoad(sender As Object, e As EventArgs)
        InitialerStart()
        LadeDatenUndZeigeNeu()
    End Sub

    ''' <summary>
    ''' Creates a seed file only when the configured path does not exist, so an existing file is
    ''' never overwritten here. The seed has the default base folder, an empty e-mail address and
    ''' one entry with an empty type per scanned folder.
    ''' </summary>
    Private Sub InitialerStart()
        If String.IsNullOrWhiteSpace(_txtConfigDatei.Text) Then
            _txtConfigDatei.Text = "C:\sellenex\IPA-Suite\selvolio\SELVOLIO_ProzessordnerKonfiguration.json"
        End If

        ' The trimmed path is used both for the existence check and for saving. The text box keeps
        ' its untrimmed text.
        Dim nurConfigPfad As String = _txtConfigDatei.Text.Trim()

        If Not System.IO.File.Exists(nurConfigPfad) Then
            Dim neueKonfiguration As New ProzessordnerKonfiguration() With {
                .Basisordner = "C:\ra\e-fach\",
                .EmailNachrichten = String.Empty,
                .Ordner = New List(Of ProzessordnerEintrag)()
            }

            ' Scans the default base folder, not the text box, because the text box is still empty
            ' at this point.
            Dim ordnerNamen As List(Of String) = ProzessordnerScanner.GetOrdnerNamen("C:\ra\e-fach\")

            For Each ordnerName As String In ordnerNamen
                neueKonfiguration.Ordner.Add(New ProzessordnerEintrag() With {
                    .OrdnerName = ordnerName,
                    .Typ = String.Empty,
                    .SerializedDocumentTemplatePfad = BerechneTemplatePfad(ordnerName)
                })
            Next

            ProzessordnerConfigService.Save(nurConfigPfad, neueKonfiguration)
        End If
    End Sub

    ''' <summary>
    ''' A save dialog is used so the user can also name a file that does not exist yet. The chosen
    ''' path is loaded into the grid immediately.
    ''' </summary>
    Private Sub OnSelectConfigDateiClick(sender As Object, e As EventArgs)
        Using dialog As New SaveFileDialog()
            dialog.Title = "Konfigurationsdatei wählen"
            dialog.Filter = "JSON-Dateien (*.json)|*.json|Alle Dateien (*.*)|*.*"
            dialog.FileName = System.IO.Path.GetFileName(_txtConfigDatei.Text)

            ' The dialog starts in the current file's folder only when that folder exists;
            ' otherwise the system default applies.
            Dim verzeichnis As String = System.IO.Path.GetDirectoryName(_txtConfigDatei.Text)
            If Not String.IsNullOrWhiteSpace(verzeichnis) AndAlso System.IO.Directory.Exists(verzeichnis) Then
                dialog.InitialDirectory = verzeichnis
            End If

            If dialog.ShowDialog(Me) = DialogResult.OK Then
                _txtConfigDatei.Text = dialog.FileName
                LadeDatenUndZeigeNeu()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' After a folder is picked, the grid is rebuilt from the new folder, keeping the types of
    ''' current rows. It is then saved at once without PruefeFachlicheEingaben.
    ''' </summary>
    Private Sub OnBasisordnerWaehlenClick(sender As Object, e As EventArgs)
        Using dialog As New FolderBrowserDialog()
            dialog.Description = "Standard e-fach Ordner auswählen."
            dialog.ShowNewFolderButton = True

            If System.IO.Directory.Exists(_txtBasisordner.Text) Then
                dialog.SelectedPath = _txtBasisordner.Text
            End If

            If dialog.ShowDialog(Me) = DialogResult.OK Then
                _txtBasisordner.Text = dialog.SelectedPath
                ScanneBasisordnerUndFuelleGrid()
                JetztSpeichern()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the base folder in the text box but does not save; the rescan
    ''' persists only on the next explicit or automatic save.
    ''' </summary>
    Private Sub OnNeuEinlesenClick(sender As Object, e As EventArgs)
        ScanneBasisordnerUndFuelleGrid()
    End Sub

    ''' <summary>
    ''' EndEdit and Validate push pending cell and text-box edits into the bound objects before
    ''' checking. PruefeFachlicheEingaben throws on the first problem, which the Catch shows in a
    ''' dialog before anything is written.
    ''' </summary>
    Private Sub OnSpeichernClick(sender As Object, e As EventArgs)
        Try
            _grid.EndEdit()
            Me.Validate()

            PruefeFachlicheEingaben()

            Dim konfiguration As New ProzessordnerKonfiguration() With {
                .Basisordner = _txtBasisordner.Text.Trim(),
                .EmailNachrichten = _txtEmailNachrichten.Text.Trim()
            }

            ' The XML template path is derived from the type at every save rather than held on the
            ' row. Entries are sorted by folder name before writing.
            konfiguration.Ordner = _bindingList.
            Select(Function(x) New ProzessordnerEintrag() With {
               .OrdnerName = x.OrdnerName,
               .Typ = BereinigeLeereDbNullWerte(x.Typ),
               .SerializedDocumentTemplatePfad = BereinigeLeereDbNullWerte(x.SerializedDocumentTemplatePfad),
               .SelvoLioTemplateXmlPfad = TypOptionen.GetSelvoLioTemplateXmlPfad(x.Typ)
             }).
               OrderBy(Function(x) x.OrdnerName).
               ToList()

            ProzessordnerConfigService.Save(_txtConfigDatei.Text.Trim(), konfiguration)

            SetzeStatus("Konfiguration gespeichert.")
        Catch ex As Exception
            MessageBox.Show(Me,
                            ex.Message,
                            "Fehler",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)

            SetzeStatus("Speichern fehlgeschlagen.")
        End Try
    End Sub

    ''' <summary>
    ''' A combobox cell stays dirty until committed. Committing here writes the chosen type to the
    ''' row and triggers OnGridCellValueChanged.
    ''' </summary>
    Private Sub OnGridCurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        If _grid.IsCurrentCellDirty Then
            _grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Only the type column reacts; row index -1 (the header) is ignored. The template path is
    ''' recomputed from the folder name, not the type, set only if that file exists and then
    ''' auto-saved.
    ''' </summary>
    Private Sub OnGridCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then
            Exit Sub
        End If

        Dim row As ProzessordnerEintragRow
        Dim pfad As String

        If e.ColumnIndex = ColIndexTyp Then
            row = TryCast(_grid.Rows(e.RowIndex).DataBoundItem, ProzessordnerEintragRow)

            If row Is Nothing Then
                Exit Sub
            End If

            ' Example: folder "12" gives the template folder plus "SELVOLIO_GF_12.serialized
            ' document template". If no such file exists, the row's path becomes empty.
            pfad = BerechneTemplatePfad(row.OrdnerName)

            If System.IO.File.Exists(pfad) Then
                row.SerializedDocumentTemplatePfad = pfad
            Else
                row.SerializedDocumentTemplatePfad = String.Empty
            End If

            ' Repaints so the grid shows the path that was set directly on the row object.
            _grid.Refresh()
            JetztSpeichern()
        End If
    End Sub

    ''' <summary>
    ''' Builds the same projection as OnSpeichernClick but skips PruefeFachlicheEingaben. Failures
    ''' appear only in the status label, with no dialog, so an automatic save never interrupts
    ''' editing.
    ''' </summary>
    Private Sub JetztSpeichern()
        Try
            _grid.EndEdit()
            Me.Validate()

            Dim konfiguration As New ProzessordnerKonfiguration() With {
                .Basisordner = _txtBasisordner.Text.Trim(),
                .EmailNachrichten = _txtEmailNachrichten.Text.Trim()
            }

            konfiguration.Ordner = _bindingList.
                Select(Function(x) New ProzessordnerEintrag() With {
                    .OrdnerName = x.OrdnerName,
                    .Typ = BereinigeLeereDbNullWerte(x.Typ),
                    .SerializedDocumentTemplatePfad = BereinigeLeereDbNullWerte(x.SerializedDocumentTemplatePfad),
                    .SelvoLioTemplateXmlPfad = TypOptionen.GetSelvoLioTemplateXmlPfad(x.Typ)
                }).
                OrderBy(Function(x) x.OrdnerName).
                ToList()

            ProzessordnerConfigService.Save(_txtConfigDatei.Text.Trim(), konfiguration)

            SetzeStatus("Änderungen gespeichert.")
        Catch ex As Exception
            SetzeStatus("Automatisches Speichern fehlgeschlagen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches button clicks by column index; header clicks and rows without a bound item are
    ''' ignored.
    ''' </summary>
    Private Sub OnGridCellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then
            Exit Sub
        End If

        Dim row As ProzessordnerEintragRow = TryCast(_grid.Rows(e.RowIndex).DataBoundItem, ProzessordnerEintragRow)

        If row Is Nothing Then
            Exit Sub
        End If

        If e.ColumnIndex = ColIndexKonfigErstellen Then
            KonfigurationErstellen(row)
            Exit Sub
        End If

        If e.ColumnIndex = ColIndexKonfigAnpassen Then
            KonfigurationAnpassen(row)
        End If
    End Sub

    ''' <summary>
    ''' Copies the type's base template to the folder-derived target, asking before it overwrites an
    ''' existing file. It then records the target path on the row and auto-saves. A blank folder
    ''' name, a blank type or a missing base template aborts with an error dialog.
    ''' </summary>
    Private Sub KonfigurationErstellen(row As ProzessordnerEintragRow)
        Try
            If String.IsNullOrWhiteSpace(row.OrdnerName) Then
                Throw New Exception("Der Ordnername darf nicht leer sein.")
            End If

            If String.IsNullOrWhiteSpace(row.Typ) Then
                Throw New Exception("Bitte zuerst einen Typ auswählen.")
            End If

            Dim basisTemplatePfad As String = TypOptionen.GetBasisSerializedTemplatePfad(row.Typ)

            If String.IsNullOrWhiteSpace(basisTemplatePfad) Then
                Throw New Exception("Für den Typ '" & row.Typ)
            End If

            If Not System.IO.File.Exists(basisTemplatePfad) Then
                Throw New System.IO.FileNotFoundException("Das Basis-Template wurde nicht gefunden: " & basisTemplatePfad)
            End If

            Dim zielPfad As String = BerechneTemplatePfad(row.OrdnerName)
            ' The target directory is created only when it is missing and the target has a
            ' directory part.
            Dim zielVerzeichnis As String = System.IO.Path.GetDirectoryName(zielPfad)

            If Not String.IsNullOrWhiteSpace(zielVerzeichnis) AndAlso Not System.IO.Directory.Exists(zielVerzeichnis) Then
                System.IO.Directory.CreateDirectory(zielVerzeichnis)
            End If

            If System.IO.File.Exists(zielPfad) Then
                Dim antwort As DialogResult = MessageBox.Show(Me,
                                                              "Die Datei existiert bereits:" & Environment.NewLine &
                                                              zielPfad & Environment.NewLine & Environment.NewLine &
                                                              "Soll sie überschrieben werden?",
                                                              "Datei überschreiben?",
                                                              MessageBoxButtons.YesNo,
                                                              MessageBoxIcon.Question)

                ' Any answer other than Yes leaves without copying; the row, file and status stay
                ' unchanged.
                If antwort <> DialogResult.Yes Then
                    Exit Sub
                End If
            End If

            ' Overwrite is true because an existing target was already confirmed by the user
            ' above.
            System.IO.File.Copy(basisTemplatePfad, zielPfad, True)

            row.SerializedDocumentTemplatePfad = zielPfad
            _grid.Refresh()

            ' Saves so the configuration records the new template path; status is then replaced
            ' with the creation message.
            JetztSpeichern()
            SetzeStatus("Konfiguration erstellt: " & zielPfad)
        Catch ex As Exception
            MessageBox.Show(Me,
                            ex.Message,
                            "Fehler",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)

            SetzeStatus("Konfiguration erstellen fehlgeschlagen.")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the template editor only for a stored path that points to an existing file. This path
    ''' is used as stored on the row, not recomputed from the folder name.
    ''' </summary>
    Private Sub KonfigurationAnpassen(row As ProzessordnerEintragRow)
        Try
            If row Is Nothing Then
                Throw New Exception("Keine Zeile ausgewählt.")
            End If

            If String.IsNullOrWhiteSpace(row.OrdnerName) Then
                Throw New Exception("Der Ordnername darf nicht leer sein.")
            End If

            If String.IsNullOrWhiteSpace(row.SerializedDocumentTemplatePfad) Then
                Throw New Exception("Es ist kein serialized document template-Pfad hinterlegt.")
            End If

            If Not System.IO.File.Exists(row.SerializedDocumentTemplatePfad) Then
                Throw New System.IO.FileNotFoundException("Die Template-Datei wurde nicht gefunden: " & row.SerializedDocumentTemplatePfad)
            End If

            Using dialog As New TemplateEditorForm(row.SerializedDocumentTemplatePfad)
                ' The status changes only when the editor returns OK; cancelling leaves the status
                ' as it was.
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    SetzeStatus("Konfiguration gespeichert: " & row.SerializedDocumentTemplatePfad)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(Me,
                            ex.Message,
                            "Fehler",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)

            SetzeStatus("Konfiguration anpassen fehlgeschlagen.")
        End Try
    End Sub

    ''' <summary>
    ''' Maps a folder name to its template file. Example: " 07 " is trimmed to "07" and combined
    ''' into the template folder as "SELVOLIO_GF_07.serialized document template", then normalised
    ''' by GetFullPath. A blank name returns an empty string, which File.Exists reports as false, so
    ''' callers clear the path.
    ''' </summary>
    Private Function BerechneTemplatePfad(ordnerName As String) As String
        If String.IsNullOrWhiteSpace(ordnerName) Then
            Return String.Empty
        End If

        Return System.IO.Path.GetFullPath(System.IO.Path.Combine("C:\sellenex\IPA-Suite\selvolio", "SELVOLIO_GF_" & ordnerName.Trim() & ".serialized document template"))
    End Function

    ''' <summary>
    ''' Handling this event at all suppresses the DataGridView's default error dialog, for example
    ''' for a bound type value that is not among the combobox items.
    ''' </summary>
    Private Sub OnGridDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Loads the file from the path box, fills the header boxes, then rebuilds the grid. On any
    ''' exception it shows the message and empties the grid, so no stale rows remain.
    ''' </summary>
    Private Sub LadeDatenUndZeigeNeu()
        Try
            Dim konfiguration As ProzessordnerKonfiguration = ProzessordnerConfigService.Load(_txtConfigDatei.Text.Trim())

            ' A blank base folder is replaced by the default, so the folder scan in
            ' FuelleGridAusKonfiguration always has a path.
            If String.IsNullOrWhiteSpace(konfiguration.Basisordner) Then
                konfiguration.Basisordner = "C:\ra\e-fach\"
            End If

            ' This must run before FuelleGridAusKonfiguration, which reads the base folder from
            ' this text box, not from the configuration object.
            _txtBasisordner.Text = konfiguration.Basisordner
            _txtEmailNachrichten.Text = BereinigeLeereDbNullWerte(konfiguration.EmailNachrichten)

            FuelleGridAusKonfiguration(konfiguration)

            SetzeStatus("Daten geladen.")
        Catch ex As Exception
            MessageBox.Show(Me,
                            ex.Message,
                            "Fehler",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)

            _bindingList.Clear()
            SetzeStatus("Laden fehlgeschlagen.")
        End Try
    End Sub

    ''' <summary>
    ''' Snapshots the current rows into a temporary configuration so their types survive the rescan.
    ''' Template paths are recomputed during the rebuild anyway.
    ''' </summary>
    Private Sub ScanneBasisordnerUndFuelleGrid()
        Dim konfiguration As New ProzessordnerKonfiguration() With {
            .Basisordner = _txtBasisordner.Text.Trim(),
            .EmailNachrichten = _txtEmailNachrichten.Text.Trim()
        }

        For Each row As ProzessordnerEintragRow In _bindingList
            konfiguration.Ordner.Add(New ProzessordnerEintrag() With {
                                     .OrdnerName = row.OrdnerName,
                                     .Typ = BereinigeLeereDbNullWerte(row.Typ),
                                     .SerializedDocumentTemplatePfad = BereinigeLeereDbNullWerte(row.SerializedDocumentTemplatePfad)
                                    })
        Next

        FuelleGridAusKonfiguration(konfiguration)
    End Sub

    ''' <summary>
    ''' Builds rows from the union of folders found in the base folder and stored names that pass
    ''' IsValidOrdnerName, de-duplicated and sorted. Example: a scan finds "01" and "03", and the
    ''' configuration holds "02" and "03" with a type. The rows become 01, 02 and 03; only 03 gets
    ''' its stored type, while 01 has an empty type.
    ''' </summary>
    Private Sub FuelleGridAusKonfiguration(konfiguration As ProzessordnerKonfiguration)
        If konfiguration Is Nothing Then
            konfiguration = New ProzessordnerKonfiguration()
        End If

        ' A configuration whose Ordner list was deserialised as Nothing is treated as having no
        ' entries.
        If konfiguration.Ordner Is Nothing Then
            konfiguration.Ordner = New List(Of ProzessordnerEintrag)()
        End If

        Dim gefundeneOrdnerNamen As List(Of String) = ProzessordnerScanner.GetOrdnerNamen(_txtBasisordner.Text.Trim())
        Dim alleOrdnerNamen As New List(Of String)()
        alleOrdnerNamen.AddRange(gefundeneOrdnerNamen)

        ' Stored entries are kept even when their folder no longer exists, as long as the name is
        ' valid.
        For Each eintrag As ProzessordnerEintrag In konfiguration.Ordner
            If ProzessordnerScanner.IsValidOrdnerName(eintrag.OrdnerName) AndAlso
               Not alleOrdnerNamen.Contains(eintrag.OrdnerName) Then
                alleOrdnerNamen.Add(eintrag.OrdnerName)
            End If
        Next

        alleOrdnerNamen = alleOrdnerNamen.
            Distinct().
            OrderBy(Function(x) x).
            ToList()

        _bindingList.Clear()

        For Each ordnerName As String In alleOrdnerNamen
            ' Stored entries are matched to folder names case-insensitively; the first match wins.
            Dim eintrag As ProzessordnerEintrag =
            konfiguration.Ordner.
                FirstOrDefault(Function(x) String.Equals(x.OrdnerName, ordnerName, StringComparison.OrdinalIgnoreCase))

            Dim row As New ProzessordnerEintragRow()

            If eintrag IsNot Nothing Then
                row.OrdnerName = eintrag.OrdnerName
                row.Typ = NormalisiereTypWert(BereinigeLeereDbNullWerte(eintrag.Typ))
                ' The stored path is ignored: it is always recomputed from the folder name and
                ' left empty when the file does not exist.
                Dim serializedDocumentTemplatePfad As String = BerechneTemplatePfad(ordnerName)
                If System.IO.File.Exists(serializedDocumentTemplatePfad) Then
                    row.SerializedDocumentTemplatePfad = serializedDocumentTemplatePfad
                Else
                    row.SerializedDocumentTemplatePfad = String.Empty
                End If
            Else
                row.OrdnerName = ordnerName
                row.Typ = String.Empty
                Dim serializedDocumentTemplatePfad As String = BerechneTemplatePfad(ordnerName)
                If System.IO.File.Exists(serializedDocumentTemplatePfad) Then
                    row.SerializedDocumentTemplatePfad = serializedDocumentTemplatePfad
                Else
                    row.SerializedDocumentTemplatePfad = String.Empty
                End If
            End If

            _bindingList.Add(row)
        Next

        ' This status is overwritten by "Daten geladen." when the call comes from
        ' LadeDatenUndZeigeNeu.
        SetzeStatus("Anzahl Template-Ordner: " & _bindingList.Count.ToString())
    End Sub

    ''' <summary>
    ''' Throws on the first failure. An empty type is allowed; a non-empty type must match an entry
    ''' of _typWerte exactly, since List.Contains compares case-sensitively.
    ''' </summary>
    Private Sub PruefeFachlicheEingaben()
        If String.IsNullOrWhiteSpace(_txtConfigDatei.Text) Then
            Throw New Exception("Bitte wählen Sie einen Pfad für die Konfigurationsdatei.")
        End If

        If String.IsNullOrWhiteSpace(_txtBasisordner.Text) Then
            Throw New Exception("Bitte wählen Sie einen Standard e-fach Ordner.")
        End If

        For Each row As ProzessordnerEintragRow In _bindingList
            If Not ProzessordnerScanner.IsValidOrdnerName(row.OrdnerName) Then
                Throw New Exception("Ungültiger Ordnername: " & row.OrdnerName)
            End If

            If Not String.IsNullOrWhiteSpace(row.Typ) AndAlso Not _typWerte.Contains(row.Typ) Then
                Throw New Exception("Ungültiger Typ in Zeile '" & row.OrdnerName & "': " & row.Typ)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps a stored type to the list's spelling case-insensitively, for example "abc" to "ABC"
    ''' when the list holds "ABC". Unknown values become empty and are therefore written back as
    ''' empty on the next save.
    ''' </summary>
    Private Function NormalisiereTypWert(typWert As String) As String
        Dim trimmed As String = BereinigeLeereDbNullWerte(typWert)

        If String.IsNullOrWhiteSpace(trimmed) Then
            Return String.Empty
        End If

        Dim gefunden As String = _typWerte.FirstOrDefault(Function(x) String.Equals(x, trimmed, StringComparison.OrdinalIgnoreCase))

        If gefunden IsNot Nothing Then
            Return gefunden
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string; any other value is returned trimmed.
    ''' </summary>
    Private Function BereinigeLeereDbNullWerte(wert As String) As String
        If wert Is Nothing Then
            Return String.Empty
        End If

        Return wert.Trim()
    End Function

    Private Sub SetzeStatus(text As String)
        _lblStatus.Text = text
    End Sub

    ''' <summary>
    ''' Opens the SQL settings as a modal dialog on its own JSON file. This form does not reload
    ''' anything when the dialog closes.
    ''' </summary>
    Private Sub OnSqlKonfigurationClick(sender As Object, e As EventArgs)
        Using dialog As New SqlKonfigurationForm(System.IO.Path.GetFullPath("C:\sellenex\IPA-Suite\selvolio\SELVOLIO_SqlKonfiguration.json"))
            dialog.ShowDialog(Me)
        End Using
    End Sub
End Class
End Namespace
