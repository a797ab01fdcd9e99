Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports System.Xml
Imports LanmeTor

' The scanner form frm_main: its start and scan loop (the program run as a user runs it) and its jobs.
Public Class ScannerTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "lanmetor_scanner_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly update_path As String = folder & Path.DirectorySeparatorChar
    Private ReadOnly started As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", Path.Combine(folder, "services"))
        Environment.SetEnvironmentVariable("SQL_DATABASE_FILE", Path.Combine(folder, "soltazo.db"))
        soltazo_public_variables.UPDATE_PATH = update_path
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.LOG_LEVEL = ""
        data.o_node_list.Rows.Clear()
        data.o_controller_list.Rows.Clear()
        data.o_node_commands.Rows.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In started
            Try
                If Not p.HasExited Then p.Kill()
                p.WaitForExit(5000)
            Catch ex As Exception
            End Try
        Next
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    ' Marks a service of the service-manager stand-in running (name as the code gives it).
    Private Sub service_running(ByVal name As String)
        Dim file_name As String = Path.Combine(folder, "services", name.Replace("\", "/").ToUpperInvariant() & ".state")
        Directory.CreateDirectory(Path.GetDirectoryName(file_name))
        File.WriteAllText(file_name, "Running")
    End Sub

    Private Function start(ByVal file_name As String, ByVal args As String) As Process
        Dim info As New ProcessStartInfo(file_name, args) With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("SERVICE_STATE_PATH") = Path.Combine(folder, "services")
        Dim p As Process = Process.Start(info)
        started.Add(p)
        Return p
    End Function

    Private Shared Function encrypted(ByVal text As String) As String
        Return RijndaelSimple.Encrypt(text, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
    End Function

    ' A test's server. It stays open to the end of the run: Mono 6.8 can crash when the test domain
    ' unloads after an HttpListener was closed. (FensaLin's tests wait for the fixed port 8083.)
    Private Class server
        Implements IDisposable
        Public listener As HttpListener
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' A local HTTP server on 127.0.0.1:port that answers each request with answer(raw url, body).
    Private Shared Function serve(ByVal port As Integer, ByVal answer As Func(Of String, String, String)) As IDisposable
        Dim listener As HttpListener = serve_http(port, Sub(ctx)
                                                            Dim sent As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                                                            Dim body() As Byte = Text.Encoding.UTF8.GetBytes(answer(ctx.Request.RawUrl, sent))
                                                            ctx.Response.ContentLength64 = body.Length ' as a device sends it
                                                            ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                        End Sub)
        Return New server With {.listener = listener}
    End Function

    Private Shared Function scanned_nodes(ByVal file_name As String) As Dictionary(Of String, XmlNode)
        Dim doc As New XmlDocument()
        doc.Load(file_name)
        Dim nodes As New Dictionary(Of String, XmlNode)
        For Each n As XmlNode In doc.GetElementsByTagName("node")
            nodes(n("c0").InnerText) = n
        Next
        Return nodes
    End Function

    <Fact>
    Public Sub ScanLoopRunsWhileServiceAndWatchdogRunAndEndsWithoutThem()
        Dim exe As String = GetType(frm_main).Assembly.Location
        Dim scanned As String = Path.Combine(folder, "scanned_data.xml")
        File.WriteAllText(Path.Combine(folder, "!!SCANNER_BACKUP.1"), "")
        File.WriteAllText(scanned, "<scanned_data><node><c0>N1</c0><c3>SWITCH</c3><c4>R1</c4><c7>OPEN</c7><c47>MAKER</c47><c48>M1</c48><c51>T</c51></node></scanned_data>")
        ' Load reads the node commands from the program folder; a pending "on" is then mapped by them.
        Dim commands As String = Path.Combine(Path.GetDirectoryName(exe), "node_commands.xml")
        File.WriteAllText(commands, "<node_commands><command><c0>X</c0><c2>MAKER</c2><c3>M1</c3><c4>SWITCH</c4><c13>On|ON~Off|OFF</c13></command></node_commands>")
        run(New frm_main(), "save_cmd_status", "R1", "on", "On", update_path, "", "")
        service_running("SOLTAZO\Scanner")
        Dim watchdog As String = Path.Combine(folder, "SOLTAZO_Watchdog")
        File.Copy("/bin/sleep", watchdog)
        start(watchdog, "600")

        ' Group G1, 2 s between passes. Load reads the node back from the scanned-data file; the
        ' first scan copies its status to column 16 and marks it; every pass saves the file.
        Dim scanner As Process = start("mono", """" & exe & """ """ & encrypted(update_path) & "~G1~2""")
        Dim times As New List(Of Date)
        Dim deadline As Date = Now.AddSeconds(60)
        While times.Count < 2 AndAlso Now < deadline AndAlso Not scanner.HasExited
            Thread.Sleep(200)
            Try
                Dim doc As New XmlDocument()
                doc.Load(scanned)
                Dim t As String = doc.DocumentElement.GetAttribute("time")
                If t <> "" AndAlso (times.Count = 0 OrElse times(0) <> CDate(t)) Then times.Add(CDate(t))
            Catch ex As Exception
            End Try
        End While
        Assert.False(scanner.HasExited)
        Assert.Equal(2, times.Count)
        Assert.True((times(1) - times(0)).TotalSeconds >= 2)
        Dim n1 As XmlNode = scanned_nodes(scanned)("N1")
        Assert.Equal("OPEN", n1("c16").InnerText)
        Assert.Equal("First Scan", n1("c36").InnerText)
        Assert.Equal({"ON", "On"}, {n1("c7").InnerText, n1("c8").InnerText})
        scanner.Kill()
        File.Delete(commands)

        ' Without the scanner service the program ends by itself.
        File.Delete(Path.Combine(folder, "services", "SOLTAZO", "SCANNER.state"))
        scanner = start("mono", """" & exe & """ """ & encrypted(update_path) & "~G1~2""")
        Assert.True(scanner.WaitForExit(30000))
    End Sub

    <Fact>
    Public Sub ScheduleLoopReadsTwoNodesThroughTheGateway()
        service_running(frm_main.SOLTAZO_watchdog_service_name)
        File.WriteAllText(update_path & "nodes.txt", "")
        data.o_controller_list.Rows.Add("CTL1", "soltazo_scan", "gw1", "", "", "", "", "")
        ' Node 1 (operand 79) maps the reply through the node command list; node 2 (operand 2)
        ' shows the raw reply.
        data.o_node_commands.Rows.Add("X", "", "MAKER", "M1", "SWITCH", "", "", "", "", "", "", "", "", "Open|1~Closed|0")
        data.o_node_list.Rows.Add(node("N1", 4, "CTL1~5~6~79", 12, "G1", 27, frm_main.SOLTAZO_DIS_ENABLED, 51, "T", 47, "MAKER", 48, "M1", 3, "SWITCH"))
        data.o_node_list.Rows.Add(node("N2", 4, "CTL1~7~8~2", 12, "G2", 27, frm_main.SOLTAZO_DIS_ENABLED, 51, "T", 16, "42"))
        Dim asked As New List(Of String)
        Using gateway As IDisposable = serve(8083, Function(url, sent)
                                                        SyncLock asked
                                                            asked.Add(url)
                                                        End SyncLock
                                                        If url.StartsWith("/gw1/") AndAlso url.EndsWith("nodeget_5_6_1_79x") Then Return "1"
                                                        If url.StartsWith("/gw1/") AndAlso url.EndsWith("nodeget_7_8_1_3x") Then Return "42"
                                                        Return "?"
                                                    End Function)
            Dim form As New frm_main()
            run(form, "schedule_loop")
        End Using

        Assert.Contains(asked, Function(u) u.EndsWith("nodeget_G1_"))
        Assert.Equal({"1", "Open"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value})
        Assert.Equal(frm_main.DB_CHANGE_PENDING_SCANNED, data.o_node_list(36, 0).Value)
        Assert.Equal({"42", "42"}, {data.o_node_list(7, 1).Value, data.o_node_list(8, 1).Value})
        Assert.Equal("", data.o_node_list(36, 1).Value) ' unchanged against column 16
        Assert.IsType(Of Date)(data.o_node_list(15, 1).Value)
        Dim saved = scanned_nodes(update_path & "scanned_data.xml")
        Assert.Equal("Open", saved("N1")("c8").InnerText)
        Assert.Equal("42", saved("N2")("c7").InnerText)
    End Sub


    ' ---- the scanner jobs ----

    <Fact>
    Public Sub RazberryWriteIsReadBackAndFiveFailuresGiveFalse()
        Dim port As Integer = free_port()
        Dim level As String = "0"
        Dim applies As Boolean = True
        data.o_controller_list.Rows.Add("ZW1", "", "127.0.0.1:" & port, "", "", "", "", "")
        data.o_node_list.Rows.Add(node("N1", 4, "ZW1~3~0~38", 39, "50"))
        Using zway As IDisposable = serve(port, Function(url, sent)
                                                     Dim m = Text.RegularExpressions.Regex.Match(url, "/zway/v1/Run/devices\[3\]\.instances\[0\]\.commandClasses\[38\]\.Set\((\d+)\)$")
                                                     If m.Success Then
                                                         If applies Then level = m.Groups(1).Value
                                                         Return "null"
                                                     End If
                                                     If url.EndsWith(".commandClasses[38].data.level.value") Then Return level
                                                     If url.Contains(".commandClasses[67].Set(1,") Then Return "21.5"
                                                     If url.Contains(".commandClasses[67].Set(") Then Return "null"
                                                     Return "?"
                                                 End Function)
            Dim form As New frm_main()
            Dim value As Object = "50"
            form.razberry_sendit("ZW1", "3", "0", 38, value, "ZW1~3~0~38")
            Assert.Equal("50", value)
            Assert.Equal("50", level)
            Assert.Equal("", data.o_node_list(39, 0).Value) ' the pending write is done

            applies = False
            data.o_node_list(39, 0).Value = "70"
            value = "70"
            form.razberry_sendit("ZW1", "3", "0", 38, value, "ZW1~3~0~38")
            Assert.Equal("False", value)
            Assert.Equal("70", data.o_node_list(39, 0).Value) ' kept for the next pass

            ' A thermostat setpoint with a half degree is confirmed by the thermostat's reply.
            value = "1:21.5"
            form.razberry_sendit("ZW1", "3", "0", 67, value, "ZW1~3~0~67~1")
            Assert.Equal("1:21.5", value)
        End Using
    End Sub

    <Fact>
    Public Sub TrendControllerNodesGetTheirReadings()
        Dim port As Integer = free_port()
        data.o_controller_list.Rows.Add("TR1", "active", "12", "", "", "", "3", "")
        data.o_node_list.Rows.Add(node("T1", 4, "TR1~x~a~BCV TEMP", 12, "127.0.0.1:" & port, 27, "yes", 51, "TREND"))
        data.o_node_list.Rows.Add(node("T2", 4, "TR1~x~a~BCV RH", 12, "127.0.0.1:" & port, 27, "yes", 51, "TREND"))
        data.o_node_list.Rows.Add(node("T3", 4, "TR1~x~a~BCV RH", 12, "127.0.0.1:" & free_port(), 27, "yes", 51, "TREND"))
        Dim asked As New List(Of String)
        Using translator As IDisposable = serve(port, Function(url, sent)
                                                           asked.Add(Uri.UnescapeDataString(url))
                                                           Return If(url.Contains("TEMP"), "2537", "45")
                                                       End Function)
            run(New frm_main(), "opc_scan_update_controller_trend_feedback_status")
        End Using
        Assert.Contains("/SET~A12~N3~BCV~BCV TEMP", asked)
        Assert.Equal({"77", "77"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value}) ' 25.37 C as F
        Assert.Equal({"45", "45"}, {data.o_node_list(7, 1).Value, data.o_node_list(8, 1).Value})
        Assert.Equal("ERROR-NO RESPONSE", data.o_node_list(7, 2).Value)
        Assert.Equal("CHANGED", data.o_node_list(36, 0).Value)
    End Sub

    <Fact>
    Public Sub HueBridgeGivesBulbAndSensorReadings()
        Dim port As Integer = free_port()
        Dim auth As String = ""
        Using bridge As IDisposable = serve(port, Function(url, sent)
                                                       If url.EndsWith("/lights") Then Return "{""1"":{""uniqueid"":""aa-1"",""type"":""Extended color light"",""state"":{""on"":true,""bri"":200,""reachable"":true}}}"
                                                       Return "{""5"":{""uniqueid"":""bb-2"",""type"":""ZLLTemperature"",""state"":{""temperature"":2150},""config"":{""reachable"":false,""battery"":80}}}"
                                                   End Function)
            Dim form As New frm_main()
            Dim status As Object = "", reachable As Object = ""
            Dim m As MethodInfo = GetType(frm_main).GetMethod("get_hue_data", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim args() As Object = Nothing
            For read As Integer = 1 To 4 ' each response is closed, so every read gets a connection
                args = {"LIGHT", "TOKEN", "http://127.0.0.1:" & port & "/lights", "AA-1", "", status, reachable}
                Assert.Equal("OK", m.Invoke(form, args))
                Assert.Equal({"200", "TRUE"}, {args(5), args(6)})
            Next
            args = {"TEMPERATURE", "TOKEN", "http://127.0.0.1:" & port & "/sensors", "bb-2", "ZLLTemperature", status, reachable}
            Assert.Equal("OK", m.Invoke(form, args))
            Assert.Equal({"2150", "FALSE"}, {args(5), args(6)})
        End Using
        Dim closed() As Object = {"LIGHT", "TOKEN", "http://127.0.0.1:" & free_port() & "/lights", "AA-1", "", "old", "old"}
        Assert.Equal("FAIL", GetType(frm_main).GetMethod("get_hue_data", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New frm_main(), closed))
        Assert.Equal("old", closed(5))
    End Sub

    <Fact>
    Public Sub PendingActionIsAppliedAndAckFilesReReadControllersAndGo()
        data.o_node_commands.Rows.Add("X", "", "MAKER", "M1", "SWITCH", "", "", "", "", "", "", "", "", "On|ON~Off|OFF")
        data.o_node_list.Rows.Add(node("N1", 4, "R1~A", 12, "K1", 7, "OFF", 51, "T", 47, "MAKER", 48, "M1", 3, "SWITCH"))
        Dim form As New frm_main()
        run(form, "save_cmd_status", "R1~A", "on", "On", update_path, "", "")
        run(form, "process_pending_action")
        Assert.Equal({"ON", "On"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value})
        Assert.Equal("On", scanned_nodes(update_path & "scanned_data.xml")("N1")("c8").InnerText)

        File.WriteAllText(Path.Combine(folder, "controllers.xml"), "<controllers><article><controller_reference>C1</controller_reference><controller_tcp_ip_address>127.0.0.1</controller_tcp_ip_address></article></controllers>")
        File.WriteAllText(update_path & "ack_K1.xml", "")
        run(form, "reset_internet", "")
        Assert.Equal("127.0.0.1", data.o_controller_list(2, 0).Value)
        Assert.False(File.Exists(update_path & "ack_K1.xml"))
    End Sub

    <Fact>
    Public Sub BackendStatusIsCheckedUpToThreeTimes()
        Dim port As Integer = free_port()
        Dim answer As String = "nodes asdasdasd", calls As Integer = 0
        Environment.SetEnvironmentVariable("BACKEND_HOST", "127.0.0.1:" & port)
        Using backend As IDisposable = serve(port, Function(url, sent)
                                                        calls += 1
                                                        Return If(url.StartsWith("/admin/fetch_nodes.php?scanned_by="), answer, "")
                                                    End Function)
            Dim form As New frm_main()
            run(form, "check_backend_status")
            Assert.True(form.o_cloud_status.Checked)
            answer = "down"
            run(form, "check_backend_status")
            Assert.False(form.o_cloud_status.Checked)
            Assert.Equal(4, calls)
        End Using
        Environment.SetEnvironmentVariable("BACKEND_HOST", Nothing)
    End Sub

    <Fact>
    Public Sub OtherDataRecordIsEncrypted()
        frm_main.save_other_data_xml("R1", 120, 5000, 7, 900)
        Dim fle As String = Directory.GetFiles(folder, "nva_*.xml").Single()
        Dim record() As String = RijndaelSimple.Decrypt(File.ReadAllText(fle).Trim(), encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize).Split("|"c)
        Assert.Equal({"R1", "120", "5000", "7", "900"}, record.Skip(2).ToArray())
    End Sub

    <Fact>
    Public Sub PingHttpAndTcpChecksWriteStatus()
        Dim http_port As Integer = free_port()
        Dim tcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
        tcp.Start()
        Dim tcp_port As Integer = CType(tcp.LocalEndpoint, IPEndPoint).Port
        ' Accepted in a callback, so no thread stays blocked in the listener once it is stopped.
        tcp.BeginAcceptTcpClient(Sub(pending)
                                     Try
                                         Using c As Sockets.TcpClient = tcp.EndAcceptTcpClient(pending)
                                             Dim hello() As Byte = Text.Encoding.ASCII.GetBytes("READY 1" & vbCrLf)
                                             c.GetStream().Write(hello, 0, hello.Length)
                                         End Using
                                     Catch ex As Exception
                                     End Try
                                 End Sub, Nothing)
        ' Column 47 is both the ENABLED mark and the make of the command list.
        data.o_node_commands.Rows.Add("X", "", frm_main.ENABLED, "M1", "CHECK", "", "", "", "", "", "", "", "", "Up|SUCCESS~Down|TIMEDOUT~Web|200")
        Dim common() As Object = {27, frm_main.ENABLED, 51, frm_main.TARGET_TYPE_CHILKAT_XML, 47, "enabled", 48, "M1", 3, "CHECK"}
        data.o_node_list.Rows.Add(node("P1", common.Concat({13, "PING", 5, "127.0.0.1"}).ToArray()))
        data.o_node_list.Rows.Add(node("H1", common.Concat({13, "HTTP", 5, "http://127.0.0.1:" & http_port & "/"}).ToArray()))
        data.o_node_list.Rows.Add(node("C1", common.Concat({13, "TCP_IP", 32, "127.0.0.1", 55, CStr(tcp_port)}).ToArray()))
        Try
            Using web As IDisposable = serve(http_port, Function(url, sent) "hello")
                run(New frm_main(), "scan_from_mnu_Click")
            End Using
        Finally
            tcp.Stop()
        End Try
        Assert.Equal({"SUCCESS", "Up"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value})
        Assert.Equal({"200", "Web"}, {data.o_node_list(7, 1).Value, data.o_node_list(8, 1).Value})
        Assert.Equal({"READY 1", "READY 1"}, {data.o_node_list(7, 2).Value, data.o_node_list(8, 2).Value})
        Assert.IsType(Of Date)(data.o_node_list(15, 2).Value)
    End Sub


    <Fact>
    Public Sub TpLinkPlugStatusComesFromTheCloud()
        Dim port As Integer = free_port()
        Environment.SetEnvironmentVariable("TPLINK_CLOUD_URL", "http://127.0.0.1:" & port)
        data.o_node_commands.Rows.Add("X", "", "TP_LINK_SMARTPLUG", "HS1", "PLUG", "", "", "", "", "", "", "", "", "On|ON~Off|OFF")
        data.o_node_list.Rows.Add(node("PL1", 4, "R1", 5, "DEV1", 27, "HIGH", 51, "schedular", 47, "TP_LINK_SMARTPLUG", 48, "HS1", 3, "PLUG", 28, "user", 29, "pw"))
        Using cloud As IDisposable = serve(port, Function(url, sent)
                                                      If sent.Contains("""login""") AndAlso sent.Contains("""user""") Then Return "{""error_code"":0,""result"":{""token"":""TK1""}}"
                                                      If url.Contains("token=TK1") AndAlso sent.Contains("DEV1") Then Return "{""error_code"":0,""result"":{""responseData"":""{\""system\"":{\""get_sysinfo\"":{\""relay_state\"":1,\""rssi\"":-40}}}""}}"
                                                      Return "{""error_code"":-1}"
                                                  End Function)
            run(New frm_main(), "update_scan_status")
        End Using
        Environment.SetEnvironmentVariable("TPLINK_CLOUD_URL", Nothing)
        Assert.Equal({"ON", "On"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value})
    End Sub

    <Fact>
    Public Sub WebsiteNodesAreOnlineOrOffline()
        Dim port As Integer = free_port()
        data.o_node_list.Rows.Add(node("W1", 4, "W1~http://127.0.0.1:" & port & "/", 27, "WEBSITE"))
        data.o_node_list.Rows.Add(node("W2", 4, "W2~http://127.0.0.1:" & free_port() & "/", 27, "WEBSITE"))
        data.o_node_list.Rows.Add(node("W3", 4, "W3~http://127.0.0.1:" & port & "/", 27, "WEBSITE"))
        Using site As IDisposable = serve(port, Function(url, sent) "hello")
            run(New frm_main(), "delete_completed_keyboarding")
        End Using
        ' A refused connection marks its node offline and the pass goes on.
        Assert.Equal({"online", "online", "offline", "no_response", "online", "online"}, Enumerable.Range(0, 3).SelectMany(Function(r) {data.o_node_list(7, r).Value, data.o_node_list(8, r).Value}))
        Assert.IsType(Of Date)(data.o_node_list(15, 0).Value)
    End Sub

    <Fact>
    Public Sub TokenAndPulseStateNodes()
        Dim port As Integer = free_port()
        Environment.SetEnvironmentVariable("MSGWHEEL_TOKEN_URL", "http://127.0.0.1:" & port & "/token")
        soltazo_public_variables.MSGWHEEL_ACCOUNT_ID = "A1"
        data.o_node_list.Rows.Add(node("IF1", 27, "1", 50, "x", 47, "YES", 48, "TWO"))
        data.o_node_list.Rows.Add(node("PS1", 27, "2", 50, "x", 47, "YES", 12, "K2", 7, "OLD"))
        Dim form As New frm_main()
        Using tokens As IDisposable = serve(port, Function(url, sent) If(url.StartsWith("/token?account_id=A1&"), "ID9|T1|T2|T3", ""))
            run(form, "do_IF_scans")
            run(form, "do_scans_output")
        End Using
        Environment.SetEnvironmentVariable("MSGWHEEL_TOKEN_URL", Nothing)
        Assert.Equal({"T1", "T1|PULSE|0"}, {data.o_node_list(7, 0).Value, data.o_node_list(8, 0).Value})
        ' The pulse state is never assigned in the code: the node's status is cleared and stamped.
        Assert.Equal("", data.o_node_list(8, 1).Value)
        Assert.IsType(Of Date)(data.o_node_list(15, 1).Value)
        Assert.Contains("K2", form.scanned_list.Items.Cast(Of Object).Select(Function(o) CStr(o)))
    End Sub

End Class
