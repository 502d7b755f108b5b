' Shows a dialog that reads a SQL Server connection setup from the JSON file whose path the
' constructor receives, lets the user edit it, and writes it back. The constructor builds the
' layout and hooks Load. Load fills the controls from the file, or from built-in defaults when the
' file is absent or deserializes to Nothing. Speichern runs the required-field check, builds a
' fresh SqlKonfigurationRoot from the controls, creates the target directory if needed and
' overwrites the file as indented UTF-8 JSON. Load and save failures both surface as an exception
' message box plus a status-line text.
Imports Newtonsoft.Json
Imports System.IO
Imports System.Text

Namespace SELVOLIO_Konfigurationstool
''' <summary>
''' Formular zur Konfiguration der SQL-Server-Verbindung.
''' </summary>
Public Class SqlKonfigurationForm
    Inherits Form

    ''' <summary>
    ''' Read once when the form loads and overwritten on save. The file need not exist: loading then
    ''' falls back to defaults, and saving creates the missing directory.
    ''' </summary>
    Private ReadOnly _configPfad As String

    Private ReadOnly _txtServer As TextBox
    Private ReadOnly _numPort As NumericUpDown
    Private ReadOnly _txtBenutzer As TextBox
    Private ReadOnly _txtPasswort As TextBox
    Private ReadOnly _numTimeout As NumericUpDown
    Private ReadOnly _chkEncrypt As CheckBox
    Private ReadOnly _chkTrustServerCertificate As CheckBox

    Private ReadOnly _txtDbEloakte As TextBox
    Private ReadOnly _txtDbKalender As TextBox
    Private ReadOnly _txtDbSelvoLio As TextBox

    Private ReadOnly _lblStatus As Label
    Private ReadOnly _btnSpeichern As Button
    Private ReadOnly _btnAbbrechen As Button

    ''' <summary>
    ''' Erzeugt ein neues SQL-Konfigurationsformular.
    ''' </summary>
    ''' <param name="configPfad">Pfad zur JSON-Konfigurationsdatei.</param>
    Public Sub New(configPfad As String)
        _configPfad = configPfad

        AutoScaleMode = AutoScaleMode.Dpi
        Font = New Font("Tahoma", 9.0F, FontStyle.Regular, GraphicsUnit.Point)
        Text = "SQL-Konfiguration"
        StartPosition = FormStartPosition.CenterParent
        Width = 760
        Height = 520
        MinimumSize = New Size(700, 480)
        Me.Icon = My.Resources.selvolio

        ' Three rows: the field grid takes all remaining height, then a fixed 34 px status line
        ' and a fixed 44 px button row.
        Dim mainPanel As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .Padding = New Padding(12)
        }
        mainPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        mainPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0F))
        mainPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 44.0F))

        Dim contentPanel As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 10
        }
        ' Labels get a fixed 230 px column and inputs stretch across the remaining width.
        contentPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 230.0F))
        contentPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))

        ' One fixed 38 px row per field; the row indices 0 to 9 passed to FuegeFeldHinzu below
        ' must stay within these ten rows.
        For i = 0 To 9
            contentPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 38.0F))
        Next

        _txtServer = New TextBox()
        _txtBenutzer = New TextBox()
        _txtPasswort = New TextBox() With {
            .UseSystemPasswordChar = True
        }
        ' Setting Value outside Minimum/Maximum throws, which is why LadeKonfiguration passes the
        ' stored port through BereinigeZahl with the same 1 to 65535 range before assigning it.
        _numPort = New NumericUpDown() With {
            .Minimum = 1D,
            .Maximum = 65535D,
            .Value = 1433D
        }
        ' Same range rule as the port: LadeKonfiguration clamps the stored timeout with these
        ' bounds, 1 to 300, and the default of 15.
        _numTimeout = New NumericUpDown() With {
            .Minimum = 1D,
            .Maximum = 300D,
            .Value = 15D
        }
        _chkEncrypt = New CheckBox() With {
            .Text = "Encrypt",
            .Dock = DockStyle.Fill
        }
        _chkTrustServerCertificate = New CheckBox() With {
            .Text = "TrustServerCertificate",
            .Dock = DockStyle.Fill
        }

        _txtDbEloakte = New TextBox()
        _txtDbKalender = New TextBox()
        _txtDbSelvoLio = New TextBox()

        FuegeFeldHinzu(contentPanel, 0, "SQL-Server", _txtServer)
        FuegeFeldHinzu(contentPanel, 1, "Port", _numPort)
        FuegeFeldHinzu(contentPanel, 2, "Benutzer", _txtBenutzer)
        FuegeFeldHinzu(contentPanel, 3, "Passwort", _txtPasswort)
        FuegeFeldHinzu(contentPanel, 4, "Connection-Timeout (Sekunden)", _numTimeout)
        ' The check boxes get an empty label so they sit in the input column, aligned with the
        ' other inputs.
        FuegeFeldHinzu(contentPanel, 5, "", _chkEncrypt)
        FuegeFeldHinzu(contentPanel, 6, "", _chkTrustServerCertificate)
        FuegeFeldHinzu(contentPanel, 7, "Datenbank raEloakte", _txtDbEloakte)
        FuegeFeldHinzu(contentPanel, 8, "Datenbank raKalender", _txtDbKalender)
        FuegeFeldHinzu(contentPanel, 9, "Datenbank SELVOLIO", _txtDbSelvoLio)

        _lblStatus = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft
        }

        ' RightToLeft flow places the first added control at the right edge.
        Dim buttonPanel As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .FlowDirection = FlowDirection.RightToLeft
        }

        _btnSpeichern = New Button() With {
            .Text = "Speichern",
            .Width = 120
        }
        AddHandler _btnSpeichern.Click, AddressOf BtnSpeichern_Click

        _btnAbbrechen = New Button() With {
            .Text = "Abbrechen",
            .Width = 120
        }
        AddHandler _btnAbbrechen.Click, AddressOf BtnAbbrechen_Click

        ' Because of the right-to-left flow, adding Speichern first puts it rightmost, with
        ' Abbrechen to its left.
        buttonPanel.Controls.Add(_btnSpeichern)
        buttonPanel.Controls.Add(_btnAbbrechen)

        mainPanel.Controls.Add(contentPanel, 0, 0)
        mainPanel.Controls.Add(_lblStatus, 0, 1)
        mainPanel.Controls.Add(buttonPanel, 0, 2)

        Controls.Add(mainPanel)

        ' Reading the file is deferred until the form loads, so a load error is reported through a
        ' message box owned by this form.
        AddHandler Load, AddressOf SqlKonfigurationForm_Load
    End Sub

    '! Eventhandler für das Form-Load-Ereignis.

    Private Sub SqlKonfigurationForm_Load(sender As Object, e As EventArgs)
        LadeKonfiguration()
    End Sub

    '! Fügt ein Bezeichnungsfeld und ein Eingabecontrol in das TableLayout ein.

    Private Sub FuegeFeldHinzu(tableLayout As TableLayoutPanel, rowIndex As Integer, labelText As String, inputControl As Control)
        ' The 8 px right margin separates label from input, and the 6 px bottom margin matches the
        ' input's margin so both cells line up.
        Dim lbl As New Label() With {
            .Text = labelText,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 8, 6)
        }

        inputControl.Dock = DockStyle.Fill
        inputControl.Margin = New Padding(0, 0, 0, 6)

        tableLayout.Controls.Add(lbl, 0, rowIndex)
        tableLayout.Controls.Add(inputControl, 1, rowIndex)
    End Sub

    '! Lädt die Konfiguration aus der JSON-Datei und füllt das Formular.

    Private Sub LadeKonfiguration()
        Try
            Dim config As SqlKonfigurationRoot = Nothing

            ' A missing file leaves config as Nothing, as does a file whose JSON content is null,
            ' and both cases fall through to the defaults.
            If File.Exists(_configPfad) Then
                Dim json As String = File.ReadAllText(_configPfad, Encoding.UTF8)
                config = JsonConvert.DeserializeObject(Of SqlKonfigurationRoot)(json)
            End If

            If config Is Nothing Then
                config = ErzeugeStandardkonfiguration()
            End If

            ' A file containing only one section leaves the other Nothing. The empty object used
            ' instead yields blank text fields and Port 0 and timeout 0, which BereinigeZahl turns
            ' into 1433 and 15.
            If config.SqlServer Is Nothing Then
                config.SqlServer = New SqlServerKonfiguration()
            End If

            If config.Datenbanken Is Nothing Then
                config.Datenbanken = New SqlDatenbankenKonfiguration()
            End If

            _txtServer.Text = NormalisiereWert(config.SqlServer.Server)
            ' Out-of-range stored values fall back to the default, e.g. a port of 70000 is shown
            ' as 1433.
            _numPort.Value = BereinigeZahl(config.SqlServer.Port, 1, 65535, 1433)
            _txtBenutzer.Text = NormalisiereWert(config.SqlServer.Benutzer)
            _txtPasswort.Text = NormalisiereWert(config.SqlServer.Passwort)
            _numTimeout.Value = BereinigeZahl(config.SqlServer.ConnectionTimeoutSekunden, 1, 300, 15)
            ' Booleans absent from the JSON deserialize as False.
            _chkEncrypt.Checked = config.SqlServer.Encrypt
            _chkTrustServerCertificate.Checked = config.SqlServer.TrustServerCertificate

            ' In the JSON these two values are stored under the keys ELOKAMM and RAKALENDER, as
            ' the JsonProperty attributes on SqlDatenbankenKonfiguration declare.
            _txtDbEloakte.Text = NormalisiereWert(config.Datenbanken.raEloakte)
            _txtDbKalender.Text = NormalisiereWert(config.Datenbanken.raKalender)
            _txtDbSelvoLio.Text = NormalisiereWert(config.Datenbanken.SELVOLIO)

            SetzeStatus("Konfiguration geladen.")
        Catch ex As Exception
            ' Any failure, such as malformed JSON or an unreadable file, lands here; controls
            ' assigned before the failure keep their new values and the rest keep their
            ' constructor values.
            MessageBox.Show(Me, ex.Message, "Fehler beim Laden", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetzeStatus("Konfiguration konnte nicht geladen werden.")
        End Try
    End Sub

    '! Eventhandler zum Speichern der SQL-Konfiguration.

    Private Sub BtnSpeichern_Click(sender As Object, e As EventArgs)
        Try
            ' Throws on the first empty required field; the catch below shows its message, and
            ' nothing is written.
            PruefeMussfelder()

            ' Text values are trimmed, but the password is stored exactly as typed, including
            ' leading or trailing spaces.
            Dim neueKonfig As New SqlKonfigurationRoot() With {
                .SqlServer = New SqlServerKonfiguration() With {
                    .Server = _txtServer.Text.Trim(),
                    .Port = Convert.ToInt32(_numPort.Value),
                    .Benutzer = _txtBenutzer.Text.Trim(),
                    .Passwort = _txtPasswort.Text,
                    .ConnectionTimeoutSekunden = Convert.ToInt32(_numTimeout.Value),
                    .Encrypt = _chkEncrypt.Checked,
                    .TrustServerCertificate = _chkTrustServerCertificate.Checked
                },
                .Datenbanken = New SqlDatenbankenKonfiguration() With {
                    .raEloakte = _txtDbEloakte.Text.Trim(),
                    .raKalender = _txtDbKalender.Text.Trim(),
                    .SELVOLIO = _txtDbSelvoLio.Text.Trim()
                }
            }

            ' GetDirectoryName returns an empty string for a bare file name, in which case no
            ' directory is created and the file is written relative to the current directory.
            Dim verzeichnis As String = Path.GetDirectoryName(_configPfad)
            If Not String.IsNullOrWhiteSpace(verzeichnis) AndAlso Not Directory.Exists(verzeichnis) Then
                Directory.CreateDirectory(verzeichnis)
            End If

            ' The file is rebuilt entirely from the controls, so any JSON keys outside
            ' SqlKonfigurationRoot that were present in the old file are not carried over.
            Dim json As String = JsonConvert.SerializeObject(neueKonfig, Formatting.Indented)
            File.WriteAllText(_configPfad, json, Encoding.UTF8)

            SetzeStatus("SQL-Konfiguration gespeichert.")
            ' On a dialog shown modally, setting DialogResult closes it, so the caller sees OK
            ' only after a successful write.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Fehler beim Speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetzeStatus("Konfiguration konnte nicht gespeichert werden.")
        End Try
    End Sub

    '! Eventhandler zum Schließen des Dialogs.

    Private Sub BtnAbbrechen_Click(sender As Object, e As EventArgs)
        ' Closing without setting DialogResult writes nothing; a modal caller receives Cancel.
        Close()
    End Sub

    '! Prüft Pflichtfelder vor dem Speichern.

    Private Sub PruefeMussfelder()
        ' The checks run in field order, so with several blanks only the first message appears.
        ' Password, port and timeout are not checked; the numeric controls cannot leave their
        ' ranges.
        If String.IsNullOrWhiteSpace(_txtServer.Text) Then
            Throw New Exception("Bitte einen SQL-Server angeben.")
        End If

        If String.IsNullOrWhiteSpace(_txtBenutzer.Text) Then
            Throw New Exception("Bitte einen Benutzer angeben.")
        End If

        If String.IsNullOrWhiteSpace(_txtDbEloakte.Text) Then
            Throw New Exception("Bitte die Datenbank raEloakte angeben.")
        End If

        If String.IsNullOrWhiteSpace(_txtDbKalender.Text) Then
            Throw New Exception("Bitte die Datenbank raKalender angeben.")
        End If

        If String.IsNullOrWhiteSpace(_txtDbSelvoLio.Text) Then
            Throw New Exception("Bitte die Datenbank SELVOLIO angeben.")
        End If
    End Sub

    '! Liefert eine Standardkonfiguration.

    Private Function ErzeugeStandardkonfiguration() As SqlKonfigurationRoot
        ' Used only when no root object was read at all; a file with just one missing section is
        ' patched with empty objects instead, not with these values.
        Return New SqlKonfigurationRoot() With {
            .SqlServer = New SqlServerKonfiguration() With {
                .Server = String.Empty,
                .Port = 1433,
                .Benutzer = "sa",
                .Passwort = String.Empty,
                .ConnectionTimeoutSekunden = 15,
                .Encrypt = False,
                .TrustServerCertificate = True
            },
            .Datenbanken = New SqlDatenbankenKonfiguration() With {
                .raEloakte = "raEloakte",
                .raKalender = "raKalender",
                .SELVOLIO = "SELVOLIO"
            }
        }
    End Function

    '! Prüft einen String auf Nothing und trimmt ihn.

    Private Function NormalisiereWert(wert As String) As String
        ' Lets deserialized properties that are absent in the JSON display as blank text boxes.
        If wert Is Nothing Then
            Return String.Empty
        End If

        Return wert.Trim()
    End Function

    '! Liefert den Wert oder, wenn er außerhalb des Bereichs liegt, den Standardwert.

    Private Function BereinigeZahl(wert As Integer, minimum As Integer, maximum As Integer, standardwert As Integer) As Decimal
        ' The bounds are inclusive: with 1 to 300, a value of 300 is kept while 0 or 301 returns
        ' the default of 15.
        If wert < minimum OrElse wert > maximum Then
            Return standardwert
        End If

        Return wert
    End Function

    '! Setzt den Text der Statuszeile.

    Private Sub SetzeStatus(statusText As String)
        _lblStatus.Text = statusText
    End Sub

End Class
End Namespace
