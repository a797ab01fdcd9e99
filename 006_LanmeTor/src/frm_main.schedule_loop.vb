' Runs one scan pass over the controller and node grids, reading node values through a local web
' interface and writing them back into the node grid. Marker files under UPDATE_PATH gate the
' pass: setup_update.txt halts it, nodes.txt must exist, and a controller's data_inprogress file
' sends its nodes to an error path instead of a read. For each readable node, the operand in
' column 4 picks a request sequence and the reply becomes a display text. A change against column
' 16 is then marked before save_scanned_data_xml stores the row. The grids and form controls are
' the only shared state, and Application.DoEvents lets other handlers run mid-pass.
Imports System.ServiceProcess
Imports System.Timers
Imports System.Management
Imports System.Data.SqlClient
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Drawing.Color

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One scan pass. For every controller row that has a key, is not in a data task, has a type
    ''' and is not PAUSED, a SOLTAZO_SCAN controller has its monitored nodes read through the local
    ''' web interface. Each node that is read gets column 7 (the upper-cased raw reply), column 8
    ''' (the display text) and column 15 (the time of the attempt). It is then compared with column
    ''' 16 and passed to save_scanned_data_xml. Any exception that reaches the outer Catch ends the
    ''' rest of the pass after a log entry, so later controllers and nodes keep the values of the
    ''' previous pass.
    ''' </summary>
    Private Sub schedule_loop()

        Dim l_rel_level_points_controller(256) As String
        Dim l_rel_level_points_node(255, 2) As String
        Dim l_json(100) As String
        ' The arrays this routine fills are all replaced by String.Split results, so their length
        ' becomes the number of fields in the split text, not the declared bound. For example
        ' l_args_new, declared with eleven slots, holds five elements after a column 4 value of
        ' "ctl1~7~2~38~1" is split for a node.
        Dim l_args_new(10) As String

        Dim strCmd As String
        Dim sql_param As String
        ' Add_parameter is the reply map that every lookup loop below reads: entries separated by
        ' "~", each written as display text, "|", reply. It is cleared for each node before
        ' get_operand_and_commands is called, so a map from the previous node is not carried into
        ' the next one.
        Dim Add_parameter As String
        Dim val_operand_temp As String
        Dim val_scan_value As String
        Dim l_args_control_loop(5) As String
        Dim l_result(20, 4) As String
        Dim l_rel_level_map(256, 1) As String
        Dim l_rel_level_points(99) As String
        Dim l_result_control_report_array(2) As String
        Dim Nonusing_Var As String
        ' URL_Request is rebuilt before every request. Each URL has the same fixed prefix, then
        ' the controller's column 2 as a path segment, then a p3=nodeget_ part whose underscores
        ' separate the values that pick what is read.
        Dim URL_Request As String
        ' Holds the last reply received. Every request in a case overwrites it, so in cases that
        ' send several requests only the final reply reaches column 7 and the lookup.
        Dim l_result_node As String
        ' Holds the text written to column 8. Every case resets or assigns it before use, so a
        ' display text from the previous node is never shown for this one.
        Dim l_result_control_report As String
        ' Set from field 3 of column 4 both on the send branch and on the read path. On the read
        ' path this is the value that chooses the Case, matched as exact text.
        Dim l_val_operand As String
        ' Declared at method level, so it keeps its value from one node to the next within the
        ' pass. For that reason the send branch and the empty-column-39 branch both assign it
        ' before the cancel test reads it.
        Dim l_relation_outbound As String
        Dim l_relation_parameter As String
        ' Field 0 of the node's column 4. It is compared with the controller row's key before any
        ' request is sent for the node.
        Dim l_interface_address As String
        Dim l_temperature As String
        Dim l_unit_setting As String
        Dim l_unit As String
        ' These three hold index replies that are inserted into the next request path exactly as
        ' received, with no check of their form.
        Dim l_level_index As String
        Dim l_mode_index As String
        Dim l_state_index As String
        Dim Row_node As Integer

        ' LOG_LEVEL is upper-cased before the test, so "debug", "Debug" and "DEBUG" all turn on
        ' the trace lines. Every trace line in this routine repeats this test, except the watchdog
        ' line.
        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "schedule_loop")

        ' Dir returns an empty string when no file matches, so the pass runs only while
        ' setup_update.txt is absent from UPDATE_PATH. The same test is repeated for each
        ' controller and again for each node. Creating the file mid-pass therefore stops further
        ' reads at the next check, without cutting short a request already under way.
        If Dir(UPDATE_PATH & "setup_update.txt") = "" Then
            Try

                ' The hidden record list is emptied at the start of every pass that gets past the
                ' update-file check, even if no controller is then scanned.
                o_hidden_zscan_records.Items.Clear()

                ' Controllers are handled in grid order. Rows.Count is read once when the For
                ' starts, so rows added during the pass are not visited until the next call.
                For Row_controller = 0 To frm_Data.o_controller_list.Rows.Count - 1

                    ' DoEvents lets the form process queued window messages between controllers,
                    ' so the window keeps responding during a long pass. Any handler that runs
                    ' here sees the grids in the middle of an update.
                    Application.DoEvents()
                    If Dir(UPDATE_PATH & "setup_update.txt") = "" Then

                        ' Column 0 of a controller row is its key. It names the data_inprogress
                        ' file and is matched against field 0 of each node's column 4. A row with
                        ' an empty key is skipped entirely, including the data-task branch further
                        ' down.
                        If frm_Data.o_controller_list(0, Row_controller).Value <> "" Then
                            Application.DoEvents()

                            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node: " & Row_controller)

                            '**************************************************************************************************************************
                            'Check if the Controller is in a data task
                            '**************************************************************************************************************************
                            If Dir(UPDATE_PATH & "data\" & frm_Data.o_controller_list(0, Row_controller).Value & "_data_inprogress.txt") = "" Then

                                ' Column 1 holds the controller type. An empty type skips the
                                ' controller and leaves its nodes as they were.
                                If frm_Data.o_controller_list(1, Row_controller).Value <> "" Then

                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node expired: " & Row_controller)

                                    ' Only the exact upper-case text PAUSED skips the controller;
                                    ' "Paused" does not match, so that controller is scanned. A
                                    ' paused controller with no data task leaves its nodes
                                    ' untouched for this pass.
                                    If frm_Data.o_controller_list(7, Row_controller).Value <> "PAUSED" Then

                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node to be processed: " & Row_controller)

                                        ' The type is upper-cased before matching. Any type other
                                        ' than SOLTAZO_SCAN does nothing in this pass.
                                        Select Case frm_Data.o_controller_list(1, Row_controller).Value.ToString.ToUpper

                                            ' This matches only if SOLTAZO_SCAN is itself
                                            ' upper-case, because the type was upper-cased before
                                            ' the comparison.
                                            Case SOLTAZO_SCAN

                                                ' Column 2 of the controller row becomes the first
                                                ' path segment of every request URL for its nodes.
                                                ' Column 0, by contrast, is the key used for file
                                                ' names and node matching.
                                                Dim l_controller As String = frm_Data.o_controller_list(2, Row_controller).Value
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Scanning: " & l_controller)

                                                ' nodes.txt under UPDATE_PATH must exist for any
                                                ' node to be read. Without it, this controller's
                                                ' nodes are neither read nor marked.
                                                If Dir(UPDATE_PATH & "nodes.txt") <> "" Then

                                                    ' The outer loop picks monitored rows (column 51
                                                    ' "T"), and the inner loop then handles every row
                                                    ' that shares their column 12 value, the outer row
                                                    ' itself included. If three monitored rows share
                                                    ' column 12, each of the three is read three times
                                                    ' in one pass, once per outer row.
                                                    For I1 = 0 To frm_Data.o_node_list.Rows.Count - 1

                                                        ' Called once for each node-grid row, before the
                                                        ' column 51 test, so progress advances for
                                                        ' unmonitored rows too.
                                                        update_scan_progress()

                                                        ' Column 51 must be exactly "T", upper-case.
                                                        ' Anything else sends the row to the Else at the end
                                                        ' of this loop, which sets columns 7 and 8 to
                                                        ' RELATION_CANCEL.
                                                        If frm_Data.o_node_list(51, I1).Value = "T" Then

                                                            ' Row_node restarts at zero for every monitored
                                                            ' outer row, and its bound is fixed when this For
                                                            ' starts.
                                                            For Row_node = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                Application.DoEvents()

                                                                ' Rows are grouped by column 12. Only rows whose
                                                                ' column 12 equals the outer row's are handled; all
                                                                ' others are passed over with no change.
                                                                If frm_Data.o_node_list(12, I1).Value = frm_Data.o_node_list(12, Row_node).Value Then

                                                                    ' nodes.txt is checked again for each row. If the
                                                                    ' file is removed mid-pass, the remaining reads stop
                                                                    ' without marking those rows.
                                                                    If Dir(UPDATE_PATH & "nodes.txt") <> "" Then

                                                                        ' Outside a debugger, the scan goes on only while
                                                                        ' get_service_status reports STATE_RUNNING for the
                                                                        ' watchdog service. Any other answer runs End, which
                                                                        ' stops the whole process at once: the rest of the
                                                                        ' pass is not done, and nodes not yet reached keep
                                                                        ' their old values. The check runs for every node,
                                                                        ' so a service that stops mid-pass ends the process
                                                                        ' at the next node.
                                                                        If Not Debugger.IsAttached Then
                                                                            Dim controller_direct_status As String
                                                                            If Debugger.IsAttached Then
                                                                                controller_direct_status = "Running"
                                                                            Else
                                                                                controller_direct_status = get_service_status(SOLTAZO_watchdog_service_name)
                                                                            End If
                                                                            ' This trace follows o_setup_log_level.Text rather
                                                                            ' than LOG_LEVEL like the other trace lines, so the
                                                                            ' two settings can disagree about whether it
                                                                            ' appears.
                                                                            If o_setup_log_level.Text.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Watchdog service is " & controller_direct_status)

                                                                            If controller_direct_status <> STATE_RUNNING Then
                                                                                End
                                                                            End If
                                                                        End If

                                                                        ' The data-task file is checked again for each node,
                                                                        ' because a task may start during the pass. If the
                                                                        ' file appears, the Else at the bottom of this block
                                                                        ' marks the row as a scan error and saves it instead
                                                                        ' of reading it.
                                                                        If Dir(UPDATE_PATH & "data\" & frm_Data.o_controller_list(0, Row_controller).Value & "_data_inprogress.txt") = "" Then

                                                                            ' If setup_update.txt appears mid-pass, the row is
                                                                            ' skipped with no change and no save.
                                                                            If Dir(UPDATE_PATH & "setup_update.txt") = "" Then

                                                                                ' A row with an empty column 0 is skipped with no
                                                                                ' change.
                                                                                If frm_Data.o_node_list(0, Row_node).Value <> "" Then
                                                                                    ' Column 51 is tested again for Row_node itself,
                                                                                    ' because the inner loop also reaches rows that
                                                                                    ' share column 12 but are not monitored. Such a row
                                                                                    ' gets RELATION_CANCEL in columns 7 and 8 from the
                                                                                    ' Else below.
                                                                                    If frm_Data.o_node_list(51, Row_node).Value = "T" Then
                                                                                        ' Only rows whose column 27 equals
                                                                                        ' SOLTAZO_DIS_ENABLED are read. Others are left
                                                                                        ' untouched, with no status change and no save.
                                                                                        If frm_Data.o_node_list(27, Row_node).Value = SOLTAZO_DIS_ENABLED Then

                                                                                            ' Column 50 is compared upper-cased, so both "t" and
                                                                                            ' "T" send the row to the Else below. That branch
                                                                                            ' writes RELATION_CANCEL to columns 7 and 8 without
                                                                                            ' a timestamp or a save.
                                                                                            If frm_Data.o_node_list(50, Row_node).Value.ToString.ToUpper <> "T" Then

                                                                                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node in data collection: " & frm_Data.o_node_list(0, Row_node).Value)
                                                                                                ' Column 4 is a "~"-separated address. Field 0 is
                                                                                                ' the controller key, fields 1 and 2 go into each
                                                                                                ' request path, field 3 is the operand code that
                                                                                                ' picks the case below, and field 4 is used by some
                                                                                                ' cases. For example, "ctl1~7~2~38~1" targets
                                                                                                ' controller ctl1 with operand 38.
                                                                                                l_args_new = frm_Data.o_node_list(4, Row_node).Value.ToString.Split("~")
                                                                                                l_relation_parameter = frm_Data.o_node_list(39, Row_node).Value
                                                                                                l_interface_address = l_args_new(0)

                                                                                                ' When column 39 has text, the row first goes to
                                                                                                ' razberry_sendit. On this branch column 4 must have
                                                                                                ' at least four fields; with fewer, the indexing
                                                                                                ' raises an exception that only the outer Catch
                                                                                                ' handles, which ends the rest of the pass.
                                                                                                If l_relation_parameter <> "" Then

                                                                                                    Dim l_interface_address1 As String = l_args_new(0)
                                                                                                    Dim l_step As String = l_args_new(1)
                                                                                                    Dim l_cmd As String = l_args_new(2)
                                                                                                    l_val_operand = l_args_new(3)
                                                                                                    l_relation_outbound = l_relation_parameter

                                                                                                    ' l_cmd1_outbound carries the whole unsplit column 4
                                                                                                    ' text, passed alongside the separate fields taken
                                                                                                    ' from it.
                                                                                                    Dim l_cmd1_outbound As String = frm_Data.o_node_list(4, Row_node).Value

                                                                                                    If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Manual call")

                                                                                                    razberry_sendit(l_interface_address1, l_step, l_cmd, l_val_operand, l_relation_outbound, l_cmd1_outbound)

                                                                                                Else
                                                                                                    ' With no column 39 value the outbound text is
                                                                                                    ' cleared. This stops a value left over from an
                                                                                                    ' earlier node in the same pass from deciding the
                                                                                                    ' cancel test.
                                                                                                    l_relation_outbound = ""

                                                                                                End If

                                                                                                ' The read path goes on only when
                                                                                                ' l_relation_outbound, upper-cased, differs from
                                                                                                ' RELATION_CANCEL. Otherwise the row is left as it
                                                                                                ' was, with no status change and no save.
                                                                                                If l_relation_outbound.ToUpper <> RELATION_CANCEL Then
                                                                                                    ' Field 0 is first compared trimmed and
                                                                                                    ' case-insensitively, then again exactly, and both
                                                                                                    ' tests must pass. A key of "Ctl1" with field 0 "
                                                                                                    ' ctl1" passes this test but fails the exact one, so
                                                                                                    ' the row is skipped unchanged.
                                                                                                    If frm_Data.o_controller_list(0, Row_controller).Value.ToString.ToLower.Trim = l_interface_address.ToLower.Trim Then
                                                                                                        ' Column 4 is split a second time into
                                                                                                        ' l_args_control_loop. Every request URL below takes
                                                                                                        ' fields 1, 2 and 4 from this array.
                                                                                                        l_args_control_loop = frm_Data.o_node_list(4, Row_node).Value.ToString.Split("~")

                                                                                                        If l_args_control_loop(0) = frm_Data.o_controller_list(0, Row_controller).Value Then
                                                                                                            ' These three are reset for each node so that a map,
                                                                                                            ' report or reply from the previous node cannot leak
                                                                                                            ' into this one.
                                                                                                            Add_parameter = ""
                                                                                                            l_result_control_report = ""
                                                                                                            l_result_node = ""
                                                                                                            ' The operand is field 3 and selects the request
                                                                                                            ' sequence. It is matched as exact text, so " 38" or
                                                                                                            ' "038" matches no case.
                                                                                                            l_val_operand = l_args_control_loop(3)

                                                                                                            ' Columns 47, 48 and 3 are passed to
                                                                                                            ' get_operand_and_commands together with four
                                                                                                            ' locals. The map lookups below read Add_parameter
                                                                                                            ' after this call.
                                                                                                            Dim node_OP As String = frm_Data.o_node_list(47, Row_node).Value
                                                                                                            Dim node_CMD As String = frm_Data.o_node_list(48, Row_node).Value
                                                                                                            Dim controller_CMD As String = frm_Data.o_node_list(3, Row_node).Value
                                                                                                            get_operand_and_commands(node_OP, node_CMD, controller_CMD,
                                                                                                                                    val_operand_temp, strCmd, Add_parameter, sql_param)

                                                                                                            ' The first request goes to the local web interface
                                                                                                            ' with the controller's column 2 in the path and the
                                                                                                            ' node's column 12 after nodeget_. With controller
                                                                                                            ' "zw1" and column 12 "15", the path ends in "zw1/"
                                                                                                            ' and then the user_data part with "p3=nodeget_15_".
                                                                                                            URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & frm_Data.o_node_list(12, Row_node).Value & "_"
                                                                                                            Nonusing_Var = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "URL_Request: " & frm_Data.o_node_list(4, Row_node).Value)

                                                                                                            ' Each Case sends a fixed request sequence inside
                                                                                                            ' its own Try. An exception there, such as a missing
                                                                                                            ' field 4, writes SCAN_ERROR, SCAN_ERROR_TEXT and
                                                                                                            ' the time to columns 7, 8 and 15, and the loop
                                                                                                            ' moves on. An operand that matches no Case sends
                                                                                                            ' nothing more and leaves those columns as they
                                                                                                            ' were, but the change test and save after the
                                                                                                            ' Select still run.
                                                                                                            Select Case l_val_operand
                                                                                                                Case "79", "5"
                                                                                                                    Try
                                                                                                                        ' Operands 79 and 5 send nodeget_ with fields 1 and
                                                                                                                        ' 2, then "1" and the operand followed by "#", and
                                                                                                                        ' then the same path ending in "x#". The second
                                                                                                                        ' reply replaces the first, so with fields 7 and 2
                                                                                                                        ' and operand 5 the reply kept comes from
                                                                                                                        ' nodeget_7_2_1_5x#.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node: " & l_result_node)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node response: " & l_result_node)

                                                                                                                        ' This map lookup is shared by most cases. The first
                                                                                                                        ' entry whose reply part equals the reply, ignoring
                                                                                                                        ' case, gives the display text. An entry without "|"
                                                                                                                        ' is skipped, so later entries are still tried.
                                                                                                                        ' With "Open|1~bad~Closed|0", a reply of "0" gives
                                                                                                                        ' "Closed". An empty map gives one empty entry and
                                                                                                                        ' finds nothing.
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")

                                                                                                                        Try
                                                                                                                            l_result_control_report = ""
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                ' Exit For stops at the first match, so when the map
                                                                                                                                ' holds the same reply twice the earlier entry wins.
                                                                                                                                ' With "On|1~Active|1", a reply of "1" is shown as
                                                                                                                                ' "On". Parts after a second "|" in an entry are
                                                                                                                                ' ignored.
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)

                                                                                                                        ' When no entry matched, the display falls back to
                                                                                                                        ' the raw reply with val_scan_value appended, so an
                                                                                                                        ' unmapped reply still shows up in column 8.
                                                                                                                        If l_result_control_report = "" Then
                                                                                                                            l_result_control_report = l_result_node & val_scan_value
                                                                                                                        End If
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        ' Column 7 gets the raw reply upper-cased while
                                                                                                                        ' column 8 gets the mapped or fallback text, so a
                                                                                                                        ' reply of "on" stores "ON" in column 7. The change
                                                                                                                        ' test later compares column 7, so a reply that
                                                                                                                        ' changes only in letter case does not count as a
                                                                                                                        ' change.
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        ' Column 15 stores Now, the local time of this
                                                                                                                        ' attempt, whether or not the value changed.
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        ' Any failure in this case's requests or lookup
                                                                                                                        ' marks the row as a scan error for this pass.
                                                                                                                        ' Columns 7, 8 and 15 are overwritten even if some
                                                                                                                        ' of them were already set before the failure.
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "2"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 2 sends the operand request and then a
                                                                                                                        ' fixed request ending in "_1_3x#". Only the second
                                                                                                                        ' reply is mapped and stored; with fields 7 and 2 it
                                                                                                                        ' comes from nodeget_7_2_1_3x#.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_3x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node: " & l_result_node)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node response: " & l_result_node)

                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        ' The report is cleared outside the Try here. If the
                                                                                                                        ' lookup throws, the empty report leads to the
                                                                                                                        ' raw-reply fallback just as a miss would.
                                                                                                                        l_result_control_report = ""
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "38"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 38 reads three values, each with field 4
                                                                                                                        ' in the path: "18x" gives the unit setting, "19x"
                                                                                                                        ' the value and "20x" the unit. With fields 7, 2 and
                                                                                                                        ' 1 these requests end in nodeget_7_2_1_1_18x#,
                                                                                                                        ' _19x# and _20x#. Column 4 needs five fields here;
                                                                                                                        ' with fewer, the indexing raises and the Catch
                                                                                                                        ' below marks the row as a scan error.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_args_control_loop(4) & "_18x#"
                                                                                                                        l_unit_setting = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_args_control_loop(4) & "_19x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node: " & l_result_node)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node response: " & l_result_node)

                                                                                                                        ' The raw value is the starting display text. This
                                                                                                                        ' case does no map lookup, so Add_parameter has no
                                                                                                                        ' effect on it.
                                                                                                                        l_result_control_report = l_result_node
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_args_control_loop(4) & "_20x#"
                                                                                                                        ' The unit is read after the value. It decides both
                                                                                                                        ' whether a conversion happens and how the unit is
                                                                                                                        ' joined to the number.
                                                                                                                        l_unit = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        Try
                                                                                                                            ' The setting is compared without regard to case.
                                                                                                                            ' With "fahrenheit" and a unit of exactly "°C", the
                                                                                                                            ' value goes to Fahrenheit: 21.5 with "°C" gives
                                                                                                                            ' "70.7°F". A unit of exactly "°F" is converted to
                                                                                                                            ' Celsius: 68 with "°F" gives "20°C". Other units are
                                                                                                                            ' handled as below. The result is not rounded.
                                                                                                                            If l_unit_setting.ToLower = "fahrenheit" AndAlso (l_unit = "°C" OrElse l_unit = "°F") Then
                                                                                                                                If l_unit = "°C" Then
                                                                                                                                    l_temperature = CStr(CDbl(l_result_control_report) * 1.8 + 32)
                                                                                                                                    l_result_control_report = l_temperature & l_unit.Replace("C", "F")
                                                                                                                                Else
                                                                                                                                    l_temperature = CStr((CDbl(l_result_control_report) - 32) / 1.8)
                                                                                                                                    l_result_control_report = l_temperature & l_unit.Replace("F", "C")
                                                                                                                                End If
                                                                                                                            ElseIf l_unit = "%" Then
                                                                                                                                ' A "%" unit is appended with no space, so a reply
                                                                                                                                ' of "45" becomes "45%".
                                                                                                                                l_result_control_report &= l_unit
                                                                                                                            Else
                                                                                                                                ' Any other unit, including "°C" when the setting is
                                                                                                                                ' not fahrenheit, is appended after a space, as in
                                                                                                                                ' "21.5 °C". CDbl is not called on this path, so it
                                                                                                                                ' does not raise for a non-numeric reply.
                                                                                                                                l_result_control_report = l_result_control_report & " " & l_unit
                                                                                                                            End If
                                                                                                                        Catch ex As Exception
                                                                                                                            ' A value that CDbl cannot read, such as "abc" with
                                                                                                                            ' unit "°C" and setting fahrenheit, raises here and
                                                                                                                            ' empties the report. The empty report is then
                                                                                                                            ' handled by the Select further down.
                                                                                                                            l_result_control_report = ""
                                                                                                                        End Try

                                                                                                                        ' Every occurrence of "NaN" in the display text is
                                                                                                                        ' replaced by SCAN_ERROR. A text of "NaN °C"
                                                                                                                        ' therefore becomes SCAN_ERROR followed by " °C",
                                                                                                                        ' keeping its unit.
                                                                                                                        l_result_control_report = l_result_control_report.Replace("NaN", SCAN_ERROR)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)

                                                                                                                        If l_result_control_report = "" Then
                                                                                                                            ' This Select runs only when the report is empty,
                                                                                                                            ' which happens when the conversion raised. The raw
                                                                                                                            ' reply then decides the display: SCAN_ERROR gives
                                                                                                                            ' SCAN_ERROR_TEXT, RELATION_CANCEL is kept as it is,
                                                                                                                            ' and anything else is shown raw.
                                                                                                                            Select Case l_result_node
                                                                                                                                Case SCAN_ERROR
                                                                                                                                    l_result_control_report = SCAN_ERROR_TEXT
                                                                                                                                Case RELATION_CANCEL
                                                                                                                                    l_result_control_report = RELATION_CANCEL
                                                                                                                                Case Else
                                                                                                                                    l_result_control_report = l_result_node & val_scan_value
                                                                                                                            End Select
                                                                                                                        End If
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "49"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 49 first asks "11x" for an index and then
                                                                                                                        ' builds the value request from that reply. If "11x"
                                                                                                                        ' returns "4", the value request with fields 7 and 2
                                                                                                                        ' ends in nodeget_7_2_2_4_3x#. The final reply is
                                                                                                                        ' mapped through Add_parameter.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_11x#"
                                                                                                                        l_level_index = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_2_" & l_level_index & "_3x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        ' The report is cleared before the lookup so that,
                                                                                                                        ' if the map does not contain the reply, the raw
                                                                                                                        ' reply is shown.
                                                                                                                        l_result_control_report = ""
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "48"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 48 follows the same chain as operand 49,
                                                                                                                        ' but takes its index from a "12x" request. The
                                                                                                                        ' index reply goes into the path after "_2_" and
                                                                                                                        ' before "_3x#".
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_12x#"
                                                                                                                        l_mode_index = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_2_" & l_mode_index & "_3x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        l_result_control_report = ""
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "39"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 39 reads its value with a "_2_" segment,
                                                                                                                        ' field 4 and "19x", so with fields 7, 2 and 1 the
                                                                                                                        ' path ends in nodeget_7_2_2_1_19x#. Column 4 needs
                                                                                                                        ' five fields, as with operand 38.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_2_" & l_args_control_loop(4) & "_19x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        l_result_control_report = ""
                                                                                                                        ' Unlike operand 38, the reply goes through the map
                                                                                                                        ' first, and it is the mapped text, not the raw
                                                                                                                        ' reply, that is converted below. A reply missing
                                                                                                                        ' from the map leaves an empty text that CDbl cannot
                                                                                                                        ' read, so the row ends up showing SCAN_ERROR_TEXT.
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_2_" & l_args_control_loop(4) & "_20x#"
                                                                                                                        l_unit = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        Try
                                                                                                                            If l_result_control_report <> SCAN_ERROR Then
                                                                                                                                ' No unit setting is read here. "°C" is converted to
                                                                                                                                ' Fahrenheit, every other unit is treated as
                                                                                                                                ' Fahrenheit and converted to Celsius, and the unit
                                                                                                                                ' is then shown as a bare "°". Mapped "20" with "°C"
                                                                                                                                ' gives "68°", and "68" with "°F" gives "20°".
                                                                                                                                If l_unit = "°C" Then
                                                                                                                                    l_temperature = CStr(CDbl(l_result_control_report) * 1.8 + 32)
                                                                                                                                Else
                                                                                                                                    l_temperature = CStr((CDbl(l_result_control_report) - 32) / 1.8)
                                                                                                                                End If
                                                                                                                                l_unit = "°"
                                                                                                                            End If
                                                                                                                        Catch ex As Exception
                                                                                                                            ' A failed conversion sets l_temperature to
                                                                                                                            ' SCAN_ERROR. The test that follows turns this into
                                                                                                                            ' a report of SCAN_ERROR, which is replaced by
                                                                                                                            ' SCAN_ERROR_TEXT after the NaN step.
                                                                                                                            l_temperature = SCAN_ERROR
                                                                                                                            l_unit = "°"
                                                                                                                        End Try

                                                                                                                        If l_temperature = SCAN_ERROR Then
                                                                                                                            l_result_control_report = SCAN_ERROR
                                                                                                                        Else
                                                                                                                            l_result_control_report = l_temperature & l_unit
                                                                                                                        End If

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        l_result_control_report = l_result_control_report.Replace("NaN", SCAN_ERROR)
                                                                                                                        ' Only a report that is exactly SCAN_ERROR becomes
                                                                                                                        ' SCAN_ERROR_TEXT. A report made of SCAN_ERROR
                                                                                                                        ' followed by "°" keeps its unit mark.
                                                                                                                        If l_result_control_report = SCAN_ERROR Then l_result_control_report = SCAN_ERROR_TEXT
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "44"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 44 reads a state index from "51x" and then
                                                                                                                        ' the value from a path with "_1_", the index and
                                                                                                                        ' "_3x#". Cases 48 and 49 use "_2_" at that position
                                                                                                                        ' instead.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_51x#"
                                                                                                                        l_state_index = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_state_index & "_3x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        ' The reply is shown as it is, with no map lookup.
                                                                                                                        ' Only "NaN" is replaced, and the Select below runs
                                                                                                                        ' only when the reply itself is empty.
                                                                                                                        l_result_control_report = l_result_node
                                                                                                                        l_result_control_report = l_result_control_report.Replace("NaN", SCAN_ERROR)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)

                                                                                                                        If l_result_control_report = "" Then
                                                                                                                            Select Case l_result_node
                                                                                                                                Case SCAN_ERROR
                                                                                                                                    l_result_control_report = SCAN_ERROR_TEXT
                                                                                                                                Case RELATION_CANCEL
                                                                                                                                    l_result_control_report = RELATION_CANCEL
                                                                                                                                Case Else
                                                                                                                                    l_result_control_report = l_result_node & val_scan_value
                                                                                                                            End Select
                                                                                                                        End If
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "25"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 25 keeps the reply to the fixed "_1_26x#"
                                                                                                                        ' request and maps it through Add_parameter, with
                                                                                                                        ' the raw reply as the fallback.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_26x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")

                                                                                                                        l_result_control_report = ""
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "19"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 19 reads from a path with "_3_", field 4
                                                                                                                        ' and "_1x#", so with fields 7, 2 and 1 it ends in
                                                                                                                        ' nodeget_7_2_3_1_1x#. Column 4 needs five fields
                                                                                                                        ' here.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_3_" & l_args_control_loop(4) & "_1x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node: " & l_result_node)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node response: " & l_result_node)

                                                                                                                        l_result_control_report = ""
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "10"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_14x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node_44: " & l_result_node)

                                                                                                                        ' Operand 10 sends the operand request and the "14x"
                                                                                                                        ' request, then sends the same pair again. The reply
                                                                                                                        ' kept is the one from the last "14x" request, and
                                                                                                                        ' only that reply is mapped and stored.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_14x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node_44: " & l_result_node)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node response: " & l_result_node)

                                                                                                                        l_result_control_report = ""
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                                Case "51"
                                                                                                                    Try
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_" & l_val_operand & "#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        ' Operand 51 keeps the reply to the fixed "_1_62x#"
                                                                                                                        ' request and maps it through Add_parameter in the
                                                                                                                        ' same way as operand 25.
                                                                                                                        URL_Request = "http://127.0.0.1:8083/" & l_controller & "/user_data=1_urlrequest+cm=NOT_USED+p1=NOT_USED+p2=NOT_USED/p3=nodeget_" & l_args_control_loop(1) & "_" & l_args_control_loop(2) & "_1_62x#"
                                                                                                                        l_result_node = get_url_content(URL_Request, SOLTAZO_DIS_ENABLED, l_controller, "T")
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "l_result_node: " & l_result_node)
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node response: " & l_result_node)

                                                                                                                        l_result_control_report = ""
                                                                                                                        l_rel_level_points = Add_parameter.Split("~")
                                                                                                                        Try
                                                                                                                            For l_rel_level = 0 To l_rel_level_points.Length - 1
                                                                                                                                l_result_control_report_array = l_rel_level_points(l_rel_level).Split("|")
                                                                                                                                If l_result_control_report_array.Length > 1 AndAlso l_result_control_report_array(1).ToUpper = l_result_node.ToUpper Then l_result_control_report = l_result_control_report_array(0) : Exit For
                                                                                                                            Next
                                                                                                                        Catch ex As Exception

                                                                                                                        End Try

                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control display: " & l_result_control_report)
                                                                                                                        If l_result_control_report = "" Then l_result_control_report = l_result_node & val_scan_value
                                                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Report control value: " & l_result_control_report)

                                                                                                                        '**************************************************************************************************************************
                                                                                                                        'Save control Report Value
                                                                                                                        '**************************************************************************************************************************
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = l_result_node.ToUpper
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = l_result_control_report
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now

                                                                                                                    Catch ex As Exception
                                                                                                                        frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                                                                        frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                                                                        frm_Data.o_node_list(15, Row_node).Value = Now
                                                                                                                    End Try

                                                                                                            End Select

                                                                                                            ' When o_first_scan is checked, column 16 is first
                                                                                                            ' set to the new column 7 value. The test below then
                                                                                                            ' finds no difference, so nothing is marked pending
                                                                                                            ' for this node.
                                                                                                            If o_first_scan.Checked Then
                                                                                                                frm_Data.o_node_list(16, Row_node).Value = frm_Data.o_node_list(7, Row_node).Value
                                                                                                            End If
                                                                                                            Try
                                                                                                                ' If column 7 differs from column 16, columns 36 and
                                                                                                                ' 38 get DB_CHANGE_PENDING_SCANNED and
                                                                                                                ' DB_CHANGE_NO_COMMAND. This routine writes column
                                                                                                                ' 16 only on a first scan or in the data-task
                                                                                                                ' branch, so unless other code updates it, a value
                                                                                                                ' that stays different is marked again on each pass.
                                                                                                                ' An exception from the comparison is ignored.
                                                                                                                If frm_Data.o_node_list(7, Row_node).Value <> frm_Data.o_node_list(16, Row_node).Value Then
                                                                                                                    frm_Data.o_node_list(36, Row_node).Value = DB_CHANGE_PENDING_SCANNED
                                                                                                                    frm_Data.o_node_list(38, Row_node).Value = DB_CHANGE_NO_COMMAND
                                                                                                                End If
                                                                                                            Catch ex As Exception

                                                                                                            End Try
                                                                                                            ' activate_cell runs after the grid writes and
                                                                                                            ' before the save, for every node that reached the
                                                                                                            ' read path, whether its value changed or not.
                                                                                                            activate_cell()
                                                                                                            ' The unsplit column 4 text is passed to
                                                                                                            ' save_scanned_data_xml. The save happens for every
                                                                                                            ' node on the read path, even when the value did not
                                                                                                            ' change or the operand matched no case.
                                                                                                            save_scanned_data_xml(frm_Data.o_node_list(4, Row_node).Value)

                                                                                                        End If

                                                                                                    End If

                                                                                                End If

                                                                                            Else
                                                                                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node in wrong o_is_being_processed")
                                                                                                ' A row with "T" in column 50, in either case, is
                                                                                                ' not read. Columns 7 and 8 get RELATION_CANCEL,
                                                                                                ' while column 15 keeps its old time and nothing is
                                                                                                ' saved or marked pending.
                                                                                                frm_Data.o_node_list(7, Row_node).Value = RELATION_CANCEL
                                                                                                frm_Data.o_node_list(8, Row_node).Value = RELATION_CANCEL

                                                                                            End If

                                                                                        End If

                                                                                    Else
                                                                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "Node is not to be monitored")
                                                                                        ' A row that shares column 12 with a monitored row
                                                                                        ' but is not monitored itself is given
                                                                                        ' RELATION_CANCEL in columns 7 and 8, with no time,
                                                                                        ' no pending mark and no save.
                                                                                        frm_Data.o_node_list(7, Row_node).Value = RELATION_CANCEL
                                                                                        frm_Data.o_node_list(8, Row_node).Value = RELATION_CANCEL
                                                                                    End If
                                                                                End If

                                                                            End If

                                                                        Else
                                                                            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "No immediate instruction")
                                                                            ' This branch is reached when the controller's
                                                                            ' data_inprogress file appears after the pass has
                                                                            ' started. The row is marked as a scan error and as
                                                                            ' pending, and then saved. Unlike the
                                                                            ' controller-level data-task branch, it writes
                                                                            ' neither column 15 nor column 16 and makes no
                                                                            ' comparison with column 16 first.
                                                                            frm_Data.o_node_list(7, Row_node).Value = SCAN_ERROR
                                                                            frm_Data.o_node_list(8, Row_node).Value = SCAN_ERROR_TEXT
                                                                            frm_Data.o_node_list(36, Row_node).Value = DB_CHANGE_PENDING_SCANNED
                                                                            frm_Data.o_node_list(38, Row_node).Value = DB_CHANGE_NO_COMMAND
                                                                            save_scanned_data_xml(frm_Data.o_node_list(4, Row_node).Value)

                                                                        End If

                                                                    End If

                                                                End If

                                                            Next

                                                            ' wait(4) runs once after each monitored outer row's
                                                            ' inner loop. A controller with n monitored rows
                                                            ' therefore calls it n times in one pass.
                                                            wait(4)

                                                        Else
                                                            ' An outer row whose column 51 is not "T" gets
                                                            ' RELATION_CANCEL in columns 7 and 8, with no time
                                                            ' and no save. This happens again for each
                                                            ' SOLTAZO_SCAN controller in the pass.
                                                            frm_Data.o_node_list(7, I1).Value = RELATION_CANCEL
                                                            frm_Data.o_node_list(8, I1).Value = RELATION_CANCEL
                                                        End If

                                                    Next

                                                End If

                                        End Select

                                    End If

                                End If

                            Else

                                ' The controller is in a data task, so no node is read. This
                                ' branch runs before the type and PAUSED checks, so it applies to
                                ' every controller row that has a key. A node is matched when field
                                ' 0 of its column 4 equals the key, case-sensitively.
                                For Row_node_check = 0 To frm_Data.o_node_list.Rows.Count - 1
                                    ' Rows with an empty column 0 are skipped here, just as on the
                                    ' read path.
                                    If frm_Data.o_node_list(0, Row_node_check).Value <> "" Then
                                        Application.DoEvents()

                                        If frm_Data.o_node_list(4, Row_node_check).Value.ToString.Split("~")(0) = frm_Data.o_controller_list(0, Row_controller).Value Then
                                            ' Only a row whose column 7 differs from column 16 is
                                            ' changed. With column 7 "ON" and column 16 "OFF",
                                            ' both become SCAN_ERROR and the row is saved. With
                                            ' "ON" in both columns, the row is left showing "ON".
                                            If frm_Data.o_node_list(7, Row_node_check).Value <> frm_Data.o_node_list(16, Row_node_check).Value Then
                                                frm_Data.o_node_list(7, Row_node_check).Value = SCAN_ERROR
                                                frm_Data.o_node_list(8, Row_node_check).Value = SCAN_ERROR_TEXT
                                                frm_Data.o_node_list(15, Row_node_check).Value = Now
                                                ' Column 16 is set to SCAN_ERROR as well, so on the
                                                ' next pass columns 7 and 16 are equal. The row is
                                                ' then not marked or saved again while the task
                                                ' lasts.
                                                frm_Data.o_node_list(16, Row_node_check).Value = SCAN_ERROR
                                                frm_Data.o_node_list(36, Row_node_check).Value = DB_CHANGE_PENDING_SCANNED
                                                frm_Data.o_node_list(38, Row_node_check).Value = DB_CHANGE_NO_COMMAND
                                                ' The save uses the unsplit column 4 text, as on the
                                                ' read path, and follows the pending mark so that
                                                ' the stored row carries it.
                                                save_scanned_data_xml(frm_Data.o_node_list(4, Row_node_check).Value)
                                            End If
                                        End If

                                    End If
                                Next

                            End If
                        End If

                    End If
                Next


            Catch ex As Exception
                ' The log entry carries only the exception message. The routine then finishes
                ' normally, so the caller sees no exception and the next call starts again from
                ' the first controller row.
                log(SCAN_GROUP, "schedule_loop: " & ex.Message)

            End Try

        End If


        ' This trace runs even when setup_update.txt stopped the pass before any controller was
        ' looked at.
        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "schedule_loop ends")


    End Sub


End Class
