' Fields, constants and controls that the frm_main files use and no file declared.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ' Tokens in the names of the update files in UPDATE_PATH (matched upper-cased), and the token
    ' files the update pass writes.
    Public Const UPDATE_FILE_CATEGORY As String = "UPDATE_FILE_CATEGORY"
    Public Const UPDATE_FILE_DEVICE As String = "UPDATE_FILE_DEVICE_STATUS"
    Public Const UPDATE_FILE_SYSTEM As String = "UPDATE_FILE_SYSTEM"
    Public Const UPDATE_FILE_ALERTS_ONLY As String = "UPDATE_FILE_ALERTS_ONLY"
    Public Const UPDATE_FILE_CAMERA As String = "UPDATE_FILE_CAMERA_STATUS"
    Public Const UPDATE_FILE_CAMERAS_ONLY As String = "UPDATE_FILE_CAMERAS_ONLY"
    Public Const UPDATE_FILE_POWER As String = "UPDATE_FILE_POWER"
    Public Const UPDATE_FILE_CLASS_ALARM As String = "UPDATE_FILE_CLASS_ALARM"
    Public Const UPDATE_FILE_ACTION As String = "UPDATE_FILE_ACTION"
    Public Const UPDATE_FILE_CLASS_ACTION As String = "UPDATE_FILE_CLASS_ACTION"
    Public Const UPDATE_FILE_LOG As String = "UPDATE_FILE_LOG"
    Public Const UPDATE_FILE_DEVICE_CMD As String = "UPDATE_FILE_DEVICE_CMD"
    Public Const UPDATE_FILE_LAST_EVENT_TIME As String = "UPDATE_FILE_LAST_EVENT_TIME"
    Public Const UPDATE_FILE_CLOUD As String = "UPDATE_FILE_CLOUD"
    Public Const UPDATE_FILE_HEARTBEAT_ONLY As String = "UPDATE_FILE_HEARTBEAT_ONLY"

    ' Values the update files carry and the grids hold (upper case, as the update pass compares).
    Public Const ALARM_ACTIVE As String = "ALARM_ACTIVE"
    Public Const ALARM_INACTIVE As String = "ALARM_INACTIVE"
    Public Const ARMED_STATUS_ALARMED As String = "ALARMED"
    Public Const ARMED_STATUS_DISARMED As String = "DISARMED"
    Public Const FIELD_NAME As String = "NAME"
    Public Const FIELD_CATEGORY As String = "CATEGORY"
    Public Const field_commands As String = "commands"
    Public Const field_code As String = "code"
    Public Const node_class_camera As String = "node_class_camera"
    Public Const node_class_event As String = "node_class_event"
    Public Const node_state_timer As String = "TIMER"
    Public Const node_state_normal As String = "NORMAL"
    Public Const node_state_enabled As String = "ENABLED"
    Public Const event_type_device As String = "DEVICE"
    Public Const node_spliter As String = "~"
    Public Const X10_CM17A_ELK_FILE_NAME As String = "X10_CM17A_ELK_FILE_NAME"
    Public Const XML_DEVICE_FILE_NAME As String = "update_OT_code.generic"
    Public Const GarvaVo_DEBUG_LEVEL As String = "DEBUG"

    ' The services and programs the console checks and stops.
    Public Const service_name As String = "SOLTAZOService"
    Public Const service_name_handshake As String = "SOLTAZOHandshake"
    Public Const service_program As String = "SOLTAZOService"
    Public Const prog_name As String = "FensaLin"

    ' Hidden texts: each stands in as its own name.
    Public Const text_04 As String = "text_04"
    Public Const text_08 As String = "text_08"
    Public Const text_10 As String = "text_10"
    Public Const text_11 As String = "text_11"
    Public Const text_14 As String = "text_14"
    Public Const text_15 As String = "text_15"
    Public Const text_22 As String = "text_22"
    Public Const text_24 As String = "text_24"
    Public Const text_33 As String = "text_33"
    Public Const text_34 As String = "text_34"
    Public Const text_35 As String = "text_35"
    Public Const text_37 As String = "text_37"
    Public Const text_39 As String = "text_39"
    Public Const text_41 As String = "text_41"
    Public Const text_49 As String = "text_49"
    Public Const text_54 As String = "text_54"
    Public Const text_55 As String = "text_55"
    Public Const text_56 As String = "text_56"
    Public Const text_57 As String = "text_57"
    Public Const text_58 As String = "text_58"
    Public Const text_59 As String = "text_59"
    Public Const text_60 As String = "text_60"
    Public Const text_99 As String = "text_99"

    ' Account tables read at start-up: tz (account, enterprise, site), node_cnt (account, node, count).
    Public tz(999, 2) As String
    Public node_cnt(999, 2) As String
    Public WEB_RELOAD As String = ""
    Public Shared LAST_EMAIL_ALERT(999, 1) As Object
    Public Shared ZWAVE_CONTROLLER_STATUS(999, 3) As Object
    Public local_ip_address As String = ""
    Public base_scan_delay As String

    ' Start-up switches and timestamps.
    Public SOLTAZO_CMD_HWND As Integer
    Public customer_simulation As Integer
    Public DEVELOPMENT_DB_SW As Integer
    Public zautomation_sw As Integer
    Public check_internet_calls As Integer
    Public add_balance_log_entry As Integer
    Public internet_call_pending_sw As Integer
    Public Dashboard_page As Integer
    Public db_sw As Integer
    Public free_space_limit As Integer
    Public group_upload As Integer
    Public console_reload_dashboard_sw As Integer
    Public encrypted_userid As String
    Public last_RMSDelta_date As DateTime
    Public last_bridge_check As DateTime
    Public backup_date As DateTime
    Public connection_start_time As DateTime
    Public last_zwave_controller_check As DateTime
    Public last_cmd_restart As DateTime
    Public tmr_soltazo_cmd As DateTime

    ' Controls the files read and no designer declared.
    Friend WithEvents o_startup As System.Windows.Forms.CheckBox
    Friend WithEvents o_setup_max_emails_per_alert As System.Windows.Forms.ComboBox
    Friend WithEvents o_setup_log_file_days As System.Windows.Forms.ComboBox
    Friend WithEvents o_setup_min_between_calls As System.Windows.Forms.ComboBox
    Friend WithEvents o_setup_sync_photos_to_onedrive As System.Windows.Forms.CheckBox
    Friend WithEvents o_setup_onedrive_path As System.Windows.Forms.TextBox
    Friend WithEvents o_setup_dashboard_background_image As System.Windows.Forms.TextBox
    Friend WithEvents o_setup_config_version As System.Windows.Forms.TextBox
    Friend WithEvents tmr_soltazo_email As System.Windows.Forms.Timer
End Class
