''' <summary>
''' Periodischer Bereinigungsdienst fuer verwaiste .processed-Marker.
'''
''' Marker entstehen bewusst, wenn ein Client den Envelope aus dem Posteingang
''' entfernen darf (Betriebsdatei ist bereits im Archiv bzw. eine andere Datei
''' ist als Hauptdokument markiert). Wird die Basisdatei im Archiv spaeter
''' manuell geloescht oder verschoben, bleibt der Marker liegen und wuerde
''' beim erneuten Einlegen der Datei die Verarbeitung blockieren.
'''
''' Dieser Dienst bereinigt solche "toten" Marker, sodass der Posteingang
''' korrekt arbeitet.
''' </summary>
Public Class ProcessedMarkerCleanupService
    Implements IDisposable

    Private ReadOnly _basisOrdner As String
    Private _timer As Threading.Timer
    Private _laeuft As Integer = 0
    Private _disposed As Boolean = False

    ' Sicherheitsdistanz: Marker muessen mindestens so alt sein, dass keine
    ' Datei, die frisch angearbeitet wird, fehlversorgt wird.
    Private Const MindestAlterMarkerSekunden As Integer = 600

    Public Sub New()
        _basisOrdner = GlobalSettings.RA_Folder_Posteingang
    End Sub

    Public Sub Start()
        WorkingLogger.LogDebug("ProcessedMarkerCleanupService wird gestartet")
        WorkingLogger.LogDebug("Die Basis des ProcessedMarkerCleanupService ist: " & _basisOrdner)
        If String.IsNullOrWhiteSpace(_basisOrdner) Then
            Throw New Exception("ProcessedMarkerCleanupService kann nicht gestartet werden: Posteingangsordner nicht gesetzt")
        End If

        If Not IO.Directory.Exists(_basisOrdner) Then
            Throw New IO.DirectoryNotFoundException("ProcessedMarkerCleanupService kann nicht starten, da der Ordner nicht existiert: " & _basisOrdner)
        End If

        ' Bereinigung alle 60 Sekunden pruefen (5 Sekunden Startverzoegerung).
        _timer = New Threading.Timer(AddressOf TimerCallback, Nothing, 5000, 60000)
        WorkingLogger.LogDebug("ProcessedMarkerCleanupService wurde gestartet. Timer läuft mit 60 Sekunden Intervall.")
    End Sub

    Public Sub [Stop]()
        WorkingLogger.LogDebug("ProcessedMarkerCleanupService wird gestoppt")
        If _timer IsNot Nothing Then
            _timer.Dispose()
            _timer = Nothing
        End If
        WorkingLogger.LogDebug("ProcessedMarkerCleanupService wurde gestoppt. Timer wurde deaktiviert.")
    End Sub

    Private Sub TimerCallback(state As Object)
        If Threading.Interlocked.Exchange(_laeuft, 1) = 1 Then
            Return
        End If

        Try
            ProcessedStateStore.BereinigeVerwaiste(MindestAlterMarkerSekunden)
        Catch ex As Exception
            WorkingLogger.LogError("Fehler bei Markerbereinigung: " & ex.ToString)
        Finally
            Threading.Interlocked.Exchange(_laeuft, 0)
        End Try
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _disposed Then
            [Stop]()
            _disposed = True
        End If
    End Sub

End Class
