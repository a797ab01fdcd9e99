' Runs the scanner's endless polling loop. Each pass checks that the scanner service and the
' watchdog process are both up. When the marker file in the update folder exists, it runs the
' first-scan reset and/or the timer scan, checks parameters and saves the scanned data to XML. A
' failed health check ends the whole program. Each pass then times itself, sleeps for
' base_scan_delay seconds, waits while a scanner update executable is present, and jumps back to
' the start.
Imports System.IO

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pause between passes, in seconds; it is multiplied by 1000 for Thread.Sleep, so 5 gives a
    ''' 5000 ms pause.
    ''' </summary>
    Public base_scan_delay As Integer
    ''' <summary>
    ''' Raised by other code; each pass compares it with a snapshot and sets it to 0 if the pass
    ''' added nothing.
    ''' </summary>
    Public critical_error_count As Integer
    ''' <summary>
    ''' When checked, a pass skips the scan work but still runs the health checks, timing and delay.
    ''' </summary>
    Friend WithEvents o_startup As System.Windows.Forms.CheckBox
    Friend WithEvents o_timer_scanner As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Never returns: control loops back through the label at the bottom, so the calling thread
    ''' stays in this method.
    ''' </summary>
    Private Sub scanner_tick()
Repeat_normal_Scan_:

        Dim new_scan_starttime As DateTime = Now
        Dim start_time As String

        Try
            Dim _k As String
            Dim _s As Integer

            ' Under a debugger the service and watchdog checks are bypassed; -1 is the numeric
            ' value of True in VB, so the comparison below passes.
            If Debugger.IsAttached Then
                _k = soltazo_windows_service.STATE_RUNNING
                _s = -1

            Else
                _k = soltazo_windows_service.get_service_status("SOLTAZO\Scanner")
                _s = IsProcessRunning("SOLTAZO_Watchdog")
            End If


            If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                soltazo_logger.log(SCAN_GROUP, "Scan Check St: " & _k)
            End If

            ' The service must be running and the watchdog present; otherwise the Else branch
            ' terminates the program.
            If _k = soltazo_windows_service.STATE_RUNNING And _s = True Then

                System.Windows.Forms.Application.DoEvents()

                If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                    soltazo_logger.log(SCAN_GROUP, "Begin Server_Scan")
                End If

                start_time = ""

                scanned_list.Items.Clear()
                ' Snapshot taken so that errors counted during this pass can be detected
                ' afterwards.
                Dim scanner_critical_error_count As Integer = critical_error_count


                ' Dir returns an empty string when the marker file is absent, so scanning runs
                ' only when the file exists or a debugger is attached.
                If Dir(soltazo_public_variables.UPDATE_PATH & "!!SCANNER_BACKUP.1", vbNormal) <> "" Or Debugger.IsAttached = True Then

                    If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                        soltazo_logger.log(SCAN_GROUP, "Checks begin")
                    End If
                    If o_startup.Checked = False Then

                        Try

                            Dim trig_time As DateTime
                            If o_first_scan.Checked = True Then
                                Dim fr As Object = ""
                                start_of_day_reset(fr)
                                If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                                    soltazo_logger.log(SCAN_GROUP, "Finger doesnt match expected LGid")
                                End If
                                start_time = "Fingerprint "

                                trig_time = Now
                                ' Rows with an empty first cell are skipped; for the others,
                                ' column 7 is copied into column 16 and column 36 is tagged.
                                For scan_x As Integer = 0 To frm_data.o_node_list.Rows.Count - 1
                                    System.Windows.Forms.Application.DoEvents()
                                    If frm_data.o_node_list.Item(0, scan_x).Value <> "" Then
                                        ' COPY TEST LEVEL TO SCAN LEVEL
                                        frm_data.o_node_list.Item(16, scan_x).Value = frm_data.o_node_list.Item(7, scan_x).Value
                                        frm_data.o_node_list.Item(36, scan_x).Value = "First Scan"
                                    End If
                                Next

                                System.Windows.Forms.Application.DoEvents()

                                Dim d2 As TimeSpan = Now - trig_time

                            End If
                            ' Independent of the first-scan option, so one pass can run both, with
                            ' the first-scan reset first.
                            If o_timer_scanner.Checked = True Then
                                If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                                    soltazo_logger.log(SCAN_GROUP, "Timer Check, phase: " & SCAN_GROUP)
                                End If
                                start_time = "Timer "

                                trig_time = Now
                                Scan_routine()

                                Dim d2 As TimeSpan = Now - trig_time
                            End If



                            Check_parameters()

                            generic.save_scanned_data_xml("")

                        Catch ex As Exception
                            ' start_time holds the label of the last phase begun, "Fingerprint "
                            ' or "Timer ", which shows where the failure happened; the exception
                            ' details are not logged.
                            soltazo_logger.log(SCAN_GROUP, "Scanner Function Error " & start_time & " ")
                        End Try

                    End If

                    ' check for increment in critical error
                    If scanner_critical_error_count = critical_error_count Then critical_error_count = 0

                Else

                    ' do not increment critical error because a backup is running or updating 
                    If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                        soltazo_logger.log(SCAN_GROUP, "Backup present, Scanner waiting.")
                    End If

                End If

                Application.DoEvents()

            Else
                Application.DoEvents()
                ' End stops the process at once, so this log line is the only record.
                soltazo_logger.log(SCAN_GROUP, "Scanner Service Monitor will restart system.")
                End
            End If
        Catch ex As Exception
            soltazo_logger.log(SCAN_GROUP, "Scanner Timer Error: " & ex.ToString)
        End Try


        Dim new_scan_stoptime As DateTime = Now
        Dim seconds As Integer

        Try
            ' Whole seconds from the pass start to its end; 9999 marks a failed calculation.
            seconds = DateDiff(DateInterval.Second, new_scan_starttime, new_scan_stoptime)
        Catch ex As Exception
            seconds = 9999
        End Try

        If frm_data.o_finger.Item(1, 0).Value = "Group E" Then

            Dim processName As String = "Watchdog"

            If IsProcessRunning(processName) Then
                ' The file name joins the date parts without zero padding, so minute 9 and second
                ' 5 give "95", followed by "_" and the scan group.
                common_file.save_generic_file(seconds, Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & "_" & SCAN_GROUP & ".log", soltazo_public_variables.UPDATE_PATH, "write")
            End If

        End If


        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "New_scan " & seconds)
        End If


        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log(SCAN_GROUP, "Scan timer delay started")
        End If

        ' Blocks this thread for the full delay; a delay of 0 starts the next pass at once.
        System.Threading.Thread.Sleep(base_scan_delay * 1000)

        ' While an updated executable waits in the Scanner_Update folder, the loop checks again
        ' every 10 seconds instead of scanning.
        Do While File.Exists(soltazo_public_variables.UPDATE_PATH & "Scanner_Update\" & My.Application.Info.AssemblyName & ".exe") = True

            System.Threading.Thread.Sleep(10000)
            Application.DoEvents()

        Loop

        GoTo Repeat_normal_Scan_

    End Sub

End Class
