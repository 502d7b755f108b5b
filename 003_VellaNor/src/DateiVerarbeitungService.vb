' Watches the two-digit subfolders 00 to 99 of a base inbox folder and moves eligible files into
' the same-named subfolder under a temp base folder. Start checks both folders, creates the temp
' subfolders, processes files already present, attaches a FileSystemWatcher to each existing
' subfolder, and arms a 30-second rescan timer. Watcher events, watcher errors and timer ticks all
' lead into DateiVerarbeiten. There a concurrent set of normalized paths keeps two threads from
' claiming the same file at once. A claim hides the file and then moves it, and it undoes both
' steps on failure; the folder configuration JSON is loaded once under a lock and cached.
Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.Threading
Imports System.Collections.Generic
Imports System.Linq
Imports Newtonsoft.Json

Public Class DateiVerarbeitungService
Implements IDisposable

Private ReadOnly _basisOrdner As String
''' <summary>
''' Field initializers run when the object is built, so a later change to the setting is not seen by
''' this instance.
''' </summary>
Private ReadOnly _tempBasisOrdner As String = GlobalSettings.TempBasisOrdner

Private ReadOnly _prozessordnerKonfigurationLock As New Object()
''' <summary>
''' Filled on the first lookup in ProzessdatenEintragErmitteln and reused after that; the file is
''' not read again.
''' </summary>
Private _prozessordnerKonfiguration As FolderConfiguration = Nothing

''' <summary>
''' Matched against Path.GetExtension, which returns only the last extension and ignores case here,
''' so "a.PDF" passes but "a.pdf.part" gives ".part" and is rejected.
''' </summary>
Private ReadOnly _erlaubteEndungen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
".tif",
".tiff",
".pdf",
".msg",
".eml"
}

Private ReadOnly _watcherListe As New List(Of FileSystemWatcher)
''' <summary>
''' Only the keys matter and they serve as a set of paths being claimed right now. An entry is
''' removed when its attempt ends, so the set stops parallel work on a file, not later repeats.
''' </summary>
Private ReadOnly _claimingSet As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Byte)(StringComparer.OrdinalIgnoreCase)
Private _scanTimer As Timer
Private _disposed As Boolean = False
''' <summary>
''' 0 means no timer scan is running and 1 means one is; it is only changed through Interlocked.
''' </summary>
Private _scanLaeuft As Integer = 0

''' <summary>
''' With 3 attempts and 15 ms pauses, a hide or move gives up after about 45 ms of sleeping.
''' </summary>
Private Const ClaimRetryCount As Integer = 3
Private Const ClaimRetrySleepMs As Integer = 15

#Region " PUBLIC "

Public Sub New()
	_basisOrdner = GlobalSettings.RA_Folder_Posteingang
End Sub

Public Sub Start()

	WorkingLogger.LogDebug("▶ Methode DateiVerarbeitungService.Start wird aufgerufen...")

	WorkingLogger.LogDebug("_basisOrdner                = " & _basisOrdner)
	WorkingLogger.LogDebug("_tempBasisOrdner            = " & _tempBasisOrdner)

	If String.IsNullOrWhiteSpace(_basisOrdner) Then
		Throw New Exception("Der Basisordner ist nicht konfiguriert.")
	End If

	If Not Directory.Exists(_basisOrdner) Then
		Throw New DirectoryNotFoundException("Der konfigurierte Basisordner existiert nicht: " & _basisOrdner)
	End If

	If String.IsNullOrWhiteSpace(_tempBasisOrdner) Then
		Throw New Exception("Der TempBasisOrdner ist nicht konfiguriert.")
	End If

	If Not Directory.Exists(_tempBasisOrdner) Then
		Throw New DirectoryNotFoundException("Der konfigurierte TempBasisOrdner existiert nicht: " & _tempBasisOrdner)
	End If

	' Temp folders come first so the moves have a target. Existing files are handled before
	' watchers start, and the timer picks up anything that arrives in between.
	TempUnterordnerAnlegen()
	VorhandeneDateienVerarbeiten()
	WatcherStarten()

	' First tick after 30 s, then every 30 s on a thread-pool thread, so scans can run alongside
	' watcher events.
	_scanTimer = New System.Threading.Timer(
		AddressOf ScanTimer_Tick,
		Nothing,
		30000,
		30000
	)

	WorkingLogger.LogDebug("◀ Methode DateiVerarbeitungService.Start wurde aufgerufen...")

End Sub

