Imports System.IO
Imports System.Net
Imports System.Xml

' The frm_main methods that the other frm_main files call and no file held, each written from
' its callers.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' GET of url, the body as text; "" when the request fails. A url without a scheme gets
    ''' http://. mode, ip and flag name the caller's purpose and do not change the request.
    ''' </summary>
    Public Function get_url_content(ByVal url As Object, ByVal mode As Object, ByVal ip As Object, ByVal flag As Object) As String
        Try
            Dim address As String = CStr(url)
            If address.IndexOf("://") = -1 Then address = "http://" & address
            Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
            request.Method = "GET"
            request.Timeout = 4000
            Using response As WebResponse = request.GetResponse()
                Using reader As New StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            If ("" & LOG_LEVEL).ToUpper = "DEBUG" Then log("", "get_url_content failed: " & CStr(url) & " " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The stored alarm state of one command class of a device: column 30 of the o_node_list row
    ''' whose node id (5) and command class (3) match, "" when none does.
    ''' </summary>
    Public Function get_alarm_state(ByVal ip_address As Object, ByVal device_id As Object, ByVal instance As Object, ByVal command_class As Object) As String
        For r As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
            If "" & frm_Data.o_node_list(5, r).Value = CStr(device_id) AndAlso "" & frm_Data.o_node_list(3, r).Value = CStr(command_class) Then
                Return "" & frm_Data.o_node_list(30, r).Value
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Writes a command's outcome back into its device's o_node_list row (reference in column 4):
    ''' value as the send left it (the value reached, or "error"/"ERR" when the retries ran out;
    ''' else current_value, the value asked for) into column 7 and the time into column 15.
    ''' </summary>
    Public Sub get_reference(ByVal reference_id As Object, ByVal value As Object, ByVal current_value As Object)
        Dim reading As String = If("" & value <> "", "" & value, "" & current_value)
        For r As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
            If "" & frm_Data.o_node_list(4, r).Value = "" & reference_id AndAlso "" & reference_id <> "" Then
                frm_Data.o_node_list(7, r).Value = reading
                frm_Data.o_node_list(15, r).Value = Now.ToString
            End If
        Next
    End Sub

    ''' <summary>The same write-back under the name razberry_sendit uses.</summary>
    Public Sub copy_into_reference_value(ByVal reference_id As Object, ByVal value As Object, ByVal expected_value As Object)
        get_reference(reference_id, value, expected_value)
    End Sub

    ''' <summary>Deletes a file; a missing or locked file is left and logged.</summary>
    Public Sub kill_file(ByVal file_name As String)
        Try
            If File.Exists(file_name) Then File.Delete(file_name)
        Catch ex As Exception
            log("", "kill_file failed: " & file_name)
        End Try
    End Sub

    ''' <summary>Writes content to a file, replacing it (the launcher batch file at start-up).</summary>
    Public Sub save_file(ByVal content As String, ByVal file_name As String)
        Try
            File.WriteAllText(file_name, "" & content)
        Catch ex As Exception
            log("", "save_file failed: " & file_name)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the marker UPDATE_PATH &amp; "fensalin_" &amp; name holding content, unless it
    ''' already exists.
    ''' </summary>
    Public Sub save_app_update_file(ByVal content As String, ByVal name As String)
        Dim file_name As String = UPDATE_PATH & "fensalin_" & name
        Try
            If Not File.Exists(file_name) Then File.WriteAllText(file_name, "" & content)
        Catch ex As Exception
            log("", "save_app_update_file failed: " & file_name)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the user connection string to c:\soltazo_connect\user.txt, the file
    ''' common_database.get_connectionstrings reads it from, so a later start uses the live database.
    ''' </summary>
    Public Sub save_connectionstring_file()
        Try
            If SOLTAZO_USER_CONNECTIONSTRING <> "" AndAlso Directory.Exists("c:\soltazo_connect\") Then
                File.WriteAllText("c:\soltazo_connect\user.txt", SOLTAZO_USER_CONNECTIONSTRING)
            End If
        Catch ex As Exception
            log("", "save_connectionstring_file failed")
        End Try
    End Sub

    ''' <summary>Deletes the processed update XML files (*.xml~ temp copies) left in UPDATE_PATH.</summary>
    Public Sub purge_xml_update_files()
        Try
            If UPDATE_PATH = "" OrElse Not Directory.Exists(UPDATE_PATH) Then Exit Sub
            For Each f As String In Directory.GetFiles(UPDATE_PATH, "*.xml~")
                kill_file(f)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores a file from its last good copy in APPLICATION_XML_FILE_PATH &amp; folder. -1 when
    ''' a copy was restored, 0 when there was none.
    ''' </summary>
    Public Function last_good_xml(ByVal folder As String, ByVal file_name As String) As Integer
        Try
            Dim good_copy As String = APPLICATION_XML_FILE_PATH & folder & file_name
            If File.Exists(good_copy) AndAlso New FileInfo(good_copy).Length > 0 Then
                File.Copy(good_copy, APPLICATION_XML_FILE_PATH & file_name, True)
                Return -1
            End If
        Catch ex As Exception
            log("", "last_good_xml failed: " & file_name)
        End Try
        Return 0
    End Function

    ' ---- system state -------------------------------------------------------------------------

    Private ReadOnly Property system_state_file As String
        Get
            Return APPLICATION_XML_FILE_PATH & "system_state.txt"
        End Get
    End Property

    ''' <summary>
    ''' Reads the four system flags (-1 on, 0 off) from system_state.txt, lines NAME=value. A
    ''' missing file or line leaves the flag as it is.
    ''' </summary>
    Public Sub read_system_state()
        Try
            If Not File.Exists(system_state_file) Then Exit Sub
            For Each line As String In File.ReadAllLines(system_state_file)
                Dim parts() As String = line.Split("="c)
                If parts.Length = 2 AndAlso IsNumeric(parts(1)) Then
                    Select Case parts(0).Trim.ToUpper
                        Case "SYSTEM_ENABLED" : SYSTEM_ENABLED = CInt(parts(1))
                        Case "ALERTS_ENABLED" : ALERTS_ENABLED = CInt(parts(1))
                        Case "CAMERAS_ENABLED" : CAMERAS_ENABLED = CInt(parts(1))
                        Case "EVENTS_ENABLED" : EVENTS_ENABLED = CInt(parts(1))
                    End Select
                End If
            Next
        Catch ex As Exception
            log("", "read_system_state failed")
        End Try
    End Sub

    ''' <summary>Writes the four system flags to system_state.txt.</summary>
    Public Sub save_system_state()
        Try
            File.WriteAllLines(system_state_file, New String() {
                "SYSTEM_ENABLED=" & SYSTEM_ENABLED, "ALERTS_ENABLED=" & ALERTS_ENABLED,
                "CAMERAS_ENABLED=" & CAMERAS_ENABLED, "EVENTS_ENABLED=" & EVENTS_ENABLED})
        Catch ex As Exception
            log("", "save_system_state failed")
        End Try
    End Sub

    ''' <summary>Shows the flags in the configuration rows and saves them.</summary>
    Public Sub update_system_state()
        system_status_changed()
        save_system_state()
    End Sub

    ''' <summary>
    ''' Makes sure o_config_list holds the four state rows the state methods write, then fills
    ''' them from the flags.
    ''' </summary>
    Public Sub update_configuration_list(ByVal list_name As String)
        For Each label As String In New String() {"System Enabled", "System Alerts Enabled", "System Events Enabled", "System Cameras Enabled"}
            Dim found As Boolean = False
            For r As Integer = 0 To frm_Data.o_config_list.Rows.Count - 1
                If "" & frm_Data.o_config_list(0, r).Value = label Then found = True
            Next
            If Not found Then frm_Data.o_config_list.Rows.Add(label, "", "Not Reported")
        Next
        system_status_changed()
    End Sub

    ''' <summary>
    ''' Reads the options file soltazo.ini (lines NAME=value) beside the program data; LOG_LEVEL
    ''' is the option it holds. A missing file changes nothing.
    ''' </summary>
    Public Sub read_ini_file()
        Try
            Dim ini As String = APPLICATION_XML_FILE_PATH & "soltazo.ini"
            If Not File.Exists(ini) Then Exit Sub
            For Each line As String In File.ReadAllLines(ini)
                Dim parts() As String = line.Split("="c)
                If parts.Length = 2 AndAlso parts(0).Trim.ToUpper = "LOG_LEVEL" Then LOG_LEVEL = parts(1).Trim
            Next
        Catch ex As Exception
            log("", "read_ini_file failed")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the support level of the licence record in o_setup_support_expiration and rebuilds
    ''' the setup options that depend on it.
    ''' </summary>
    Public Sub set_sec_controls()
        o_setup_support_expiration.Text = "" & SUPPORT_EXPIRATION_DATE
        populate_other_setup_options()
    End Sub

    ''' <summary>
    ''' Writes the driver configuration (the controller list) so the device drivers started later
    ''' read the current one.
    ''' </summary>
    Public Sub activate_driver_configs()
        If frm_Data.o_controller_list.Rows.Count > 0 Then soltazo_general1.save_controller_xml()
    End Sub

    ' ---- node commands, actions, images --------------------------------------------------------

    ''' <summary>Writes o_node_commands to node_commands.xml for the account.</summary>
    Public Sub save_node_commands_xml(ByVal account_id As String)
        Try
            Dim settings As New XmlWriterSettings With {.Indent = True}
            Using writer As XmlWriter = XmlWriter.Create(node_commands_file, settings)
                writer.WriteStartElement("node_commands")
                writer.WriteAttributeString("account_id", "" & account_id)
                For r As Integer = 0 To frm_Data.o_node_commands.Rows.Count - 1
                    If frm_Data.o_node_commands.Rows(r).IsNewRow Then Continue For
                    writer.WriteStartElement("command")
                    For c As Integer = 0 To frm_Data.o_node_commands.Columns.Count - 1
                        writer.WriteElementString("c" & c, "" & frm_Data.o_node_commands(c, r).Value)
                    Next
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()
            End Using
        Catch ex As Exception
            log("", "save_node_commands_xml failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Lists the scheduled events (o_event_list column 0) in o_action_list.</summary>
    Public Sub load_action_list()
        o_action_list.Items.Clear()
        For r As Integer = 0 To frm_Data.o_event_list.Rows.Count - 1
            If "" & frm_Data.o_event_list(0, r).Value <> "" Then o_action_list.Items.Add(frm_Data.o_event_list(0, r).Value)
        Next
    End Sub

    ''' <summary>
    ''' For each device with an Assets\&lt;name&gt; folder, puts the first image there into the
    ''' device image column (25) when that is empty.
    ''' </summary>
    Public Sub update_node_images()
        For r As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
            Try
                If "" & frm_Data.o_node_list(0, r).Value = "" OrElse "" & frm_Data.o_node_list(25, r).Value <> "" Then Continue For
                Dim folder As String = APPLICATION_XML_FILE_PATH & "Assets\" & frm_Data.o_node_list(0, r).Value.ToString.Replace(" ", "_")
                If Not Directory.Exists(folder) Then Continue For
                For Each f As String In Directory.GetFiles(folder)
                    Select Case Path.GetExtension(f).ToUpper
                        Case ".PNG", ".JPG", ".JPEG", ".GIF", ".BMP"
                            frm_Data.o_node_list(25, r).Value = Path.GetFileName(f)
                            Exit For
                    End Select
                Next
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Fills the specification list from the devices: one row per make (19) and model (21) of
    ''' o_node_list that it lacks, keeping the rows it has.
    ''' </summary>
    Public Sub update_device_specification_list()
        Dim spec As DataGridView = frm_Data.o_device_specification
        For r As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
            Dim make As String = "" & frm_Data.o_node_list(19, r).Value
            Dim model As String = "" & frm_Data.o_node_list(21, r).Value
            If make = "" Then Continue For
            Dim found As Boolean = False
            For s As Integer = 0 To spec.Rows.Count - 1
                If "" & spec(0, s).Value = make AndAlso "" & spec(1, s).Value = model Then found = True
            Next
            If Not found Then
                Dim i As Integer = spec.Rows.Add()
                spec(0, i).Value = make
                spec(1, i).Value = model
            End If
        Next
    End Sub

    ''' <summary>Deletes the Z-Wave dropped-packet check files (zscan*) older than a day from UPDATE_PATH.</summary>
    Public Sub check_for_zwave_index_cleanup()
        Try
            For Each f As String In Directory.GetFiles(UPDATE_PATH, "zscan*")
                If File.GetLastWriteTime(f) < Now.AddDays(-1) Then kill_file(f)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Adds a bridge's sync reply to the log grid that update_cloud sends on.</summary>
    Public Sub log_sync_event(ByVal result As String, ByVal bridge_ip As String)
        frm_Data.o_log_list.Rows.Add(New String() {bridge_ip & " " & result, Now, text_99, text_39})
    End Sub

    ''' <summary>
    ''' The category grid row for a category and subcategory: its display text is set, and the
    ''' row is added when missing.
    ''' </summary>
    Public Sub update_category_list(ByVal category As Object, ByVal subcategory As Object, ByVal display As Object)
        For r As Integer = 0 To frm_Data.o_category_list.Rows.Count - 1
            If "" & frm_Data.o_category_list(0, r).Value = "" & category AndAlso "" & frm_Data.o_category_list(1, r).Value = "" & subcategory Then
                frm_Data.o_category_list(2, r).Value = display
                Exit Sub
            End If
        Next
        frm_Data.o_category_list.Rows.Add(category, subcategory, display)
    End Sub

    ''' <summary>
    ''' The current address of a Hue bridge: the local bridge list (LOCAL_HTTP_HOST) at /api/nupnp
    ''' answers [{"id", "internalipaddress"}], and the entry whose id is the controller's uuid
    ''' (column 1 of the row whose column 0 is controller_id) gives ip. ip is "" when no entry
    ''' matches or the list cannot be read (the caller then keeps the stored address).
    ''' </summary>
    Public Sub update_bridge_ip_address(ByVal controller_id As Object, ByRef ip As Object)
        ip = ""
        For r As Integer = 0 To frm_Data.o_controller_list.Rows.Count - 1
            If "" & frm_Data.o_controller_list(0, r).Value = "" & controller_id Then
                Dim uuid As String = ("" & frm_Data.o_controller_list(1, r).Value).Trim.ToUpper
                Dim reply As String = get_url_content("http://" & LOCAL_HTTP_HOST & "/api/nupnp", "HUE", "", "")
                If uuid = "" OrElse Not reply.TrimStart.StartsWith("[") Then Exit Sub
                For Each bridge As Newtonsoft.Json.Linq.JToken In Newtonsoft.Json.Linq.JArray.Parse(reply)
                    If ("" & CStr(bridge("id"))).Trim.ToUpper = uuid AndAlso "" & CStr(bridge("internalipaddress")) <> "" Then ip = CStr(bridge("internalipaddress"))
                Next
                Exit Sub
            End If
        Next
    End Sub

    ' ---- processes and alerts ------------------------------------------------------------------

    ''' <summary>Restarts the camera snapshot monitor after device changes.</summary>
    Public Sub restart_CamSnap()
        restart_CamMon()
    End Sub

    ''' <summary>
    ''' Relaunches the monitor of each active camera (o_node_list column 27 "-1", column 13 IPCAM
    ''' or IPPCAM) that has no ip_cctv process: its copy UPDATE_PATH\cameras\&lt;col12&gt;\ocv\ip_cctv.exe,
    ''' which CleanUpCameraMonitors deletes, is taken again from APPLICATION_XML_FILE_PATH\ip_cctv.exe and
    ''' started with the command line &lt;encrypted update path&gt;~&lt;col12&gt; that
    ''' CleanUpCameraMonitors reads back.
    ''' </summary>
    Public Sub start_supervisor()
        For row As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
            Try
                Dim camera_type As String = "" & frm_Data.o_node_list(13, row).Value
                If "" & frm_Data.o_node_list(27, row).Value <> "-1" OrElse (camera_type <> "IPCAM" AndAlso camera_type <> "IPPCAM") Then Continue For
                Dim camera As String = ("" & frm_Data.o_node_list(12, row).Value).Replace("""", "")
                If camera = "" OrElse camera_monitor_running(camera) Then Continue For
                Dim folder As String = UPDATE_PATH & "cameras\" & camera & "\ocv\"
                Dim exe As String = folder & "ip_cctv.exe"
                If Not File.Exists(exe) AndAlso File.Exists(APPLICATION_XML_FILE_PATH & "\ip_cctv.exe") Then
                    Directory.CreateDirectory(folder)
                    File.Copy(APPLICATION_XML_FILE_PATH & "\ip_cctv.exe", exe)
                End If
                If File.Exists(exe) Then Process.Start(New ProcessStartInfo(exe, ENCRYPTED_UPDATE_PATH & "~" & camera) With {.WindowStyle = ProcessWindowStyle.Minimized})
            Catch ex As Exception
                log("", "start_supervisor: camera " & row & " not started: " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>True when an ip_cctv process runs with a command line whose field after "~" is the camera.</summary>
    Private Function camera_monitor_running(ByVal camera As String) As Boolean
        For Each running As Process In Process.GetProcesses()
            Try
                If running.ProcessName.ToUpper.IndexOf("IP_CCTV") = -1 Then Continue For
                For Each mo As System.Management.ManagementObject In New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Process WHERE ProcessID = " & running.Id).Get()
                    Dim cl() As String = CStr(mo("CommandLine")).Split("~"c)
                    If cl.Length > 1 AndAlso cl(1).Replace("""", "") = camera Then Return True
                Next
            Catch ex As Exception
            End Try
        Next
        Return False
    End Function

    ''' <summary>Camera audio/video scanning: the camera monitor runs while cameras are active.</summary>
    Public Sub start_audio_video()
        LaunchUpdater("MIN")
    End Sub

    ''' <summary>Starts the device scanners when none runs.</summary>
    Public Sub start_scanner()
        If Not IsProcessRunning("soltazo_device_status_monitor") Then start_device_scanners()
    End Sub

    ''' <summary>
    ''' Starts the COM/socket bridge program soltazo_winsock_com.exe beside the program data when
    ''' it is there and not running, handing it the encrypted update path.
    ''' </summary>
    Public Sub start_winsock_com()
        start_helper_program("soltazo_winsock_com.exe")
    End Sub

    ''' <summary>Runs the call audit program soltazo_call_audit.exe when it is there and not running.</summary>
    Public Sub insteon_call_activity()
        start_helper_program("soltazo_call_audit.exe")
    End Sub

    Private Sub start_helper_program(ByVal exe_name As String)
        Try
            Dim exe As String = APPLICATION_XML_FILE_PATH & exe_name
            If File.Exists(exe) AndAlso Not IsProcessRunning(Path.GetFileNameWithoutExtension(exe)) Then
                Process.Start(New ProcessStartInfo(exe, ENCRYPTED_UPDATE_PATH))
            End If
        Catch ex As Exception
            log("", "start " & exe_name & " failed")
        End Try
    End Sub

    ''' <summary>Polls each bridge marked ON in o_controller_list for its status.</summary>
    Public Sub proc_bridges()
        For r As Integer = 0 To frm_Data.o_controller_list.Rows.Count - 1
            If ("" & frm_Data.o_controller_list(4, r).Value).ToUpper.Trim = "ON" Then check_bridge_status(frm_Data.o_controller_list(0, r).Value)
        Next
    End Sub

    ''' <summary>
    ''' Runs the event rules on every event row: first its schedule (ProcessScheduledEvents sets
    ''' STOPPED/IDLE by the time window and weekdays), then the alert rules (ProcessEventRows).
    ''' </summary>
    Public Sub update_alerts()
        For r As Integer = 0 To frm_Data.o_event_list.Rows.Count - 1
            If "" & frm_Data.o_event_list(0, r).Value = "" Then Continue For
            ProcessScheduledEvents(frm_Data.o_event_list(0, r).Value)
            Dim new_event As Integer = 0
            Dim processed As Integer = 0
            ProcessEventRows(r, new_event, processed)
        Next
    End Sub

    ''' <summary>Starts the timer that sends the queued e-mail alerts once a minute.</summary>
    Public Sub start_tmr_soltazo_email()
        If tmr_soltazo_email Is Nothing Then tmr_soltazo_email = New System.Windows.Forms.Timer
        tmr_soltazo_email.Interval = 60000
        tmr_soltazo_email.Enabled = True
    End Sub

    Private Sub tmr_soltazo_email_Tick(sender As Object, e As EventArgs) Handles tmr_soltazo_email.Tick
        ProcessEmailAlertRows()
    End Sub

    ''' <summary>Partner of the empty AllocateBuffer: nothing was taken, so nothing is given back.</summary>
    Private Sub ReleaseBuffer()
    End Sub

    ''' <summary>
    ''' Sends a node alert or recovery as a mail to the admin address through XferQueue, and leaves
    ''' a norvadex message for the console.
    ''' </summary>
    Public Sub Send_Node_Alert(ByVal node_name As Object, ByVal alert_text As Object, ByVal kind As Object, ByVal extra As Object, ByVal node_status As Object, ByVal reference_id As Object)
        Try
            Dim body As String = "" & alert_text
            If "" & extra <> "" Then body &= vbCrLf & extra
            If "" & node_status <> "" Then body &= vbCrLf & node_status
            Dim result As Integer = 0
            Messaging.XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, soltazo_public_variables.ADMIN_EMAIL_ADDRESS, body, kind & " " & node_name, "", result)
            If result = -1 Then set_config6()
            norvadex.save_message_xml("" & reference_id, "", "" & alert_text, "" & node_name, "" & kind)
        Catch ex As Exception
            log("", "Send_Node_Alert failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The newest snapshot image of a camera source under UPDATE_PATH\cameras\&lt;source&gt;; "" when none.</summary>
    Public Function get_snapshot_filename(ByVal source As Object) As String
        Try
            Dim folder As String = UPDATE_PATH & "cameras\" & source
            If Not Directory.Exists(folder) Then Return ""
            Dim newest As String = ""
            For Each f As String In Directory.GetFiles(folder, "*.jpg", SearchOption.AllDirectories)
                If newest = "" OrElse File.GetLastWriteTime(f) > File.GetLastWriteTime(newest) Then newest = f
            Next
            Return newest
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A camera's commands from the o_device_specification row of its make and model: 0 make,
    ''' 1 model, 2 pan/tilt, 3 motion, 4 image URL, 5 to 12 moves, 13 to 15 motion commands,
    ''' 16 preset count, 17 to 28 preset go/set pairs.
    ''' </summary>
    Public Sub get_camera_info(ByVal mfg_name As Object, ByVal model As Object, ByRef pantilt As Object, ByRef motion As Object, ByRef get_image_url As Object,
                               ByRef move_up_start As Object, ByRef move_up_stop As Object, ByRef move_down_start As Object, ByRef move_down_stop As Object,
                               ByRef move_left_start As Object, ByRef move_left_stop As Object, ByRef move_right_start As Object, ByRef move_right_stop As Object,
                               ByRef motion_check As Object, ByRef motion_set_value As Object, ByRef motion_clear_value As Object, ByRef preset_count As Object,
                               ByRef preset_go_1 As Object, ByRef preset_set_1 As Object, ByRef preset_go_2 As Object, ByRef preset_set_2 As Object,
                               ByRef preset_go_3 As Object, ByRef preset_set_3 As Object, ByRef preset_go_4 As Object, ByRef preset_set_4 As Object,
                               ByRef preset_go_5 As Object, ByRef preset_set_5 As Object, ByRef preset_go_6 As Object, ByRef preset_set_6 As Object)
        Dim spec As DataGridView = frm_Data.o_device_specification
        For r As Integer = 0 To spec.Rows.Count - 1
            If ("" & spec(0, r).Value).ToUpper = ("" & mfg_name).ToUpper AndAlso ("" & spec(1, r).Value).ToUpper = ("" & model).ToUpper AndAlso "" & spec(0, r).Value <> "" Then
                Dim v(28) As Object
                For c As Integer = 2 To 28
                    v(c) = If(c < spec.Columns.Count, spec(c, r).Value, "")
                Next
                pantilt = v(2) : motion = v(3) : get_image_url = v(4)
                move_up_start = v(5) : move_up_stop = v(6) : move_down_start = v(7) : move_down_stop = v(8)
                move_left_start = v(9) : move_left_stop = v(10) : move_right_start = v(11) : move_right_stop = v(12)
                motion_check = v(13) : motion_set_value = v(14) : motion_clear_value = v(15) : preset_count = v(16)
                preset_go_1 = v(17) : preset_set_1 = v(18) : preset_go_2 = v(19) : preset_set_2 = v(20)
                preset_go_3 = v(21) : preset_set_3 = v(22) : preset_go_4 = v(23) : preset_set_4 = v(24)
                preset_go_5 = v(25) : preset_set_5 = v(26) : preset_go_6 = v(27) : preset_set_6 = v(28)
                Exit Sub
            End If
        Next
    End Sub
End Class

Partial Public Class frm_main
    ''' <summary>Saves the device grid after package updates changed node rows.</summary>
    Public Sub refresh_node_status()
        save_device_xml("refresh_node_status")
    End Sub
End Class
