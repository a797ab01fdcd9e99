Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports PellaNix

<Assembly: TestFramework("TestSupport.XServerHold", "PellaNix.Tests")>

' The jobs of 001_PellaNix. The camera is a local HttpListener on 127.0.0.1. Paths that end the
' process run the program itself: mono PellaNix.exe "<encrypted UPDATE_PATH>~cam1".
Public Class PellaNixTests
    Implements IDisposable

    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "pellanix_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly app As String = Path.Combine(root, "app")
    Private ReadOnly upd As String = Path.Combine(root, "upd") & "/"
    Private listener As HttpListener
    Private snapshot As Byte()

    Public Sub New()
        Directory.CreateDirectory(app)
        Directory.CreateDirectory(upd)
        Directory.CreateDirectory(Path.Combine(root, "svc"))
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", Path.Combine(root, "svc"))
        Dim exe As String = GetType(frm_main).Assembly.Location
        File.Copy(exe, Path.Combine(app, "PellaNix.exe"))
        If File.Exists(exe & ".config") Then File.Copy(exe & ".config", Path.Combine(app, "PellaNix.exe.config"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If listener IsNot Nothing Then listener.Close()
        Try
            Directory.Delete(root, True)
        Catch ex As Exception
        End Try
    End Sub

    ' The camera stand-in: answers every request through handler, on a free local port.
    Private Function StartCamera(ByVal handler As Action(Of HttpListenerContext)) As String
        Dim port As Integer = free_port()
        listener = serve_http(port, handler)
        Return "http://127.0.0.1:" & port
    End Function

    Private Sub ServeSnapshot(ByVal ctx As HttpListenerContext)
        ctx.Response.ContentType = "image/jpeg"
        ctx.Response.OutputStream.Write(snapshot, 0, snapshot.Length)
    End Sub

    Private Shared Function Jpeg(ByVal colour As Color) As Byte()
        Using picture As New Bitmap(64, 48), g As Graphics = Graphics.FromImage(picture), saved As New MemoryStream()
            g.Clear(colour)
            g.FillRectangle(Brushes.Gray, 0, 0, 20, 20)
            picture.Save(saved, Imaging.ImageFormat.Jpeg)
            Return saved.ToArray()
        End Using
    End Function

    ' A grid file: one element per row, its children in column order.
    Private Shared Function GridXml(ByVal tag As String, ByVal columns As Integer, ByVal rows As IEnumerable(Of Dictionary(Of Integer, String))) As String
        Dim xml As New StringBuilder("<grid>")
        For Each row In rows
            xml.Append("<" & tag & ">")
            For c As Integer = 0 To columns - 1
                xml.Append("<f>" & If(row.ContainsKey(c), row(c), "") & "</f>")
            Next
            xml.Append("</" & tag & ">")
        Next
        Return xml.Append("</grid>").ToString()
    End Function

    Private Shared Function CameraNode() As Dictionary(Of Integer, String)
        Return New Dictionary(Of Integer, String) From {{0, "dev1"}, {12, "cam1"}, {13, "FFT"}, {15, "2020-01-01 00:00:00"}, {27, "SNAP"},
                                                         {47, "MakeA"}, {48, "ModelB"}, {49, "cam"}, {52, "0"}, {54, "0"}}
    End Function

    ' The grid, camera and configuration files the program reads beside its folder (their names
    ' are the hidden-string placeholders), and the service state.
    Private Sub WriteSetup(ByVal nodes As IEnumerable(Of Dictionary(Of Integer, String)), ByVal camera_url As String, ByVal service_state As String)
        File.WriteAllText(app & "s33885", GridXml("CONFIG", 63, nodes))
        File.WriteAllText(app & "s33918", GridXml("o_device_specification", 37, {New Dictionary(Of Integer, String) From {{0, "MakeA"}, {1, "ModelB"}, {4, camera_url}}}))
        File.WriteAllText(app & "s33977", "<config><LOG_LEVEL>INFO</LOG_LEVEL></config>")
        File.WriteAllText(Path.Combine(root, "svc", "SOLTAZOSERVICE.state"), service_state)
    End Sub

    Private Function StartProgram(ByVal camera_id As String) As Process
        Dim arg As String = RijndaelSimple.Encrypt(upd, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & camera_id
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(app, "PellaNix.exe") & """ """ & arg & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("SERVICE_STATE_PATH") = Path.Combine(root, "svc")
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 300
            If condition() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub StartUp_FindsTheCameraWritesTheMarkerAndEndsASecondStartAndAnEmptyGrid()
        WriteSetup({CameraNode()}, "http://127.0.0.1:9/snap.jpg", "Running")
        Dim first As Process = StartProgram("cam1")
        Try
            Assert.True(WaitFor(Function() File.Exists(upd & "s34465cam1s34500") AndAlso Directory.Exists(app & "s5804dev1s10473")))
            Dim second As Process = StartProgram("cam1")
            Assert.True(second.WaitForExit(30000))
            Assert.False(first.HasExited)
        Finally
            If Not first.HasExited Then first.Kill()
        End Try
        WriteSetup({}, "", "Running")
        Dim empty_grid As Process = StartProgram("cam2")
        Assert.True(empty_grid.WaitForExit(30000))
        Assert.False(File.Exists(upd & "s34465cam2s34500"))
    End Sub

    <Fact>
    Public Sub TimedScan_DownloadsComparesAndWritesTheChangedAndUnchangedMarkers()
        Dim camera As String = StartCamera(AddressOf ServeSnapshot)
        WriteSetup({CameraNode()}, camera & "/snap.jpg", "Running")
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = app
        soltazo_public_variables.UPDATE_PATH = upd
        File.WriteAllText(app & "compalinats.xml", "<settings/>")
        File.SetLastWriteTime(app & "compalinats.xml", New Date(2020, 1, 1))
        Dim form As New frm_main With {.CAMERA_ID = "cam1", .image_temp_folder = Path.Combine(root, "img") & "/", .get_image_url = camera & "/snap.jpg", .log_level = ""}
        form.devices_xml = app & "s33885"
        form.read_device_xml()
        Dim nodes As DataGridView = PellaNix.My.MyProject.Forms.frm_Data.o_node_list
        Directory.CreateDirectory(form.image_temp_folder)
        Dim changed As String = upd & "update_cam1_current_image.jpg.txt"
        Dim request As String = upd & "update_cam1_previous_image.jpg.txt"
        Dim unchanged As String = upd & "update_cam1_.xml"
        Dim scan = Sub(picture As Byte())
                       ' The reader of the markers asks for the next image.
                       If File.Exists(changed) Then File.Delete(changed)
                       File.WriteAllText(request, "")
                       snapshot = picture
                       nodes(15, 0).Value = "2020-01-01 00:00:00"
                       GetType(frm_main).GetMethod("scan_camera", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})
                       form.t_scan_camera.Enabled = False
                       Assert.True(Math.Abs(DateDiff(DateInterval.Second, CDate(nodes(15, 0).Value), Now)) < 5)
                   End Sub
        scan(Jpeg(Color.Red))
        Assert.True(File.Exists(changed))
        scan(Jpeg(Color.Blue))
        Assert.True(File.Exists(changed))
        Assert.False(File.Exists(unchanged))
        scan(Jpeg(Color.Blue))
        Assert.True(File.Exists(unchanged))
        Assert.False(File.Exists(changed) OrElse File.Exists(request))

        ' A download that fails is no picture: no marker is written and the capture time stays.
        File.Delete(unchanged)
        File.WriteAllText(request, "")
        form.get_image_url = "http://127.0.0.1:" & free_port() & "/snap.jpg"
        nodes(15, 0).Value = "2020-01-01 00:00:00"
        GetType(frm_main).GetMethod("scan_camera", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})
        form.t_scan_camera.Enabled = False
        Assert.False(File.Exists(unchanged))
        Assert.Equal("2020-01-01 00:00:00", nodes(15, 0).Value)

        ' With the service stopped the program ends at its first scan.
        WriteSetup({CameraNode()}, camera & "/snap.jpg", "Stopped")
        Dim stopped As Process = StartProgram("cam1")
        Assert.True(stopped.WaitForExit(30000))
        Assert.Contains("c078_service_was_not_running", File.ReadAllText(app & "s41306cam1s11010"))
    End Sub

    <Fact>
    Public Sub CameraInfoAndUrlContent_ReadTheLayoutAndAnswerBasicAndDigest()
        Dim spec As New Dictionary(Of Integer, String) From {{0, "MakeA"}, {1, "ModelB"}}
        For c As Integer = 2 To 28
            spec(c) = "v" & c
        Next
        File.WriteAllText(app & "s33918", GridXml("o_device_specification", 37, {New Dictionary(Of Integer, String) From {{0, "MakeA"}, {1, "Other"}, {4, "wrong"}}, spec}))
        Dim form As New frm_main With {.camera_xml = app & "s33918", .log_level = ""}
        form.read_device_specification_xml()
        Dim v(26) As Object
        form.get_camera_info("", "makea", "MODELB", v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26))
        For k As Integer = 0 To 26
            Assert.Equal("v" & (k + 2), v(k))
        Next

        Dim camera As String = StartCamera(AddressOf AnswerWithAuthentication).Replace("http://", "http://user:pw@")
        Dim basic As New frm_main With {.log_level = ""}
        For call_number As Integer = 1 To 3 ' each response is closed, so the third call still gets a connection
            Assert.Equal("basic page", basic.get_url_content(camera & "/basic"))
        Next
        Assert.Equal("Basic", basic.AUTH_METHOD)
        Dim digest As New frm_main With {.log_level = ""}
        Assert.Equal("digest page", digest.get_url_content(camera & "/digest"))
        Assert.Equal("Digest", digest.AUTH_METHOD)
    End Sub

    ' /basic wants Basic user:pw; /digest wants a Digest answer (RFC 2617, qop auth) for user:pw.
    Private Sub AnswerWithAuthentication(ByVal ctx As HttpListenerContext)
        Dim auth As String = If(ctx.Request.Headers("Authorization"), "")
        Dim body As String = Nothing
        If ctx.Request.Url.AbsolutePath = "/basic" Then
            If auth = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes("user:pw")) Then body = "basic page"
            ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""cam""")
        Else
            If auth.StartsWith("Digest ") Then
                Dim f As New Dictionary(Of String, String)
                For Each m As Match In Regex.Matches(auth.Substring(7), "(\w+)=(?:""([^""]*)""|([^,\s]*))")
                    f(m.Groups(1).Value) = m.Groups(2).Value & m.Groups(3).Value
                Next
                Dim ha1 As String = Md5Hex(f("username") & ":cam:pw")
                Dim ha2 As String = Md5Hex("GET:" & f("uri"))
                If f("nonce") = "n0nce" AndAlso f("response") = Md5Hex(ha1 & ":n0nce:" & f("nc") & ":" & f("cnonce") & ":" & f("qop") & ":" & ha2) Then body = "digest page"
            End If
            ctx.Response.AddHeader("WWW-Authenticate", "Digest realm=""cam"", nonce=""n0nce"", qop=""auth""")
        End If
        If body Is Nothing Then
            ctx.Response.StatusCode = 401
        Else
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            ctx.Response.ContentLength64 = bytes.Length ' as a camera sends it
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        End If
    End Sub

    Private Shared Function Md5Hex(ByVal text As String) As String
        Using hash As MD5 = MD5.Create()
            Return BitConverter.ToString(hash.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    <Fact>
    Public Sub Log_AppendsTheCameraLineAndSurvivesAMissingCameraId()
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = app
        Dim form As New frm_main With {.CAMERA_ID = "cam1"}
        form.log("type", "first")
        form.log(, "second")
        Dim lines As String() = File.ReadAllLines(app & "s41306cam1s11010")
        Assert.EndsWith("s11027types11027first", lines(0))
        Assert.EndsWith("s11027s11027second", lines(1))
        ' Without a camera id the log file has no name: the failure is reported, not recursed.
        Dim no_camera As New frm_main
        no_camera.log("", "lost")
    End Sub

End Class
