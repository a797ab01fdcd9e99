' Runs an endless monitoring cycle for the form. Each pass re-reads the options, reconciles the
' saved system state, checks the license and, if the processor service reports Running, runs a
' fixed sequence of stages against the NodeGrid tables: update files, cloud sync, cameras, node
' scanner, bridges, alerts, audio/video and call audit. A force_application_update.txt marker in
' UPDATE_PATH replaces the whole work pass with a one-second sleep. A
' force_app_update_<assembly>.exe file holds the loop in ten-second sleeps at the end of a pass.
' Application.DoEvents is called throughout so the form keeps handling messages, and the End
' statements close the application when the service is not running.
Imports System.Threading
Imports System.IO

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has no normal return: the only exits written here are the End statements, reached when a
    ''' status check does not report Running.
    ''' </summary>
    Private Sub RunMonitorLoop()

        ' One iteration is one full pass. Its length in seconds, measured from
        ' processor_timer_start, is logged at debug level near the bottom.
        Do

            Dim processor_timer_start = Now

            Dim processor_activity_start As DateTime
            Dim processor_activity_end As TimeSpan
            ' Holds the name of the stage being run, so the scan-level catch can report which
            ' stage threw.
            Dim processor_activity As String
            Dim processor_scan_start As DateTime

            ' Work is done only while the force-update marker file is absent. Otherwise the pass
            ' only sleeps for one second before the end-of-pass steps.
            If File.Exists(UPDATE_PATH & "force_application_update.txt") = False Then

                Try

                    ' LOG_LEVEL is upper-cased before comparing, so "debug", "Debug" and "DEBUG"
                    ' all turn on the debug messages.
                    If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Reading OPTIONS file.")
                    read_ini_file()

                    ' Takes a copy of the four flags as read_ini_file left them, so they can be
                    ' compared with the values read_system_state loads next.
                    Dim var_system_enabled = SYSTEM_ENABLED
                    Dim var_alerts_enabled = ALERTS_ENABLED
                    Dim var_cameras_enabled = CAMERAS_ENABLED
                    Dim var_events_enabled = EVENTS_ENABLED

                    read_system_state()

                    ' Any one flag that differs sets the marker to -1. For example, options giving
                    ' ALERTS_ENABLED as -1 and a saved state of 0 leads to saving the state,
                    ' refreshing the configuration list and pushing a cloud update. If all four
                    ' match, none of these three calls run.
                    Dim system_state_change As Integer = 0
                    If var_system_enabled <> SYSTEM_ENABLED Then system_state_change = -1
                    If var_alerts_enabled <> ALERTS_ENABLED Then system_state_change = -1
                    If var_cameras_enabled <> CAMERAS_ENABLED Then system_state_change = -1
                    If var_events_enabled <> EVENTS_ENABLED Then system_state_change = -1
                    If system_state_change = -1 Then
                        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Saving system state to match options file...")
                        save_system_state()

                        update_configuration_list("o_configuration_list")
                        update_cloud("")
                    End If

                    ' The license is checked on every pass, before any scanning, using the
                    ' remaining-day count that the check below reads.
                    validate_license()

                    ' Zero or negative remaining days stops both the main and the handshake
                    ' services. The message is written at DEBUG level whatever LOG_LEVEL is, and
                    ' the pass still goes on to the service status check below.
                    If LICENSE_DAYS_REMAINING <= 0 Then
                        soltazo_logger.log("DEBUG", "LICENSE HAS EXPIRED. THE SERVICE WILL BE TEMPORARILY SHUTDOWN")
                        stop_service(service_name)
                        stop_service(service_name_handshake)
                    End If

                    Application.DoEvents()

                    ' Paired with ReleaseBuffer after the service-status block. An exception
                    ' before this line skips both calls, and End skips the release.
                    AllocateBuffer()

                    Dim service_status As String
                    Try

                        ' With a debugger attached the status is forced to Running, so scanning
                        ' goes ahead whatever the real state of the service.
                        If Debugger.IsAttached Then
                            service_status = "Running"
                        Else
                            service_status = get_service_status(service_name)
                        End If

                        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Processor service status: " & service_status)
                        ' Upper-cased so that any casing of "running" from get_service_status
                        ' counts as Running.
                        If service_status.ToUpper = "RUNNING" Then
                            Try

                                '***********************************************************************************************
                                ' SERVICE IS RUNNING, DO SOME SCANNING
                                '***********************************************************************************************
                                Application.DoEvents()

                                ' These start-up helpers run on every pass that gets this far,
                                ' before the update-folder check and the scan stages.
                                ProcessUpdateFile()
                                start_winsock_com()
                                start_device_scanners()
                                MonitorProcess("skybell")
                                MonitorProcess("subnet_scanner")
                                MonitorProcess("amcrest_scanner")
                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating update folder...")
                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Searching for application update files...")

                                ' Looks for a file in the update folder whose name starts with
                                ' UPD_ and ends in .ZIP, ignoring case: "upd_7.zip" matches,
                                ' "UPD_7.rar" does not.
                                Dim foundFiles() As String = Directory.GetFiles(soltazo_public_variables.UPDATE_PATH)
                                For Each strFile As String In foundFiles
                                    Application.DoEvents()
                                    If (Path.GetFileName(strFile).ToUpper.StartsWith("UPD_", StringComparison.Ordinal) And Path.GetExtension(strFile).ToUpper = ".ZIP") Then
                                        ' Not binds tighter than Or, so this reads as (player not
                                        ' running) Or (debugger attached). The first matching file
                                        ' triggers one save_app_update_file call, and the loop
                                        ' then stops.
                                        If Not IsProcessRunning("SOLTAZO Video Player.exe") Or Debugger.IsAttached Then
                                            save_app_update_file("", "Update file found")
                                            Exit For
                                        End If

                                    End If

                                Next

                                'ENUMERATE CONFIGURATION FILES TO SCAN FOR
                                '**************************************************8
                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating configuration files...")

                                'ENUMERATE ENABLED SCANNERS
                                '************************************************************************************************
                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating enabled scanners...")

                                ' These branches only log the current flags. -1 is the enabled
                                ' value tested throughout this method.
                                If soltazo_public_variables.SYSTEM_ENABLED = -1 Then
                                    If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "SYSTEM ENABLED: ON/TRUE")
                                    If soltazo_public_variables.CAMERAS_ENABLED = -1 Then
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "-- CAMERA ENABLED: ON/TRUE")
                                    Else
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "-- CAMERA DISABLED: OFF/FALSE")
                                    End If

                                    If soltazo_public_variables.ALERTS_ENABLED = -1 Then
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "-- ALERTS ENABLED: ON/TRUE")
                                    Else
                                        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "-- ALERTS DISABLED: OFF/FALSE")
                                    End If

                                Else
                                    If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "SYSTEM DISABLED: OFF/FALSE")
                                End If

                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "---------------------------------------------------------------")

                                '***********************************************************************************************
                                ' BEGIN SCANNER LOOP
                                '***********************************************************************************************
                                processor_scan_start = Now

                                processor_activity = ""
                                ' Saved before the stages run, so a later check can tell whether
                                ' this pass added any critical errors.
                                Dim critical_error_count_start As Integer = critical_error_count

                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "STARTING SCANNING...")

                                ' Status is checked a second time just before scanning. A service
                                ' that stopped since the first check leads to End below.
                                If System.Diagnostics.Debugger.IsAttached Then
                                    service_status = "Running"
                                Else
                                    service_status = get_service_status(service_name)
                                End If

                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Processor service status: " & service_status)

                                If service_status.ToUpper = "RUNNING" Then

                                    ' While o_startup is checked, every scan stage is skipped, but
                                    ' the critical-error reset after this block still runs.
                                    If o_startup.Checked = False Then

                                        Try

                                            ' On a first scan, each grid row with a non-empty
                                            ' column 0 has column 7 copied into column 16 and
                                            ' column 36 set to "Offline". Rows with an empty
                                            ' column 0 are left unchanged.
                                            If o_first_scan.Checked = True Then
                                                processor_activity = "FIRST SCAN OF THE DAY"

                                                processor_activity_start = Now
                                                For iCtr = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                    Application.DoEvents()
                                                    If NodeGrid.o_node_list.Item(0, iCtr).Value <> "" Then
                                                        NodeGrid.o_node_list.Item(16, iCtr).Value = NodeGrid.o_node_list.Item(7, iCtr).Value
                                                        NodeGrid.o_node_list.Item(36, iCtr).Value = "Offline"
                                                    End If
                                                Next
                                                Application.DoEvents()
                                                processor_activity_end = Now - processor_activity_start
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating Grid Nodes: " & vbTab & vbTab)
                                            End If

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating Cloud Nodes...")

                                            processor_activity = "UPDATE CLOUD BEFORE SCAN"
                                            processor_activity_start = Now
                                            ' ProcessUpdateFiles is called in both its argument
                                            ' form and its no-argument form, and only then is the
                                            ' cloud updated.
                                            Dim ret As Object = ""
                                            ProcessUpdateFiles(ret)
                                            ProcessUpdateFiles()
                                            update_cloud("")
                                            processor_activity_end = Now - processor_activity_start
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Updating Grid/Cloud Status: " & vbTab & vbTab)

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating Camera Nodes...")

                                            processor_activity = "CAMERA SCANS"
                                            processor_activity_start = Now

                                            ' Camera monitor clean-up runs only when
                                            ' CAMERAS_ENABLED is exactly -1. The stage timing is
                                            ' recorded either way.
                                            If soltazo_public_variables.CAMERAS_ENABLED = -1 Then
                                                CleanUpCameraMonitors()
                                            End If

                                            processor_activity_end = Now - processor_activity_start
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Camera Scan: " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Completing camera scan")
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Starting node scanner")

                                            ' o_timer_scanner gates the node scan here and also
                                            ' the audio/video and camera/node alert stages further
                                            ' down.
                                            If o_timer_scanner.Checked = True Then
                                                processor_activity_start = Now
                                                processor_activity = "NODE SCANS"
                                                Dim scan_time_start = Now

                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Run synchronous scanning")

                                                start_scanner()

                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Name Scan: " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)

                                                Application.DoEvents()
                                                processor_activity_end = Now - processor_activity_start
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Node Scan: " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)

                                            End If

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Completing node scan")

                                            ' Bridge processing runs on every scan, whatever the
                                            ' state of the scanner checkbox.
                                            proc_bridges()

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Updating cloud after scan")
                                            ' Update files are processed and the cloud updated
                                            ' again, so results from the node scan and the bridges
                                            ' are sent before the controller checks.
                                            ProcessUpdateFiles()
                                            update_cloud("")

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Checking for app update") 'CATCHES A WHEN THE SERVICE FORCES AN UPDATE RESTART APPLICATION

                                            ' Controllers are checked only while the marker file
                                            ' is absent and more than 300 seconds have passed
                                            ' since last_zwave_controller_check. A gap of 301
                                            ' seconds runs the checks, and a gap of 300 does not.
                                            If Dir(UPDATE_PATH & "force_application_update.txt", vbNormal) = "" Then
                                                If DateDiff(DateInterval.Second, last_zwave_controller_check, Now) > 300 Then

                                                    For iCtr = 0 To NodeGrid.o_controller_list.Rows.Count - 1
                                                        ' Each controller row's column 0 value is passed to
                                                        ' check_bridge_status. The timestamp is reset only
                                                        ' after every row has been handled.
                                                        check_bridge_status(NodeGrid.o_controller_list.Item(0, iCtr).Value)

                                                    Next

                                                    last_zwave_controller_check = Now
                                                End If
                                            End If

                                            update_alerts()

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Audio/Video Scanning")

                                            If o_timer_scanner.Checked = True Then

                                                processor_activity = "AUDIO/VIDEO SCAN"

                                                processor_activity_start = Now

                                                ' Here the flag is compared with True, where the
                                                ' other tests use -1. For a numeric value, VB treats
                                                ' True as -1 in this comparison.
                                                If soltazo_public_variables.SYSTEM_ENABLED = True Then
                                                    start_audio_video()
                                                End If

                                                Application.DoEvents()
                                                processor_activity_end = Now - processor_activity_start
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Audio/Video Scan: " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab)
                                            End If

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Load Assigned Nodes List")

                                            ' A second first-scan step, placed after the scans,
                                            ' sets column 36 back to "Offline" for every named
                                            ' row. Unlike the earlier step, it does not touch
                                            ' column 16.
                                            If o_first_scan.Checked = True Then
                                                processor_activity = "ASSIGNED NODES LOADER"

                                                processor_activity_start = Now
                                                For iCtr = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                    Application.DoEvents()
                                                    If NodeGrid.o_node_list.Item(0, iCtr).Value <> "" Then
                                                        NodeGrid.o_node_list.Item(36, iCtr).Value = "Offline"
                                                    End If
                                                Next
                                                Application.DoEvents()

                                                processor_activity_end = Now - processor_activity_start
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Enumerating Assigned Nodes: " & vbTab & vbTab)
                                            End If

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Proc camera/node alert states")

                                            If o_timer_scanner.Checked = True Then

                                                processor_activity = "CAMERA/NODE ALERTS"
                                                processor_activity_start = Now

                                                ' Camera and node alert states are worked out from
                                                ' the node list only when the scanner checkbox is
                                                ' on.
                                                ProcessNodeList()

                                                Application.DoEvents()
                                                processor_activity_end = Now - processor_activity_start
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Update Camera/Node Alerts: " & vbTab)
                                            End If

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Enumerating alerts...")

                                            processor_activity = "UPDATE SENSOR STATUSES"

                                            processor_activity_start = Now

                                            ' A third round of update-file processing and cloud
                                            ' update, so sensor states changed by the alert stage
                                            ' are sent out within the same pass.
                                            ProcessUpdateFiles()
                                            update_cloud("")
                                            Application.DoEvents()
                                            processor_activity_end = Now - processor_activity_start
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Updating Sensor Statuses: " & vbTab & vbTab)

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Load Audit List")

                                            processor_activity_start = Now

                                            processor_activity = "CALL AUDIT SCAN"

                                            ' The audit starts as allowed and is turned off when
                                            ' any of the three values is exactly 0. A value such
                                            ' as 1 still allows it, since only 0 is tested.
                                            Dim run_call_audit As Integer = -1
                                            If soltazo_public_variables.SYSTEM_ENABLED = 0 Then run_call_audit = 0
                                            If soltazo_public_variables.ALERTS_ENABLED = 0 Then run_call_audit = 0
                                            If check_internet_calls = 0 Then run_call_audit = 0
                                            If run_call_audit = -1 Then
                                                insteon_call_activity()
                                            End If

                                            processor_activity_end = Now - processor_activity_start
                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Audit Scan Updates: " & vbTab & vbTab)

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* Running email alerts")

                                            processor_activity = "UPDATE ALERTS"

                                            ' First-scan mode is cleared only here, at the end of
                                            ' a pass with no exceptions. If an earlier stage
                                            ' throws, the box stays checked and the next pass
                                            ' repeats the first-scan steps.
                                            If o_first_scan.Checked = True Then
                                                processor_activity_start = Now
                                                o_first_scan.Checked = False
                                                processor_activity_end = Now - processor_activity_start
                                                If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Disabling First Scan: " & vbTab & vbTab)
                                            End If

                                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "Debug* End Processor Scan")

                                        Catch ex As Exception
                                            ' The logged text carries only the stage name. The
                                            ' exception details go to try_catch_error together
                                            ' with the account, admin email, cloud flag and error
                                            ' counters.
                                            soltazo_logger.log("ERROR", "An error occurred on the last scan. LAST ACTIVITY= " & processor_activity & ": " & vbTab & " ERROR: ")

                                            try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "An error occurred on the last scan. LAST ACTIVITY=" & processor_activity, Err.Number, Err.Description, "NOTICE", ex.ToString)

                                        End Try
                                    End If

                                    ' If this pass added no critical errors, the count is reset to
                                    ' zero. For example, a start of 3 that is still 3 becomes 0,
                                    ' while a count that rose to 4 is kept.
                                    If critical_error_count = critical_error_count_start Then
                                        critical_error_count = 0
                                    End If

                                Else
                                    End
                                End If

                            Catch ex As Exception
                                ' Any exception outside the stage block is logged, and the pass
                                ' goes on to ApplyUpdates.
                                soltazo_logger.log("ERROR", "An error occurred in child-1 : " & vbTab & " ERROR: " & ex.ToString)

                            End Try
                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "---------------------------------------------------------------")
                            ' Runs after every pass where the service was Running, even when the
                            ' scan block threw.
                            ApplyUpdates()

                        Else
                            Application.DoEvents()

                            ' This message is written only at debug level, then End closes the
                            ' application at once.
                            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "SOLTAZO PROCESSOR SERVICE IS NOT RUNNING. THE APPLICATION WILL NOW CLOSE.")
                            End
                            Application.DoEvents()
                        End If
                    Catch ex As Exception
                        ' Exceptions from the status lookup are logged, and the pass still reaches
                        ' ReleaseBuffer.
                        soltazo_logger.log("ERROR", "An error occurred in child-1 with service status: " & vbTab & " ERROR: " & ex.ToString)

                    End Try

                    ReleaseBuffer()

                Catch ex As Exception
                    ' A failure in the options, state or license steps ends the work for this
                    ' pass. The end-of-pass steps below still run.
                    soltazo_logger.log("ERROR", "Error reading options file: " & ex.ToString)

                End Try
            Else
                Thread.Sleep(1000)
                Application.DoEvents()
            End If

            ' The device XML is saved on every pass while no forced update is pending.
            If Dir(UPDATE_PATH & "force_application_update.txt", vbNormal) = "" Then
                save_device_xml("Updated At Beginning of Each Loop")
                processor_activity_end = Now - processor_scan_start
            End If

            Application.DoEvents()

            Dim interval_end = Now
            ' DateDiff counts whole-second boundaries between the start and end of the pass, so a
            ' pass just under one second can log 0 or 1.
            Dim interval As Long = DateDiff(DateInterval.Second, processor_timer_start, interval_end)
            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("DEBUG", "SOLTAZO SCAN LOOP: " & interval)

            ' While a file named force_app_update_ followed by this assembly's name and .exe
            ' exists in the update folder, the loop waits in 10-second steps before starting
            ' another pass.
            Do While File.Exists(UPDATE_PATH & "force_app_update_" & My.Application.Info.AssemblyName & ".exe") = True
                Thread.Sleep(10000)

                Application.DoEvents()
            Loop


        Loop

    End Sub

End Class
