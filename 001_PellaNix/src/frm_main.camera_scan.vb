' Runs a timed pass over the node rows in frm_settings.o_node_list. For each row whose interval
' has elapsed, it downloads a fresh camera image, compares it with the previous one and records
' the result as marker files in UPDATE_PATH. Two files in image_temp_folder carry state between
' ticks: temp_file_name holds the newest image, and local_file_name holds the one before it,
' copied over just before each download. Marker files named from column 12 steer later ticks: a
' current-image marker holds off downloads, a previous-image marker on its own forces one, and
' with neither the code only resyncs temp_file_name from the application XML. The pass needs the
' service reported by get_service_status to be running, unless a debugger is attached, and ends
' the program otherwise.
Imports System.IO

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tick handler for t_scan_camera. It does one full pass and only re-arms the timer at the end,
    ''' so the timer interval is the pause between passes rather than the period of each pass.
    ''' </summary>
    Private Sub scan_camera(sender As Object, e As EventArgs) Handles t_scan_camera.Tick
        Dim update_status As String
        Dim file_name As String
        ' warning_window is the lowest allowed value of the previous image's write time minus the
        ' new image's, in seconds. It starts at 0 on each tick and only the two column checks near
        ' the comparison change it. A row that matches neither check therefore uses 0 or whatever
        ' an earlier row in the same tick set.
        Dim warning_window As Integer

        ' Stopping the timer first keeps a second Tick from starting while this pass runs. The
        ' DoEvents call pumps pending UI messages, and with the timer off it cannot re-enter this
        ' handler through another tick.
        t_scan_camera.Enabled = False
        System.Windows.Forms.Application.DoEvents()
        ' Every trace log in this method sits behind this same case-insensitive check, so only a
        ' log_level of DEBUG produces the trace. The not-running message and most catch handlers
        ' log at any level.
        If log_level.ToString.ToUpper = "DEBUG" Then
            log(, c105_begin_check_for_new_image)
        End If
        Try
            Dim sn_status As String
            Dim local_file_name As String
            Dim temp_file_name As String
            Dim destination_path As String
            Dim update_file_path As String
            ' file_is_with_in_date_range_int is -1 when the new image matched the previous one and
            ' 0 otherwise. Every branch of the comparison below assigns it before the marker step
            ' reads it.
            Dim file_is_with_in_date_range_int As Integer
            ' exit_flag_int becomes -1 when the row's c273_xml_ marker is absent or old enough to
            ' be deleted. Only then are the row's markers rewritten from the comparison result.
            Dim exit_flag_int As Integer
            Dim update_all_flag As Integer
            Dim response As String

            ' With a debugger attached, the service check is skipped and the service is treated as
            ' running, so the scan goes ahead whatever the service's real state.
            If System.Diagnostics.Debugger.IsAttached Then
                sn_status = c043_running
            Else
                ' The status is turned into text with CStr and compared with c043_running. Any
                ' other state takes the Else branch, which logs and ends the program.
                sn_status = CStr(get_service_status(n005_my_service_name))
            End If
            If log_level.ToString.ToUpper = "DEBUG" Then
                log(, c305_service_status + sn_status)
            End If
            ' All row work happens only while the service reports running.
            If sn_status = c043_running Then
                ' Both image paths are the same for every row, so all rows handled in one tick
                ' share these two files.
                temp_file_name = image_temp_folder & c199_current_camera_image_file_name_
                local_file_name = image_temp_folder & c140_previous_camera_image_file_name_
                If log_level.ToString.ToUpper = "DEBUG" Then
                    log(, c302_previous_file_name_set_to_current_file_Name)
                End If

                ' file_name is not a file here but a progress label. Each step overwrites it with
                ' a constant, and the catch handlers pass it to log, so a logged failure shows the
                ' last step reached. The value -1.0 marks a failure before any row work.
                file_name = "-1.0"
                Try
                    If log_level.ToString.ToUpper = "DEBUG" Then
                        log(, c132_xml_nodes_counter & frm_settings.o_node_list.Rows.Count)
                    End If

                    ' update_all_flag starts at 0 on every tick. The run_update call after the
                    ' loop happens only if it equals -1.
                    update_all_flag = 0
                    ' o_node_list is indexed as (column, row). A row is handled only if column 0,
                    ' and then column 49, hold text.
                    For i = 0 To frm_settings.o_node_list.Rows.Count - 1
                        If frm_settings.o_node_list(0, i).Value <> "" Then
                            If log_level.ToString.ToUpper = "DEBUG" Then
                                log(, c124_the_node_contains_data)
                            End If
                            If (frm_settings.o_node_list(49, i).Value <> "") Then
                                If log_level.ToString.ToUpper = "DEBUG" Then
                                    log(, "Column 50 contains data")
                                End If
                                ' Column 54 holds this row's interval in seconds between
                                ' downloads. The variable response is reused later as scratch
                                ' text.
                                response = frm_settings.o_node_list(54, i).Value

                                If log_level.ToString.ToUpper = "DEBUG" Then
                                    log(, c125_camera_image_interval & response & c126_seconds)
                                End If

                                Dim previous_file_time As Date

                                ' Column 15 holds the time of the row's last successful download.
                                ' The cell value is converted to Date, formatted as text and
                                ' converted back. A cell that cannot be read as a date throws, and
                                ' the outer catch then abandons the remaining rows for this tick.
                                previous_file_time = FormatDateTime(frm_settings.o_node_list(15, i).Value, DateFormat.GeneralDate)

                                ' Example: column 15 at 12:00:00, Now at 12:01:05 and column 54 at
                                ' 60 give 65 > 60, so a new image is due. At 12:00:50 the 50
                                ' seconds do not exceed 60, and the row is left alone until a
                                ' later tick.
                                If CInt(DateDiff(DateInterval.Second, previous_file_time, Now)) > frm_settings.o_node_list(54, i).Value Then
                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                        log(, c127_time_to_get_new_file)
                                    End If
                                    ' This local was named update_path, which hid the shared UPDATE_PATH in the block below.
                                    Dim update_marker, update_path_previous As String
                                    ' update_marker is the row's current-image marker and
                                    ' update_path_previous its previous-image marker. The two
                                    ' names differ only in the image-name part taken from the two
                                    ' file-name constants.
                                    update_marker = "update_" & frm_settings.o_node_list(12, i).Value & "_" & c199_current_camera_image_file_name_ & c128_txt
                                    update_path_previous = "update_" & frm_settings.o_node_list(12, i).Value & "_" & c140_previous_camera_image_file_name_ & c128_txt

                                    ' Dir with FileAttribute.Normal returns the file name when the
                                    ' file exists and an empty string otherwise; every existence
                                    ' test in this method relies on that. When neither marker
                                    ' exists, the ElseIf at the end of this block only resyncs
                                    ' temp_file_name from the application XML.
                                    If Dir(UPDATE_PATH & "\" & update_marker, FileAttribute.Normal) <> "" Or Dir(UPDATE_PATH & "\" & update_path_previous, FileAttribute.Normal) <> "" Then
                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                            log(, c129_update_file_for_index & i)
                                        End If
                                        ' A download is forced only when the previous-image marker
                                        ' exists without the current-image marker. When the
                                        ' current-image marker is present, the Else below skips
                                        ' the download, so the row waits until that marker is
                                        ' removed.
                                        If Dir(UPDATE_PATH & "\" & update_marker, FileAttribute.Normal) = "" Then
                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                log(, "    can't find update file for " & frm_settings.o_node_list(49, i).Value)
                                            End If
                                            'check service status
                                            If System.Diagnostics.Debugger.IsAttached Then
                                                sn_status = c043_running
                                            Else
                                                ' The service is checked again before the forced
                                                ' download. If it no longer reports running, the
                                                ' Else ends the program and the remaining rows are
                                                ' not processed.
                                                sn_status = CStr(get_service_status(n005_my_service_name))
                                            End If
                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                log(, c242_force_update_service_status & sn_status)
                                            End If
                                            If sn_status = c043_running Then
                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                    log(, c243_attempt_to_start_updating_web_service)
                                                End If
                                                Try
                                                    file_name = c244_compalinats_xml
                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                        log(, c245_set_file_name_to & file_name)
                                                    End If
                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                        log(, "    " & frm_settings.o_node_list(0, i).Value & c246_update_file_for_index & frm_settings.o_node_list(11, i).Value)
                                                    End If

                                                    If frm_settings.o_node_list(0, i).Value <> "" Then
                                                        ' Before the download, the current image is copied
                                                        ' over the previous one. After the download,
                                                        ' local_file_name then holds the last pass's image
                                                        ' and temp_file_name can take the new one. With no
                                                        ' temp file yet, nothing is copied, and unless an
                                                        ' older local copy remains the comparison is skipped
                                                        ' as a no match.
                                                        If Dir(temp_file_name, FileAttribute.Normal) <> "" Then
                                                            FileCopy(temp_file_name, local_file_name)
                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                log(, c247_copied_destination_file_to_local_file_name_for_comparison)
                                                            End If
                                                        End If
                                                        file_name = c248_compalinats_xml
                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                            log(, c245_set_file_name_to & file_name)
                                                        End If

                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                            log(, c255_get_file_from_ftp & frm_settings.o_node_list(0, i).Value & "...")
                                                        End If
                                                        ' download_image gets the URL from get_image_url and
                                                        ' image_temp_folder, and its return value is used as
                                                        ' the path of the downloaded file. The branches
                                                        ' below test whether that file exists and whether
                                                        ' the path is empty.
                                                        destination_path = download_image(get_image_url, image_temp_folder, "")

                                                        ' The Else of this test, further down, handles a
                                                        ' failed download. Only this successful branch
                                                        ' refreshes column 15, so a row whose download
                                                        ' failed is due again on the next tick.
                                                        If Dir(destination_path, FileAttribute.Normal) <> "" Then

                                                            file_name = c256_compalinats_xml
                                                            If destination_path <> "" Then
                                                                ' The downloaded file is copied over temp_file_name
                                                                ' and becomes the current image, both for this
                                                                ' comparison and for the next pass.
                                                                FileCopy(destination_path, temp_file_name)
                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log(, c257_copied_temp_file_to_image & Path.GetFileName(destination_path))
                                                                End If
                                                            End If

                                                            file_name = c260_compalinats_xml
                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                log(, c245_set_file_name_to & file_name)
                                                            End If
                                                            ' The comparison needs both images. If either file
                                                            ' is missing, the row is recorded as no match.
                                                            If Dir(temp_file_name, FileAttribute.Normal) <> "" And Dir(local_file_name, FileAttribute.Normal) <> "" Then
                                                                file_name = c261_compalinats_xml
                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log(, c262_calculate_time_difference_for_index & file_name)
                                                                End If
                                                                ' A temp_file_name with the same last write time as
                                                                ' the application XML, such as one restored from
                                                                ' that XML, is not compared and counts as no match.
                                                                If File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) <> File.GetLastWriteTime(temp_file_name) Then
                                                                    file_name = c263_compalinats_xml
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                                        log(, c264_compare_last_write_time_for_index & file_name)
                                                                    End If
                                                                    response = File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) & " / " & File.GetLastWriteTime(local_file_name)
                                                                    ' The same rule applies to the previous image: if
                                                                    ' local_file_name carries the application XML's
                                                                    ' write time, no comparison is made.
                                                                    If File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) <> File.GetLastWriteTime(local_file_name) Then
                                                                        file_name = c265_compalinats_xml
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                                            log(, c136_camera_snapshot_time_for_index & file_name)
                                                                        End If

                                                                        Dim time_difference As Integer
                                                                        ' DateDiff(Second, a, b) is b minus a, so this is
                                                                        ' the previous image's write time minus the new
                                                                        ' image's, and a newer temp_file_name gives a
                                                                        ' negative value. Example: temp written at 12:00:30
                                                                        ' and local at 12:00:00 give -30.
                                                                        time_difference = DateDiff(DateInterval.Second, File.GetLastWriteTime(temp_file_name), File.GetLastWriteTime(local_file_name))
                                                                        response = frm_settings.o_node_list(27, i).Value.ToString.ToUpper & c313__ & frm_settings.o_node_list(13, i).Value.ToString.ToUpper

                                                                        ' Columns 27 and 13, upper-cased, choose the
                                                                        ' tolerance. With c03_settings, the new image may be
                                                                        ' at most 14 seconds newer than the previous one.
                                                                        ' With c257_del, the -9999 bound lets almost any gap
                                                                        ' through.
                                                                        If frm_settings.o_node_list(27, i).Value.ToString.ToUpper = c59_adm_snapshot_request_php And frm_settings.o_node_list(13, i).Value.ToString.ToUpper = c03_settings Then
                                                                            warning_window = -15
                                                                        End If
                                                                        If frm_settings.o_node_list(27, i).Value.ToString.ToUpper = c59_adm_snapshot_request_php And frm_settings.o_node_list(13, i).Value.ToString.ToUpper = c257_del Then
                                                                            warning_window = -9999
                                                                        End If
                                                                        ' Example with warning_window at -15: a difference
                                                                        ' of -10 passes and the images are compared, while
                                                                        ' -30 fails and the image is logged as too old. With
                                                                        ' 0, the comparison runs only when the previous
                                                                        ' image's write time is later than the new one's.
                                                                        If time_difference > warning_window Then
                                                                            file_name = c266_it_is_a_recent_file_now_

                                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                                log(, "comparing files for " & file_name & " : " & frm_settings.o_node_list(52, i).Value)
                                                                            End If
                                                                            ' compare_images gets both paths, the number 5 and
                                                                            ' column 52 of the row. A True result marks the row
                                                                            ' as matched, which later clears both of its image
                                                                            ' markers.
                                                                            If compare_images(temp_file_name, local_file_name, 5, frm_settings.o_node_list(52, i).Value) = True Then
                                                                                file_is_with_in_date_range_int = -1
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                                    log(, c288_match_)
                                                                                End If
                                                                            Else
                                                                                file_is_with_in_date_range_int = 0
                                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                                    log(, c287_no_match)
                                                                                End If
                                                                            End If
                                                                            file_name = c268_exit_flag_int___
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                                log(, c132_exit_flag_int & file_name)
                                                                            End If
                                                                        Else
                                                                            file_is_with_in_date_range_int = 0
                                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                                log(, c306_it_is_an_old_file_do_not_use)
                                                                            End If
                                                                        End If
                                                                        file_name = "image comparison done"
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                                            log(, c245_set_file_name_to & file_name)
                                                                        End If
                                                                    Else
                                                                        ' Reached when local_file_name carries the
                                                                        ' application XML's write time.
                                                                        file_is_with_in_date_range_int = 0
                                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                                            log(, c130_lastwritetime_file_name_and_local_file_name_are_the_same_time)
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Reached when temp_file_name carries the
                                                                    ' application XML's write time.
                                                                    file_is_with_in_date_range_int = 0
                                                                    file_name = c270_lastwritetime_file_name_and_current_file_name_are_the_same_time
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                                        log(, c131_lastwritetime_file_name_and_current_file_name_are_the_same_time & file_name)
                                                                    End If
                                                                End If
                                                            Else
                                                                ' Reached when temp_file_name or local_file_name is
                                                                ' missing after the download.
                                                                file_is_with_in_date_range_int = 0
                                                                file_name = c271_reading_file_from_web_cam_not_optimal
                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log(, c133_reading_file_from_web_cam_not_optimal & file_name)
                                                                End If
                                                            End If

                                                            file_name = c272_update_xml
                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                log(, c245_set_file_name_to & file_name)
                                                            End If

                                                            ' From here on, marker paths use column 12 with
                                                            ' spaces replaced by underscores.
                                                            update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c273_xml_
                                                            ' exit_flag_int is reset for each row before the
                                                            ' marker check, so one row's result cannot carry
                                                            ' into the next.
                                                            exit_flag_int = 0

                                                            ' A missing c273_xml_ marker sets exit_flag_int to
                                                            ' -1 directly, which lets the marker rewrite below
                                                            ' run.
                                                            If Dir(update_file_path, FileAttribute.Normal) = "" Then
                                                                exit_flag_int = -1
                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log("", "run_update.xml does not exist")
                                                                End If
                                                            End If

                                                            If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log("", "run_update.xml exists")
                                                                End If

                                                                ' DateDiff from Now to the file's write time is
                                                                ' negative for a file in the past. A marker written
                                                                ' 45 seconds ago gives -45 < -30 and is deleted. One
                                                                ' written 20 seconds ago gives -20 and stays,
                                                                ' exit_flag_int remains 0, and the rewrite below is
                                                                ' skipped.
                                                                If DateDiff(DateInterval.Second, Now(), File.GetLastWriteTime(update_file_path), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < -30 Then
                                                                    Kill(update_file_path)
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                                        log("", "run_update.xml removed")
                                                                    End If
                                                                    ' Deleting a stale marker also allows the rewrite
                                                                    ' below, in the same way as a missing one.
                                                                    exit_flag_int = -1
                                                                ElseIf log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log("", "run_update.xml needed to be removed but not yet")
                                                                End If

                                                            End If

                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                log("", "end exit_flag_int check")
                                                            End If
                                                            ' Only with exit_flag_int at -1 are the markers
                                                            ' rewritten. Otherwise they stay as they are, and
                                                            ' only column 15 is refreshed.
                                                            If exit_flag_int = -1 Then
                                                                If log_level.ToString.ToUpper = "DEBUG" Then
                                                                    log("", c277_exit_flag_int_is_set)
                                                                End If
                                                                ' On a match, the c273_xml_ marker is created if it
                                                                ' is missing and both image markers are deleted.
                                                                ' Later ticks then take the no-marker path, and no
                                                                ' download is forced until a previous-image marker
                                                                ' appears again.
                                                                If file_is_with_in_date_range_int = -1 Then
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                                        log("", c278_file_is_within_the_date_range)
                                                                    End If
                                                                    file_name = c137_time_since_image_was_last_taken_is
                                                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                                                        log(, c137_time_since_image_was_last_taken_is & file_name)
                                                                    End If
                                                                    update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c273_xml_
                                                                    If Dir(update_file_path, FileAttribute.Normal) = "" Then
                                                                        ' save_update_file gets the current time and the
                                                                        ' marker path. It is called only when the file is
                                                                        ' absent, so an existing marker keeps its write
                                                                        ' time.
                                                                        save_update_file(Now, update_file_path)
                                                                    End If

                                                                    file_name = c279_reset_file_
                                                                    ' Both image markers are removed on a match, whereas
                                                                    ' each no-match path recreates one of them.
                                                                    update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c199_current_camera_image_file_name_ & c128_txt
                                                                    If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                        Kill(update_file_path)
                                                                    End If

                                                                    file_name = c280_reset_file_updated_for_index
                                                                    update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c140_previous_camera_image_file_name_ & c128_txt
                                                                    If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                        Kill(update_file_path)
                                                                    End If
                                                                    file_name = c281_
                                                                Else
                                                                    ' Without a match, the c273_xml_ marker is deleted
                                                                    ' first. The image markers are then set according to
                                                                    ' update_status and destination_path.
                                                                    file_name = c276_file_opened_for_index_
                                                                    update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c273_xml_
                                                                    file_name = c282_file_closed_for_index
                                                                    If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                        Kill(update_file_path)
                                                                    End If
                                                                    file_name = c283_might_not_have_been_open
                                                                    ' When update_status differs from
                                                                    ' c134_update_file_does_not_exist, a non-empty
                                                                    ' destination_path writes the current-image marker
                                                                    ' and removes the previous-image marker, which holds
                                                                    ' off further downloads for the row. An empty path
                                                                    ' does the reverse and makes the row due for another
                                                                    ' forced download.
                                                                    If update_status <> c134_update_file_does_not_exist Then
                                                                        file_name = c289_but_file_lastwritetime_is
                                                                        Try
                                                                            file_name = c290_the_update_file
                                                                            If destination_path <> "" Then
                                                                                file_name = c291_is_not_empty
                                                                                ' Writing the current-image marker makes the next
                                                                                ' due tick skip this row's download.
                                                                                update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c199_current_camera_image_file_name_ & c128_txt
                                                                                If Dir(update_file_path, FileAttribute.Normal) = "" Then
                                                                                    save_update_file(Now, update_file_path)
                                                                                End If
                                                                                file_name = c292_temp_file_file_was_updated
                                                                                update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c140_previous_camera_image_file_name_ & c128_txt
                                                                                If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                                    Kill(update_file_path)
                                                                                End If
                                                                                file_name = c293_reset_file_updated
                                                                            Else
                                                                                file_name = c294_temp_file_file_is_empty
                                                                                update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c199_current_camera_image_file_name_ & c128_txt
                                                                                file_name = c295_current_update_file_exists
                                                                                If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                                    Kill(update_file_path)
                                                                                End If
                                                                                file_name = c296_current_update_file_killed
                                                                                ' Keeping a previous-image marker without the
                                                                                ' current one forces a download on the next due
                                                                                ' tick.
                                                                                update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c140_previous_camera_image_file_name_ & c128_txt
                                                                                file_name = c297_check_for_current_update_file_for_local
                                                                                If Dir(update_file_path, FileAttribute.Normal) = "" Then
                                                                                    save_update_file(Now, update_file_path)
                                                                                End If
                                                                                file_name = c298_local_update_file_killed
                                                                            End If
                                                                        Catch ex As Exception
                                                                            ' A failure while rewriting the markers is logged
                                                                            ' and swallowed, so the row still reaches the column
                                                                            ' 15 update below.
                                                                            file_name = c304_
                                                                            log("", "exception")
                                                                        End Try
                                                                    Else
                                                                        ' When update_status equals
                                                                        ' c134_update_file_does_not_exist, the c273_xml_
                                                                        ' marker and the current-image marker are removed
                                                                        ' and a previous-image marker is created. The row
                                                                        ' then downloads again once its interval passes.
                                                                        file_name = c307_checking_for_service_status
                                                                        update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c273_xml_
                                                                        file_name = c308_check_for_current_update_file_for_temp
                                                                        If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                            Kill(update_file_path)
                                                                        End If
                                                                        file_name = c309_removed_temp_update_file
                                                                        update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c199_current_camera_image_file_name_ & c128_txt
                                                                        file_name = c310_check_for_new_update_file_for_temp
                                                                        If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                            Kill(update_file_path)
                                                                        End If
                                                                        file_name = c311_killed_update_file
                                                                        update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c140_previous_camera_image_file_name_ & c128_txt
                                                                        file_name = c312_new_update_file_saved
                                                                        If Dir(update_file_path, FileAttribute.Normal) = "" Then
                                                                            save_update_file(Now, update_file_path)
                                                                        End If
                                                                        file_name = "update files reset"
                                                                    End If
                                                                End If
                                                            End If
                                                            ' Recording Now in column 15 restarts the row's
                                                            ' interval. This runs after a successful download
                                                            ' whatever the comparison found, unless an exception
                                                            ' escapes first.
                                                            frm_settings.o_node_list(15, i).Value = Now
                                                            file_name = "everything reset"
                                                        Else
                                                            ' Failed download: a temp_file_name that does not
                                                            ' carry the application XML's write time is deleted,
                                                            ' and any error while doing so is ignored.
                                                            Try
                                                                file_name = c316_killed_file_path_is_empty
                                                                If Dir(temp_file_name, FileAttribute.Normal) <> "" Then
                                                                    file_name = "temp file exists"
                                                                    If File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) <> File.GetLastWriteTime(temp_file_name) Then
                                                                        file_name = "kill temp file"
                                                                        Kill(temp_file_name)
                                                                    End If
                                                                    file_name = "temp file checked"
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                            ' This path has c128_txt directly after column 12,
                                                            ' with no image name between them, so it is a
                                                            ' different file from the two image markers handled
                                                            ' next.
                                                            update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c128_txt
                                                            file_name = c329_reset_file_
                                                            If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                Kill(update_file_path)
                                                            End If
                                                            file_name = c330_checking_for_update_file_for_destination
                                                            update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c199_current_camera_image_file_name_ & c128_txt
                                                            file_name = c331_check_for_current_update_file_for_temp
                                                            If Dir(update_file_path, FileAttribute.Normal) <> "" Then
                                                                Kill(update_file_path)
                                                            End If
                                                            file_name = c332_removed_temp_update_file
                                                            update_file_path = UPDATE_PATH & "\update_" & frm_settings.o_node_list(12, i).Value.Replace(" ", "_") & "_" & c140_previous_camera_image_file_name_ & c128_txt
                                                            file_name = c333_check_for_new_update_file_for_temp
                                                            If Dir(update_file_path, FileAttribute.Normal) = "" Then
                                                                ' The markers end with only the previous-image
                                                                ' marker present, which makes the next due tick
                                                                ' retry the download.
                                                                save_update_file(Now, update_file_path)
                                                            End If
                                                            file_name = c334_killed_update_file
                                                        End If
                                                        ' Both download outcomes meet here. destination_path
                                                        ' is logged together with the last progress label.
                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                            log(file_name, "the destination path is: " & destination_path)
                                                        End If
                                                        file_name = "check temp file"
                                                        ' If temp_file_name is missing after either branch,
                                                        ' the application XML is copied into its place, so
                                                        ' the next pass has a current file to copy to
                                                        ' local_file_name.
                                                        If Dir(temp_file_name, FileAttribute.Normal) = "" Then
                                                            file_name = "temp file missing"
                                                            ' File.GetLastWriteTime on a missing file returns a
                                                            ' fixed default time instead of throwing, so this
                                                            ' comparison normally differs and the copy runs.
                                                            If File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) <> File.GetLastWriteTime(temp_file_name) Then
                                                                FileCopy(APPLICATION_XML_FILE_PATH & c139_compalinats_xml, temp_file_name)
                                                            End If
                                                            file_name = "copied xml to temp file"
                                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                                log(, c134_update_file_does_not_exist)
                                                            End If
                                                            file_name = "temp file restored"
                                                        End If
                                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                                            log(, "end destination check")
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    ' Any failure in the forced download is logged with
                                                    ' the last progress label, and the loop moves on to
                                                    ' the next row.
                                                    log(file_name, "force update failed")
                                                End Try
                                                file_name = "force update done"
                                            Else
                                                End
                                            End If
                                            file_name = "update file checked"
                                        Else
                                            ' Current-image marker present: there is no download,
                                            ' and the only file work left is the resync below.
                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                log(, c126_seconds_have_not_elapsed & frm_settings.o_node_list(49, i).Value)
                                            End If
                                            ' temp_file_name is overwritten with the application
                                            ' XML whenever their last write times differ.
                                            If File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) <> File.GetLastWriteTime(temp_file_name) Then
                                                FileCopy(APPLICATION_XML_FILE_PATH & c139_compalinats_xml, temp_file_name)
                                            End If
                                            If log_level.ToString.ToUpper = "DEBUG" Then
                                                log(, c134_update_file_does_not_exist)
                                            End If
                                        End If
                                        If log_level.ToString.ToUpper = "DEBUG" Then
                                            log(, "end update file check")
                                        End If
                                    ElseIf File.GetLastWriteTime(APPLICATION_XML_FILE_PATH & c139_compalinats_xml) <> File.GetLastWriteTime(temp_file_name) Then
                                        FileCopy(APPLICATION_XML_FILE_PATH & c139_compalinats_xml, temp_file_name)
                                    End If
                                    If log_level.ToString.ToUpper = "DEBUG" Then
                                        log(, "end update check")
                                    End If
                                End If
                                If log_level.ToString.ToUpper = "DEBUG" Then
                                    log(, "end interval check")
                                End If
                            End If
                            If log_level.ToString.ToUpper = "DEBUG" Then
                                log(, "end column check")
                            End If
                        End If
                        If log_level.ToString.ToUpper = "DEBUG" Then
                            log(, "end node check")
                        End If
                    Next

                    If log_level.ToString.ToUpper = "DEBUG" Then
                        log(, c149_new_line)
                    End If
                    ' run_update is called at most once per tick, with an empty argument, after
                    ' every row has been handled.
                    If update_all_flag = -1 Then
                        If log_level.ToString.ToUpper = "DEBUG" Then
                            log(file_name, c150_check_for_updated_xml)
                        End If
                        run_update("")
                    End If
                    If log_level.ToString.ToUpper = "DEBUG" Then
                        log(, "end node loop")
                    End If

                Catch ex As Exception
                    ' An exception in the row loop that no inner handler catches ends the loop for
                    ' this tick, and the remaining rows wait for the next tick.
                    log(file_name, "update_image: ")
                End Try
                If log_level.ToString.ToUpper = "DEBUG" Then
                    log(, "end scan")
                End If

            Else
                ' A service that is not running ends the whole program here, so the timer is never
                ' re-enabled.
                log(file_name, c078_service_was_not_running)
                End
            End If
        Catch ex As Exception
            ' Errors outside the row loop are logged and swallowed so that the timer below is
            ' still re-enabled.
            log(file_name, "Update_image: ")
        End Try
        If log_level.ToString.ToUpper = "DEBUG" Then
            log(, "scan_camera:")
        End If

        ' Re-enabling the timer schedules the next pass one interval after this one finishes.
        ' Paths that do not end the program reach this line because the handlers above swallow
        ' their exceptions.
        t_scan_camera.Enabled = True
        If log_level.ToString.ToUpper = "DEBUG" Then
            log(file_name, "t_scan_camera.Enabled: " & t_scan_camera.Enabled)
        End If
        If log_level.ToString.ToUpper = "DEBUG" Then
            log(file_name, "end sub")
        End If
    End Sub

End Class
