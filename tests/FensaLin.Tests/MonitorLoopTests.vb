Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports FensaLin

' The monitor loop's jobs, called on the program's own form behind the licence check
' (StartTests shows the start ending there), with folders, grids and settings made by each test.
Public Class MonitorLoopTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "fensalin_i8_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly update_path As String = Path.Combine(folder, "bin") & Path.DirectorySeparatorChar
    Private ReadOnly app_path As String = Path.Combine(folder, "app") & Path.DirectorySeparatorChar
    Private ReadOnly form As frm_main = FensaLin.My.MyProject.Forms.frm_main
    Private ReadOnly data As frm_Data = FensaLin.My.MyProject.Forms.frm_Data

    ' The flags the jobs change, put back after each test.
    Private ReadOnly saved_flags() As Integer = {soltazo_public_variables.SYSTEM_ENABLED, soltazo_public_variables.ALERTS_ENABLED, soltazo_public_variables.CAMERAS_ENABLED, soltazo_public_variables.EVENTS_ENABLED}

    Public Sub New()
        Directory.CreateDirectory(update_path)
        Directory.CreateDirectory(app_path)
        soltazo_public_variables.UPDATE_PATH = update_path
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = app_path
        soltazo_public_variables.ENCRYPTED_UPDATE_PATH = encrypt(update_path)
        soltazo_public_variables.LOG_LEVEL = ""
        soltazo_public_variables.LOG_FILE_PATH = folder
        soltazo_public_variables.ALERTS_ENABLED = -1
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", Path.Combine(folder, "services"))
        For Each grid As DataGridView In {data.o_node_list, data.o_event_list, data.o_config_list, data.o_category_list, data.o_log_list, data.o_controller_list}
            grid.Rows.Clear()
        Next
        form.o_first_scan.Checked = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ends only the placeholder programs this test started (their names hold its folder).
        For Each p As Process In placeholders("")
            Try
                p.Kill()
            Catch ex As Exception
            End Try
        Next
        Environment.SetEnvironmentVariable("SERVICE_STATE_PATH", Nothing)
        soltazo_public_variables.SYSTEM_ENABLED = saved_flags(0)
        soltazo_public_variables.ALERTS_ENABLED = saved_flags(1)
        soltazo_public_variables.CAMERAS_ENABLED = saved_flags(2)
        soltazo_public_variables.EVENTS_ENABLED = saved_flags(3)
        soltazo_public_variables.LOG_LEVEL = ""
        form.o_hidden_update_cloud.Checked = False
        Thread.Sleep(300)
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function encrypt(ByVal text As String) As String
        Return RijndaelSimple.Encrypt(text, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
    End Function

    ' Runs one of frm_main's methods (most are Private, as the loop calls them).
    Private Function run(ByVal name As String, ParamArray args() As Object) As Object
        Dim method As MethodInfo = GetType(frm_main).GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length)
        Return method.Invoke(form, args)
    End Function

    Private Function add_row(ByVal grid As DataGridView, ParamArray cells() As Object) As Integer
        Dim row As Integer = grid.Rows.Add()
        For c As Integer = 0 To cells.Length - 1 Step 2
            grid(CInt(cells(c)), row).Value = cells(c + 1)
        Next
        Return row
    End Function

    ' A placeholder for a program the code launches: a script at file_name whose interpreter is a
    ' copy of /bin/sh named process_name, so the process carries that name and the command line
    ' "<interpreter> <script> <arguments>", as the real program would. It waits on a FIFO that
    ' nobody writes, starting no other process.
    Private Sub make_placeholder(ByVal file_name As String, ByVal process_name As String)
        Dim interpreter As String = Path.Combine(folder, "programs", process_name)
        Directory.CreateDirectory(Path.GetDirectoryName(interpreter))
        File.Copy("/bin/sh", interpreter)
        Process.Start("mkfifo", """" & interpreter & ".fifo""").WaitForExit()
        File.WriteAllText(file_name, "#!" & interpreter & vbLf & "read x < """ & interpreter & ".fifo""" & vbLf)
        Process.Start("chmod", "+x """ & interpreter & """ """ & file_name & """").WaitForExit()
    End Sub

    ' The running placeholders of this test whose name holds process_name, with their command lines.
    Private Function placeholders(ByVal process_name As String) As List(Of Process)
        Dim found As New List(Of Process)
        For Each p As Process In Process.GetProcesses()
            Try
                If File.ReadAllText("/proc/" & p.Id & "/cmdline").StartsWith(Path.Combine(folder, "programs", process_name)) Then found.Add(p)
            Catch ex As Exception
            End Try
        Next
        Return found
    End Function

    Private Shared Function command_line(ByVal p As Process) As String
        Return File.ReadAllText("/proc/" & p.Id & "/cmdline").Replace(ChrW(0), " ").Trim()
    End Function

    ' The update-file pass applies each token file once: category (armed state), system
    ' (alerts, config row, ALERTS_ONLY file), camera (cameras, CAMERAS_ONLY file), heartbeat, log
    ' and action (event grid) files; a cloud command file is sent on through bridge_sendit.
    <Fact>
    Public Sub UpdateFilePassAppliesEachFileOnceAndSendsCloudCommands()
        Dim port As Integer = free_port()
        Dim requests As New List(Of String)
        ' The device takes the value a command names and answers a status query (no value) with it.
        Dim current As String = ""
        Dim http As HttpListener = serve_http(port, Sub(ctx)
                                                        SyncLock requests
                                                            requests.Add(ctx.Request.Url.AbsolutePath)
                                                        End SyncLock
                                                        Dim parts() As String = ctx.Request.Url.AbsolutePath.TrimEnd("/"c).Split("/"c)
                                                        If parts(parts.Length - 1) <> "command" Then current = parts(parts.Length - 1)
                                                        Dim body = Text.Encoding.ASCII.GetBytes(current)
                                                        ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                    End Sub)

        Dim node As Integer = add_row(data.o_node_list, 0, "Garage door", 4, "ref1", 23, "Garage")
        Dim category As Integer = add_row(data.o_category_list, 0, "Garage")
        Dim alerts_row As Integer = add_row(data.o_config_list, 0, frm_main.text_35)
        Dim cameras_row As Integer = add_row(data.o_config_list, 0, frm_main.text_37)
        add_row(data.o_controller_list, 0, "zone1", 2, "127.0.0.1:" & port, 4, "OSMIOT", 6, "token")
        ' One event with a trigger, saved to action.xml, which the action pass reads back.
        Dim evt As Integer = data.o_event_list.Rows.Add()
        For c As Integer = 0 To data.o_event_list.Columns.Count - 1
            data.o_event_list(c, evt).Value = ""
        Next
        add_row(data.o_event_list, 0, "Door event", 25, "trigger1", 30, "door_open")
        File.WriteAllText(app_path & "action.xml", "<c13a46ac1d2b8c5/>")
        soltazo_action.save_action_xml()
        soltazo_public_variables.CAMERAS_ENABLED = 0

        File.WriteAllText(update_path & "UPDATE_FILE_CATEGORY_1", "Garage~ALARM_ACTIVE")
        File.WriteAllText(update_path & "UPDATE_FILE_SYSTEM_1", "ALARM_INACTIVE")
        File.WriteAllText(update_path & frm_main.UPDATE_FILE_CAMERA & "_1", "ALARM_ACTIVE")
        File.WriteAllText(update_path & "UPDATE_FILE_HEARTBEAT_ONLY", frm_main.text_11)
        File.WriteAllText(update_path & "UPDATE_FILE_LOG_1", "front door")
        File.WriteAllText(update_path & "UPDATE_FILE_ACTION_1", "door_open")
        File.WriteAllText(update_path & "UPDATE_FILE_CLOUD_1", encrypt("zone1@5@1@37@on@ref1@x@off@dev5"))
        Try
            run("ProcessUpdateFiles", New Object)
        Finally
            http.Close()
        End Try

        Assert.Equal(frm_main.ARMED_STATUS_ALARMED, data.o_node_list(50, node).Value)
        Assert.Equal(frm_main.text_33, data.o_category_list(2, category).Value)
        Assert.Equal(0, soltazo_public_variables.ALERTS_ENABLED)
        Assert.Equal(frm_main.ALARM_INACTIVE, data.o_config_list(1, alerts_row).Value)
        Assert.Equal(-1, soltazo_public_variables.CAMERAS_ENABLED)
        Assert.Equal(frm_main.ALARM_ACTIVE, data.o_config_list(1, cameras_row).Value)
        Assert.Equal(frm_main.text_14, form.o_setup_heartbeat_alerts.Text)
        Assert.Contains(data.o_log_list.Rows.Cast(Of DataGridViewRow), Function(r) "" & r.Cells(0).Value = frm_main.text_60 & "front door")
        Assert.Equal(frm_main.text_34, data.o_event_list.Rows.Cast(Of DataGridViewRow).Single(Function(r) "" & r.Cells(30).Value = "door_open").Cells(4).Value)
        Assert.Contains("/devices/5/instances/1/commandClasses/37/command/on/", requests)
        Assert.Equal("off~ " & frm_main.text_49, data.o_node_list(8, node).Value)
        ' What is left are the two files the pass hands on to the other programs.
        Assert.Equal({"UPDATE_FILE_ALERTS_ONLY", "UPDATE_FILE_CAMERAS_ONLY"}, Directory.GetFiles(update_path).Select(Function(f) Path.GetFileName(f)).Where(Function(f) f.StartsWith("UPDATE_FILE")).OrderBy(Function(f) f).ToArray())

        ' A second pass finds no file to apply again.
        Dim log_rows As Integer = data.o_log_list.Rows.Count
        run("ProcessUpdateFiles", New Object)
        Assert.Equal(log_rows, data.o_log_list.Rows.Count)
        Assert.Equal(frm_main.ARMED_STATUS_ALARMED, data.o_node_list(50, node).Value)

        ' A device command file reaches its own branch (no other token is part of its name), and
        ' the camera pass leaves the CAMERAS_ONLY file for the other programs.
        add_row(data.o_event_list, 0, "Gate event", 13, "G1", 27, "gate_cmd", 30, "")
        File.WriteAllText(update_path & frm_main.UPDATE_FILE_DEVICE_CMD & "_1", "gate_cmd")
        run("ProcessUpdateFiles", New Object)
        Assert.Contains("gate_cmd" & frm_main.text_22, form.o_action_list.Items.Cast(Of Object).Select(Function(o) CStr(o)))
        Assert.True(File.Exists(update_path & "UPDATE_FILE_CAMERAS_ONLY"))
    End Sub

    ' A $SOLTAZO- package updates its node and queues an admin message when
    ' MSI\CUR_VER.TXT exists; with the system disabled a package is only deleted.
    <Fact>
    Public Sub UpdatePackageUpdatesItsNodeOrIsDeletedWhenDisabled()
        Directory.CreateDirectory(Path.Combine(update_path, "MSI"))
        File.WriteAllText(Path.Combine(update_path, "MSI", "CUR_VER.TXT"), "1")
        Dim node As Integer = add_row(data.o_node_list, 0, "Hall camera", 1, "Hall", 4, "KEY-7", 7, "v1.zip", 48, "")
        Dim package As String = "<Updates><Update><ENCRYPTED_VALUE>" & encrypt("KEY-7") & "</ENCRYPTED_VALUE><orig_file_name>v2.zip</orig_file_name>" &
            "<update_file_name>upd_v2.zip</update_file_name><VERSION>2.0</VERSION><DESCRIPTION>New build</DESCRIPTION></Update></Updates>"
        soltazo_public_variables.SYSTEM_ENABLED = -1
        File.WriteAllText(update_path & "$SOLTAZO-1.xml", package)
        run("ProcessUpdateFiles")

        Assert.Equal({"v2.zip", "upd_v2.zip", "2.0", "New build", "send_status_updates"},
                     {7, 8, 14, 15, 36}.Select(Function(c) "" & data.o_node_list(c, node).Value).ToArray())
        Assert.False(File.Exists(update_path & "$SOLTAZO-1.xml"))
        Dim message As String = File.ReadAllText(Directory.GetFiles(app_path, "norvadex*.xml").Single())
        Assert.Contains("<popup>ADMIN</popup>", message)
        Assert.Contains("upd_v2.zip", message)

        soltazo_public_variables.SYSTEM_ENABLED = 0
        data.o_node_list(7, node).Value = "v1.zip"
        File.WriteAllText(update_path & "$SOLTAZO-2.xml", package)
        run("ProcessUpdateFiles")
        Assert.False(File.Exists(update_path & "$SOLTAZO-2.xml"))
        Assert.Equal("v1.zip", data.o_node_list(7, node).Value)
    End Sub

    ' ApplyUpdates keeps one marker of each pair (a/b by columns 8 and 40, c/d by a
    ' CLEARED column 50); ProcessNodeList alarms a node whose column 7 left column 16 once.
    <Fact>
    Public Sub ApplyUpdatesKeepsOneMarkerPerPairAndNodeListMarksChangedNodes()
        Dim node As Integer = add_row(data.o_node_list, 0, "Pump", 4, "r1", 7, "OPEN", 8, "a", 12, "dev1", 16, "CLOSED", 40, "b", 50, "CLEARED")
        Dim evt As Integer = add_row(data.o_event_list, 0, "Pump event", 2, "r1")
        Dim marker As Func(Of Integer, Integer, String) = Function(p, s) update_path & "fensalin_s" & p & "dev1s" & s
        File.WriteAllText(marker(84878, 84893), "")
        File.WriteAllText(marker(84821, 84836), "")
        File.WriteAllText(app_path & "application_updates_SOLTAZO-S.xml", "")
        run("ApplyUpdates")
        Assert.Equal({False, True, False, True}, {marker(84821, 84836), marker(84821, 84857), marker(84878, 84893), marker(84878, 84918)}.Select(Function(f) File.Exists(f)).ToArray())
        Assert.False(File.Exists(app_path & "application_updates_SOLTAZO-S.xml"))

        run("ProcessNodeList")
        Assert.Equal("ALARMED", data.o_node_list(36, node).Value)
        Assert.Equal("CLEARED", data.o_event_list(33, evt).Value)
        Assert.Equal("OPEN", data.o_node_list(16, node).Value)
        data.o_node_list(36, node).Value = ""
        run("ProcessNodeList")
        Assert.Equal("", data.o_node_list(36, node).Value)
    End Sub

    ' A newer admin_*_config_new.xml replaces its target, a missing target is created, an
    ' older one leaves the target.
    <Fact>
    Public Sub PartnerXmlSyncCopiesNewerAndMissingFiles()
        Dim partner As String = Path.Combine(app_path, "FensaLin.xml")
        Directory.CreateDirectory(partner)
        Dim write As Action(Of String, String, Integer) = Sub(name, text, age)
                                                              File.WriteAllText(Path.Combine(partner, name), text)
                                                              File.SetLastWriteTime(Path.Combine(partner, name), Now.AddMinutes(-age))
                                                          End Sub
        write("admin_cooper_config.xml", "old", 10)
        write("admin_cooper_config_new.xml", "new", 1)
        write("admin_zalravan_config_new.xml", "created", 1)
        write("admin_uta_config.xml", "kept", 1)
        write("admin_uta_config_new.xml", "stale", 10)
        run("SyncApplicationXmlFiles")
        Assert.Equal({"new", "created", "kept"}, {"admin_cooper_config.xml", "admin_zalravan_config.xml", "admin_uta_config.xml"}.Select(Function(f) File.ReadAllText(Path.Combine(partner, f))).ToArray())
    End Sub

    ' The options and the saved system state are read, shown in the four state rows and
    ' saved again when they change.
    <Fact>
    Public Sub SystemStateIsReadShownAndSaved()
        File.WriteAllText(app_path & "soltazo.ini", "LOG_LEVEL=INFO")
        File.WriteAllText(app_path & "system_state.txt", "SYSTEM_ENABLED=-1" & vbLf & "ALERTS_ENABLED=0" & vbLf & "CAMERAS_ENABLED=-1" & vbLf & "EVENTS_ENABLED=0")
        form.read_ini_file()
        form.read_system_state()
        form.update_configuration_list("Configuration")
        Assert.Equal("INFO", soltazo_public_variables.LOG_LEVEL)
        Dim rows = data.o_config_list.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToDictionary(Function(r) "" & r.Cells(0).Value, Function(r) r.Cells(1).Value & "/" & r.Cells(2).Value)
        Assert.Equal("Enabled/Not Reported", rows("System Enabled"))
        Assert.Equal("Disabled/Not Reported", rows("System Alerts Enabled"))
        Assert.Equal("Disabled/Not Reported", rows("System Events Enabled"))
        Assert.Equal("Enabled/Not Reported", rows("System Cameras Enabled"))

        soltazo_public_variables.SYSTEM_ENABLED = 0
        form.update_system_state()
        Assert.Equal("Disabled", data.o_config_list(1, 0).Value)
        Assert.Contains("SYSTEM_ENABLED=0", File.ReadAllLines(app_path & "system_state.txt"))
    End Sub

    ' The monitor program starts once per module named in the node grid, not again while
    ' it runs (found through the WMI stand-in); restart_scanner ends and starts them anew.
    <Fact>
    Public Sub DeviceScannersStartOncePerModuleAndRestart()
        make_placeholder(app_path & "soltazo_device_status_monitor.exe", "soltazo_device_status_monitor")
        add_row(data.o_node_list, 0, "Keypad", 27, "kss_scanner")
        add_row(data.o_node_list, 0, "Keypad 2", 27, "kss_scanner")
        add_row(data.o_node_list, 0, "Door", 27, "pop_scanner")
        form.start_device_scanners()
        Thread.Sleep(500)
        Dim first As List(Of Process) = placeholders("soltazo_device_status_monitor")
        Assert.Equal({"kss_scanner", "pop_scanner"}, first.Select(Function(p) command_line(p).Split("~"c)(1)).OrderBy(Function(m) m).ToArray())
        Assert.EndsWith(" " & soltazo_public_variables.ENCRYPTED_UPDATE_PATH & "~kss_scanner", first.Select(Function(p) command_line(p)).Min())

        form.start_device_scanners()
        Thread.Sleep(500)
        Assert.Equal(2, placeholders("soltazo_device_status_monitor").Count)

        form.restart_scanner()
        Thread.Sleep(500)
        Dim second As List(Of Process) = placeholders("soltazo_device_status_monitor")
        Assert.Equal(2, second.Count)
        Assert.Empty(second.Select(Function(p) p.Id).Intersect(first.Select(Function(p) p.Id)))

        ' ivend_scanner starts after its 15-second wait, during which the form's messages (here a
        ' timer's ticks) are still handled.
        add_row(data.o_node_list, 0, "Vending", 27, "ivend_scanner")
        Dim ticks As Integer = 0
        Using timer As New System.Windows.Forms.Timer With {.Interval = 500}
            AddHandler timer.Tick, Sub() ticks += 1
            timer.Start()
            form.start_device_scanners()
        End Using
        Assert.InRange(ticks, 10, 40)
        Thread.Sleep(500)
        Assert.Contains(placeholders("soltazo_device_status_monitor"), Function(p) command_line(p).EndsWith("~ivend_scanner"))
    End Sub

    ' With cameras enabled, a camera without a running monitor gets its ip_cctv copy
    ' replaced and started with its name; a second check finds both running and starts nothing.
    <Fact>
    Public Sub CameraCleanUpRestartsCamerasWithoutMonitor()
        soltazo_public_variables.CAMERAS_ENABLED = -1
        make_placeholder(app_path & "ip_cctv.exe", "ip_cctv")
        ' As set_path leaves it: the program folder without a trailing separator.
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = app_path.TrimEnd(Path.DirectorySeparatorChar)
        add_row(data.o_node_list, 0, "Yard", 12, "cam1", 13, "IPCAM", 27, "-1")
        add_row(data.o_node_list, 0, "Gate", 12, "cam2", 13, "IPPCAM", 27, "-1")
        Dim stale As String = Path.Combine(update_path, "cameras", "cam1", "ocv", "ip_cctv.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(stale))
        File.WriteAllText(stale, "stale copy")
        run("CleanUpCameraMonitors")
        Thread.Sleep(500)
        Assert.Equal({"cam1", "cam2"}, placeholders("ip_cctv").Select(Function(p) command_line(p).Split("~"c)(1)).OrderBy(Function(c) c).ToArray())
        Assert.NotEqual("stale copy", File.ReadAllText(stale))

        run("CleanUpCameraMonitors")
        Thread.Sleep(500)
        Assert.Equal(2, placeholders("ip_cctv").Count)
    End Sub

    ' A watched process that is not running writes its NorvaDex message and stops the
    ' service on the service manager.
    <Fact>
    Public Sub MonitorProcessStopsTheServiceForAStoppedProcess()
        Directory.CreateDirectory(Path.Combine(folder, "services"))
        File.WriteAllText(Path.Combine(folder, "services", "FENSALIN.state"), "Running")
        form.tmr_soltazo_action = Now.AddMinutes(-5)
        run("MonitorProcess", "SOLTAZO_ACTION")
        Assert.Contains("<msg>KILL ACTION PROCESS FOR SET TIME LAPSE</msg>", File.ReadAllText(Directory.GetFiles(app_path, "norvadex*.xml").Single()))
        Assert.Equal("Stopped", File.ReadAllText(Path.Combine(folder, "services", "FENSALIN.state")).Trim())
    End Sub

    ' A work-order file moves into _works_orders\<order>\<date>\; the two update commands
    ' run their group events (the second also writes its update file).
    <Fact>
    Public Sub ArchiveMovesTheFileAndUpdateCommandsRunTheirGroups()
        Dim source As String = Path.Combine(folder, "photo1.jpg")
        File.WriteAllText(source, "jpg")
        Dim archived As String = CStr(run("CopyFileToArchive", source, "7,ORD-12,Front"))
        Dim expected As String = Path.Combine(app_path, "_works_orders", "ORD-12", Now.ToString("yyyy-MM-dd"), "photo1.jpg")
        Assert.Equal("jpg", File.ReadAllText(expected))
        Assert.Equal(Path.GetFullPath(expected), Path.GetFullPath(archived.Replace("\", "/")))
        Assert.False(File.Exists(source))

        Dim first As Integer = add_row(data.o_event_list, 0, "Start", 12, "s77979")
        Dim second As Integer = add_row(data.o_event_list, 0, "Update", 12, "s78088")
        run("ExecuteUpdateCommand", "s77968")
        Assert.Equal({"-1", "-1", "0", "0"}, {data.o_event_list(8, first).Value, data.o_event_list(9, first).Value, data.o_event_list(8, second).Value, data.o_event_list(9, second).Value})
        run("ExecuteUpdateCommand", "s78008")
        Assert.Equal("-1", data.o_event_list(8, second).Value)
        Assert.True(File.Exists(update_path & "s78017"))
    End Sub
End Class