Public Sub [Stop]()

	WorkingLogger.LogDebug("▶ Methode DateiVerarbeitungService.Stop wird aufgerufen...")

	' Disposing the timer stops new ticks; a tick that is already running may still finish.
	If _scanTimer IsNot Nothing Then

		_scanTimer.Dispose()
		_scanTimer = Nothing

	End If

	' Each watcher is torn down in its own Try so a failure on one does not leave the rest active.
	For Each watcher As FileSystemWatcher In _watcherListe
		Try

			watcher.EnableRaisingEvents = False
			RemoveHandler watcher.Created, AddressOf Watcher_Created
			RemoveHandler watcher.Renamed, AddressOf Watcher_Renamed
			RemoveHandler watcher.Error, AddressOf Watcher_Error
			watcher.Dispose()

		Catch
		End Try

	Next

	_watcherListe.Clear()

	WorkingLogger.LogDebug("◀ Methode DateiVerarbeitungService.Stop wurde aufgerufen...")

End Sub

Public Sub Dispose() Implements IDisposable.Dispose

	' Makes Dispose idempotent; Stop itself can also run more than once because it nulls the timer
	' and clears the list.
	If _disposed Then
		Exit Sub
	End If

	[Stop]()
	_disposed = True

End Sub

#End Region

#Region " PRIVATE "

Private Sub VorhandeneDateienVerarbeiten()

	Try
		AlleUnterordnerScannen()
	Catch ex As Exception
		WorkingLogger.LogError("Fehler beim Auflisten der vorhandenen Dateien auf dem SelvoLio-Laufwerk: " & ex.ToString)
		' Rethrowing makes Start fail before watchers and the timer exist.
		Throw
	End Try

End Sub

Private Sub WatcherStarten()

	' Only subfolders that exist at Start get a watcher; a subfolder created later is reached only
	' by the periodic scan.
	For nummer As Integer = 0 To 99

		Dim unterordnerName As String = nummer.ToString("00")
		Dim unterordnerPfad As String = Path.Combine(_basisOrdner, unterordnerName)

		If Not Directory.Exists(unterordnerPfad) Then
			Continue For
		End If

		' The FileName filter covers creates and renames. When the 16 KB buffer overflows, the
		' Error event fires and triggers a full rescan.
		Dim watcher As New FileSystemWatcher With {
			.Path = unterordnerPfad,
			.Filter = "*",
			.IncludeSubdirectories = False,
			.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.CreationTime,
			.InternalBufferSize = 16384
		}

		AddHandler watcher.Created, AddressOf Watcher_Created
		AddHandler watcher.Renamed, AddressOf Watcher_Renamed
		AddHandler watcher.Error, AddressOf Watcher_Error

		watcher.EnableRaisingEvents = True
		_watcherListe.Add(watcher)

	Next

End Sub

Private Sub Watcher_Created(sender As Object, e As FileSystemEventArgs)

	' Watcher events arrive on thread-pool threads, where an unhandled exception would end the
	' process, so every error is caught and logged.
	Try
		DateiVerarbeiten(e.FullPath, "FileSystemWatcherOnCreated")
	Catch ex As Exception
		WorkingLogger.LogError("Fehler beim Verarbeiten des Created-Events: " & ex.ToString)
	End Try

End Sub

Private Sub Watcher_Renamed(sender As Object, e As RenamedEventArgs)

	Try
		' e.FullPath is the new name, so renaming "x.pdf.part" to "x.pdf" triggers a claim of
		' "x.pdf".
		DateiVerarbeiten(e.FullPath, "FileSystemWatcherOnRenamed")
	Catch ex As Exception
		WorkingLogger.LogError("Fehler beim Verarbeiten des Renamed-Events: " & ex.ToString)
	End Try

End Sub

Private Sub Watcher_Error(sender As Object, e As ErrorEventArgs)

	WorkingLogger.LogError("FileSystemWatcher meldet einen Fehler: " & e.GetException().ToString)

	' Events may have been lost, so a full scan brings the folders back in sync.
	Try
		AlleUnterordnerScannen()
	Catch ex As Exception
		WorkingLogger.LogError("Fehler beim Resync nach FileSystemWatcher-Error: " & ex.ToString)
	End Try

End Sub

