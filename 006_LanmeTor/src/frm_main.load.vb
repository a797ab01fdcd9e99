''' <summary>
''' The start of the scanner: the hidden form builds the controls that its Designer file declares,
''' and its Load sets the paths, the scan group, the scan delay and the first-scan state, loads the
''' grids and sets scanner_tick going.
''' Command line (optional): "encrypted UPDATE_PATH~SCAN_GROUP~base_scan_delay in seconds".
''' </summary>
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.o_setup_camera_list = New ComboBox()
        Me.Label27 = New Label()
        Me.o_setup_min_between_calls = New ComboBox()
        Me.Label28 = New Label()
        Me.o_setup_onedrive_path = New TextBox()
        Me.o_FolderBrowserDialog = New FolderBrowserDialog()
        Me.o_setup_sync_photos_to_onedrive = New CheckBox()
        Me.Label31 = New Label()
        Me.o_setup_max_emails_per_alert = New ComboBox()
        Me.Label36 = New Label()
        Me.o_setup_min_time_between_camera_alerts = New ComboBox()
        Me.Label39 = New Label()
        Me.o_hidden_process_commands_started = New CheckBox()
        Me.BindingSource1 = New BindingSource()
        Me.Label66 = New Label()
        Me.o_setup_heartbeat_alerts = New ComboBox()
        Me.Label67 = New Label()
        Me.o_hidden_zwave_controller_type = New TextBox()
        Me.o_setup_other_list = New ComboBox()
        Me.p_modem = New Panel()
        Me.o_setup_use_video_not_photos = New CheckBox()
        Me.o_setup_ffmpeg_exe = New TextBox()
        Me.Label68 = New Label()
        Me.o_setup_premotion_photo = New ComboBox()
        Me.Label70 = New Label()
        Me.o_actions_target_parameters = New TextBox()
        Me.Label71 = New Label()
        Me.o_upd_file_watcher = New System.IO.FileSystemWatcher()
        Me.o_xml_file_watcher = New System.IO.FileSystemWatcher()
        Me.purge_file_list = New ListBox()
        Me.o_hidden_cameras_are_enabled = New CheckBox()
        Me.Label4 = New Label()
        Me.o_onedrive_path = New TextBox()
        Me.o_hidden_zip_file_enabled = New CheckBox()
        Me.Label5 = New Label()
        Me.o_setup_enhanced_options = New ComboBox()
        Me.Label7 = New Label()
        Me.o_hidden_daily_email_count = New TextBox()
        Me.o_hidden_update_cloud = New CheckBox()
        Me.o_setup_auto_arm_system = New CheckBox()
        Me.o_hidden_zscan_records = New ListBox()
        Me.o_ip_addresses = New ListBox()
        Me.Label22 = New Label()
        Me.o_setup_photo_file_days = New TextBox()
        Me.Label20 = New Label()
        Me.Label13 = New Label()
        Me.o_setup_text_alert_method = New TextBox()
        Me.o_setup_admin_cell_phone = New TextBox()
        Me.t_update_online_camera_photos = New System.Windows.Forms.Timer()
        Me.Panel1 = New Panel()
        Me.Label38 = New Label()
        Me.ComboBox2 = New ComboBox()
        Me.o_setup_ffmpeg_exe_name = New TextBox()
        Me.Label29 = New Label()
        Me.o_setup_rapid_camera_scan = New ComboBox()
        Me.Label95 = New Label()
        Me.o_admin_ip_address = New TextBox()
        Me.Label149 = New Label()
        Me.Label152 = New Label()
        Me.o_setup_webserver_port = New TextBox()
        Me.o_setup_webserver_root_folder = New TextBox()
        Me.o_setup_webserver_ip_address = New TextBox()
        Me.Label150 = New Label()
        Me.o_setup_log_level = New ComboBox()
        Me.o_first_scan = New CheckBox()
        Me.o_cloud_status = New CheckBox()
        Me.scanned_list = New ListBox()
        Me.o_startup = New CheckBox()
        Me.o_timer_scanner = New CheckBox()
        For Each c As Object In New Object() {Me.o_setup_camera_list, Me.o_setup_min_between_calls, Me.o_setup_onedrive_path, Me.o_setup_sync_photos_to_onedrive, Me.o_setup_max_emails_per_alert, Me.o_setup_min_time_between_camera_alerts, Me.o_hidden_process_commands_started, Me.o_setup_heartbeat_alerts, Me.o_hidden_zwave_controller_type, Me.o_setup_other_list, Me.p_modem, Me.o_setup_use_video_not_photos, Me.o_setup_ffmpeg_exe, Me.o_setup_premotion_photo, Me.o_actions_target_parameters, Me.purge_file_list, Me.o_hidden_cameras_are_enabled, Me.o_onedrive_path, Me.o_hidden_zip_file_enabled, Me.o_setup_enhanced_options, Me.o_hidden_daily_email_count, Me.o_hidden_update_cloud, Me.o_setup_auto_arm_system, Me.o_hidden_zscan_records, Me.o_ip_addresses, Me.o_setup_photo_file_days, Me.o_setup_text_alert_method, Me.o_setup_admin_cell_phone, Me.Panel1, Me.ComboBox2, Me.o_setup_ffmpeg_exe_name, Me.o_setup_rapid_camera_scan, Me.o_admin_ip_address, Me.o_setup_webserver_port, Me.o_setup_webserver_root_folder, Me.o_setup_webserver_ip_address, Me.o_setup_log_level, Me.o_first_scan, Me.o_cloud_status, Me.scanned_list, Me.o_startup, Me.o_timer_scanner}
            Me.Controls.Add(DirectCast(c, Control))
        Next
        Me.Text = "frm_main"
        Me.ShowInTaskbar = False
        Me.Opacity = 0
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub frm_main_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim my_args() As String = Environment.GetCommandLineArgs()
        Dim split_arg() As String = If(my_args.Length > 1, my_args(1), "").Split("~"c)

        LOG_LEVEL = ""
        set_path(split_arg(0))
        SCAN_GROUP = If(split_arg.Length > 1, split_arg(1), "")
        base_scan_delay = 30
        If split_arg.Length > 2 AndAlso IsNumeric(split_arg(2)) Then base_scan_delay = CInt(split_arg(2))
        o_setup_log_level.Text = LOG_LEVEL
        log(SCAN_GROUP, "Scanner start " & UPDATE_PATH & " group " & SCAN_GROUP & " delay " & base_scan_delay)

        get_connectionstrings()
        Try
            connMisc = New SqlClient.SqlConnection(OSL_CONNECTIONSTRING)
            connMisc.Open()
        Catch ex As Exception
            log(SCAN_GROUP, "Scanner start: database not open")
        End Try

        generic.read_controller_xml()
        generic.read_node_commands_xml()
        initialize_grid()

        o_startup.Checked = False
        o_timer_scanner.Checked = True
        o_first_scan.Checked = True
        Me.BeginInvoke(New MethodInvoker(AddressOf scanner_tick))
    End Sub

End Class
