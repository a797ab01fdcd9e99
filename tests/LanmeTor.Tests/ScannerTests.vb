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

    Private Shared ReadOnly Property data As frm_Data
        Get
            Return LanmeTor.My.MyProject.Forms.frm_Data
        End Get
    End Property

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

    ' A node row of 63 cells: column 0 the name, the given cells set, the others "".
    Private Shared Function node(ByVal name As String, ParamArray cells() As Object) As Object()
        Dim row(62) As Object
        For c As Integer = 0 To 62
            row(c) = ""
        Next
        row(0) = name
        For i As Integer = 0 To cells.Length - 1 Step 2
            row(CInt(cells(i))) = cells(i + 1)
        Next
        Return row
    End Function

    ' A local HTTP server on 127.0.0.1:port that answers each request with answer(raw url).
    Friend Shared Function serve(ByVal port As Integer, ByVal answer As Func(Of String, String)) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        For attempt As Integer = 1 To 60 ' another test run may hold the port for a while
            Try
                listener.Start()
                Exit For
            Catch ex As Exception
                listener = New HttpListener()
                listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
                Thread.Sleep(1000)
            End Try
        Next
        Dim worker As New Thread(Sub()
                                     While listener.IsListening
                                         Try
                                             Dim ctx As HttpListenerContext = listener.GetContext()
                                             Dim body() As Byte = Text.Encoding.UTF8.GetBytes(answer(ctx.Request.RawUrl))
                                             ctx.Response.OutputStream.Write(body, 0, body.Length)
                                             ctx.Response.Close()
                                         Catch ex As Exception
                                         End Try
                                     End While
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Shared Sub run(ByVal form As frm_main, ByVal method As String, ParamArray args() As Object)
        GetType(frm_main).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(form, args)
    End Sub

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
        File.WriteAllText(scanned, "<scanned_data><node><c0>N1</c0><c4>R1</c4><c7>OPEN</c7></node></scanned_data>")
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
        scanner.Kill()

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
        Using gateway As HttpListener = serve(8083, Function(url)
                                                        SyncLock asked
                                                            asked.Add(url)
                                                        End SyncLock
                                                        If url.StartsWith("/gw1/") AndAlso url.EndsWith("nodeget_5_6_1_79x") Then Return "1"
                                                        If url.StartsWith("/gw1/") AndAlso url.EndsWith("nodeget_7_8_1_3x") Then Return "42"
                                                        Return "?"
                                                    End Function)
            Dim form As New frm_main()
            run(form, "schedule_loop")
            gateway.Stop()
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

End Class