Private Sub ScanTimer_Tick(state As Object)

	' Exchange returns the old value. If a scan started at 30 s still runs at 60 s, the 60 s tick
	' sees 1 and returns at once instead of queuing.
	If Interlocked.Exchange(_scanLaeuft, 1) = 1 Then
		Exit Sub
	End If

	Try
		AlleUnterordnerScannen()
	Catch ex As Exception
		WorkingLogger.LogError("Fehler beim periodischen Sicherheitsscan: " & ex.ToString)
	Finally
		' Reset in Finally so one failed scan does not block every later tick.
		Interlocked.Exchange(_scanLaeuft, 0)
	End Try

End Sub

Private Sub AlleUnterordnerScannen()

	For nummer As Integer = 0 To 99

		' Pads the number to two digits, for example 7 becomes "07", matching
		' IstGueltigerOrdnerName.
		Dim unterordnerName As String = nummer.ToString("00")
		Dim unterordnerPfad As String = Path.Combine(_basisOrdner, unterordnerName)

		If Not Directory.Exists(unterordnerPfad) Then
			Continue For
		End If

		Try

			' EnumerateFiles is lazy, so an error partway through, such as an offline share, ends
			' only this subfolder; the loop then continues with the next one.
			For Each dateipfad As String In Directory.EnumerateFiles(unterordnerPfad, "*", SearchOption.TopDirectoryOnly)

				DateiVerarbeiten(dateipfad, "BasisordnerProzessdaten")

			Next

		Catch ex As Exception
			WorkingLogger.LogNormal("🔧 Unterordner '" & unterordnerPfad & "' kann nicht durchsucht werden, z.B. weil er gerade nicht online erreichbar ist: " & ex.Message)

		End Try

	Next

End Sub

