Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Leichtgewichtiger Verarbeitungszustand (State-Store) auf Basis kleiner, eigenstaendiger
''' Markerdateien unter IPA_RA_StateOrdner. Die Unterordner 00 bis 99 folgen dem
''' Hilfsfunktionen.GetProcessFolder-Muster (aus dem Zieldateipfad abgeleitet).
'''
''' Zusaetzlich haelt ein In-Memory-Cache fest, welche Dateien (mit Laenge und
''' LastWriteTimeUtc) bereits als verarbeitet gemerkt wurden.
''' </summary>
Public NotInheritable Class ProcessedStateStore

    Private Const MarkerEndung As String = ".processed"

    Private Sub New()
    End Sub

#Region "Konfiguration"

    ''' <summary>
    ''' Wurzelpfad fuer die Markerdateien.
    ''' </summary>
    Public Shared Function StateRoot() As String
        Return GlobalSettings.IPA_RA_StateOrdner
    End Function

#End Region

#Region "Hash- und Verarbeitungs-Cache (In-Memory)"

    Private Shared ReadOnly _hashCacheLock As New Object()
    Private Shared ReadOnly _hashCache As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly _verarbeitetCacheLock As New Object()
    Private Shared ReadOnly _verarbeitetCache As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Liefert True, wenn filePath mit unveraenderter Laenge und LastWriteTimeUtc
    ''' bereits als verarbeitet gemerkt wurde.
    ''' </summary>
    Public Shared Function IstWahrscheinlichVerarbeitet(filePath As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(filePath) Then Return False
            If Not File.Exists(filePath) Then Return False

            Dim fi As New FileInfo(filePath)
            Dim schluessel As String = fi.Length.ToString() & "|" & fi.LastWriteTimeUtc.Ticks.ToString()
            SyncLock _verarbeitetCacheLock
                Dim cached As String = Nothing
                If _verarbeitetCache.TryGetValue(fi.FullName, cached) Then
                    Return String.Equals(cached, schluessel, StringComparison.Ordinal)
                End If
            End SyncLock
        Catch
            ' Cache nur als Optimierung - kein Abbruch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Merkt filePath mit Laenge und LastWriteTimeUtc als verarbeitet.
    ''' </summary>
    Public Shared Sub MerkeVerarbeitet(filePath As String, laenge As Long, lastWriteUtcTicks As Long)
        If String.IsNullOrWhiteSpace(filePath) Then Return
        Dim vollpfad As String
        Try
            vollpfad = Path.GetFullPath(filePath)
        Catch
            vollpfad = filePath
        End Try
        Dim schluessel As String = laenge.ToString() & "|" & lastWriteUtcTicks.ToString()
        SyncLock _verarbeitetCacheLock
            _verarbeitetCache(vollpfad) = schluessel
        End SyncLock
    End Sub

    ''' <summary>
    ''' Merkt eine vorhandene Datei mit ihren aktuellen Dateiattributen als verarbeitet.
    ''' </summary>
    Public Shared Sub MerkeVerarbeitet(filePath As String)
        Try
            If String.IsNullOrWhiteSpace(filePath) Then Return
            If Not File.Exists(filePath) Then Return
            Dim fi As New FileInfo(filePath)
            MerkeVerarbeitet(fi.FullName, fi.Length, fi.LastWriteTimeUtc.Ticks)
        Catch
        End Try
    End Sub

#End Region

#Region "Markerpfade (Unterordner nach Dateinamenmuster)"

    ''' <summary>Nutzt die bewährte zweistellige Zahl für ZielUnterordner aus der Dateinamenstruktur der finalen Datei.</summary>
    Private Shared Function ZielUnterordner(efachPfad As String) As String
        Return Hilfsfunktionen.GetProcessFolder(efachPfad)
    End Function

    Public Shared Function MarkerPfadFuer(efachPfad As String, hash As String) As String
        Dim unterordner As String = ZielUnterordner(efachPfad)
        Return Path.Combine(StateRoot(), unterordner, hash & MarkerEndung)
    End Function

#End Region

#Region "Hashing mit Caching"

    ''' <summary>
    ''' Berechnet die Content-Hash-Identitaet der Datei mit In-Memory-Cache auf
    ''' Basis von Path + LastWriteTimeUtc + Length. Der Stream wird nur lesend geoeffnet,
    ''' sodass andere Leser nicht blockiert werden.
    ''' </summary>
    Public Shared Function BerechneHash(filePath As String) As String
        Try
            If String.IsNullOrWhiteSpace(filePath) Then Return String.Empty
            If Not File.Exists(filePath) Then Return String.Empty
            Dim fi As New FileInfo(filePath)
            Dim cacheKey As String = fi.FullName & "|" & fi.Length.ToString() & "|" & fi.LastWriteTimeUtc.Ticks.ToString()

            SyncLock _hashCacheLock
                Dim cached As String = Nothing
                If _hashCache.TryGetValue(cacheKey, cached) Then
                    Return cached
                End If
            End SyncLock

            Dim hash As String
            Using stream As FileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using sha As SHA256 = SHA256.Create()
                    Dim bytes As Byte() = sha.ComputeHash(stream)
                    Dim sb As New StringBuilder(bytes.Length * 2)
                    For Each b As Byte In bytes
                        sb.Append(b.ToString("x2"))
                    Next
                    hash = sb.ToString()
                End Using
            End Using

            SyncLock _hashCacheLock
                _hashCache(cacheKey) = hash
            End SyncLock
            Return hash
        Catch
            Return String.Empty
        End Try
    End Function

#End Region

#Region "Marker schreiben"

    ''' <summary>Prueft, ob fuer den gegebenen Hash bereits ein Marker liegt.</summary>
    Public Shared Function IstVerarbeitet(efachPfad As String, hash As String) As Boolean
        If String.IsNullOrEmpty(hash) Then Return False
        Return File.Exists(MarkerPfadFuer(efachPfad, hash))
    End Function

    ''' <summary>
    ''' Schreibt den Verarbeitungsmarker ueber eine temporaere Datei nach
    ''' IPA_RA_StateOrdner\NN\hash.processed.
    ''' </summary>
    Public Shared Function Markiere(stabileDatei As String, finalerPfad As String, datPfad As String, analyseErfolgreich As Boolean) As Boolean
        Try
            Dim hash As String = BerechneHash(stabileDatei)
            If String.IsNullOrEmpty(hash) Then
                WorkingLogger.LogError($"Verarbeitungsmarker fuer {stabileDatei} konnte nicht berechnet werden.")
                Return False
            End If

            Dim markerPfad As String = MarkerPfadFuer(finalerPfad, hash)
            Dim markerOrdner As String = Path.GetDirectoryName(markerPfad)
            If String.IsNullOrWhiteSpace(markerOrdner) Then Return False
            Directory.CreateDirectory(markerOrdner)

            Dim inhalt As New System.Text.StringBuilder()
            inhalt.AppendLine("v1")
            inhalt.AppendLine("Ergebnis=" & analyseErfolgreich.ToString())
            inhalt.AppendLine("VerarbeitetUtc=" & DateTime.UtcNow.ToString("o"))
            inhalt.AppendLine("Hash=" & hash)
            inhalt.AppendLine("FinalePfadDatei=" & If(finalerPfad, String.Empty))
            inhalt.AppendLine("DatenPfadDatei=" & If(datPfad, String.Empty))

            ' Zuerst in eine temporaere Datei schreiben, dann umbenennen
            Dim tempPfad As String = markerPfad & ".tmp." & Guid.NewGuid().ToString("N")
            File.WriteAllText(tempPfad, inhalt.ToString(), Encoding.UTF8)
            If File.Exists(markerPfad) Then File.Delete(markerPfad)
            File.Move(tempPfad, markerPfad)
            WorkingLogger.LogDebug("Markiere " & markerPfad & " (Final=" & If(finalerPfad, String.Empty) & ", Erfolgreich=" & analyseErfolgreich.ToString & ")")
            Return True
        Catch ex As Exception
            WorkingLogger.LogError($"Markiere: {stabileDatei} konnte nicht markiert werden. {ex.ToString()}")
            Return False
        End Try
    End Function

#End Region

#Region "Bereinigung"

    ''' <summary>
    ''' Entfernt in den Unterordnern 00 bis 99 verwaiste Markerdateien, deren Zieldatei
    ''' nicht mehr existiert und die aelter als graceSekunden sind. Marker mit vorhandener
    ''' Zieldatei bleiben gueltig und werden nie entfernt.
    ''' </summary>
    Public Shared Sub BereinigeVerwaiste(graceSekunden As Integer)
        Dim root As String = StateRoot()
        If String.IsNullOrWhiteSpace(root) OrElse Not Directory.Exists(root) Then Return
        Dim entfernt As Integer = 0
        For i As Integer = 0 To 99
            Dim unterordner As String = Path.Combine(root, i.ToString("00"))
            If Not Directory.Exists(unterordner) Then Continue For
            Try
                For Each markerDatei As String In Directory.EnumerateFiles(unterordner, "*" & MarkerEndung, SearchOption.TopDirectoryOnly)
                    Try
                        Dim zielPfad As String = LeseFinalenPfadAusMarker(markerDatei)
                        If Not String.IsNullOrWhiteSpace(zielPfad) AndAlso File.Exists(zielPfad) Then
                            ' Zieldatei vorhanden: Marker bleibt gueltig.
                            Continue For
                        End If
                        ' Kein Ziel. Entferne veralteten Marker, wenn alt genug.
                        If (DateTime.Now - File.GetLastWriteTime(markerDatei)).TotalSeconds < graceSekunden Then Continue For

                        File.Delete(markerDatei)
                        entfernt += 1
                    Catch ex As Exception
                        WorkingLogger.LogError("IPA_RA_Bereinigung - Markerdatei " & markerDatei & " konnte nicht entfernt werden: " & ex.ToString() & ". Wird beim naechsten Durchlauf erneut versucht.")
                    End Try
                Next
            Catch ex As Exception
                WorkingLogger.LogNormal(" - Stateordner konnte nicht bearbeitet werden: " & unterordner & ": " & ex.Message)
            End Try
        Next
        If entfernt > 0 Then WorkingLogger.LogDebug($"{entfernt.ToString()} verwaiste Markerdateien geloescht.")
        ' Nach Cleanup auch den In-Memory-Verarbeitungs-Cache von Eintraegen befreien,
        ' deren filePath nicht mehr existiert.
        Try
            Dim schluesselListe As List(Of String)
            SyncLock _verarbeitetCacheLock
                schluesselListe = New List(Of String)(_verarbeitetCache.Keys)
            End SyncLock
            Dim entfernteCache As New List(Of String)
            For Each pfad As String In schluesselListe
                If Not File.Exists(pfad) Then entfernteCache.Add(pfad)
            Next
            If entfernteCache.Count > 0 Then
                SyncLock _verarbeitetCacheLock
                    For Each pfad As String In entfernteCache
                        _verarbeitetCache.Remove(pfad)
                    Next
                End SyncLock
            End If
        Catch
        End Try
    End Sub

    Private Shared Function LeseFinalenPfadAusMarker(markerPfad As String) As String
        Try
            Dim zeilen As String() = File.ReadAllLines(markerPfad)
            For Each zeile In zeilen
                If zeile.StartsWith("FinalePfadDatei=", StringComparison.OrdinalIgnoreCase) Then
                    Return zeile.Substring("FinalePfadDatei=".Length).Trim()
                End If
            Next
        Catch
        End Try
        Return String.Empty
    End Function

#End Region

End Class
