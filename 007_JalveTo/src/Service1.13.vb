' Runs as a Windows service that, for a given document, packs its template snippet and metadata
' into a tagged text block, Base64-encodes it and writes it as JSON back to the document through
' _ipaApi. It then records a 501 report and, if the document is not yet at isinbox -1, sets that
' value, saves the document and records a 401 report. Separate helpers check whether a named
' service is running and restart it, polling its status once a second until a timeout. Main hands
' a single Service1 instance to the service runtime.
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports GdPicture14
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.json
Imports ipa_api.sellenex.ipadbconnect.objects
Imports zalratec
Imports pelvozo.excepiton
Imports pelvozo.logging
Imports Microsoft.Identity.Client
Imports Newtonsoft.Json
Imports NLog
Imports LicenseSpring

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region "helper"

    ''' <summary>
    ''' Carries a license key, a host name and a version string; it has no behaviour of its own.
    ''' </summary>
    Public Class WebhookData
        Public Property LicenseKey As String
        Public Property Hostname As String
        Public Property Version As String
    End Class

    ''' <summary>
    ''' Any exception is caught and logged, not rethrown, so the caller never learns of a failure.
    ''' Each API result is only logged, so later steps still run after an earlier call reports
    ''' failure.
    ''' </summary>
    Private Sub ProcessDocument(doc As DocObject, metadata As List(Of DocTypeMetadataObject), caller As String)
        Logger.Debug("Deploy ProcessDocSendMailResult for DocID: " + doc.ID.ToString + " from " + caller)

        Try
            Dim d = New Dictionary(Of String, String)()

            Dim snippet As String = ""
            ' Only the first template join is used. If a join exists but GetTemplateDetails
            ' returns an empty list, the indexing throws, and the catch skips every write that
            ' follows.
            Dim templateJoins = _ipaApi.GetTemplateJoins(doc.ID)
            If templateJoins.ResultObjectList.Count > 0 Then
                snippet = _ipaApi.GetTemplateDetails(templateJoins.ResultObjectList(0).MailTemplateID).ResultObjectList(0).tmail_snippet
                Logger.Debug("snippet: " + snippet)
            End If

            Dim inhalt As String = ""
            ' Count is never negative, so this block always runs. With empty metadata the block
            ' still holds the header, the snippet and the closing Status tag.
            If metadata.Count >= 0 Then
                ' Now is converted with the current culture's date and time format. Metadata names
                ' and values are inserted as they are, with no escaping of characters such as < or
                ' &.
                inhalt = "id: " + Now + "<ID>" + Now.ToShortDateString + "<Zeit>" + Now.ToShortTimeString + "<meta>" + snippet + "</meta>"

                For Each tmp As DocTypeMetadataObject In metadata
                    inhalt += "<" + tmp.name + ">" + tmp.Wert + "</" + tmp.name + ">"
                Next

                inhalt += "<Status></Status></id>"
            End If
            Logger.Debug("inhalt created")

            ' Base64 of the UTF-8 bytes keeps the markup intact inside the JSON string, for
            ' example "ab" becomes "YWI=".
            Dim base64 As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(inhalt))


            ' Strips either of two known caller suffixes, so "X from executeMailindexing from
            ' processDoc2.vb" becomes "X". A caller string without either suffix passes through
            ' unchanged.
            d.Add("response", caller.Replace(" from executeMailindexing from processDoc2.vb", "").Replace(" from executeMailindexing from processAllTasks.vb", ""))
            d.Add("content", base64)
            ' Produces {"response":"...","content":"..."} in the order the keys were added.
            Dim output As String = JsonConvert.SerializeObject(d)

            Dim t1 As OperationalResult(Of String) = _ipaApi.SetDocIpaServerProcess(doc.ID, output)
            If t1.Success = True Then
                Logger.Debug("Response writen to LogMemo")
            Else
                Logger.Debug("Error writing response to LogMemo")
            End If

            ' The 501 report is added whether or not the SetDocIpaServerProcess write succeeded.
            Dim t2 As OperationalResult(Of String) = _ipaApi.AddReportForDocID(doc.ID, 501, True, "")

            If t2.Success Then
                Logger.Debug("AddReportForDocID successful")
            Else
                Logger.Debug("AddReportForDocID failed")
            End If

            ' The check keeps the edit and the 401 report from repeating on a document already at
            ' -1. The caller's doc object is changed before EditDoc, so it keeps -1 even if the
            ' save fails.
            If doc.isinbox <> -1 Then
                doc.isinbox = -1
                Dim text As New DocTextObject With {
                    .headertext = "",
                    .text = ""
                }

                Dim t3 As pelvozo.logging.OperationalResult(Of String) = _ipaApi.EditDoc(doc.ID, doc, text)
                If t3.Success = True Then
                    Logger.Debug("Setting isinbox to completed for doc: " + CStr(doc.ID) + " -> " + CStr(doc.isinbox) + " sucessfull")
                Else
                    Logger.Debug("ERROR Setting isinbox to completed for doc: " + CStr(doc.ID) + " -> " + CStr(doc.isinbox) + " sucessfull")
                End If

                Dim t4 As OperationalResult(Of String) = _ipaApi.AddReportForDocID(doc.ID, 401, True, "")

                If t4.Success = True Then
                    Logger.Debug("AddReportForDocID successful")
                Else
                    Logger.Debug("AddReportForDocID failed")
                End If
            End If
        Catch ex As Exception
            ' Only the exception message is logged, not the stack trace.
            Logger.Error("ERROR with Deploy ProcessDocSendMailResult for DocID: " + doc.ID.ToString + " from " + caller)
            Logger.Debug(ex.Message)
        End Try
    End Sub