''' <summary>
''' quelle is used only in the log text that names which trigger found the file.
''' </summary>
Private Sub DateiVerarbeiten(pfad As String, quelle As String)
	If String.IsNullOrWhiteSpace(pfad) Then
		Exit Sub
	End If

	If Not File.Exists(pfad) Then
		Exit Sub
	End If

	' Filtering happens before the claim set is touched, so unsuitable files never occupy an
	' entry.
	If Not IstVerarbeitbareDatei(pfad) Then
		Return
	End If

	Dim dateipfad As String = PfadNormalisieren(pfad)

	' If another thread already holds this path, this caller returns without waiting. After a
	' successful claim the file is gone, so a late duplicate event finds nothing.
	If Not _claimingSet.TryAdd(dateipfad, CByte(0)) Then
		Return
	End If

	Try
		DateiBeanspruchenUndWeiterleiten(dateipfad, quelle)
	Finally
		Dim wert As Byte
		_claimingSet.TryRemove(dateipfad, wert)
	End Try
End Sub

Private Function DateiBeanspruchenUndWeiterleiten(dateipfad As String, quelle As String) As Boolean
	' The file may have vanished or changed since the checks in DateiVerarbeiten, so it is checked
	' again after the claim.
	If String.IsNullOrWhiteSpace(dateipfad) OrElse Not File.Exists(dateipfad) Then
		Return False
	End If

	If Not IstVerarbeitbareDatei(dateipfad) Then
		Return False
	End If

	Dim info = ProzessordnerInfoErmitteln(dateipfad)
	If info Is Nothing Then
		Return False
	End If

	' Example: base\07\scan.pdf maps to temp\07\scan.pdf.
	Dim zielpfad As String = ZielpfadErmitteln(info.BasisordnerName, Path.GetFileName(dateipfad))
	Dim ausgeblendet As Boolean = False
	Dim verschoben As Boolean = False

	Try
		If Not TempUnterordnerSicherstellen(info.BasisordnerName) Then
			WorkingLogger.LogError("Zielunterordner im tempBasisOrdner konnte nicht erstellt oder gelesen werden. Programmende")
			Environment.Exit(0)
		End If

		' A name clash leaves the source visible and in place, so every later scan tries it again
		' until the target is gone.
		If File.Exists(zielpfad) Then
			WorkingLogger.LogDebug("Proesszieldatei existiert bereits, Verarbeitung wird übersprungen. Bestehende Datei: " & zielpfad)
			Return False
		End If

		If Not DateiAusblenden(dateipfad) Then
			Return False
		End If

		ausgeblendet = True

		' On a failed move the hide is undone so the file looks as it did before; an error while
		' unhiding is ignored.
		If Not DateiVerschieben(dateipfad, zielpfad) Then
			Try
				DateiEinblenden(dateipfad)
			Catch
			End Try
			WorkingLogger.LogError("Prozessdatei konnte nicht verschoben und damit beansprucht werden: " & dateipfad)
			Return False
		End If

		verschoben = True

		WorkingLogger.LogDebug(quelle & " hat Datei zur Verarbeitung gefunden, weiterleiten: " &
							"Source: " & dateipfad & " nach " &
							"Destination: " & zielpfad)

		Return True

	Catch ex As Exception
		WorkingLogger.LogError("Fehler beim Beanspruchen und Weiterleiten der Prozessdatei '" & dateipfad & "' zwischen Basisordner und temp Prozessordner. Fehler: " & ex.ToString)

		' Moves back only if the target exists and the source path is free, so a file that has
		' since appeared at the source is not overwritten.
		Try
			If verschoben Then
				If File.Exists(zielpfad) AndAlso Not File.Exists(dateipfad) Then
					File.Move(zielpfad, dateipfad)
				End If
			End If
		Catch rollbackEx As Exception
			WorkingLogger.LogError("Rollback beim Prozessdatei-Move nach Fehlversuch ist fehlgeschlagen. Fehler: " & rollbackEx.ToString)
		End Try

		Try
			If ausgeblendet AndAlso File.Exists(dateipfad) Then
				DateiEinblenden(dateipfad)
			End If
		Catch unhideEx As Exception
			WorkingLogger.LogError("Prozessdatei konnte nicht wieder sichtbar gemacht werden, obwohl der Prozess Versuch fehlgeschlagen ist. Fehler: " & unhideEx.ToString)
		End Try

		Return False

	End Try
End Function

''' <summary>
''' Cheap name checks run first, then the processed-state query, then the folder configuration
''' lookup. The claim repeats this lookup because the result is not kept.
''' </summary>
Private Function IstVerarbeitbareDatei(dateipfad As String) As Boolean
	If String.IsNullOrWhiteSpace(dateipfad) Then
		Return False
	End If

	If Not File.Exists(dateipfad) Then
		Return False
	End If

	Dim dateiname As String = Path.GetFileName(dateipfad)

	If String.IsNullOrWhiteSpace(dateiname) Then
		Return False
	End If

	If dateiname.Equals("desktop.ini", StringComparison.OrdinalIgnoreCase) Then
		Return False
	End If

	If dateiname.EndsWith(".readwrite.tmp", StringComparison.OrdinalIgnoreCase) Then
		Return False
	End If

	Dim dateiendung As String = Path.GetExtension(dateipfad)

	If Not _erlaubteEndungen.Contains(dateiendung) Then
		Return False
	End If

	If ProcessedStateStore.IstWahrscheinlichVerarbeitet(dateipfad) Then
		Return False
	End If

	' Example: base\07\x\a.pdf fails here because its folder is "x", not a two-digit name.
	Dim ordnerInfo = ProzessordnerInfoErmitteln(dateipfad)
	If ordnerInfo Is Nothing Then
		Return False
	End If

	Return True
End Function

Private Function ProzessordnerInfoErmitteln(dateipfad As String) As FolderInfo

	If String.IsNullOrWhiteSpace(dateipfad) Then
		Return Nothing
	End If

	Dim verzeichnisPfad As String = Path.GetDirectoryName(dateipfad)

	If String.IsNullOrWhiteSpace(verzeichnisPfad) Then
		Return Nothing
	End If

	Dim verzeichnisInfo As New DirectoryInfo(verzeichnisPfad)

	If Not IstGueltigerOrdnerName(verzeichnisInfo.Name) Then
		Return Nothing
	End If

	If verzeichnisInfo.Parent Is Nothing Then
		Return Nothing
	End If

	' Trimming backslashes makes "D:\Inbox\" and "D:\Inbox" compare equal; the comparison is
	' textual and ignores case.
	If Not String.Equals(
			verzeichnisInfo.Parent.FullName.TrimEnd("\"c),
			_basisOrdner.TrimEnd("\"c),
			StringComparison.OrdinalIgnoreCase) Then

		Return Nothing
	End If

	' The two-digit folder name, such as "07", is the key into the configuration.
	Dim prozessordnerKonfiguration As FolderEntry = ProzessdatenEintragErmitteln(verzeichnisInfo.Name)

	If prozessordnerKonfiguration Is Nothing Then
		WorkingLogger.LogDebug("Es existiert keine prozessordner mit der id: " & verzeichnisInfo.Name)
		Return Nothing
	End If

	If String.IsNullOrWhiteSpace(prozessordnerKonfiguration.Typ) Then
		WorkingLogger.LogDebug("Es exisitert zwar ein entsprechender Prozessordner für die Id: " & verzeichnisInfo.Name)
		Return Nothing
	End If

	If String.IsNullOrWhiteSpace(prozessordnerKonfiguration.SerializedDocumentTemplatePfad) Then
		WorkingLogger.LogDebug("Es exisitert zwar ein entsprechender Prozessordner für die Id: " & verzeichnisInfo.Name)
		Return Nothing
	End If

	If Not File.Exists(prozessordnerKonfiguration.SerializedDocumentTemplatePfad) Then
		WorkingLogger.LogError("Es exisitert zwar ein entsprechender Prozessordner für die Id: " & verzeichnisInfo.Name & ", allerdings hinterlegtes Prozesstemplate existiert nicht an dem hinterlegten Pfad: " & prozessordnerKonfiguration.SerializedDocumentTemplatePfad)
		Return Nothing
	End If

	' Built only after the Typ and template checks pass; the claim uses BasisordnerName to build
	' the target path.
	Return New FolderInfo With {
.BasisordnerName = verzeichnisInfo.Name,
.BasisordnerPfad = verzeichnisInfo.FullName,
.Typ = prozessordnerKonfiguration.Typ.Trim(),
.SerializedDocumentTemplatePfad = prozessordnerKonfiguration.SerializedDocumentTemplatePfad.Trim()
}

End Function

Private Function DateiAusblenden(dateipfad As String) As Boolean
	' vor dem Move nur ausblenden, verarbeiten kann der Windows Dienst dann ggf.
	' wenn erfolgreich in einer der nachfolgenden Prozesssstufen bearbeitet
	' wird Datei gelöscht, ansonsten bleibt sie zur manuellen Reaktivierung
	' im temp Basisordner


	For claimVersuch As Integer = 1 To ClaimRetryCount
		Try
			If Not File.Exists(dateipfad) Then
				Return False
			End If

			' Attribute reicht. Kein Move notwendig
			Dim aktuelleAttribute As FileAttributes = File.GetAttributes(dateipfad)

			' A file that is already hidden counts as a successful hide.
			If (aktuelleAttribute And FileAttributes.Hidden) = FileAttributes.Hidden Then
				Return True
			End If

			File.SetAttributes(dateipfad, aktuelleAttribute Or FileAttributes.Hidden)

			Return True

		Catch
			' Any error, such as a locked file or denied access, is retried after a short pause;
			' after the last attempt the method returns False.
			Thread.Sleep(ClaimRetrySleepMs)

		End Try
	Next

	Return False

End Function

Private Function DateiVerschieben(quellpfad As String, zielpfad As String) As Boolean

	' Verschieben um Sperre zu erzwingen
	' Wenn eine Prozess diese Datei bearbeitet, meldet Windows, wenn read von einer Datei OK, aber Write Not OK, dann für move sperre (File.Exists = True)
	' Target Datei macht einen kollision, wenn eine Datei mit den gleichen Namen bereits exisitiert, kann diese move sperre schonmal nicht bekommen (File.Exists = True)


	For versuch As Integer = 1 To ClaimRetryCount
		Try
			If Not File.Exists(quellpfad) Then
				Return False
			End If

			' File.Move fails if the target exists or the source is locked; such failures end up
			' here and are retried.
			File.Move(quellpfad, zielpfad)

			Return True

		Catch
			Thread.Sleep(ClaimRetrySleepMs)

		End Try
	Next

	Return False

End Function

Private Sub DateiEinblenden(dateipfad As String)

	If String.IsNullOrWhiteSpace(dateipfad) Then
		Exit Sub
	End If

	If Not File.Exists(dateipfad) Then
		Exit Sub
	End If

	Dim attribute As FileAttributes = File.GetAttributes(dateipfad)

	If (attribute And FileAttributes.Hidden) = FileAttributes.Hidden Then
		' Clears only the Hidden bit and keeps every other attribute.
		File.SetAttributes(dateipfad, attribute And Not FileAttributes.Hidden)
	End If

End Sub

Private Function ZielpfadErmitteln(ordnerName As String, dateiname As String) As String

	Return Path.Combine(Path.Combine(_tempBasisOrdner, ordnerName), dateiname)

End Function

Private Sub TempUnterordnerAnlegen()

	' All 100 temp folders are created, whether or not the matching base subfolder exists.
	For nummer As Integer = 0 To 99

		Dim ordnerName As String = nummer.ToString("00")
		TempUnterordnerSicherstellen(ordnerName)

	Next

End Sub

Private Function TempUnterordnerSicherstellen(ordnerName As String) As Boolean
	Try
		Dim zielOrdner As String = Path.Combine(_tempBasisOrdner, ordnerName)

		' Exists is checked again after CreateDirectory to confirm the folder can be seen.
		If Not Directory.Exists(zielOrdner) Then
			Directory.CreateDirectory(zielOrdner)
		End If

		If Not Directory.Exists(zielOrdner) Then
			Return False
		End If

		Return True
	Catch ex As Exception
		WorkingLogger.LogError("Zielunterordner im tempBasisOrdner konnte nicht erstellt oder gelesen werden. Programmende")
		Environment.Exit(0)
		Return False
	End Try
End Function

Private Function IstGueltigerOrdnerName(ordnerName As String) As Boolean

	If String.IsNullOrWhiteSpace(ordnerName) Then
		Return False
	End If

	' "-1" passes the length check and TryParse but fails the range check below.
	If ordnerName.Length <> 2 Then
		Return False
	End If

	Dim wert As Integer

	If Not Integer.TryParse(ordnerName, wert) Then
		Return False
	End If

	Return wert >= 0 AndAlso wert <= 99

End Function

Private Function PfadNormalisieren(pfad As String) As String
	If String.IsNullOrWhiteSpace(pfad) Then
		Return String.Empty
	End If

	' GetFullPath resolves segments, so base\07\..\07\a.pdf and base\07\a.pdf give the same claim
	' key.
	Return Path.GetFullPath(pfad).Trim()
End Function

''' <summary>
''' Carries the checked folder data from ProzessordnerInfoErmitteln to the claim.
''' </summary>
Private Class FolderInfo

	Public Property BasisordnerName As String
	Public Property BasisordnerPfad As String
	Public Property Typ As String
	Public Property SerializedDocumentTemplatePfad As String

