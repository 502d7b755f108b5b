Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Error mail of the service: Logging at level "error" (log level "error") sends the alert over the
' SMTP account of smtpConfig (SendAlertOverFlow). The test's own SMTP receiver on 127.0.0.1 takes it.
Public Class MailOutTests

    ' Receives one message over plain SMTP (no AUTH, no STARTTLS offered).
    Private Class SmtpReceiver
        Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
        Public ReadOnly Received As New List(Of String)
        Public ReadOnly Done As New ManualResetEventSlim(False)

        Public ReadOnly Property Port As Integer
            Get
                Return DirectCast(_listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub Start()
            _listener.Start()
            Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Sub Serve()
            Using client = _listener.AcceptTcpClient(), s = client.GetStream(),
                  reader As New StreamReader(s), writer As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                writer.WriteLine("220 localhost ready")
                Dim inData As Boolean = False
                Do
                    Dim line = reader.ReadLine()
                    If line Is Nothing Then Exit Do
                    If inData Then
                        If line = "." Then
                            inData = False
                            writer.WriteLine("250 queued")
                        Else
                            Received.Add(line)
                        End If
                        Continue Do
                    End If
                    Received.Add(line)
                    Dim cmd = line.ToUpperInvariant()
                    If cmd.StartsWith("EHLO") Then
                        writer.WriteLine("250 localhost")
                    ElseIf cmd.StartsWith("DATA") Then
                        inData = True
                        writer.WriteLine("354 go ahead")
                    ElseIf cmd.StartsWith("QUIT") Then
                        writer.WriteLine("221 bye")
                        Exit Do
                    Else
                        writer.WriteLine("250 ok")
                    End If
                Loop
            End Using
            _listener.Stop()
            Done.Set()
        End Sub
    End Class

    ' Logs one error with the service's SMTP account pointed at a new receiver; returns the receiver.
    Private Shared Function LogAnError(ssl As Boolean, ByRef svc As Service1) As SmtpReceiver
        Dim receiver As New SmtpReceiver()
        receiver.Start()
        svc = New Service1()
        svc.loglevel = "info"
        Dim folder = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "logs"))
        svc.AppPath = folder
        svc.Logfile = Path.Combine(folder, "IPA-Server.log")
        svc.smtpConfig.Host = "127.0.0.1"
        svc.smtpConfig.Port = receiver.Port.ToString()
        svc.smtpConfig.SSL = ssl
        svc.smtpConfig.AuthType = "LOGIN"
        svc.smtpConfig.User = "ipa-server@example.org"
        svc.smtpConfig.Password = pelvozo.encryption.StringVerschlusseln.StringVerschluesseln("secret", "ENCRYPTION_KEY_PLACEHOLDER")
        svc.smtpConfig.stdEmail = "admin@example.org"

        ' the service has run for a while: the last mail went out more than 30 s ago
        GetType(Service1).GetField("lastmsg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(svc, Now.AddMinutes(-1))

        svc.Logging("Conversion of scan.pdf failed", "error", "Test")
        Return receiver
    End Function

    <Fact>
    Public Sub An_error_in_the_log_is_mailed_to_the_administrator()
        Dim svc As Service1 = Nothing
        Dim receiver = LogAnError(False, svc)

        Dim arrived = receiver.Done.Wait(15000)
        Assert.True(arrived, "no mail arrived: " & File.ReadAllText(svc.Logfile))
        Dim all = String.Join(vbLf, receiver.Received)
        Assert.Contains("RCPT TO:<admin@example.org>", all)
        Assert.Contains("Conversion of scan.pdf failed", all)
        Assert.Contains("Conversion of scan.pdf failed", File.ReadAllText(svc.Logfile))

        ' with SSL set, a server that offers no STARTTLS gets no mail in plain text
        receiver = LogAnError(True, svc)
        Assert.True(receiver.Done.Wait(15000), "the connection was not closed")
        Assert.DoesNotContain("Conversion of scan.pdf failed", String.Join(vbLf, receiver.Received))
    End Sub
End Class
