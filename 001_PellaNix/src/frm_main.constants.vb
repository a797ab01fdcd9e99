' The names frm_main reads that no file defines.
' decrypt(n) and GetLanguageText(n) stand in for the program's hidden-string lookups: they return
' the placeholder "s" & n, never a decoded text.
' The cNNN_ constants are readable names. Those that do work take the value their callers and
' the matching literals of frm_main.ftp_folder_monitor.vb imply (image and marker file names, the service state,
' the window keys); the rest are log and step texts and take their own name.
Partial Public Class frm_main

    Private Shared Function decrypt(ByVal n As Integer) As String
        Return "s" & n
    End Function

    Private Shared Function GetLanguageText(ByVal n As Integer) As String
        Return "s" & n
    End Function

    ' The service whose state scan_camera checks (get_service_status returns "RUNNING" for it).
    Friend Const n005_my_service_name As String = "SOLTAZOService"
    Friend Const ALERT_SERVICE As String = "ALERT_SERVICE"
    ' The settings XML that both scan routines copy into the empty image slot.
    Friend Const CONFIG_FILE_NAME As String = c139_compalinats_xml

    Friend Const c03_settings As String = "SUN"
    Friend Const c043_running As String = "RUNNING"
    Friend Const c59_adm_snapshot_request_php As String = "SNAP"
    Friend Const c078_service_was_not_running As String = "c078_service_was_not_running"
    Friend Const c105_begin_check_for_new_image As String = "c105_begin_check_for_new_image"
    Friend Const c124_the_node_contains_data As String = "c124_the_node_contains_data"
    Friend Const c125_camera_image_interval As String = "c125_camera_image_interval"
    Friend Const c126_seconds As String = "c126_seconds"
    Friend Const c126_seconds_have_not_elapsed As String = "c126_seconds_have_not_elapsed"
    Friend Const c127_time_to_get_new_file As String = "c127_time_to_get_new_file"
    Friend Const c128_txt As String = ".txt"
    Friend Const c129_update_file_for_index As String = "c129_update_file_for_index"
    Friend Const c130_lastwritetime_file_name_and_local_file_name_are_the_same_time As String = "c130_lastwritetime_file_name_and_local_file_name_are_the_same_time"
    Friend Const c131_lastwritetime_file_name_and_current_file_name_are_the_same_time As String = "c131_lastwritetime_file_name_and_current_file_name_are_the_same_time"
    Friend Const c132_exit_flag_int As String = "c132_exit_flag_int"
    Friend Const c132_xml_nodes_counter As String = "c132_xml_nodes_counter"
    Friend Const c133_reading_file_from_web_cam_not_optimal As String = "c133_reading_file_from_web_cam_not_optimal"
    Friend Const c134_update_file_does_not_exist As String = "c134_update_file_does_not_exist"
    Friend Const c136_camera_snapshot_time_for_index As String = "c136_camera_snapshot_time_for_index"
    Friend Const c137_time_since_image_was_last_taken_is As String = "c137_time_since_image_was_last_taken_is"
    Friend Const c139_compalinats_xml As String = "compalinats.xml"
    Friend Const c140_previous_camera_image_file_name_ As String = "previous_image.jpg"
    Friend Const c149_new_line As String = "c149_new_line"
    Friend Const c150_check_for_updated_xml As String = "c150_check_for_updated_xml"
    Friend Const c199_current_camera_image_file_name_ As String = "current_image.jpg"
    Friend Const c242_force_update_service_status As String = "c242_force_update_service_status"
    Friend Const c243_attempt_to_start_updating_web_service As String = "c243_attempt_to_start_updating_web_service"
    Friend Const c244_compalinats_xml As String = "c244_compalinats_xml"
    Friend Const c245_set_file_name_to As String = "c245_set_file_name_to"
    Friend Const c246_update_file_for_index As String = "c246_update_file_for_index"
    Friend Const c247_copied_destination_file_to_local_file_name_for_comparison As String = "c247_copied_destination_file_to_local_file_name_for_comparison"
    Friend Const c248_compalinats_xml As String = "c248_compalinats_xml"
    Friend Const c255_get_file_from_ftp As String = "c255_get_file_from_ftp"
    Friend Const c256_compalinats_xml As String = "c256_compalinats_xml"
    Friend Const c257_copied_temp_file_to_image As String = "c257_copied_temp_file_to_image"
    Friend Const c257_del As String = "FFT"
    Friend Const c260_compalinats_xml As String = "c260_compalinats_xml"
    Friend Const c261_compalinats_xml As String = "c261_compalinats_xml"
    Friend Const c262_calculate_time_difference_for_index As String = "c262_calculate_time_difference_for_index"
    Friend Const c263_compalinats_xml As String = "c263_compalinats_xml"
    Friend Const c264_compare_last_write_time_for_index As String = "c264_compare_last_write_time_for_index"
    Friend Const c265_compalinats_xml As String = "c265_compalinats_xml"
    Friend Const c266_it_is_a_recent_file_now_ As String = "c266_it_is_a_recent_file_now_"
    Friend Const c268_exit_flag_int___ As String = "c268_exit_flag_int___"
    Friend Const c270_lastwritetime_file_name_and_current_file_name_are_the_same_time As String = "c270_lastwritetime_file_name_and_current_file_name_are_the_same_time"
    Friend Const c271_reading_file_from_web_cam_not_optimal As String = "c271_reading_file_from_web_cam_not_optimal"
    Friend Const c272_update_xml As String = "c272_update_xml"
    Friend Const c273_xml_ As String = ".xml"
    Friend Const c276_file_opened_for_index_ As String = "c276_file_opened_for_index_"
    Friend Const c277_exit_flag_int_is_set As String = "c277_exit_flag_int_is_set"
    Friend Const c278_file_is_within_the_date_range As String = "c278_file_is_within_the_date_range"
    Friend Const c279_reset_file_ As String = "c279_reset_file_"
    Friend Const c280_reset_file_updated_for_index As String = "c280_reset_file_updated_for_index"
    Friend Const c281_ As String = "c281_"
    Friend Const c282_file_closed_for_index As String = "c282_file_closed_for_index"
    Friend Const c283_might_not_have_been_open As String = "c283_might_not_have_been_open"
    Friend Const c287_no_match As String = "c287_no_match"
    Friend Const c288_match_ As String = "c288_match_"
    Friend Const c289_but_file_lastwritetime_is As String = "c289_but_file_lastwritetime_is"
    Friend Const c290_the_update_file As String = "c290_the_update_file"
    Friend Const c291_is_not_empty As String = "c291_is_not_empty"
    Friend Const c292_temp_file_file_was_updated As String = "c292_temp_file_file_was_updated"
    Friend Const c293_reset_file_updated As String = "c293_reset_file_updated"
    Friend Const c294_temp_file_file_is_empty As String = "c294_temp_file_file_is_empty"
    Friend Const c295_current_update_file_exists As String = "c295_current_update_file_exists"
    Friend Const c296_current_update_file_killed As String = "c296_current_update_file_killed"
    Friend Const c297_check_for_current_update_file_for_local As String = "c297_check_for_current_update_file_for_local"
    Friend Const c298_local_update_file_killed As String = "c298_local_update_file_killed"
    Friend Const c302_previous_file_name_set_to_current_file_Name As String = "c302_previous_file_name_set_to_current_file_Name"
    Friend Const c304_ As String = "c304_"
    Friend Const c305_service_status As String = "c305_service_status"
    Friend Const c306_it_is_an_old_file_do_not_use As String = "c306_it_is_an_old_file_do_not_use"
    Friend Const c307_checking_for_service_status As String = "c307_checking_for_service_status"
    Friend Const c308_check_for_current_update_file_for_temp As String = "c308_check_for_current_update_file_for_temp"
    Friend Const c309_removed_temp_update_file As String = "c309_removed_temp_update_file"
    Friend Const c310_check_for_new_update_file_for_temp As String = "c310_check_for_new_update_file_for_temp"
    Friend Const c311_killed_update_file As String = "c311_killed_update_file"
    Friend Const c312_new_update_file_saved As String = "c312_new_update_file_saved"
    Friend Const c313__ As String = "c313__"
    Friend Const c316_killed_file_path_is_empty As String = "c316_killed_file_path_is_empty"
    Friend Const c329_reset_file_ As String = "c329_reset_file_"
    Friend Const c330_checking_for_update_file_for_destination As String = "c330_checking_for_update_file_for_destination"
    Friend Const c331_check_for_current_update_file_for_temp As String = "c331_check_for_current_update_file_for_temp"
    Friend Const c332_removed_temp_update_file As String = "c332_removed_temp_update_file"
    Friend Const c333_check_for_new_update_file_for_temp As String = "c333_check_for_new_update_file_for_temp"
    Friend Const c334_killed_update_file As String = "c334_killed_update_file"
End Class