#End Region

    Public Function CallWithTimeOut(timeOut As Integer, tmpFile As String) As OperationalResult(Of String)
        Dim ct As New OperationalResult(Of String)
        Dim t As New Thread(Sub()
                                'OCR
                            End Sub)
        t.Start()

        ' Join waits at most timeOut milliseconds. A thread still alive after that is aborted, and
        ' the caller gets a TimeoutException instead of a result.
        t.Join(timeOut)
        If t.IsAlive Then
            t.Abort()
            Throw New ServiceProcess.TimeoutException()
        End If

        Return ct
    End Function

    ''' <summary>
    ''' Any exception, including the InvalidOperationException for a service name that does not
    ''' exist, yields False. So False means either not running or not readable.
    ''' </summary>
    Public Function IsServiceRunning(serviceName As String) As Boolean
        Try
            Using service As New ServiceProcess.ServiceController(serviceName)
                Return service.Status = ServiceProcess.ServiceControllerStatus.Running
            End Using
        Catch ex As InvalidOperationException
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The same timeout applies separately to the stop and to the start, so timeoutSeconds = 30 can
    ''' wait about 60 seconds in total. Any exception or an expired wait returns False.
    ''' </summary>
    Public Function RestartService(serviceName As String, timeoutSeconds As Integer) As Boolean
        Try
            Using service As New ServiceProcess.ServiceController(serviceName)
                Dim timeout As TimeSpan = TimeSpan.FromSeconds(timeoutSeconds)

                ' Stop the service if it is running
                If service.Status = ServiceProcess.ServiceControllerStatus.Running OrElse
               service.Status = ServiceProcess.ServiceControllerStatus.StartPending Then
                    service.Stop()
                    If Not WaitForStatus(service, ServiceProcess.ServiceControllerStatus.Stopped, timeout) Then
                        Return False
                    End If
                End If

                ' Start the service
                service.Start()
                If Not WaitForStatus(service, ServiceProcess.ServiceControllerStatus.Running, timeout) Then
                    Return False
                End If

                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refresh is needed because ServiceController caches Status. The status is checked before the
    ''' deadline, so the wait can overrun by up to one second. A 5-second timeout gives about six
    ''' checks.
    ''' </summary>
    Private Function WaitForStatus(service As ServiceProcess.ServiceController, desiredStatus As ServiceProcess.ServiceControllerStatus, timeout As TimeSpan) As Boolean
        Dim watch = Stopwatch.StartNew()
        While True
            service.Refresh()
            If service.Status = desiredStatus Then
                Return True
            End If

            If watch.Elapsed > timeout Then
                Return False
            End If

            ' Wait for a short time before checking again
            Threading.Thread.Sleep(1000)
        End While
    End Function



    Public Async Function SendWebhook(url As String, data As String) As Task

    End Function



    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class disposes even if disposing components
        ' throws.
        Try
            If (disposing) Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If

            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' The main entry point for the process
    ''' </summary>
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Shared Sub Main()
        ' ServiceBase.Run blocks until the service control manager stops the service.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1()}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ServiceName = "DocStoreService"
    End Sub




End Class
