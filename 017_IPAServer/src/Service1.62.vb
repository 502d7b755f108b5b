' Helper routines for a Windows service that runs as "IPA-Server". They check a license key
' against a web address and end the process if it is revoked, find "IPA-Server" services and the
' running service's own name, read a version value from the registry, and split command lines.
' They also pull a JSON object out of messy text and classify XRechnung invoice XML by root
' element and profile version. Failures are reported through the shared Logging routine, and
' GlobalSettings supplies the lookup address and log types.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.ServiceProcess
Imports System.Management

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    'Required by the Component Designer

#Region "Service Functions"

    Private Function IsLicenseRevoked() As Boolean
        Try
            ' Sets the process-wide protocol before the request, so later
            ' ServicePointManager-based connections in this process also use TLS 1.2.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' The trailing slash is trimmed first, so a base of "base/" becomes "base?licensekey="
            ' followed by the key.
            Dim fullUrl As String = GlobalSettings.LizenzsperrUrl.TrimEnd("/"c) & "?licensekey=" & Licensekey
            Using client As New HttpClient
                client.Timeout = TimeSpan.FromSeconds(5)
                ' Blocking on .Result waits for the reply synchronously. A timeout after 5 seconds
                ' or a network error surfaces as an exception and reaches the Catch below.
                Dim response = client.GetAsync(fullUrl).Result
                Dim content = response.Content.ReadAsStringAsync().Result
                Dim contentType = response.Content.Headers.ContentType?.MediaType

                ' Prüfe: Antwort ist erfolgreich und enthält HTML-Seite (nicht JSON)
                If response.IsSuccessStatusCode AndAlso
           Not content.TrimStart().StartsWith("{", StringComparison.OrdinalIgnoreCase) AndAlso
           Not content.TrimStart().StartsWith("<", StringComparison.OrdinalIgnoreCase) AndAlso
           content.Contains(Licensekey) Then
                    ' Lizenz ungültig -> Service muss angehalten werden!
                    Logging("Licensekey ungültig!", GlobalSettings.LogType.Exception, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Ends the whole process with exit code 0, so this branch never returns a
                    ' value.
                    Environment.Exit(0)
                Else
                    ' Lizenz gültig -> Service normal weiterlaufen lassen
                    Return True
                End If
            End Using
        Catch ex As Exception
            ' Any failure in the check, including timeouts, is logged without the exception text
            ' and treated like a valid license, so the service keeps running.
            Logging("Lizenzprüfung Gesamtfehler", GlobalSettings.LogType.Exception, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return True
        End Try
    End Function

    'Service Search
    Private Function GetServicesWithPrefix() As List(Of String)
        Dim serviceNames As New List(Of String)()
        Try
            ' Lists every installed service. The prefix test is case-sensitive, and this service's
            ' own name "IPA-Server" also matches.
            Dim allServices = ServiceController.GetServices()
            For Each srv In allServices
                If srv.ServiceName.StartsWith("IPA-Server") Then
                    serviceNames.Add(srv.ServiceName)
                    Logging("Service gefunden: " & srv.ServiceName, GlobalSettings.LogType.Info, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Next
        Catch ex As Exception
            ' Errors are logged at Info level, and whatever names were gathered before the error
            ' are still returned.
            Logging("Fehler bei GetAllServiceNames: " & ex.Message, GlobalSettings.LogType.Info, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return serviceNames
    End Function
    Protected Function GetMyServiceName() As String
        ' 1. Prozess-ID holen
        Dim pid As Integer = System.Diagnostics.Process.GetCurrentProcess().Id

        ' 2. WMI-Query vorbereiten
        Dim query As String = "SELECT Name, ProcessId FROM Win32_Service WHERE ProcessId=" & pid
        ' Win32_Service is filtered by this process's ID. The loop returns the first service WMI
        ' lists, and when no service matches, for example when the program runs as a console
        ' process, the method throws.
        Dim searcher As New ManagementObjectSearcher(query)

        ' 3. Abfrage ausführen
        For Each service As ManagementObject In searcher.Get()
            ' Der Key "Name" enthält den Service-Namen
            Return service("Name").ToString()
        Next

        ' Fallback: Kein Service gefunden (nur als Konsolentest möglich)
        Throw New Exception(" !#! ")
    End Function


    'Get ITS Version
    Private Function ReadMachineRegistryValue(ByVal serviceName As String) As String
        ' For "IPA-Server" this gives SYSTEM\CurrentControlSet\Services\IPA-Server\Parameters,
        ' opened read-only under HKEY_LOCAL_MACHINE.
        Dim regKeyPath As String = String.Format("SYSTEM\CurrentControlSet\Services\{0}\Parameters", serviceName)
        Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKeyPath)
            If regKey IsNot Nothing Then
                ' If the key exists but has no ITSVersion value, GetValue returns Nothing and
                ' ToString throws.
                Dim version As String = regKey.GetValue("ITSVersion").ToString
                Return version
            Else
                Throw New Exception(String.Format("Registry-Key für Service '{0}' nicht gefunden.", serviceName))
            End If
        End Using
    End Function
    Private Function GetArgumentsWithoutFirst(comline As String) As String()
        ' Splits on spaces and drops empty entries, then skips the first token. For example,
        ' "app.exe  -a b" gives {"-a","b"}, and a single token gives an empty array.
        Dim args = comline.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If args.Length > 1 Then
            Return args.Skip(1).ToArray()
        Else
            Return Array.Empty(Of String)()
        End If
    End Function

    Public Shared Function CleanAiJson(input As String) As String
        ' Empty or whitespace input, like every other unrecoverable case below, yields "{}", so
        ' callers never receive Nothing.
        If String.IsNullOrWhiteSpace(input) Then Return "{}"

        Dim result As String = input

        '  Entferne Markdown-Blöcke und ungültige Präfixe
        result = result.Replace("draft.json", "")
        result = result.Replace("```json", "")
        result = result.Replace("```json", "")
        ' Removes a remaining code fence up to and including the first "{" on that line; "." does
        ' not cross line breaks.
        result = System.Text.RegularExpressions.Regex.Replace(result, "```.*?\{", "")
        ' These replacements act on the whole text, including string values. For example, "a//b"
        ' becomes "ab", and "jsonData" is removed entirely by the regex two lines down.
        result = result.Replace("//", "")
        result = result.Replace("{{", "")
        result = System.Text.RegularExpressions.Regex.Replace(result, "json\w*", "")

        '  Bereich vom ersten '{' bis zum letzten '}' extrahieren
        Dim first = result.IndexOf("{"c)
        Dim last = result.LastIndexOf("}"c)
        ' No brace, or a last "}" before the first "{", means no object can be cut out.
        If first < 0 OrElse last < 0 OrElse last <= first Then Return "{}"

        ' Keeps both braces. For "xx{"a":1}yy", first=2 and last=8, so 7 characters are kept:
        ' {"a":1}.
        result = result.Substring(first, last - first + 1)

        '  Mehrfache Leerzeichen/Zeilenumbrüche entfernen
        result = System.Text.RegularExpressions.Regex.Replace(result, "\s{2,}", "")

        '  Direkt validieren
        If IsValidJson(result) Then Return result

        '  Fallback: JSON über Newtonsoft tolerant deserialisieren und neu serialisieren
        Try
            ' Second attempt: read the text as a JObject, keeping date-like strings as strings and
            ' floats as Decimal, then write it back out with JObject.ToString.
            Dim settings As New Newtonsoft.Json.JsonSerializer()
            settings.MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore
            settings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Include

            Using jsonReader As New Newtonsoft.Json.JsonTextReader(New StringReader(result))
                jsonReader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
                jsonReader.FloatParseHandling = Newtonsoft.Json.FloatParseHandling.Decimal

                Dim parsed = settings.Deserialize(Of Newtonsoft.Json.Linq.JObject)(jsonReader)
                If parsed IsNot Nothing Then
                    Return parsed.ToString()
                End If
            End Using
        Catch
            ' ignore, wir geben unten "{}" zurück
        End Try

        ' Reached when the fallback read throws or yields Nothing.
        Return "{}"
    End Function

    Private Shared Function IsValidJson(json As String) As Boolean
        Try
            ' Accepts any JSON token; the caller has already cut the text to start with "{".
            Newtonsoft.Json.Linq.JToken.Parse(json)
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function GetXRechnungTyp(xmlFilePath As String) As String
        Try
            ' 1. Datei laden
            If Not File.Exists(xmlFilePath) Then Return Nothing
            ' Load errors such as malformed XML or denied access are swallowed by the outer Catch
            ' and give Nothing.
            Dim doc As XDocument = XDocument.Load(xmlFilePath)

            ' 2. Root-Name prüfen
            If doc.Root Is Nothing Then Return Nothing
            ' LocalName ignores the namespace, so only the element name decides the syntax.
            Dim rootName As String = doc.Root.Name.LocalName

            ' 3. Zieltyp bestimmen
            Dim targetSyntax As String = Nothing
            Select Case rootName
                Case "Invoice" : targetSyntax = "BT-DE-"
                Case "CreditNote" : targetSyntax = "BT-DE-"
                Case "CrossIndustryInvoice" : targetSyntax = "BT-CII-"
                Case Else : Return Nothing
            End Select

            ' 4. CustomizationID suchen
            Dim profileID As String = Nothing
            If targetSyntax.StartsWith("BT-DE-") Then
                ' Takes the first CustomizationID anywhere in the document, whatever its parent
                ' element is.
                profileID = doc.Descendants().
                        Where(Function(e) e.Name.LocalName = "CustomizationID").
                        Select(Function(e) e.Value).
                        FirstOrDefault()
            ElseIf targetSyntax = "BT-CII-" Then
                ' Value includes the text of child elements. Only a value containing "xrechnung",
                ' in any case, is accepted.
                profileID = doc.Descendants().
                        Where(Function(e) e.Name.LocalName = "GuidelineSpecifiedDocumentContextParameter").
                        Select(Function(e) e.Value).
                        FirstOrDefault(Function(v) v.ToLower().Contains("xrechnung"))
            End If

            If String.IsNullOrWhiteSpace(profileID) Then
                Return Nothing
            End If

            ' 5. Parse Version number (e.g., from "urn:ea:mkr:xrechnung:2.1.2")
            profileID = profileID.ToLower()
            ' Needs a dotted number at the very end, such as "...xrechnung_3.0", which gives
            ' "3.0". A bare "3" has no dot and fails.
            Dim regex = System.Text.RegularExpressions.Regex.Match(profileID, "(\d+(\.\d+)+)(?=$)")
            If Not regex.Success Then
                Return Nothing
            End If

            Dim versionString = regex.Groups(1).Value
            Dim parsedVersion As Version = Nothing
            ' Version.TryParse accepts 2 to 4 numeric parts, so a longer tail such as "1.2.3.4.5"
            ' gives Nothing.
            If Not Version.TryParse(versionString, parsedVersion) Then
                Return Nothing
            End If

            Dim minVersion As New Version("2.0")
            ' "1.2" is rejected, while "2.0" equals the minimum and passes.
            If parsedVersion < minVersion Then
                Return Nothing
            End If

            Return targetSyntax
        Catch
            ' Fehler (z. B. Datei nicht vorhanden, Zugriff nicht möglich, Parsingfehler, etc.)
            ' => null zurückgeben, keine Ausnahme werfen
            Return Nothing
        End Try
    End Function

#End Region

    'UserService überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are released only on an explicit Dispose, but the base class is
            ' always disposed through Finally.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Hauptstartpunkt für die Anwendung.
    <System.MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' Run blocks until the service stops and only works when the process is started by the
        ' Service Control Manager.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ''' <summary>
    ''' InitializeComponent sets ServiceName to "IPA-Server", the same prefix GetServicesWithPrefix
    ''' searches for.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Dieser Aufruf ist für den Komponenten-Designer erforderlich.
        InitializeComponent()
    End Sub

    ' HINWEIS: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    ' Änderungen können mit dem Komponenten-Designer vorgenommen werden.  
    ' Das Bearbeiten mit dem Code-Editor nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        '
        'Service1
        '
        Me.ServiceName = "IPA-Server"
    End Sub

    Private Sub LogMessage(msg As String)
        ' Passes empty strings for both the log type and the method name.
        Logging(msg, "", "")
    End Sub

    Private Sub LogMessageFromCaller(msg As String)
        ' GetCurrentMethod is evaluated inside this method, so the name passed is always
        ' "LogMessageFromCaller".
        Logging(msg, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
    End Sub

    Public Class _fileobject
        ''' <summary>
        ''' Pairs a file name with a timestamp; no checks are made on either value.
        ''' </summary>
        Public Property _filename As String
        Public Property _createdate As DateTime
    End Class

    ''' <summary>
    ''' Pairs a display caption with a worker thread, and ToString returns the caption so list
    ''' controls show it.
    ''' </summary>
    Private Class WorkerListItem
        Private _Caption As String
        Private _Worker As clsWorkerThread

        Public Sub New(captionText As String, workerThread As clsWorkerThread)
            ' The constructor goes through the property setters, so their checks also apply when
            ' an item is created.
            Caption = captionText
            Worker = workerThread
        End Sub

        Public Overrides Function ToString() As String
            Return _Caption
        End Function

        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    ' Null or empty captions are rejected with ArgumentNullException.
                    Throw New ArgumentNullException("")
                End If
                _Caption = value
            End Set
        End Property

        Public Property Worker As clsWorkerThread
            Get
                Return _Worker
            End Get
            Set(value As clsWorkerThread)
                ' A Nothing worker is rejected, so Worker is never Nothing after construction.
                If value Is Nothing Then
                    Throw New ArgumentNullException("")
                End If
                _Worker = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A plain holder with public fields; nothing here checks the page values or their order.
    ''' </summary>
    Private Class PageRange
        Public Doctype As String
        Public StartPage As Integer
        Public EndPage As Integer
        Public SourceIndex As Integer
    End Class

End Class
