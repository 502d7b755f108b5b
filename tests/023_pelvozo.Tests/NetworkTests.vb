' Checks CheckTCPPort against a loopback listener on a free port the system picks (port 0): true
' while it listens, false once it has stopped.
Imports pelvozo

Public Class NetworkTests

    <Fact>
    Public Sub CheckTCPPort_TellsAnOpenFromAClosedPort()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        Assert.True(CBool(OtherFunctions.CheckTCPPort("127.0.0.1", port, 2000)))
        listener.Stop()
        Assert.False(CBool(OtherFunctions.CheckTCPPort("127.0.0.1", port, 2000)))
    End Sub

End Class
