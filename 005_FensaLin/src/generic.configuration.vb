' Loads the application's XML configuration and pushes it into the setup screen and shared
' settings. The set-up runs in order: fill the setup combo boxes with fixed choices, read the XML
' file into the grid `NodeGrid.o_user_config`, and copy each grid row into `AlertState` controls
' and `soltazo_public_variables`. Last, it writes default values into fields that are still blank.
' The grid must be filled before any row is read, and `LOG_LEVEL` is taken from row 3 before the
' closing debug check uses it.
Imports System.IO
Imports System.Windows.Forms
Imports System.IO.Ports
Imports Chilkat
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Partial Public Class generic


    Public Shared Sub set_configuration_variables()
        Const fn As String = NameOf(set_configuration_variables)

        Dim net_device_names(99) As String

        ' `LOG_LEVEL` still holds its earlier value here, because row 3 of the configuration is
        ' only read further down.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = log_level_debug Then soltazo_logger.log("", "set_configuration_variables")

        ' Items are added only when the list is empty, so calling this method again does not add
        ' duplicate choices. This gives the delay choices 1 to 20.
        If AlertState.o_setup_scan_delay.Items.Count = 0 Then
            AlertState.o_setup_scan_delay.Items.Clear()

            For I = 1 To 20
                AlertState.o_setup_scan_delay.Items.Add(I)
            Next
        End If


        ' Both boolean combo boxes offer exactly the two constants, so the `Text` values set from
        ' the configuration later match one of the listed items.
        If AlertState.o_setup_heartbeat_alerts.Items.Count = 0 Then
            AlertState.o_setup_heartbeat_alerts.Items.Clear()
            AlertState.o_setup_heartbeat_alerts.Items.Add(common_constants.TRUE_CONST)
            AlertState.o_setup_heartbeat_alerts.Items.Add(common_constants.FALSE_CONST)
        End If


        If AlertState.o_setup_premotion_photo.Items.Count = 0 Then
            AlertState.o_setup_premotion_photo.Items.Clear()
            AlertState.o_setup_premotion_photo.Items.Add(common_constants.TRUE_CONST)
            AlertState.o_setup_premotion_photo.Items.Add(common_constants.FALSE_CONST)
        End If

        If AlertState.o_setup_min_between_calls.Items.Count = 0 Then
            ' This fills 120 choices, 1 through 120; the list is guarded by the same empty check
            ' as the others.
            For I = 1 To 120
                AlertState.o_setup_min_between_calls.Items.Add(I)
            Next
        End If

        If AlertState.o_setup_log_file_days.Items.Count = 0 Then
            ' This fills 10 choices, 1 through 10; the selected value comes from row 11 further
            ' down.
            For I = 1 To 10
                AlertState.o_setup_log_file_days.Items.Add(I)
            Next
        End If

        ' This call fills `NodeGrid.o_user_config`. Every read below uses a fixed row index and
        ' column 0, so the row order in the grid must match these indexes.
        soltazo_user_config.read_configuration_xml(soltazo_public_variables.APPLICATION_XML_FILE_PATH)

        AlertState.o_setup_config_version.Text = NodeGrid.o_user_config(0, 0).Value
        soltazo_public_variables.ACCOUNT_ID = NodeGrid.o_user_config(1, 0).Value

        ' Several settings are shown in two controls at once, such as the account id, admin email,
        ' cell phone and msgwheel credentials, and each copy is set from the same row.
        AlertState.o_diy_account_id.Text = NodeGrid.o_user_config(1, 0).Value
        soltazo_public_variables.LOG_LEVEL = NodeGrid.o_user_config(3, 0).Value

        AlertState.o_setup_admin_email_address.Text = NodeGrid.o_user_config(4, 0).Value

        AlertState.admin_email_address.Text = NodeGrid.o_user_config(4, 0).Value

        AlertState.o_admin_owner_name.Text = NodeGrid.o_user_config(7, 0).Value

        AlertState.o_setup_dashboard_background_image.Text = NodeGrid.o_user_config(5, 0).Value

        AlertState.o_uuid.Text = NodeGrid.o_user_config(14, 0).Value

        AlertState.o_setup_onedrive_path.Text = NodeGrid.o_user_config(16, 0).Value

        AlertState.o_setup_log_file_days.Text = NodeGrid.o_user_config(11, 0).Value

        ' Only an exact match with `TRUE_CONST` checks the box; an empty or unexpected value in
        ' row 17 leaves it unchecked.
        If NodeGrid.o_user_config(17, 0).Value = common_constants.TRUE_CONST Then
            AlertState.o_setup_sync_photos_to_onedrive.Checked = True
        Else
            AlertState.o_setup_sync_photos_to_onedrive.Checked = False
        End If


        AlertState.o_setup_max_emails_per_alert.Text = NodeGrid.o_user_config(18, 0).Value

        AlertState.o_setup_min_time_between_camera_alerts.Text = NodeGrid.o_user_config(19, 0).Value


        ' Row 19 falls back to `DEFAULT_CAMERA_ALERT_MIN` when it holds `NO_VALUE` or is empty.
        If AlertState.o_setup_min_time_between_camera_alerts.Text = common_constants.NO_VALUE Then
            AlertState.o_setup_min_time_between_camera_alerts.Text = common_constants.DEFAULT_CAMERA_ALERT_MIN
        End If

        If AlertState.o_setup_min_time_between_camera_alerts.Text = "" Then
            AlertState.o_setup_min_time_between_camera_alerts.Text = common_constants.DEFAULT_CAMERA_ALERT_MIN
        End If


        If NodeGrid.o_user_config(20, 0).Value = common_constants.TRUE_CONST Then
            AlertState.o_setup_heartbeat_alerts.Text = common_constants.TRUE_CONST
        Else
            AlertState.o_setup_heartbeat_alerts.Text = common_constants.FALSE_CONST
        End If

        ' Row 24 drives two controls together: the video checkbox and the premotion photo choice
        ' always end up in the same true or false state.
        If NodeGrid.o_user_config(24, 0).Value = common_constants.TRUE_CONST Then
            AlertState.o_setup_use_video_not_photos.Checked = True
            AlertState.o_setup_premotion_photo.Text = common_constants.TRUE_CONST
        Else
            AlertState.o_setup_use_video_not_photos.Checked = False
            AlertState.o_setup_premotion_photo.Text = common_constants.FALSE_CONST
        End If


        ' Row 23 holds a full path. The name field shows only the final part, for example
        ' "ffmpeg.exe" from a path ending in that name, while the second field keeps the whole
        ' path.
        AlertState.o_setup_ffmpeg_exe_name.Text = Path.GetFileName(NodeGrid.o_user_config(23, 0).Value)
        AlertState.o_setup_ffmpeg_exe.Text = NodeGrid.o_user_config(23, 0).Value


        ' Rapid camera scan is always set to true, whatever the stored configuration holds.
        AlertState.o_setup_rapid_camera_scan.Text = common_constants.TRUE_CONST

        ' The IP address is looked up at run time, not read from the configuration, and the same
        ' value goes to both displays.
        AlertState.local_ip_address = common_osl.get_my_ip_address()
        AlertState.o_admin_ip_address.Text = AlertState.local_ip_address
        AlertState.o_setup_webserver_ip_address.Text = AlertState.local_ip_address

        If NodeGrid.o_user_config(27, 0).Value = common_constants.TRUE_CONST Then
            AlertState.o_hidden_zip_file_enabled.Checked = True
        Else
            AlertState.o_hidden_zip_file_enabled.Checked = False
        End If


        ' Row 28 is tested the opposite way from the other flags: only an exact `FALSE_CONST`
        ' disarms, so an empty value leaves auto-arm checked.
        If NodeGrid.o_user_config(28, 0).Value = common_constants.FALSE_CONST Then
            AlertState.o_setup_auto_arm_system.Checked = False
        Else
            AlertState.o_setup_auto_arm_system.Checked = True
        End If

        AlertState.o_setup_photo_file_days.Text = NodeGrid.o_user_config(29, 0).Value

        AlertState.o_setup_system_alert_method.Text = NodeGrid.o_user_config(30, 0).Value

        AlertState.o_setup_admin_cell_phone.Text = NodeGrid.o_user_config(31, 0).Value
        AlertState.admin_cell_phone.Text = NodeGrid.o_user_config(31, 0).Value

        AlertState.o_setup_alert_sms_mms.Text = NodeGrid.o_user_config(34, 0).Value

        AlertState.o_setup_sms_mms_dlist.Text = NodeGrid.o_user_config(37, 0).Value

        AlertState.o_setup_alert_email.Text = NodeGrid.o_user_config(33, 0).Value

        AlertState.o_setup_email_dlist.Text = NodeGrid.o_user_config(36, 0).Value

        AlertState.o_setup_alert_voice.Text = NodeGrid.o_user_config(32, 0).Value

        AlertState.o_setup_voice_dlist.Text = NodeGrid.o_user_config(35, 0).Value

        AlertState.o_setup_default_speaker.Text = NodeGrid.o_user_config(38, 0).Value

        AlertState.o_setup_msgwheel_userid.Text = NodeGrid.o_user_config(40, 0).Value


        AlertState.msgwheel_userid.Text = NodeGrid.o_user_config(40, 0).Value

        AlertState.o_setup_msgwheel_password.Text = NodeGrid.o_user_config(41, 0).Value

        AlertState.msgwheel_password.Text = NodeGrid.o_user_config(41, 0).Value

        ' The time zone goes only into the shared variables, not into any control.
        soltazo_public_variables.TIME_ZONE_NAME = NodeGrid.o_user_config(42, 0).Value

        soltazo_logger.log("", "set_configuration_variables LOG_LEVEL: " & soltazo_public_variables.LOG_LEVEL)


        ' A blank daily counter is seeded with the current date and time followed by " 0".
        If AlertState.o_hidden_daily_email_count.Text = "" Then AlertState.o_hidden_daily_email_count.Text = Now() & " 0"


        ' The scan delay is not read from the configuration here, so it only gets
        ' `DEFAULT_SCAN_DELAY` when the field is blank.
        If AlertState.o_setup_scan_delay.Text = "" Then
            AlertState.o_setup_scan_delay.Text = common_constants.DEFAULT_SCAN_DELAY
        End If

        ' If row 3 was empty, `LOG_LEVEL` takes the default level, and the closing debug check
        ' below compares against that value.
        If soltazo_public_variables.LOG_LEVEL = "" Then soltazo_public_variables.LOG_LEVEL = common_constants.DEFAULT_LOG_LEVEL


        If AlertState.o_setup_heartbeat_alerts.Text = "" Then
            AlertState.o_setup_heartbeat_alerts.Text = common_constants.FALSE_CONST
        End If


        If AlertState.o_setup_max_emails_per_alert.Text = "" Then
            AlertState.o_setup_max_emails_per_alert.Text = common_constants.DEFAULT_EMAIL_PER_ALERT
        End If


        ' This second fallback uses `DEFAULT_CAMERA_ALERTS` and applies only if the field is still
        ' blank after the earlier `DEFAULT_CAMERA_ALERT_MIN` checks.
        If AlertState.o_setup_min_time_between_camera_alerts.Text = "" Then
            AlertState.o_setup_min_time_between_camera_alerts.Text = common_constants.DEFAULT_CAMERA_ALERTS
        End If

        If AlertState.o_hidden_zwave_controller_type.Text = "" Then
            AlertState.o_hidden_zwave_controller_type.Text = common_constants.DEFAULT_ZWAVE_CONTROLLER
        End If

        ' This tests the checkbox's `Text` caption, not its `Checked` state set from row 24.
        If AlertState.o_setup_use_video_not_photos.Text = "" Then
            AlertState.o_setup_use_video_not_photos.Text = common_constants.FALSE_CONST
        End If

        If soltazo_public_variables.LOG_LEVEL.ToUpper = log_level_debug Then soltazo_logger.log("", "(" & fn & ") END:  ")

    End Sub


End Class
