Imports System.IO

' The start of the program: Sub Main shows the hidden main form, whose constructor creates the
' controls the designer only declares; Load (frm_main_Load) then does the start-up work and runs
' the monitor loop. The two file watchers hand their events to the update pass and the partner
' XML sync on the form's thread.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ' Set while an update pass runs: the pass calls DoEvents, which would let a second watcher
    ' event start another pass inside it.
    Private update_pass_busy As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label163 = New System.Windows.Forms.Label()
        Me.Label164 = New System.Windows.Forms.Label()
        Me.Label165 = New System.Windows.Forms.Label()
        Me.Label166 = New System.Windows.Forms.Label()
        Me.Label174 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.admin_cell_phone = New System.Windows.Forms.TextBox()
        Me.admin_email_address = New System.Windows.Forms.TextBox()
        Me.event_criteria = New System.Windows.Forms.ComboBox()
        Me.msgwheel_password = New System.Windows.Forms.TextBox()
        Me.msgwheel_userid = New System.Windows.Forms.TextBox()
        Me.o_action_list = New System.Windows.Forms.ComboBox()
        Me.o_actions_target_parameters = New System.Windows.Forms.TextBox()
        Me.o_admin_ip_address = New System.Windows.Forms.TextBox()
        Me.o_admin_owner_name = New System.Windows.Forms.TextBox()
        Me.o_cloud_status = New System.Windows.Forms.CheckBox()
        Me.o_diy_account_id = New System.Windows.Forms.TextBox()
        Me.o_first_scan = New System.Windows.Forms.CheckBox()
        Me.o_hidden_daily_email_count = New System.Windows.Forms.TextBox()
        Me.o_hidden_process_commands_started = New System.Windows.Forms.CheckBox()
        Me.o_hidden_update_cloud = New System.Windows.Forms.CheckBox()
        Me.o_hidden_zip_file_enabled = New System.Windows.Forms.CheckBox()
        Me.o_hidden_zscan_records = New System.Windows.Forms.ListBox()
        Me.o_hidden_zwave_controller_type = New System.Windows.Forms.TextBox()
        Me.o_node_options = New System.Windows.Forms.ListBox()
        Me.o_onedrive_path = New System.Windows.Forms.TextBox()
        Me.o_selected_reference_id = New System.Windows.Forms.TextBox()
        Me.o_selected_setpoint = New System.Windows.Forms.TextBox()
        Me.o_setup_admin_cell_phone = New System.Windows.Forms.TextBox()
        Me.o_setup_admin_email_address = New System.Windows.Forms.TextBox()
        Me.o_setup_alert_email = New System.Windows.Forms.TextBox()
        Me.o_setup_alert_sms_mms = New System.Windows.Forms.TextBox()
        Me.o_setup_alert_voice = New System.Windows.Forms.TextBox()
        Me.o_setup_auto_arm_system = New System.Windows.Forms.CheckBox()
        Me.o_setup_config_version = New System.Windows.Forms.TextBox()
        Me.o_setup_dashboard_background_image = New System.Windows.Forms.TextBox()
        Me.o_setup_default_speaker = New System.Windows.Forms.ComboBox()
        Me.o_setup_email_dlist = New System.Windows.Forms.ComboBox()
        Me.o_setup_email_token_count = New System.Windows.Forms.TextBox()
        Me.o_setup_enhanced_options = New System.Windows.Forms.ComboBox()
        Me.o_setup_ffmpeg_exe = New System.Windows.Forms.TextBox()
        Me.o_setup_ffmpeg_exe_name = New System.Windows.Forms.TextBox()
        Me.o_setup_heartbeat_alerts = New System.Windows.Forms.ComboBox()
        Me.o_setup_log_file_days = New System.Windows.Forms.ComboBox()
        Me.o_setup_max_emails_per_alert = New System.Windows.Forms.ComboBox()
        Me.o_setup_min_between_calls = New System.Windows.Forms.ComboBox()
        Me.o_setup_min_time_between_camera_alerts = New System.Windows.Forms.ComboBox()
        Me.o_setup_mms_token_count = New System.Windows.Forms.TextBox()
        Me.o_setup_msgwheel_password = New System.Windows.Forms.TextBox()
        Me.o_setup_msgwheel_userid = New System.Windows.Forms.TextBox()
        Me.o_setup_onedrive_path = New System.Windows.Forms.TextBox()
        Me.o_setup_other = New System.Windows.Forms.ComboBox()
        Me.o_setup_other_list = New System.Windows.Forms.ComboBox()
        Me.o_setup_photo_file_days = New System.Windows.Forms.ComboBox()
        Me.o_setup_premotion_photo = New System.Windows.Forms.ComboBox()
        Me.o_setup_rapid_camera_scan = New System.Windows.Forms.ComboBox()
        Me.o_setup_scan_delay = New System.Windows.Forms.ComboBox()
        Me.o_setup_sms_mms_dlist = New System.Windows.Forms.ComboBox()
        Me.o_setup_sms_token_count = New System.Windows.Forms.TextBox()
        Me.o_setup_support_expiration = New System.Windows.Forms.TextBox()
        Me.o_setup_sync_photos_to_onedrive = New System.Windows.Forms.CheckBox()
        Me.o_setup_system_alert_method = New System.Windows.Forms.ComboBox()
        Me.o_setup_text_alert_method = New System.Windows.Forms.TextBox()
        Me.o_setup_use_video_not_photos = New System.Windows.Forms.CheckBox()
        Me.o_setup_voice_dlist = New System.Windows.Forms.ComboBox()
        Me.o_setup_voice_token_count = New System.Windows.Forms.TextBox()
        Me.o_setup_webserver_ip_address = New System.Windows.Forms.TextBox()
        Me.o_startup = New System.Windows.Forms.CheckBox()
        Me.o_tabcontrol = New System.Windows.Forms.TabControl()
        Me.o_timer_scanner = New System.Windows.Forms.CheckBox()
        Me.o_upd_file_watcher = New System.IO.FileSystemWatcher()
        Me.o_uuid = New System.Windows.Forms.TextBox()
        Me.o_xml_file_watcher = New System.IO.FileSystemWatcher()
        Me.purge_file_list = New System.Windows.Forms.ListBox()
        Me.t_update_console = New System.Windows.Forms.Timer()
        Me.tmr_soltazo_email = New System.Windows.Forms.Timer()
        ' The browser needs an engine Mono may lack; the form runs without it.
        Try
            Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Catch ex As Exception
        End Try
        Me.o_tabcontrol.TabPages.Add("System")
        Me.o_upd_file_watcher.SynchronizingObject = Me
        Me.o_xml_file_watcher.SynchronizingObject = Me
        Me.ShowInTaskbar = False
        Me.WindowState = FormWindowState.Minimized
        Me.Text = "soltazo_console"
    End Sub

    ''' <summary>
    ''' Points the watchers at UPDATE_PATH (any new file) and at the partner XML folder
    ''' APPLICATION_XML_FILE_PATH &amp; "FensaLin.xml" (*_new.xml written or created), and starts them.
    ''' </summary>
    Friend Sub start_file_watchers()
        Try
            If Not Directory.Exists(UPDATE_PATH) Then Directory.CreateDirectory(UPDATE_PATH)
            o_upd_file_watcher.Path = UPDATE_PATH
            o_upd_file_watcher.Filter = "*"
            o_upd_file_watcher.EnableRaisingEvents = True

            Dim xml_folder As String = APPLICATION_XML_FILE_PATH & "FensaLin.xml"
            If Not Directory.Exists(xml_folder) Then Directory.CreateDirectory(xml_folder)
            o_xml_file_watcher.Path = xml_folder
            o_xml_file_watcher.Filter = "*_new.xml"
            o_xml_file_watcher.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.LastWrite
            o_xml_file_watcher.EnableRaisingEvents = True
        Catch ex As Exception
            soltazo_logger.log("", "File watchers not started: " & ex.Message)
        End Try
    End Sub

    ''' <summary>A file created in UPDATE_PATH runs both update passes, as the monitor loop does.</summary>
    Private Sub o_upd_file_watcher_Created(sender As Object, e As FileSystemEventArgs) Handles o_upd_file_watcher.Created
        If update_pass_busy Then Exit Sub
        update_pass_busy = True
        Try
            ProcessUpdateFiles(sender)
            ProcessUpdateFiles()
        Finally
            update_pass_busy = False
        End Try
    End Sub

    Private Sub o_xml_file_watcher_Changed(sender As Object, e As FileSystemEventArgs) Handles o_xml_file_watcher.Changed, o_xml_file_watcher.Created
        SyncApplicationXmlFiles()
    End Sub
End Class

Module StartupModule
    <STAThread()>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' The default instance, so that AlertState and frm_main in the other files name this form.
        Application.Run(My.Forms.frm_main)
    End Sub
End Module