End Class

''' <summary>
''' The shape of the configuration JSON that Newtonsoft.Json fills by property name.
''' </summary>
Private Class FolderConfiguration

	Public Property Basisordner As String
	Public Property Ordner As List(Of FolderEntry)

End Class

Private Class FolderEntry

	Public Property OrdnerName As String
	Public Property Typ As String
	Public Property SerializedDocumentTemplatePfad As String
End Class

''' <summary>
''' When several entries share a name, the first match wins. Missing or unreadable files return
''' Nothing, while read or parse exceptions reach the caller.
''' </summary>
Private Function ProzessdatenEintragErmitteln(ordnerName As String) As FolderEntry
	If String.IsNullOrWhiteSpace(ordnerName) Then
		Return Nothing
	End If

	SyncLock _prozessordnerKonfigurationLock

		If _prozessordnerKonfiguration Is Nothing Then

			Dim konfigurationsdatei As String = GlobalSettings.ProzessordnerKonfigurationFile

			If String.IsNullOrWhiteSpace(konfigurationsdatei) Then
				WorkingLogger.LogError("Prozessordnerkonfigurationsdatei ist nicht gesetzt.")
				Return Nothing
			End If

			If Not System.IO.File.Exists(konfigurationsdatei) Then
				WorkingLogger.LogError("Prozessordnerkonfigurationsdatei ist nicht vorhanden: " & konfigurationsdatei)
				Return Nothing
			End If

			Dim konfigurationsInhalt As String = System.IO.File.ReadAllText(konfigurationsdatei, System.Text.Encoding.UTF8)

			_prozessordnerKonfiguration = JsonConvert.DeserializeObject(Of FolderConfiguration)(konfigurationsInhalt)

			If _prozessordnerKonfiguration Is Nothing OrElse _prozessordnerKonfiguration.Ordner Is Nothing Then
				WorkingLogger.LogError("Die Prozessordnerkonfigurationsdatei konnte nicht gelesen werden.")
				Return Nothing
			End If

		End If

		' Both names are trimmed and compared ignoring case, so " 07 " in the file matches folder
		' "07".
		Dim prozessdatenEintrag As FolderEntry = _prozessordnerKonfiguration.Ordner.FirstOrDefault(
			Function(ordner) Not String.IsNullOrWhiteSpace(ordner.OrdnerName) AndAlso
				ordner.OrdnerName.Trim().Equals(ordnerName.Trim(), StringComparison.OrdinalIgnoreCase)
		)

		Return prozessdatenEintrag

	End SyncLock

End Function

#End Region

End Class
