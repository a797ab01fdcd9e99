Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports FensaLin
Imports Messaging.Forms2.AlertGridHolder
Imports Mono.Data.Sqlite

' The Hue bridge, the bridge commands, Z-Wave, the cloud ping and the cloud sync. Devices
' and clouds are HttpListener servers on 127.0.0.1 that answer from the request.
Public Class DevicesTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "fensalin_i11_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly listeners As New List(Of HttpListener)
    Private ReadOnly requests As New ConcurrentQueue(Of String)
    Private ReadOnly settings() As String = {"LOCAL_HTTP_HOST", "CLOUD_STATUS_HOST"}
    Private ReadOnly form As frm_main

    Public Sub New()
        Directory.CreateDirectory(folder & "SOLTAZO")
        soltazo_public_variables.UPDATE_PATH = folder
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.LOG_FILE_PATH = folder
        soltazo_public_variables.LOG_LEVEL = ""
        For Each grid As DataGridView In {NodeGrid.o_node_list, NodeGrid.o_controller_list, NodeGrid.o_log_list, NodeGrid.o_event_list}
            grid.Rows.Clear()
        Next
        form = FensaLin.My.MyProject.Forms.frm_main
        form.o_first_scan.Checked = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each l As HttpListener In listeners
            l.Close()
        Next
        For Each s As String In settings
            Environment.SetEnvironmentVariable(s, Nothing)
        Next
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    ' A server on 127.0.0.1:port; answer gets (method, unescaped path and query, body) and returns
    ' the reply, Nothing for 405. Each request is kept as "METHOD path body requester_id".
    Private Sub serve(ByVal port As Integer, ByVal answer As Func(Of String, String, String, String))
        listeners.Add(serve_http(port, Sub(ctx)
                                           Dim body As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                                           Dim target As String = Uri.UnescapeDataString(ctx.Request.RawUrl)
                                           requests.Enqueue(ctx.Request.HttpMethod & " " & target & " " & body & " " & ctx.Request.Headers("requester_id"))
                                           Dim reply As String = answer(ctx.Request.HttpMethod, target, body)
                                           If reply Is Nothing Then
                                               ctx.Response.StatusCode = 405
                                           Else
                                               Dim bytes = Text.Encoding.UTF8.GetBytes(reply)
                                               ctx.Response.ContentLength64 = bytes.Length ' as a device sends it
                                               ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                           End If
                                       End Sub))
    End Sub

    Private Function run(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(frm_main).GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(form, args)
    End Function

    Private Shared Function add_row(ByVal grid As DataGridView, ByVal ParamArray cells() As Object) As Integer
        Dim r As Integer = grid.Rows.Add()
        For c As Integer = 0 To cells.Length - 1 Step 2
            grid(CInt(cells(c)), r).Value = cells(c + 1)
        Next
        Return r
    End Function

    ' Lights and sensors read from the bridge, a light's state sent, the local endpoint's
    ' user and controller (grid row, AM_CONTROLLERS row, controllers.xml).
    <Fact>
    Public Sub HueBridgeReadsLightsAndSensorsSendsStateAndAddsTheController()
        Dim port As Integer = free_port()
        Dim bridge As String = "127.0.0.1:" & port
        Dim light_on As String = "true"
        serve(port, Function(method, target, body)
                        If target.EndsWith("/lights") Then Return "{""1"":{""name"":""Porch"",""uniqueid"":""00:17:88:01:aa-0b"",""type"":""Dimmable light"",""manufacturername"":""Maker"",""modelid"":""LWB010"",""state"":{""on"":" & light_on & ",""reachable"":true,""bri"":200}}}"
                        If target.EndsWith("/sensors") Then Return "{""5"":{""name"":""Hall"",""uniqueid"":""00:17:88:01:bb-02-0406"",""type"":""ZLLPresence"",""state"":{""presence"":true},""config"":{""reachable"":true,""battery"":90},""swupdate"":{""lastinstall"":""2020-01-01T10:00:00""}}," &
                                                                    """6"":{""name"":""Hall temp"",""uniqueid"":""00:17:88:01:bb-02-0402"",""type"":""ZLLTemperature"",""state"":{""temperature"":2150},""config"":{""reachable"":true,""battery"":90},""swupdate"":{""lastinstall"":""2020-01-01T10:00:00""}}}"
                        If target.EndsWith("/state") Then
                            Dim results As New List(Of String)
                            For Each p In Newtonsoft.Json.Linq.JObject.Parse(body).Properties()
                                If p.Name = "on" Then light_on = p.Value.ToString(Newtonsoft.Json.Formatting.None)
                                results.Add("{""success"":{""" & target.Replace("/api/tok", "") & "/" & p.Name & """:" & p.Value.ToString(Newtonsoft.Json.Formatting.None) & "}}")
                            Next
                            Return "[" & String.Join(",", results) & "]"
                        End If
                        If target = "/api/" Then Return "[{""username"":""u1"",""relationship"":""rel-1""}]"
                        If method = "PUT" AndAlso target.EndsWith("/devices") Then Return "[{""success"":{""username"":""" & target.Split("/"c)(2) & """}}]"
                        Return Nothing
                    End Function)
        Environment.SetEnvironmentVariable("LOCAL_HTTP_HOST", bridge)
        common_database.SOLTAZO_ADMIN_CONNECTIONSTRING = "Data Source=" & folder & "admin.db"

        Dim status, bri, online, mfg, model As String
        Assert.Equal("OK", soltazo_philips.get_philips_hue_bulb_status("LIGHT", "tok", bridge, "00:17:88:01:AA-0B", status, bri, online, mfg, model))
        Assert.Equal({"ON", "200", "ONLINE", "Maker", "LWB010"}, {status, bri, online, mfg, model})

        Dim dtype, dstatus, donline, dmfg, dmodel, dclass, motion, level, temperature, battery As String
        Assert.Equal("OK", soltazo_philips.get_philips_hue_info("MOTION_SENSOR", "tok", bridge, "hall", dtype, dstatus, donline, dmfg, dmodel, dclass, motion, level, temperature, battery))
        Assert.Equal({"true", "70", "90", "ONLINE"}, {motion, temperature, battery, donline})
        Assert.Equal("NO MATCH", soltazo_philips.get_philips_hue_info("LIGHT", "tok", bridge, "Attic", dtype, dstatus, donline, dmfg, dmodel, dclass, motion, level, temperature, battery))

        ' OFF then ON to the online light (class 256): each is sent and the status read back.
        Dim command As Object = "OFF"
        Assert.Equal("OFF", soltazo_philips.bridge_sendit(bridge, "00:17:88:01:AA-0B", "1", 256, command, "hue.1", "tok", "LIGHT", "LIGHT", "", "", ""))
        Assert.Contains(requests, Function(r) r.StartsWith("PUT /api/tok/lights/1/state {""on"":false}"))
        command = "ON"
        Assert.Equal("ON", soltazo_philips.bridge_sendit(bridge, "00:17:88:01:AA-0B", "1", 256, command, "hue.1", "tok", "LIGHT", "LIGHT", "", "", ""))
        Assert.Equal("true", light_on)

        Assert.Equal("120", soltazo_philips.set_philips_hue_bulb_command("120", bridge, "1", "tok"))
        Assert.Contains(requests, Function(r) r.StartsWith("PUT /api/tok/lights/1/state {""on"":true,""bri"":120}"))

        Assert.Equal("u1", soltazo_philips.get_access_token())
        soltazo_philips.get_philips_hue_controller_data("ACC1", "Philips", "u1")
        Assert.Equal(1, NodeGrid.o_controller_list.Rows.Count - If(NodeGrid.o_controller_list.AllowUserToAddRows, 1, 0))
        Assert.Equal({"ACTIVE CTRL 1", "Philips", "rel-1", "u1"}, {NodeGrid.o_controller_list(0, 0).Value, NodeGrid.o_controller_list(1, 0).Value, NodeGrid.o_controller_list(2, 0).Value, NodeGrid.o_controller_list(3, 0).Value})
        Using db As New SqliteConnection("Data Source=" & folder & "admin.db;Version=3")
            db.Open()
            Using cmd As New SqliteCommand("SELECT OWNER_ACCT_ID || '|' || CONTROLLER_ID || '|' || USER_NAME || '|' || CONTROLLER_TYPE FROM AM_CONTROLLERS", db)
                Assert.Equal("ACC1|rel-1|u1|PHILLIPSHUE", cmd.ExecuteScalar())
            End Using
        End Using
        Assert.Contains("rel-1", File.ReadAllText(folder & "controllers.xml"))
    End Sub

    ' A "Sub" gate whose hub answers no sensor state gets the gate macro posted; an OSMIOT
    ' dimmer is set and read back; both write the reference back. check_bridge_status reads the
    ' pump log (ON) and the local running state (FALSE).
    <Fact>
    Public Sub BridgeCommandsSendAndWriteBackAndBridgeStatusReadsRunningState()
        Dim port As Integer = free_port()
        Dim level As String = ""
        serve(8081, Function(method, target, body) If(method = "POST" AndAlso target.StartsWith("/macros/sub/tok/closegate"), "[{""result"":{""status"":""OK""}}]", Nothing))
        serve(port, Function(method, target, body)
                        If target.StartsWith("/devices/5/instances/0/commandClasses/38/command/?") Then Return level
                        If target.StartsWith("/devices/5/instances/0/commandClasses/38/command/") Then
                            level = target.Split("/"c)(8)
                            Return "queued"
                        End If
                        If target = "/soltazo_pump_log.json" Then Return "{""pump"":""on""}"
                        If target = "/soltazo_private_variables.json" Then Return "[{""RUNNING"":""1""}]"
                        Return Nothing
                    End Function)
        Environment.SetEnvironmentVariable("LOCAL_HTTP_HOST", "127.0.0.1:" & port)
        Dim gate As Integer = add_row(NodeGrid.o_node_list, 0, "Gate", 4, "hub.gate.1", 13, "GATE")
        Dim dimmer As Integer = add_row(NodeGrid.o_node_list, 0, "Dimmer", 4, "osm.5.0.38", 13, "DIMMER")

        Dim value As Object = "open"
        form.bridge_sendit("hub", "Sub", "127.0.0.1", "gate", "0", "HISTORYGRAPHDATA", value, "hub.gate.1", "tok")
        Assert.Equal("open", NodeGrid.o_node_list(7, gate).Value)
        Assert.Contains(requests, Function(r) r.StartsWith("POST /macros/sub/tok/closegate?id="))

        value = "50"
        form.bridge_sendit("osm", "OSMIOT", "127.0.0.1:" & port, "5", "0", 38, value, "osm.5.0.38", "tok")
        Assert.Equal("50", value)
        Assert.Equal("50", NodeGrid.o_node_list(7, dimmer).Value)

        add_row(NodeGrid.o_controller_list, 0, "B1", 2, "127.0.0.1:" & port, 4, "ON")
        add_row(NodeGrid.o_controller_list, 0, "B2", 2, "127.0.0.1:" & port, 4, "FALSE", 6, "2.1")
        add_row(NodeGrid.o_controller_list, 0, "B3", 2, "127.0.0.1:" & free_port(), 4, "ON")
        Assert.Equal("RUNNING", form.check_bridge_status("B1"))
        Assert.Contains("127.0.0.1:" & port & " {""pump"":""on""}", NodeGrid.o_log_list(0, 0).Value.ToString)
        Assert.Equal("RUNNING", form.check_bridge_status("B2"))
        Assert.Contains(requests, Function(r) r.EndsWith("SOLTAZO Monitor v2.1"))
        Assert.Equal("UNKNOWN", form.check_bridge_status("B3"))
    End Sub

    ' A ping answered with the expected text checks o_cloud_status; three failed pings clear it.
    <Fact>
    Public Sub CloudPingSetsAndClearsTheCloudStatus()
        Dim port As Integer = free_port()
        Dim reply As String = "it worked!"
        serve(port, Function(method, target, body) If(target = "/ping", reply, Nothing))
        Environment.SetEnvironmentVariable("CLOUD_STATUS_HOST", "127.0.0.1:" & port)
        run("CheckCloudStatus")
        Assert.True(form.o_cloud_status.Checked)
        reply = "maintenance"
        run("CheckCloudStatus")
        Assert.False(form.o_cloud_status.Checked)
        Assert.Equal(4, requests.Count)
    End Sub

    ' A Z-Wave Set through the controller's port 8083, read back and written to the node;
    ' the status pass marks each zwave group online when one of its rows is, and saves the device
    ' list; a scan record names the device.
    <Fact>
    Public Sub ZWaveSetStatusGroupsAndScanName()
        Dim level As String = "0"
        serve(8083, Function(method, target, body)
                        If target.EndsWith(".Set(40)") Then
                            level = "40"
                            Return ""
                        End If
                        If target.EndsWith(".data") Then Return level
                        Return Nothing
                    End Function)
        add_row(NodeGrid.o_controller_list, 0, "zw1", 2, "127.0.0.1")
        Dim lamp As Integer = add_row(NodeGrid.o_node_list, 0, "Lamp", 4, "zw1.7.0.38", 12, "A", 27, "zwave", 30, "Device Online")
        Dim other As Integer = add_row(NodeGrid.o_node_list, 0, "Lamp 2", 4, "zw1.8.0.38", 12, "A", 27, "zwave", 30, "Device Not Working Properly")
        Dim lock As Integer = add_row(NodeGrid.o_node_list, 0, "Lock", 4, "zw1.9.0.98", 12, "B", 27, "zwave", 30, "")

        Dim value As Object = "40"
        form.razberry_sendit("zw1", "7", "0", 38, value, "zw1.7.0.38")
        Assert.Equal("40", value)
        Assert.Equal("40", NodeGrid.o_node_list(7, lamp).Value)
        Assert.Contains(requests, Function(r) r.StartsWith("GET /ZWaveAPI/Run/devices[7].instances[0].commandClasses[38].Set(40)"))

        File.WriteAllText(folder & "SOLTAZO_Device_List.xml", "<old/>")
        run("check_zwaves_status")
        Assert.Equal("Device Online", NodeGrid.o_node_list(30, other).Value)
        Assert.Equal("Device Not Working Properly", NodeGrid.o_node_list(30, lock).Value)
        Assert.Contains("<Device>", File.ReadAllText(folder & "SOLTAZO_Device_List.xml"))

        form.o_hidden_zscan_records.Items.Add("x|134|1|2|3|4|Front door")
        Dim args() As Object = {New String() {"134", "1", "2", "3", "4"}, "Lamp"}
        run("get_zwave_name", args)
        Assert.Equal("Front door", args(1))

        ' A thermostat mode whose reference has no fifth part fails: "ERR" comes back and is written to its row.
        Dim thermostat As Integer = add_row(NodeGrid.o_node_list, 0, "Thermostat", 4, "zw1.7.0.67")
        value = "mode,1"
        form.razberry_sendit("zw1", "7", "0", 67, value, "zw1.7.0.67")
        Assert.Equal("ERR", value)
        Assert.Equal("ERR", NodeGrid.o_node_list(7, thermostat).Value)
    End Sub

    ' Without a licence update_cloud neither pings the cloud nor opens the database, and the
    ' pending log row stays; ProcessUpdateFile with its marker runs on the SQL stand-in (the hidden
    ' query is refused), saves action.xml and keeps the marker, so the next pass reads the rows again.
    <Fact>
    Public Sub CloudSyncRefusedWithoutLicenceAndUpdateMarkerProcessed()
        Dim port As Integer = free_port()
        serve(port, Function(method, target, body) "IT WORKED")
        Environment.SetEnvironmentVariable("CLOUD_STATUS_HOST", "127.0.0.1:" & port)
        common_database.SOLTAZO_USER_CONNECTIONSTRING = "Data Source=" & folder & "user.db"
        soltazo_public_variables.LICENSE_DAYS_REMAINING = 0
        form.o_hidden_update_cloud.Checked = True
        form.o_cloud_status.Checked = True
        add_row(NodeGrid.o_log_list, 0, "door opened", 1, Now, 2, Messaging.StringTable.GetString(69539), 3, "x")
        form.update_cloud("")
        Assert.Empty(requests)
        Assert.False(File.Exists(folder & "user.db"))
        Assert.Equal("door opened", NodeGrid.o_log_list(0, 0).Value)

        common_database.SOLTAZO_ADMIN_CONNECTIONSTRING = "Data Source=" & folder & "admin.db"
        Dim marker As String = folder & Messaging.StringTable.GetString(121544)
        File.WriteAllText(marker, "")
        File.WriteAllText(folder & "action.xml", "<old/>")
        add_row(NodeGrid.o_event_list, 0, "E1", 16, "zw1.7.0.38")
        run("ProcessUpdateFile")
        Assert.True(File.Exists(marker))
        Assert.True(File.Exists(folder & "admin.db"))
        Assert.Contains("<event>", File.ReadAllText(folder & "action.xml"))
    End Sub
End Class
