Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' The names that the scanner files use and no file held: the node status marks and labels, the
''' SQL state of fun_correct_status, the hidden-string lookup sr, and the steps of the scan loop.
''' </summary>
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ' Controller type that schedule_loop reads through the local gateway, and the value that both
    ' marks a node as monitored (column 27) and names the gateway request mode.
    Public Const SOLTAZO_SCAN As String = "SOLTAZO_SCAN"
    Public Const SOLTAZO_DIS_ENABLED As String = "SOLTAZO_DIS_ENABLED"
    Public Const RELATION_CANCEL As String = "RELATION_CANCEL"
    Public Const SCAN_ERROR As String = "SCAN_ERROR"
    Public Const SCAN_ERROR_TEXT As String = "SCAN_ERROR_TEXT"
    Public Const DB_CHANGE_PENDING_SCANNED As String = "DB_CHANGE_PENDING_SCANNED"
    Public Const DB_CHANGE_NO_COMMAND As String = "DB_CHANGE_NO_COMMAND"
    ' The scanner service is SOLTAZO\Scanner (scanner_tick); its watchdog runs beside it.
    Public Const SOLTAZO_watchdog_service_name As String = "SOLTAZO\Watchdog"
    Public Const TARGET_TYPE_CHILKAT_XML As String = "TARGET_TYPE_CHILKAT_XML"
    ' scan_from_mnu_Click's mark of a node to check (columns 27 and 47). Without it the name bound
    ' to the form's Enabled property, and "TRUE" never equals True as text, so no node was checked.
    Public Shadows Const ENABLED As String = "ENABLED"
    Public Const NODE_CLASS_PING As String = "PING"
    Public Const NODE_CLASS_HTTP As String = "HTTP"
    Public Const NODE_CLASS_PROTOCOL_TCP_IP As String = "TCP_IP"
    Public Const NULL_STRING As String = ""
    Public Const TCP_TEST_FAILED As String = "TCP_TEST_FAILED"
    ' Separator of the diagnostic texts built in scan_from_mnu_Click.
    Public Const sDB_TZ As String = "|"
    Public Const STRING_TRUE As String = "TRUE"
    Public Const MSG_NOT_AVAILABLE As String = "MSG_NOT_AVAILABLE"
    Public Const MSG_UNKNOWN As String = "MSG_UNKNOWN"
    Public Const MSG_OTHER As String = "MSG_OTHER"
    Public Const MSG_ETHERNET As String = "MSG_ETHERNET"
    Public Const MSG_TOKEN_RING As String = "MSG_TOKEN_RING"
    Public Const MSG_FDDI As String = "MSG_FDDI"
    Public Const MSG_RAW As String = "MSG_RAW"
    Public Const MSG_LOOPBACK As String = "MSG_LOOPBACK"
    Public Const MSG_BYTES_IN As String = "MSG_BYTES_IN"
    Public Const MSG_BYTES_OUT As String = "MSG_BYTES_OUT"
    Public Const MSG_PACKETS_IN As String = "MSG_PACKETS_IN"
    Public Const MSG_PACKETS_OUT As String = "MSG_PACKETS_OUT"
    Public Const MSG_USAGE_DELTA As String = "MSG_USAGE_DELTA"

    ' fun_correct_status: the statement text, its command, reader and connection, and the last
    ' value stored per account, plant, node and parent (columns 0 to 4).
    Public SQL As String
    Public cmMisc As SqlCommand
    Public drMisc As SqlDataReader
    Public connMisc As SqlConnection
    Public sql_timestamp(999, 4) As String

    Private scan_progress As Integer

    ' The linked 005 generic.read_controller_xml names this form AlertState: one status slot per
    ' controller it adds (address, value, count, state).
    Public Shared ZWAVE_CONTROLLER_STATUS(999, 3) As Object

    ''' <summary>
    ''' For generic.read_controller_xml: ip receives the address in column 2 of the controller row
    ''' controller_id when the Hue bridge there answers; it is left as it is otherwise.
    ''' </summary>
    Public Sub update_bridge_ip_address(ByVal controller_id As Object, ByRef ip As Object)
        For r As Integer = 0 To frm_Data.o_controller_list.Rows.Count - 1
            If frm_Data.o_controller_list(0, r).Value & "" = controller_id & "" Then
                Dim address As String = frm_Data.o_controller_list(2, r).Value & ""
                If address <> "" AndAlso get_url_content("http://" & address & "/api/config", "GET", address, "") <> "" Then ip = address
                Exit Sub
            End If
        Next
    End Sub

    ' The backend that check_backend_status asks; the setting BACKEND_HOST (host[:port]) points it
    ' elsewhere (default and tests: this machine).
    Private Shared Function backend_host() As String
        Dim host As String = Environment.GetEnvironmentVariable("BACKEND_HOST")
        If String.IsNullOrEmpty(host) Then host = "127.0.0.1"
        Return host
    End Function

    ''' <summary>
    ''' Hidden-string lookup: a placeholder made of the key alone, never the hidden text.
    ''' </summary>
    Public Shared Function sr(ByVal n As Integer) As String
        Return "s" & n
    End Function

    ' fun_correct_status names the node and licence grids without an owner.
    Friend ReadOnly Property o_node_list As DataGridView
        Get
            Return frm_Data.o_node_list
        End Get
    End Property

    Friend ReadOnly Property o_finger As DataGridView
        Get
            Return frm_Data.o_finger
        End Get
    End Property

    ''' <summary>
    ''' One pass over the device scans, each with its own error handling.
    ''' </summary>
    Private Sub Scan_routine()
        schedule_loop()
        opc_scan_update_controller_trend_feedback_status()
        scan_states()
        scan_from_mnu_Click()
        update_scan_status()
        delete_completed_keyboarding()
        do_IF_scans()
        do_scans_output()
        get_mac_usage_data()
    End Sub

    ''' <summary>
    ''' After each pass: update and acknowledgement files, pending actions and the backend state.
    ''' The first-scan state ends with the first pass.
    ''' </summary>
    Private Sub Check_parameters()
        read_update_file()
        process_pending_action()
        reset_internet("")
        check_backend_status()
        o_first_scan.Checked = False
    End Sub

    ''' <summary>
    ''' Start of a day (the first scan): the stored last values are forgotten, so the first status
    ''' of each node is recorded again. fr receives the time of the reset.
    ''' </summary>
    Private Sub start_of_day_reset(ByRef fr As Object)
        Array.Clear(sql_timestamp, 0, sql_timestamp.Length)
        critical_error_count = 0
        fr = Now
        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "start_of_day_reset " & fr)
    End Sub

    Private Sub update_scan_progress()
        scan_progress += 1
        Me.Text = SCAN_GROUP & " " & scan_progress
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Commits the value just written into the node grid.
    ''' </summary>
    Private Sub activate_cell()
        Try
            frm_Data.o_node_list.EndEdit()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills an empty node grid from the scanned-data file that generic.save_scanned_data_xml
    ''' writes.
    ''' </summary>
    Private Sub initialize_grid()
        For Each row As DataGridViewRow In frm_Data.o_node_list.Rows
            If Not row.IsNewRow Then Exit Sub
        Next
        generic.read_scanned_data_xml()
    End Sub

    ''' <summary>
    ''' The status recorded for the node by save_cmd_status, if any; status is left as it is
    ''' otherwise.
    ''' </summary>
    Private Sub get_status_name_from_refid(ByVal refid As Object, ByRef status As Object)
        Try
            Dim file_name As String = cmd_status_file(refid, UPDATE_PATH, "")
            If File.Exists(file_name) Then
                status = File.ReadAllText(file_name).Substring(CStr(refid).Length + 1).Split("~"c)(0).Trim ' the refid may itself hold "~"
            End If
        Catch ex As Exception
            log(SCAN_GROUP, "get_status_name_from_refid() => " & refid)
        End Try
    End Sub

    Private Shared Function cmd_status_file(ByVal refid As String, ByVal path As String, ByVal file_name As String) As String
        If file_name = "" Then file_name = "cmd_" & CStr(refid).Replace("~", "_").Replace("\", "_").Replace("/", "_") & ".txt"
        Return path & file_name
    End Function

    ''' <summary>
    ''' Records a node's command status: refid~status~status text~value~time, in file_name (or
    ''' cmd_refid.txt) in path.
    ''' </summary>
    Private Sub save_cmd_status(ByVal refid As String, ByVal status As String, ByVal status_text As String, ByVal path As String, ByVal file_name As String, ByVal data_value As String)
        Try
            File.WriteAllText(cmd_status_file(refid, path, file_name), refid & "~" & status & "~" & status_text & "~" & data_value & "~" & Now)
        Catch ex As Exception
            log(SCAN_GROUP, "save_cmd_status() => " & refid)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the day's amount for a node to its counter row of today in ied_daily_counter.
    ''' </summary>
    Private Sub update_daily_counter(ByVal account_id As String, ByVal plant_id As String, ByVal node_id As String, ByVal amount As Object)
        Try
            Dim day As String = Now.ToString("yyyyMMdd")
            Dim cm As New SqlCommand("update ied_daily_counter set counter_value = counter_value + @amount where account_id=@account_id and plant_id=@plant_id and node_id=@node_id and counter_date=@counter_date", connMisc)
            cm.Parameters.AddWithValue("@amount", Val(amount))
            cm.Parameters.AddWithValue("@account_id", account_id)
            cm.Parameters.AddWithValue("@plant_id", plant_id)
            cm.Parameters.AddWithValue("@node_id", node_id)
            cm.Parameters.AddWithValue("@counter_date", day)
            If cm.ExecuteNonQuery() = 0 Then
                cm = New SqlCommand("insert into ied_daily_counter (account_id, plant_id, node_id, counter_date, counter_value) values (@account_id, @plant_id, @node_id, @counter_date, @amount)", connMisc)
                cm.Parameters.AddWithValue("@account_id", account_id)
                cm.Parameters.AddWithValue("@plant_id", plant_id)
                cm.Parameters.AddWithValue("@node_id", node_id)
                cm.Parameters.AddWithValue("@counter_date", day)
                cm.Parameters.AddWithValue("@amount", Val(amount))
                cm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            log(SCAN_GROUP, "update_daily_counter() => " & ex.Message)
        End Try
    End Sub

End Class
