' Error notification of the admin program: Logging at level "Error" (with the log level "Error") mails the
' message through the SMTP settings (smtpConfig, as GetSMTP gives them) — here to a small SMTP sink on 127.0.0.1.
' A log file that can't be written leaves Logging without an error.
Imports System.Net
Imports System.Net.Sockets
Imports Convert2PDF_Admin
Imports ipa_api.sellenex.ipadbconnect.objects

Public Class MailTests

    ''' <summary>Accepts one SMTP session and returns its transcript (client lines).</summary>
    Private Shared Function SmtpSink(listener As TcpListener) As Task(Of String)
        ' Runs on a pool thread and serves exactly one connection. It replies to every client line
        ' with a fixed SMTP code and records each line, including the message body, so a test can
        ' search the transcript. The session ends at QUIT or when the client closes the stream.
        Return Task.Run(Function()
                            Dim log As New Text.StringBuilder
                            Dim accept = listener.AcceptTcpClientAsync()
                            ' If no client connects within 20 seconds, the task returns an empty
                            ' transcript instead of blocking for good.
                            If Not accept.Wait(20000) Then Return ""
                            ' SMTP needs CRLF line endings. AutoFlush pushes each reply out before
                            ' the next ReadLine blocks, which would otherwise stall both sides.
                            Using c = accept.Result, s = c.GetStream(), r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                                w.WriteLine("220 sink ready")
                                Dim inData = False
                                Do
                                    Dim line = r.ReadLine()
                                    If line Is Nothing Then Exit Do
                                    log.AppendLine(line)
                                    ' Body lines are only logged. A line with just "." ends the
                                    ' message, gets "250 queued", and returns the sink to command
                                    ' mode.
                                    If inData Then
                                        If line = "." Then inData = False : w.WriteLine("250 queued")
                                    ElseIf line.StartsWith("EHLO", StringComparison.OrdinalIgnoreCase) Then
                                        ' A multi-line EHLO reply: "250-" continues it and "250 "
                                        ' ends it. Only 8BITMIME is listed, so the client sees no
                                        ' STARTTLS offer.
                                        w.WriteLine("250-sink") : w.WriteLine("250 8BITMIME")
                                    ElseIf line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                                        inData = True : w.WriteLine("354 go on")
                                    ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                                        w.WriteLine("221 bye") : Exit Do
                                    Else
                                        ' Any other command, such as MAIL FROM or RCPT TO, gets
                                        ' "250 OK".
                                        w.WriteLine("250 OK")
                                    End If
                                Loop
                            End Using
                            Return log.ToString()
                        End Function)
    End Function

    Private Shared Function Settings(host As String, port As Integer) As SMTPConfig_Object
        ' The port goes in as text, because the settings object holds it as a string. SSL starts
        ' off, and the password passes through StringVerschluesseln with the given key.
        Return New SMTPConfig_Object With {.Host = host, .Port = port.ToString(), .SSL = False, .User = "c2pdf@example.test",
            .Password = pelvozo.encryption.StringVerschlusseln.StringVerschluesseln("secret", "<SMTP_PASSWORD_KEY>"),
            .stdEmail = "admin@example.test", .AuthType = "Password"}
    End Function

    <Fact>
    Public Sub AnErrorIsMailedToTheStandardAddress()
        ' Port 0 lets the system pick a free port; after Start, LocalEndpoint reports it, and each
        ' test passes it into the SMTP settings.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            ' The sink is waiting for a connection before Logging runs, so the mail's connection
            ' is accepted at once.
            Dim session = SmtpSink(listener)
            Using f As New Form1()
                f.loglevel = "Error"
                f.smtpConfig = Settings("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
                f.Logging("scan of invoice.pdf failed", "Error", "Test")
            End Using
            ' The 30 second wait is longer than the sink's own 20 second accept limit, so a
            ' missing mail shows up as an empty transcript, not a timeout here.
            Assert.True(session.Wait(30000))
            Dim transcript = session.Result
            Assert.Contains("RCPT TO:<admin@example.test>", transcript)
            Assert.Contains("scan of invoice.pdf failed", transcript)

            ' with SSL set, a server that offers no STARTTLS gets no mail in plain text
            session = SmtpSink(listener)
            Using f As New Form1()
                f.loglevel = "Error"
                f.smtpConfig = Settings("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
                f.smtpConfig.SSL = True
                f.Logging("scan of invoice.pdf failed", "Error", "Test")
            End Using
            Assert.True(session.Wait(30000))
            Assert.DoesNotContain("scan of invoice.pdf failed", session.Result)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutAServerNameNoMailIsSent()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Using f As New Form1()
                f.loglevel = "Error"
                f.smtpConfig = Settings("", CType(listener.LocalEndpoint, IPEndPoint).Port)
                f.Logging("scan of invoice.pdf failed", "Error", "Test")
            End Using
            ' Pending stays false when nothing tried to connect. With an empty host, Logging must
            ' return without opening any connection.
            Assert.False(listener.Pending())
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ALogFileThatCannotBeWrittenEndsLoggingQuietly()
        Using f As New Form1()
            ' The first call runs Logging once the normal way, before the log path is blocked.
            f.loglevel = "Nothing"
            f.Logging("scan of invoice.pdf done", "Info", "Test")
            ' My.MyProject.Application is not public, so it is read by reflection. That gives the
            ' same Info the program uses, and the log path is built from it as
            ' DirectoryPath\ProductName.log.
            Dim app = GetType(Form1).Assembly.GetType("Convert2PDF_Admin.My.MyProject").GetProperty("Application", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
            Dim info = CType(app, Microsoft.VisualBasic.ApplicationServices.ApplicationBase).Info
            Dim log = info.DirectoryPath & "\" & info.ProductName & ".log"
            File.Delete(log)
            Directory.CreateDirectory(log)    ' a folder in the log file's place: the log can't be written
            Try
                ' The test passes as long as this call throws nothing, although the log file can't
                ' be opened.
                f.Logging("scan of invoice.pdf failed", "Error", "Test")
            Finally
                ' The folder is removed even when the call throws, so later runs can write the log
                ' again.
                Directory.Delete(log)
            End Try
        End Using
    End Sub

End Class
