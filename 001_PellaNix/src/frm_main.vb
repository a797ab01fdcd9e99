' Sets up one camera process from the first command-line argument, a "~"-separated value whose
' second part is the camera id and whose first part goes to set_path. It then reads the
' configuration, device specification and device XML files and walks frm_Data.o_node_list for rows
' whose column 12 equals the camera id. From each match it fills the manufacturer, model, image
' URL and camera-control fields, and it empties and recreates a temporary image folder. It also
' writes or checks a per-camera update file and points the file watcher at the update folder.
' Several branches stop the process with End, and every other path ends by calling
' start_main_scan.
Partial Public Class frm_main
    Inherits Form

    Private Sub frm_main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'This is the main program below
        Dim my_args(99) As String
        Dim split_arg(2) As String

        ' GetCommandLineArgs puts the executable path at index 0, so my_args(1) is the first real
        ' argument; with no argument that index throws, and the outer Catch logs before
        ' start_main_scan still runs.
        my_args = System.Environment.GetCommandLineArgs
        soltazo_public_variables.LOG_LEVEL = ""
        Try
            ' An empty first argument skips all setup but still reaches start_main_scan at the
            ' end.
            If my_args(1) = "" Then
            Else
                ' With only Case Else, this block always runs; the Select just groups it.
                Select Case 1
                    Case Else
                        ' For example "X~CAM1" gives split_arg(0) = "X" and CAMERA_ID = "CAM1"; an
                        ' argument without "~" makes split_arg(1) throw, which is caught by the
                        ' outer handler.
                        split_arg = my_args(1).Split("~")
                        CAMERA_ID = split_arg(1)
                        If CAMERA_ID = "" Then
                            End
                        Else
                            set_path(split_arg(0))
                            save_connectionstring_file(decrypt(4681))
                            ' The process ends only when both tests hold: the upper-cased host
                            ' name equals decrypt(44) and the startup path contains
                            ' decrypt(33656).
                            If System.Net.Dns.GetHostName.ToUpper = decrypt(44) And Application.StartupPath.ToUpper.IndexOf(decrypt(33656)) > -1 Then End
                            log("", "")
                            log("", decrypt(33755))
                            log("", decrypt(33784) & My.Application.Info.Version.ToString)
                            log("", decrypt(33821) & Application.StartupPath)
                            log("", decrypt(33852) & ENCRYPTED_UPDATE_PATH)
                            ' The three XML paths are set before the three read calls below.
                            Me.devices_xml = APPLICATION_XML_FILE_PATH & decrypt(33885)
                            Me.camera_xml = APPLICATION_XML_FILE_PATH & decrypt(33918)
                            Me.config_xml = APPLICATION_XML_FILE_PATH & decrypt(33977)
                            read_configuration_xml()
                            read_device_specification_xml()
                            read_device_xml()

                            Try
                                ' Every row is visited, and a failure in one row is logged and the
                                ' loop moves on. If several rows match the camera id, later rows
                                ' overwrite the fields set by earlier ones.
                                For iter = 0 To frm_Data.o_node_list.Rows.Count - 1
                                    Try
                                        If frm_Data.o_node_list(0, iter).Value <> "" Then
                                            Dim camera_key As String = frm_Data.o_node_list(49, iter).Value & decrypt(5253) & CAMERA_ID
                                            If frm_Data.o_node_list(12, iter).Value = CAMERA_ID Then
                                                Me.mfg_name = frm_Data.o_node_list(47, iter).Value
                                                Me.model = frm_Data.o_node_list(48, iter).Value
                                                Dim nv_counter As Integer = 0
                                                ' For these two manufacturer/model pairs the image
                                                ' URL comes straight from column 32; any other pair
                                                ' hands the form's fields to get_camera_info.
                                                If mfg_name = decrypt(34008) And model = decrypt(34015) Then nv_counter = -1
                                                If mfg_name = decrypt(6297) And model = decrypt(34034) Then nv_counter = -1
                                                If nv_counter = -1 Then
                                                    Me.get_image_url = frm_Data.o_node_list(32, iter).Value
                                                Else
                                                    get_camera_info("", mfg_name, model, pantilt, motion, get_image_url, move_up_start, move_up_stop, move_down_start, move_down_stop, move_left_start, move_left_stop, move_right_start, move_right_stop, motion_check, motion_set_value, motion_clear_value, preset_count, preset_go_1, preset_set_1, preset_go_2, preset_set_2, preset_go_3, preset_set_3, preset_go_4, preset_set_4, preset_go_5, preset_set_5, preset_go_6, preset_set_6)
                                                End If

                                                ' These detail lines are logged only when the
                                                ' upper-cased log_level equals decrypt(6787).
                                                If log_level.ToString.ToUpper = decrypt(6787) Then log("", decrypt(34059) & mfg_name)
                                                If log_level.ToString.ToUpper = decrypt(6787) Then log("", decrypt(34086) & model)
                                                If log_level.ToString.ToUpper = decrypt(6787) Then log("", decrypt(34117) & frm_Data.o_node_list(52, iter).Value)
                                                ' Column 0 sits between two fixed parts, so each
                                                ' node gets its own temporary folder.
                                                Me.image_temp_folder = APPLICATION_XML_FILE_PATH & decrypt(5804) & frm_Data.o_node_list(0, iter).Value & decrypt(10473)
                                                If log_level.ToString.ToUpper = decrypt(6787) Then log("", decrypt(34172) & image_temp_folder)
                                                ' Leftover files are deleted one by one, and a file
                                                ' that can't be deleted is silently skipped.
                                                If System.IO.Directory.Exists(image_temp_folder) Then
                                                    For Each myfile In System.IO.Directory.GetFiles(image_temp_folder)
                                                        Try
                                                            Kill(myfile)
                                                        Catch ex As Exception
                                                        End Try
                                                    Next
                                                End If
                                                Try
                                                    ' Dir with vbDirectory returns "" for a missing
                                                    ' folder, so MkDir runs only then, and its errors
                                                    ' are ignored.
                                                    If Dir(image_temp_folder, vbDirectory) = "" Then MkDir(image_temp_folder)
                                                Catch ex As Exception
                                                End Try
                                                ' When columns 27 and 13 match this pair, three
                                                ' placeholders in the URL are replaced by the values
                                                ' of columns 5, 28 and 29.
                                                If frm_Data.o_node_list(27, iter).Value = decrypt(34215) And frm_Data.o_node_list(13, iter).Value = decrypt(34220) Then
                                                    Me.get_image_url = get_image_url.Replace(decrypt(34233), frm_Data.o_node_list(5, iter).Value)
                                                    Me.get_image_url = get_image_url.Replace(decrypt(34256), frm_Data.o_node_list(28, iter).Value)
                                                    Me.get_image_url = get_image_url.Replace(decrypt(34269), frm_Data.o_node_list(29, iter).Value)
                                                End If

                                                Dim device_key As String = frm_Data.o_node_list(27, iter).Value & decrypt(5253) & frm_Data.o_node_list(13, iter).Value
                                                ' This replaces any URL built above with the text
                                                ' between the first and second "~" of column 32, so
                                                ' "a~b~c" gives "b". split_arg is reused here, so
                                                ' its earlier contents are lost.
                                                If frm_Data.o_node_list(27, iter).Value = decrypt(34215) And frm_Data.o_node_list(13, iter).Value = decrypt(34280) Then
                                                    Me.get_image_url = frm_Data.o_node_list(32, iter).Value
                                                    split_arg = get_image_url.Split("~")
                                                    get_image_url = split_arg(1)
                                                End If

                                                If frm_Data.o_node_list(27, iter).Value = decrypt(34008) And frm_Data.o_node_list(13, iter).Value = decrypt(34280) Then
                                                    Me.get_image_url = frm_Data.o_node_list(32, iter).Value
                                                    split_arg = get_image_url.Split("~")
                                                    get_image_url = split_arg(1)
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        log("", decrypt(34297))
                                    End Try
                                Next
                            Catch ex As Exception
                                log("", decrypt(34334))
                            End Try

                            ' A row count of exactly 1 is logged and ends the process; every other
                            ' count, including 0, continues.
                            If frm_Data.o_node_list.Rows.Count = 1 Then
                                log("", decrypt(34369))
                                End
                            Else
                                Me.Text = decrypt(34446) & CAMERA_ID
                                ' The update file name is built from the camera id, with each
                                ' decrypt(5339) replaced by decrypt(5333).
                                Dim upd_file_path As String = UPDATE_PATH & decrypt(34465) & CAMERA_ID.Replace(decrypt(5339), decrypt(5333)) & decrypt(34500)
                                ' A missing update file is created and stamped with the current
                                ' time.
                                If Dir(upd_file_path) = "" Then
                                    save_update_file(Now, upd_file_path)
                                Else
                                    ' An existing file ends this instance, unless the host name
                                    ' equals decrypt(44) and a debugger is attached.
                                    If Not (System.Net.Dns.GetHostName.ToUpper = decrypt(44) And System.Diagnostics.Debugger.IsAttached) Then End
                                End If
                                ' The watcher is given the update folder and a filter here but is
                                ' not enabled in this method.
                                Me.upd_filewatcher.Path = UPDATE_PATH
                                Me.upd_filewatcher.Filter = decrypt(34509)
                                ' The timer gets a 1000 ms interval but is left disabled.
                                t_scan_camera.Interval = 1000
                                t_scan_camera.Enabled = False
                                log("", decrypt(34520))
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Any setup failure is logged here, and execution still falls through to
            ' start_main_scan.
            log("", decrypt(34581))
        End Try
        log("", decrypt(34616))
        start_main_scan()
    End Sub
End Class
