' Local ports for the tests' servers: a free port, and an HTTP server on 127.0.0.1.
Namespace Global.TestSupport
    Public Module TestPorts
        ' The system picks a free port for a listener that is then closed.
        Public Function free_port() As Integer
            Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            l.Start()
            Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
            l.Stop()
            Return port
        End Function

        ' An HTTP server on 127.0.0.1:port: answer fills each response, which is then closed.
        ' Requests are answered one at a time in callbacks, so no thread stays blocked in the
        ' listener once it is closed. A device port that the product fixes (8081, 8083) may be
        ' held by another test run for a while: it is tried again for up to 90 s.
        Public Function serve_http(ByVal port As Integer, ByVal answer As Action(Of Net.HttpListenerContext)) As Net.HttpListener
            Dim listener As Net.HttpListener
            Dim limit As Date = Now.AddSeconds(90)
            Do
                listener = New Net.HttpListener
                listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
                Try
                    listener.Start()
                    Exit Do
                Catch ex As Exception When Now < limit
                    listener.Close()
                    Threading.Thread.Sleep(500)
                End Try
            Loop
            Dim serve As AsyncCallback = Nothing
            serve = Sub(pending)
                        Try
                            Dim ctx As Net.HttpListenerContext = listener.EndGetContext(pending)
                            answer(ctx)
                            ctx.Response.Close()
                            listener.BeginGetContext(serve, Nothing)
                        Catch ex As Exception
                        End Try
                    End Sub
            listener.BeginGetContext(serve, Nothing)
            Return listener
        End Function
    End Module
End Namespace
