' Keeps an in-memory copy of case files and case workers read from a SQL database, loaded once
' when Start runs and then every two minutes by a thread-pool timer. A refresh loads the distinct
' case-worker abbreviations first, then reads the case files and links each one to its case worker
' by abbreviation. It builds a complete new data object and swaps it into the shared field under a
' write lock. Readers take a read lock and get list copies or a single match, so they never see a
' half-built cache. An Interlocked flag stops refreshes from overlapping, and a separate monitor
' lock serializes Start and StopService.
Imports SqlClientStandIn
Imports System.Threading

''' <summary>
''' Der SelvoLioCacheService hält einen periodisch aktualisierten Cache der Akten und Sachbearbeiter.
''' </summary>
Public NotInheritable Class SelvoLioCacheService
    Implements IDisposable

    ''' <summary>
    ''' The private constructor stops outside code from creating instances; all state and behaviour
    ''' are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared _timer As System.Threading.Timer
    ''' <summary>
    ''' 120000 ms is two minutes. It is used as both due time and period, so the first timer tick
    ''' comes two minutes after Start, which has already loaded once itself.
    ''' </summary>
    Private Const IntervallMs As Integer = 120000 '  Alle zwei Minuten aktualisieren
    Private Shared ReadOnly _syncLock As New ReaderWriterLockSlim()
    ''' <summary>
    ''' Replaced as a whole by AktualisiereCache and never changed in place; readers must hold the
    ''' read lock while they use it.
    ''' </summary>
    Private Shared _cache As New SelvoLioCacheData()
    ''' <summary>
    ''' 0 means idle and 1 means a refresh is running; Interlocked.Exchange sets the new value and
    ''' returns the old one atomically.
    ''' </summary>
    Private Shared _laeuft As Integer = 0 'Wird für Interlocked.Exchange als "Laufen" - Variable verwendet
    ''' <summary>
    ''' Guards _gestartet and _timer, so concurrent Start and StopService calls cannot create two
    ''' timers or dispose one twice.
    ''' </summary>
    Private Shared ReadOnly _serviceLock As New Object()
    Private Shared _gestartet As Boolean = False

    ''' <summary>
    ''' Startet den Hintergrundservice
    ''' </summary>
    Public Shared Sub Start()
        SyncLock _serviceLock

            ' Repeated Start calls do nothing, so only one timer exists at a time.
            If _gestartet Then Exit Sub

            WorkingLogger.LogNormal("SelvoLioCacheService.START")

            'Erste Aktualisierung durchführen
            AktualisiereCache()

            ' The timer is created only after the synchronous first load, so Start blocks until
            ' that load ends. A failed load is only logged, so the service still starts with the
            ' previous cache.
            _timer = New System.Threading.Timer(AddressOf TimerCallback, Nothing, IntervallMs, IntervallMs)
            _gestartet = True

            WorkingLogger.LogNormal("SelvoLioCacheService.PRÜFSTART")
        End SyncLock
    End Sub

    Public Shared Sub StopService()
        SyncLock _serviceLock
            If Not _gestartet Then Exit Sub

            WorkingLogger.LogNormal("SelvoLioCacheService.STOP")

            ' Disposing the timer stops future ticks, but a callback that is already running may
            ' still finish and replace the cache. After StopService, Start can create a new timer.
            If _timer IsNot Nothing Then
                _timer.Dispose()
                _timer = Nothing
            End If

            _gestartet = False
            WorkingLogger.LogNormal("SelvoLioCacheService.PRÜFSTOP")
        End SyncLock
    End Sub


    ''' <summary>
    ''' Runs on a thread-pool thread; the state argument is not used.
    ''' </summary>
    Private Shared Sub TimerCallback(ByVal state As Object)
        AktualisiereCache()
    End Sub

    Private Shared Sub AktualisiereCache()

        ' If a refresh is already running, for example a tick during a slow query, this call is
        ' skipped and logged, not queued.
        If Interlocked.Exchange(_laeuft, 1) = 1 Then
            WorkingLogger.LogError("SelvoLioCacheService.AktualisiereCache bereits aktiv – übersprungen")
            Exit Sub
        End If

        Try
            ' Both loads run outside the lock, so readers wait only for the reference assignment
            ' and not for queries that may take up to 60 seconds each.
            Dim neueDaten As New SelvoLioCacheData()
            neueDaten.Sachbearbeiter = LadeSachbearbeiter()
            ' The order matters: LadeAkten needs the case-worker list to link each case file to
            ' its case worker object.
            neueDaten.Akten = LadeAkten(neueDaten.Sachbearbeiter)
            neueDaten.LetzteAktualisierung = DateTime.Now

            _syncLock.EnterWriteLock()
            Try
                _cache = neueDaten
            Finally
                _syncLock.ExitWriteLock()
            End Try

            WorkingLogger.LogNormal("SelvoLioCacheService: " & neueDaten.Akten.Count.ToString & " Akten geladen, " & neueDaten.Sachbearbeiter.Count.ToString & " Sachbearbeiter")
        Catch ex As Exception
            ' Any exception leaves the old cache in place, because the swap happens only after
            ' both loads succeed.
            WorkingLogger.LogError("SelvoLioCacheService.AktualisiereCache Fehler: " & ex.ToString())
        Finally
            ' Reset in Finally so that a failed refresh does not block all later ones.
            Interlocked.Exchange(_laeuft, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Liefert einen Snapshot des aktuellen Caches
    ''' </summary>
    Public Shared Function GetSnapshot() As SelvoLioCacheData
        _syncLock.EnterReadLock()
        Try
            ' The lists are new, so callers can change them without touching the cache, but the
            ' elements are the same objects the cache holds.
            Return New SelvoLioCacheData() With {
                .Akten = New List(Of SelvoLioAkte)(_cache.Akten),
                .Sachbearbeiter = New List(Of SelvoLioSachbearbeiter)(_cache.Sachbearbeiter),
                .LetzteAktualisierung = _cache.LetzteAktualisierung
            }
        Finally
            _syncLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Liefert nur die Akten als Liste
    ''' </summary>
    Public Shared Function GetAkten() As List(Of SelvoLioAkte)
        _syncLock.EnterReadLock()
        Try
            Return New List(Of SelvoLioAkte)(_cache.Akten)
        Finally
            _syncLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Liefert nur die Sachbearbeiter als Liste
    ''' </summary>
    Public Shared Function GetSachbearbeiter() As List(Of SelvoLioSachbearbeiter)
        _syncLock.EnterReadLock()
        Try
            Return New List(Of SelvoLioSachbearbeiter)(_cache.Sachbearbeiter)
        Finally
            _syncLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Sucht eine Akte anhand der Aktennummer
    ''' </summary>
    Public Shared Function FindAkteByAktennummer(aktennummer As String) As SelvoLioAkte
        ' Empty or whitespace input returns Nothing without taking the lock.
        If String.IsNullOrWhiteSpace(aktennummer) Then Return Nothing

        _syncLock.EnterReadLock()
        Try
            ' Matching ignores case; the first match in ANr order wins, and Nothing is returned if
            ' there is none.
            Return _cache.Akten.FirstOrDefault(Function(a) String.Equals(a.Aktennummer, aktennummer, StringComparison.OrdinalIgnoreCase))
        Finally
            _syncLock.ExitReadLock()
        End Try
    End Function

    Public Shared Function FindAkteByGuid(guidAkte As String) As SelvoLioAkte
        If String.IsNullOrWhiteSpace(guidAkte) Then Return Nothing

        _syncLock.EnterReadLock()
        Try
            ' Same lookup as by case number, compared on GUIDAkte without regard to case.
            Return _cache.Akten.FirstOrDefault(Function(a) String.Equals(a.GUIDAkte, guidAkte, StringComparison.OrdinalIgnoreCase))
        Finally
            _syncLock.ExitReadLock()
        End Try
    End Function

    Private Shared Function LadeAkten(sachbearbeiter As List(Of SelvoLioSachbearbeiter)) As List(Of SelvoLioAkte)
        Dim akten As New List(Of SelvoLioAkte)()

        Using conn As New SqlConnection(GlobalSettings.connStrSelvoLio)
            conn.Open()

            ' Reads the column names first so the query selects only columns that exist; missing
            ' ones become NULL, and the query still runs against differing schemas.
            Dim spalten As HashSet(Of String) = LadeVerfuegbareSpalten(conn, "AKTEN", "BEAKTE")

            ' Example: if the only candidate present is X_3, the query selects [X_3] AS
            ' [AkteGebiet]; if none of the four exist, NULL AS [AkteGebiet]. Every alias is always
            ' present, so the reader lookups below always find their columns.
            Dim sql As String =
            "SELECT " & BuildSelectSpalte(spalten, "GUIDAkte") &
                " AS [GUIDAkte], " & BuildSelectSpalte(spalten, "ANr") &
                " AS [ANr], " & BuildSelectSpalte(spalten, "Kurzbez") &
                " AS [Kurzbez], " & BuildSelectSpalte(spalten, "AkteBez") &
                " AS [AkteBez], " & BuildSelectSpalte(spalten, "AnlageDatum") &
                " AS [AnlageDatum], " & BuildSelectSpalte(spalten, "SBKurzel") &
                " AS [SBKurzel], " & BuildSelectSpalte(spalten, "Aktenzeichen") &
                " AS [Aktenzeichen], " & BuildSelectSpalte(spalten, "Bemerkung") &
                " AS [Bemerkung], " & BuildSelectSpalteFirst(spalten, New String() {"AkteGebiet", "X_3", "VD2", "VD3"}, "NULL") &
                " AS [AkteGebiet], " & BuildSelectSpalte(spalten, "Mandant") &
                " AS [Mandant], " & BuildSelectSpalteFirst(spalten, New String() {"ArchiviertAm", "ArchivDatum", "AblageDatum", "DatumArchiv", "Archiviert"}, "NULL") &
            " AS [ArchiviertAm] FROM VBAKTEN AS AKTEN (NOLOCK)" &
            " LEFT JOIN BEAKTE AS BEAKTE (NOLOCK) ON AKTEN.AKTNR = BEAKTE.Aktnr" &
            " ORDER BY AKTEN.ANr ASC"

            Using cmd As New SqlCommand(sql, conn)
                ' A timeout throws here, and AktualisiereCache catches and logs it.
                cmd.CommandTimeout = 60

                Using reader = cmd.ExecuteReader()
                    While reader.Read()

                        Dim sbKuerzel As String = LeseString(reader, "SBKurzel")
                        Dim jahrgang As String = LeseString(reader, "AkteGebiet")
                        ' LeseString turns NULL into an empty string, so both NULL and blank area
                        ' values fall back to the year taken from ANr.
                        If String.IsNullOrWhiteSpace(jahrgang) Then
                            jahrgang = ExtrahiereJahrgangKurz(LeseString(reader, "ANr"))
                        End If

                        ' The case worker is found by abbreviation without regard to case; an
                        ' empty or unknown abbreviation leaves Sachbearbeiter as Nothing. The
                        ' search is linear for each row.
                        Dim akte As New SelvoLioAkte() With {
                            .GUIDAkte = LeseString(reader, "GUIDAkte"),
                            .Aktennummer = LeseString(reader, "ANr"),
                            .Kurzbezeichnung = LeseString(reader, "Kurzbez"),
                            .Bezeichnung = LeseString(reader, "AkteBez"),
                            .AnlageDatum = LeseDateTime(reader, "AnlageDatum"),
                            .SachbearbeiterKuerzel = sbKuerzel,
                            .Sachbearbeiter = sachbearbeiter.FirstOrDefault(Function(x) String.Equals(x.Kuerzel, sbKuerzel, StringComparison.OrdinalIgnoreCase)),
                            .Aktenkennzeichen = LeseString(reader, "Aktenzeichen"),
                            .Bemerkung = LeseString(reader, "Bemerkung"),
                            .Jahrgang = jahrgang,
                            .Mandant = LeseString(reader, "Mandant"),
                            .ArchiviertAm = LeseDateTime(reader, "ArchiviertAm")
                        }
                        akten.Add(akte)
                    End While
                End Using
            End Using
        End Using
        Return akten
    End Function

    ''' <summary>
    ''' Uses the caller's open connection. The names from both tables go into one case-insensitive
    ''' set, so the result does not record which table a column belongs to.
    ''' </summary>
    Private Shared Function LadeVerfuegbareSpalten(connStr As SqlConnection, tabelle1 As String, tabelle2 As String) As HashSet(Of String)
        Dim spalten As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Dim sql As String = "SELECT TABLE_NAME, COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME IN (@tbl0, @tbl1)"

        Using cmd As New SqlCommand(sql, connStr)
            cmd.Parameters.AddWithValue("@tbl0", tabelle1)
            cmd.Parameters.AddWithValue("@tbl1", tabelle2)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    spalten.Add(Convert.ToString(reader("COLUMN_NAME")))
                End While
            End Using
        End Using
        Return spalten
    End Function


    Private Shared Function BuildSelectSpalte(spalten As HashSet(Of String),
                                              spaltenName As String) As String

        ' Column names come only from literals in this class and are put in brackets as
        ' identifiers.
        Return If(spalten.Contains(spaltenName),
                  "[" & spaltenName & "]",
                  "NULL")
    End Function

    Private Shared Function BuildSelectSpalteFirst(spalten As HashSet(Of String),
                                                   quellSpalten() As String,
                                                   ersatz As String) As String

        'Es soll die erste vorhandene Spalte geliefert werden, da die Spalte unterschiedliche Namen haben kann.
        For Each quellSpalte As String In quellSpalten
            ' The first candidate in array order wins; for example, ArchiviertAm is chosen over
            ' ArchivDatum when both exist.
            If spalten.Contains(quellSpalte) Then
                Return "[" & quellSpalte & "]"
            End If
        Next
        Return ersatz
    End Function

    Private Shared Function ExtrahiereJahrgangKurz(aktenNr As String) As String
        'Zweistellige Jahrgänge waren zu erkennen durch das "/" und 2 Zeichen nach dem Schrägstrich.
        'Weil es keine Zweistelligen Kürzel für das Aktengebiet gab.
        If String.IsNullOrWhiteSpace(aktenNr) Then Return String.Empty

        ' Uses the text after the last slash; for example, "12/3/98" gives "98".
        Dim posSlash As Integer = aktenNr.LastIndexOf("/"c)
        ' No slash, or a slash as the last character as in "123/", gives an empty string.
        If posSlash < 0 OrElse posSlash >= aktenNr.Length - 1 Then Return String.Empty

        Dim restliche As String = aktenNr.Substring(posSlash + 1).Trim()

        ' "123/98" gives "98", which is two digits, so the result is "1998". "45/2005" and "12/AB"
        ' are returned unchanged as "2005" and "AB". Any two-digit value gets the prefix "19".
        If restliche.Length = 2 AndAlso IsNumeric(restliche) Then
            Return "19" & restliche
        Else
            Return restliche
        End If

    End Function

    Private Shared Function LadeSachbearbeiter() As List(Of SelvoLioSachbearbeiter)
        Dim liste As New List(Of SelvoLioSachbearbeiter)
        ' Case workers come only from abbreviations found on case files, so Name and AnzeigeName
        ' are just the abbreviation.
        Dim sql As String = "SELECT DISTINCT SBKurzel FROM AKTEN WHERE SBKurzel IS NOT NULL AND LTRIM(SBKurzel) <> '' ORDER BY SBKurzel"

        Using conn As New SqlConnection(GlobalSettings.connStrSelvoLio)
            conn.Open()
            Using cmd As New SqlCommand(sql, conn)
                cmd.CommandTimeout = 60
                Using reader = cmd.ExecuteReader()
                    ' Ids are numbered from 1 in alphabetical order, so a case worker's Id can
                    ' change between refreshes when abbreviations are added or removed.
                    Dim id As Integer = 1
                    While reader.Read()
                        Dim kuerzel As String = LeseString(reader, "SBKurzel")
                        ' LTRIM removes only leading spaces, so a value made only of tabs passes
                        ' the SQL filter; this check drops it.
                        If Not String.IsNullOrWhiteSpace(kuerzel) Then
                            Dim sb As New SelvoLioSachbearbeiter() With {
                                .Id = id,
                                .Kuerzel = kuerzel,
                                .Name = kuerzel,
                                .Vorname = String.Empty,
                                .AnzeigeName = kuerzel,
                                .Aktiv = Nothing
                            }
                            liste.Add(sb)
                            id += 1
                        End If
                    End While
                End Using
            End Using
        End Using
        Return liste
    End Function

    ''' <summary>
    ''' GetOrdinal throws if the column is absent. NULL becomes an empty string, so callers cannot
    ''' tell NULL from an empty value.
    ''' </summary>
    Private Shared Function LeseString(reader As SqlDataReader, spaltenname As String) As String
        Dim index As Integer = reader.GetOrdinal(spaltenname)
        If reader.IsDBNull(index) Then Return String.Empty
        Return Convert.ToString(reader.GetValue(index))
    End Function

    ''' <summary>
    ''' NULL gives Nothing; any other value is converted with Convert.ToDateTime.
    ''' </summary>
    Private Shared Function LeseDateTime(reader As SqlDataReader, spaltenname As String) As DateTime?
        Dim index As Integer = reader.GetOrdinal(spaltenname)
        If reader.IsDBNull(index) Then Return Nothing
        Return Convert.ToDateTime(reader.GetValue(index))
    End Function

    ''' <summary>
    ''' All state is Shared, so disposing stops the timer for every user of the service.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        StopService()
    End Sub

End Class
