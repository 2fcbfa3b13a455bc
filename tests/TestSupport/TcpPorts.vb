' Test helper: a TCP port of this machine's loopback that nothing listens on.
Public Module TcpPorts
    Public Function Free() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Free = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function
End Module
