' FTP target of a folder configuration (Form1, cloud settings): entering the base-folder list asks the FTP server
' (through 021 garnodex: FTPS first, then SFTP, then plain FTP) for its top folders. Here the server is a small
' FTP sink on 127.0.0.1 (one user, a listing of two folders and a file).
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports Convert2PDF_Admin

''' <summary>
''' Starts a small FTP server on a free loopback port and calls the base-folder list's OnEnter, as
''' entering that list would, then reads which folders were filled in.
''' </summary>
Public Class CloudTargetTests

    ''' <summary>Serves FTP sessions until the listener stops: USER/PASS (ftp013/pw013), PASV and LIST; AUTH TLS is refused.</summary>
    Private Shared Sub FtpSink(listener As TcpListener)
        Do
            Dim client As TcpClient
            Try
                ' listener.Stop() makes AcceptTcpClient throw a SocketException, which ends the
                ' loop.
                client = listener.AcceptTcpClient()
            Catch ex As SocketException
                Exit Do
            End Try
            ' Each session gets its own background thread, so the loop keeps accepting while a
            ' session runs, and the threads do not keep the test process alive.
            Dim session As New Threading.Thread(Sub() FtpSession(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    Private Shared Sub FtpSession(client As TcpClient)
        Try
            Using c = client, s = c.GetStream(), r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                Dim data As TcpListener = Nothing, user = ""
                w.WriteLine("220 sink ready")
                Do
                    Dim line = r.ReadLine()
                    If line Is Nothing Then Exit Do
                    ' The command is the first word in upper case, and the argument is everything
                    ' after the first space; "PASS pw013" gives "PASS" and "pw013".
                    Dim cmd = line.Split(" "c)(0).ToUpperInvariant(), arg = If(line.Contains(" "), line.Substring(line.IndexOf(" "c) + 1), "")
                    Select Case cmd
                        ' The 500 reply to AUTH is the refusal that takes the client past FTPS.
                        Case "AUTH" : w.WriteLine("500 no TLS here")
                        Case "USER" : user = arg : w.WriteLine("331 password please")
                        Case "PASS" : w.WriteLine(If(user = "ftp013" AndAlso arg = "pw013", "230 logged in", "530 login incorrect"))
                        Case "PWD" : w.WriteLine("257 ""/"" is current")
                        Case "PASV"
                            ' Every PASV opens a new data listener on a free port (port 0).
                            data = New TcpListener(IPAddress.Loopback, 0)
                            data.Start()
                            Dim p = CType(data.LocalEndpoint, IPEndPoint).Port
                            ' The port is sent as its high byte and low byte: for example, 50123
                            ' is sent as 195,203, because 195 × 256 + 203 = 50123.
                            w.WriteLine($"227 Entering Passive Mode (127,0,0,1,{p \ 256},{p Mod 256})")
                        Case "LIST", "NLST"
                            w.WriteLine("150 listing")
                            ' Waits for the client to connect to the passive port; closing the
                            ' data connection marks the end of the listing.
                            Using d = data.AcceptTcpClient(), ds = d.GetStream(), dw As New StreamWriter(ds) With {.NewLine = vbCrLf}
                                ' Two folders and one file, so the test can show that the file is
                                ' left out and the folder order is kept.
                                dw.WriteLine("drwxr-xr-x 1 ftp ftp 0 Jan 01 00:00 Rechnungen")
                                dw.WriteLine("-rw-r--r-- 1 ftp ftp 12 Jan 01 00:00 readme.txt")
                                dw.WriteLine("drwxr-xr-x 1 ftp ftp 0 Jan 01 00:00 Lieferscheine")
                            End Using
                            ' A data listener serves one transfer; the next listing needs a new
                            ' PASV.
                            data.Stop()
                            w.WriteLine("226 done")
                        Case "QUIT" : w.WriteLine("221 bye") : Exit Do
                        Case Else : w.WriteLine("200 OK")
                    End Select
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Function BaseFolders(user As String, password As String) As String()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim sink As New Threading.Thread(Sub() FtpSink(listener)) With {.IsBackground = True}
        sink.Start()
        Try
            Using f As New Form1()
                ' The address includes the free port that the listener was given.
                f.txbCloudFtpServerAddress.Text = "ftp://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port
                f.txbCloudFtpUsername.Text = user
                f.txbCloudFtpPassword.Text = password
                ' The test reads Items right after this call, so OnEnter must fill the list before
                ' it returns.
                GetType(Control).GetMethod("OnEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.ddlCloudFtpBasefolder, {EventArgs.Empty})
                Return f.ddlCloudFtpBasefolder.Items.Cast(Of Object)().Select(Function(i) CStr(i)).ToArray()
            End Using
        Finally
            ' Stopping the listener ends the accept loop; Join then waits up to 5 s for that
            ' thread.
            listener.Stop()
            sink.Join(5000)
        End Try
    End Function

    <Fact>
    Public Sub TheFtpBaseFolderListShowsTheServersFolders()
        ' readme.txt is left out, and the folders keep the server's order.
        Assert.Equal({"Rechnungen", "Lieferscheine"}, BaseFolders("ftp013", "pw013"))
    End Sub

    <Fact>
    Public Sub AWrongFtpPasswordGivesNoFolders()
        ' With the 530 reply the list stays empty, and no exception reaches the test.
        Assert.Empty(BaseFolders("ftp013", "wrong"))
    End Sub

End Class
