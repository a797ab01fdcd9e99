' Keeps the helper processes around the main form in step with the node list on frm_Data: the
' camera monitor, the per-camera ip_cctv programs and the device scanners. Active camera rows are
' those whose column 27 holds "-1" and whose column 13 is IPPCAM or IPCAM. The camera methods scan
' the grid for these rows and call Application.DoEvents on each row, so the form keeps responding
' during the scan. Processes are found by upper-casing the listed_process_name result and
' searching it for a fixed name fragment. Failures in the camera monitor methods go to
' try_catch_error with the account and error counters, and the debug log lines are written only
' when LOG_LEVEL is DEBUG in any letter case.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Private Sub HandleFormEvent(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Starts camera_monitor.exe from APPLICATION_XML_FILE_PATH with ENCRYPTED_UPDATE_PATH as its
    ''' arguments, but only when three things hold: at least one active camera row exists, the exe
    ''' is present, and no process with its base name is running. A second call while the monitor
    ''' runs therefore does nothing.
    ''' </summary>
    Private Sub LaunchUpdater(ByVal window_mode As Object)
        Dim processinfo = New ProcessStartInfo
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [LaunchUpdater] ")

        Dim path As String = APPLICATION_XML_FILE_PATH & "camera_monitor.exe"
        ' only start the camera monitor when an active camera is configured
        Dim cam_found As String = False
        ' The loop does not stop at the first match; one qualifying row is enough to set the flag.
        For row As Integer = 0 To My.Forms.frm_Data.o_node_list.Rows.Count - 1
            Application.DoEvents()
            If My.Forms.frm_Data.o_node_list.Item(27, row).Value = "-1" Then
                Dim temp_entity_type = My.Forms.frm_Data.o_node_list.Item(13, row).Value
                If temp_entity_type = "IPPCAM" OrElse temp_entity_type = "IPCAM" Then
                    cam_found = True
                End If
            End If
        Next

        If cam_found Then
            Try
                ' Dir$ returns an empty string when the file is absent, so a missing exe is
                ' skipped without raising an error.
                If Dir$(path) <> "" Then
                    processinfo.FileName = path
                    If Not IsProcessRunning(System.IO.Path.GetFileNameWithoutExtension(processinfo.FileName)) Then
                        processinfo.Arguments = ENCRYPTED_UPDATE_PATH
                        ' Any window_mode other than MIN or NORMAL leaves the default window style
                        ' of the ProcessStartInfo.
                        Select Case window_mode
                            Case "MIN"
                                processinfo.WindowStyle = ProcessWindowStyle.Minimized
                            Case "NORMAL"
                                processinfo.WindowStyle = ProcessWindowStyle.Normal
                        End Select
                        Process.Start(processinfo)
                        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [LaunchUpdater] - started ")
                    End If
                End If
            Catch ex As Exception
                try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "IN FILE [MAIN] METHOD [LaunchUpdater]", ex.ToString)
            End Try
        End If

        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [LaunchUpdater] ")

    End Sub

    ''' <summary>
    ''' Unlike LaunchUpdater, this kills every running camera monitor and starts a fresh one. It
    ''' does this only while a devicemanager process is running, and it ignores the camera rows.
    ''' </summary>
    Public Sub restart_CamMon()
        Dim processinfo = New ProcessStartInfo
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_CamMon] ")

        ' make sure camera monitor is running
        If IsProcessRunning("devicemanager") = True Then
            Dim path As String = APPLICATION_XML_FILE_PATH & "camera_monitor.exe"
            ' find camera monitor processes
            Dim myProcesses As Process() = Process.GetProcesses()
            For Each each_proc As Process In myProcesses
                If listed_process_name(each_proc).ToUpper.IndexOf("CAMERA_MONITOR") > -1 Then
                    ' The body ends with Exit While, so it runs at most once per process and works
                    ' as a re-check that devicemanager is still running before each kill.
                    While (IsProcessRunning("devicemanager") = True)
                        each_proc.Kill()
                        Exit While
                    End While
                End If
            Next

            Try
                ' No running check is made here because the old instances were just killed, and
                ' the new instance always opens in a normal window.
                If Dir$(path) <> "" Then
                    processinfo.FileName = path
                    processinfo.Arguments = ENCRYPTED_UPDATE_PATH
                    processinfo.WindowStyle = ProcessWindowStyle.Normal
                    Process.Start(processinfo)
                    If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_CamMon] - restarted ")
                End If
            Catch ex As Exception
                try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "IN FILE [MAIN] METHOD [restart_CamMon]", ex.ToString)
            End Try
        End If

        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_CamMon] ")

    End Sub
    ''' <summary>
    ''' Brings the ip_cctv camera processes back in line with the active camera rows, but only when
    ''' no debugger is attached and CAMERAS_ENABLED is -1.
    ''' </summary>
    Private Sub CleanUpCameraMonitors()
        Dim processinfo = New ProcessStartInfo
        Dim strData(99) As String
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_cams] ")


        ' this function restarts cams if one is not running
        If System.Diagnostics.Debugger.IsAttached Then

        Else
            If CAMERAS_ENABLED = -1 Then

                Dim cam_count As Integer = 0
                For row As Integer = 0 To My.Forms.frm_Data.o_node_list.Rows.Count - 1
                    Application.DoEvents()
                    If My.Forms.frm_Data.o_node_list.Item(27, row).Value = "-1" Then
                        Dim temp_entity_type = My.Forms.frm_Data.o_node_list.Item(13, row).Value
                        If temp_entity_type = "IPPCAM" OrElse temp_entity_type = "IPCAM" Then
                            cam_count += 1
                        End If
                    End If
                Next


                Dim running_cams As Integer = 0
                ' find camera monitor processes
                Dim myProcesses As Process() = Process.GetProcesses()
                For Each each_proc As Process In myProcesses
                    If listed_process_name(each_proc).ToUpper.IndexOf("IP_CCTV") > -1 Then
                        running_cams += 1
                    End If
                Next
                ' Example: three active camera rows but two ip_cctv processes gives 3 <> 2, so
                ' every row is checked. Equal counts skip all the repair work, whichever cameras
                ' the running processes belong to.
                If cam_count <> running_cams Then
                    For row As Integer = 0 To My.Forms.frm_Data.o_node_list.Rows.Count - 1
                        Application.DoEvents()
                        ' An exception on one row is swallowed, so the remaining rows are still
                        ' checked.
                        Try
                            If My.Forms.frm_Data.o_node_list.Item(27, row).Value = "-1" Then
                                Dim temp_entity_type = My.Forms.frm_Data.o_node_list.Item(13, row).Value
                                If temp_entity_type = "IPPCAM" OrElse temp_entity_type = "IPCAM" Then

                                    ' pid is a flag, not a process id: 0 means no running ip_cctv
                                    ' belongs to this row, and -1 means one was found.
                                    Dim pid As Short = 0
                                    Dim myProcesses1 As Process() = Process.GetProcesses()
                                    For Each each_proc1 As Process In myProcesses1
                                        If listed_process_name(each_proc1).ToUpper.IndexOf("IP_CCTV") > -1 Then
                                            ' The command line of each ip_cctv process is read
                                            ' through WMI's Win32_Process class, looked up by the
                                            ' process id.
                                            Dim searcher1 As New System.Management.ManagementObjectSearcher(
                                              "SELECT * FROM Win32_Process WHERE ProcessID = " & CInt(each_proc1.Id))
                                            For Each mo As System.Management.ManagementObject In searcher1.Get()
                                                ' The camera identifier is the text between the
                                                ' first and second "~" of the command line, compared
                                                ' with column 12 of the row after quotes are removed
                                                ' from both. A command line without "~" throws here,
                                                ' and the row's Catch then skips that row.
                                                Dim cl() As String = CStr(mo("CommandLine")).Split(Chr(126))
                                                If cl(1).Replace("""", "") = My.Forms.frm_Data.o_node_list.Item(12, row).Value.Replace("""", "") Then
                                                    pid = -1
                                                    Exit For
                                                End If
                                            Next
                                            If pid = -1 Then
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    ' For a camera with no matching process, the ip_cctv.exe under
                                    ' UPDATE_PATH\cameras\<column 12 value>\ocv\ is deleted if it
                                    ' exists.
                                    If pid = 0 Then
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_cams] - Restarting CAM = " & My.Forms.frm_Data.o_node_list.Item(12, row).Value)
                                        Dim path As String = UPDATE_PATH & "cameras\" & My.Forms.frm_Data.o_node_list.Item(12, row).Value.Replace("""", "") & "\ocv\ip_cctv.exe"
                                        If Dir$(path) <> "" Then
                                            Kill(path)
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    Next


                    ' start_supervisor runs once, after all rows are processed, and only when the
                    ' counts differed.
                    start_supervisor()


                End If
            End If
        End If

        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_cams] ")


    End Sub

    Public Sub restart_scanner()
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_scanner]")

        ' call to shut scanners down
        Dim myProcesses1 As Process() = Process.GetProcesses()
        ' All scanner processes (soltazo_device_status_monitor, the program start_device_scanners
        ' launches) are killed, and their end awaited, before start_device_scanners is called, so
        ' no old instance is still running when it starts.
        For Each each_proc1 As Process In myProcesses1
            If listed_process_name(each_proc1).ToUpper.IndexOf("SOLTAZO_DEVICE_STATUS_MONITOR") > -1 Then
                each_proc1.Kill()
                ' Each killed process gets up to 5000 ms to exit. The loop moves on after that
                ' time even if the process is still alive.
                each_proc1.WaitForExit(5000)
            End If
        Next

        start_device_scanners()
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", "DEBUG STATEMENT IN FILE [MAIN] METHOD [restart_scanner]")

    End Sub

End Class
