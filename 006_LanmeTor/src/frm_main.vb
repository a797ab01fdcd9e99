Imports System.Management
Imports System.Data.SqlClient
Imports System.IO
Imports RestSharp
Imports System.Threading
Imports ChilkatDotNet46
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Collections
Imports EASendMail
Imports AxWMPLib
Imports System.ServiceProcess



Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Text passed as the first argument to soltazo_logger.log by the instance methods below, and
    ''' by save_other_data_xml through the default form instance.
    ''' </summary>
    Public SCAN_GROUP As String

    ''' <summary>
    ''' The shared save_other_data_xml reads this combo box's text to decide on DEBUG logging, while
    ''' the instance methods check soltazo_public_variables.LOG_LEVEL instead.
    ''' </summary>
    Friend WithEvents o_setup_log_level As System.Windows.Forms.ComboBox
    Friend WithEvents o_first_scan As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' check_backend_status sets this box to record whether the backend answered with the expected
    ''' marker.
    ''' </summary>
    Friend WithEvents o_cloud_status As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Shared method, so it reaches the form's controls and SCAN_GROUP through the My.Forms default
    ''' instance, not through an instance of its own; writes one encrypted reading record per call
    ''' to its own file.
    ''' </summary>
    Public Shared Sub save_other_data_xml(refid As String, current_mah As Integer, voltage_mv As Integer, power_wh As Integer, total_wh As Integer)
        Dim xml_form_stream_bytes(99) As String
        Dim data_destination_settings(2) As String
        Dim manual_renamed_file_path As String
        If My.Forms.frm_main.o_setup_log_level.Text.ToUpper = "DEBUG" Then
            soltazo_logger.log(My.Forms.frm_main.SCAN_GROUP, "save_other_data_xml() => Entering ")
        End If
        Try
            Dim current_date = Now
            Dim month_txt As String
            ' Each date part below is padded to two digits, so month 3 becomes "03" and 12 stays
            ' "12".
            If current_date.Month.ToString.Length = 1 Then
                month_txt = "0" & current_date.Month
            Else
                month_txt = current_date.Month
            End If
            Dim day_txt As String
            If current_date.Day.ToString.Length = 1 Then
                day_txt = "0" & current_date.Day
            Else
                day_txt = current_date.Day
            End If
            Dim hour_txt As String
            If current_date.Hour.ToString.Length = 1 Then
                hour_txt = "0" & current_date.Hour
            Else
                hour_txt = current_date.Hour
            End If
            Dim minute_txt As String
            If current_date.Minute.ToString.Length = 1 Then
                minute_txt = "0" & current_date.Minute
            Else
                minute_txt = current_date.Minute
            End If
            Dim second_txt As String
            If current_date.Second.ToString.Length = 1 Then
                second_txt = "0" & current_date.Second
            Else
                second_txt = current_date.Second
            End If
            Dim am_pm As String
            ' The AM/PM tag is chosen by searching the culture-formatted date text for "AM"; if it
            ' is not found, "PM" is used. The hour beside it comes from Hour, which runs 0 to 23,
            ' so 3 in the afternoon gives "PM15".
            If current_date.ToString.ToUpper.IndexOf("AM") > -1 Then
                am_pm = "AM"
            Else
                am_pm = "PM"
            End If
            ' The name is "nva_", four-digit year, MMdd, AM/PM, HHmmss, "-", then a random number
            ' from 1111 to 99998, because the upper bound of Next is exclusive. The random suffix
            ' separates files written in the same second.
            manual_renamed_file_path = "nva_" & current_date.Year & month_txt & day_txt & am_pm & hour_txt & minute_txt & second_txt & "-" & common_osl.RND.Next(1111, 99999) & ".xml"
            If My.Forms.frm_main.o_setup_log_level.Text.ToUpper = "DEBUG" Then
                soltazo_logger.log(My.Forms.frm_main.SCAN_GROUP, "save_other_data_xml() => preparing raw data ")
            End If
            ' The record fields are date, long time, refid, mAh, mV, Wh and total Wh, joined with
            ' "|". The whole line is encrypted with the shared settings in encryption_variables,
            ' so a reader must use the same settings to split it again.
            Dim data_record_txt = RijndaelSimple.Encrypt(Date.Now.Date & "|" & Date.Now.ToLongTimeString & "|" & refid & "|" & current_mah & "|" & voltage_mv & "|" & power_wh & "|" & total_wh, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
            If My.Forms.frm_main.o_setup_log_level.Text.ToUpper = "DEBUG" Then
                soltazo_logger.log(My.Forms.frm_main.SCAN_GROUP, "save_other_data_xml() => saving xml file ")
            End If
            ' The file goes into UPDATE_PATH, the same folder that process_pending_action and
            ' reset_internet scan for ack_ files.
            common_file.save_generic_file(data_record_txt, manual_renamed_file_path, soltazo_public_variables.UPDATE_PATH, ".xml")
        Catch ex As Exception
            soltazo_logger.log(My.Forms.frm_main.SCAN_GROUP, "save_other_data_xml() => Exception while saving ")
        End Try
        If My.Forms.frm_main.o_setup_log_level.Text.ToUpper = "DEBUG" Then
            soltazo_logger.log(My.Forms.frm_main.SCAN_GROUP, "save_other_data_xml() => Exiting")
        End If
    End Sub
    Private Sub check_backend_status()
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "check_backend_status() => Entering ")
        End If
        Try
            ' With a debugger attached, no request is sent and the backend is marked available.
            If Not System.Diagnostics.Debugger.IsAttached Then
                ' Up to three attempts are made. The first reply containing the marker sets the
                ' box and ends the loop. Each failed attempt, including the third, sleeps one
                ' second on the calling thread, so a backend that never answers blocks for about
                ' three seconds.
                For my_x As Integer = 1 To 3
                    Dim url_str As Object = "http://" & backend_host() & "/admin/fetch_nodes.php?scanned_by=YOUR_LOGIN_ID&user_password=YOUR_PASSWORD&show_key=YOUR_SHOW_KEY"
                    Dim url_option As Object = "YOUR_URL_OPTION"
                    ' The reply is converted to text, uppercased and searched for the marker. If
                    ' get_url_content throws, the catch below only logs the error, and the
                    ' checkbox keeps its previous state.
                    If CStr(get_url_content(url_str, url_option, "", dg_col.true_value)).ToUpper.IndexOf("ASDASDASD") > -1 Then
                        o_cloud_status.Checked = True
                        Exit For
                    Else
                        If my_x = 3 Then
                            o_cloud_status.Checked = False
                        End If
                        Thread.Sleep(1000)
                    End If
                Next
            Else
                o_cloud_status.Checked = True
            End If
        Catch ex As Exception
            soltazo_logger.log(SCAN_GROUP, "check_backend_status() => Exception while checking backend status ")
        End Try
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "check_backend_status() => Exiting ")
        End If
    End Sub

    Private Sub process_pending_action()


        Dim temp_server_action As String = ""
        Dim temp_server_action_operand As String = ""
        Dim temp_server_action_command As String = ""
        Dim temp_grid_cur_status As String = ""
        Dim splitted_action_commands(9) As String
        Dim splitted_single_pair(2) As String
        Dim name_of_status As String

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "process_pending_action() => Entering ")
        End If

        Dim extra_result As String
        Try
            initialize_grid()

            ' Only rows whose column 51 holds dg_col.true_value are examined.
            For bng_a As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
                If frm_Data.o_node_list.Item(51, bng_a).Value = dg_col.true_value Then
                    Application.DoEvents()
                    temp_grid_cur_status = frm_Data.o_node_list.Item(7, bng_a).Value
                    Dim node_refid As Object = frm_Data.o_node_list.Item(4, bng_a).Value
                    Dim node_status As Object = temp_grid_cur_status
                    ' temp_grid_cur_status is reloaded from node_status after this call. Whatever
                    ' the call leaves there is the status that gets compared with column 7.
                    get_status_name_from_refid(node_refid, node_status)
                    temp_grid_cur_status = node_status
                    Try
                        ' Work is done only when the looked-up status differs from column 7,
                        ' ignoring case.
                        If frm_Data.o_node_list.Item(7, bng_a).Value.ToString.ToUpper <> temp_grid_cur_status.ToUpper Then
                            temp_server_action = ""
                            temp_server_action_operand = ""
                            temp_server_action_command = ""
                            soltazo_general1.get_operand_and_commands(frm_Data.o_node_list.Item(47, bng_a).Value, frm_Data.o_node_list.Item(48, bng_a).Value, frm_Data.o_node_list.Item(3, bng_a).Value, temp_server_action, temp_server_action_operand, temp_server_action_command, extra_result)

                            ' The command text is a "~"-separated list of "name|status" pairs. For
                            ' example, "Run|R1~Stop|S1" with status "s1" matches the second pair
                            ' and yields the name "Stop".
                            splitted_action_commands = temp_server_action_command.Split("~")

                            name_of_status = ""
                            For yyr As Integer = 0 To splitted_action_commands.Length - 1
                                ' An entry without "|" makes index 1 throw. The empty inner catch
                                ' then skips the rest of this row and continues with the next row.
                                splitted_single_pair = splitted_action_commands(yyr).Split("|")

                                If splitted_single_pair(1).ToUpper = temp_grid_cur_status.ToUpper Then
                                    name_of_status = splitted_single_pair(0)
                                    Exit For
                                End If

                            Next

                            ' If no pair matches the new status, the row is left unchanged.
                            If name_of_status <> "" Then

                                If frm_Data.o_node_list.Item(7, bng_a).Value.ToString.ToUpper <> temp_grid_cur_status.ToUpper Then
                                    If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                                        soltazo_logger.log(SCAN_GROUP, "process_pending_action() => SERVER_ACTION - " & temp_grid_cur_status & " - refid " & frm_Data.o_node_list.Item(12, bng_a).Value)
                                    End If
                                    If Dir(UPDATE_PATH & "ack_" & frm_Data.o_node_list.Item(12, bng_a).Value & ".xml", vbNormal) <> "" Then
                                        frm_Data.o_node_list.Item(7, bng_a).Value = dg_col.s_completed
                                        frm_Data.o_node_list.Item(8, bng_a).Value = dg_col.s_completed
                                    End If
                                    ' Column 7 takes the uppercased status, column 8 the matched
                                    ' name and column 15 the time of change. The row is then saved
                                    ' through generic.save_scanned_data_xml, using the refid in
                                    ' column 4.
                                    frm_Data.o_node_list.Item(7, bng_a).Value = temp_grid_cur_status.ToUpper
                                    frm_Data.o_node_list.Item(8, bng_a).Value = name_of_status
                                    frm_Data.o_node_list.Item(15, bng_a).Value = Now
                                    generic.save_scanned_data_xml(frm_Data.o_node_list.Item(4, bng_a).Value)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                End If
            Next
        Catch ex As Exception
            soltazo_logger.log(SCAN_GROUP, "process_pending_action() => Exception while processing pending action")
        End Try
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "process_pending_action() => Exiting ")
        End If
    End Sub
    ''' <summary>
    ''' Runs only when UPDATE_PATH holds at least one file whose name starts with ack_. working_data
    ''' is not read here.
    ''' </summary>
    Private Sub reset_internet(ByRef working_data As Object)
        Dim node_user As String = ""
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "reset_internet() => Entering ")
        End If
        If Dir(UPDATE_PATH & "ack_*") <> "" Then
            Try
                node_user = "SOLTAZO SETUP"
                ' When the first-scan box is checked, the ack files are left in place and nothing
                ' else happens.
                If o_first_scan.Checked = False Then
                    node_user = "SOLTAZO RESET_INTERNET"
                    Dim f As String
                    Dim files() As String = Directory.GetFiles(UPDATE_PATH)
                    For Each f In files
                        Application.DoEvents()
                        node_user = "reset_internet() => file="
                        ' The test is a case-insensitive search of the full path for ACK_, not
                        ' only of the file name.
                        If f.ToUpper.IndexOf("ACK_") > -1 Then
                            ' generic.read_controller_xml is called once for each matching file,
                            ' before that file is deleted.
                            generic.read_controller_xml()

                            ' Deletion errors are ignored so that the remaining files are still
                            ' processed.
                            Try
                                If Dir(f, vbNormal) <> "" Then
                                    Kill(f)
                                End If
                            Catch ex As Exception

                            End Try


                        End If
                    Next
                End If
            Catch ex As Exception
                ' This message is logged under node_user, which holds the last label it was given,
                ' rather than under SCAN_GROUP.
                soltazo_logger.log(node_user, "reset_internet() => Exception while resetting internet ")
            End Try
        End If
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "reset_internet() => Exiting ")
        End If
    End Sub
End Class
