' A free local port for a test's server: the system picks one for a listener that is then closed.
Namespace Global.TestSupport
    Public Module TestPorts
        Public Function free_port() As Integer
            Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            l.Start()
            Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
            l.Stop()
            Return port
        End Function
    End Module
End Namespace
