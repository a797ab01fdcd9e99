' Launches separate copies of the device status monitor executable, one per scanner module, for
' each module that the node grid asks for and that is not already running. First, column 27 of
' every populated node row is read into a set of per-module flags. Next, WMI returns the command
' line of each running monitor process, and every module named there is marked as active. Each
' module that is wanted but not active is then started from one shared ProcessStartInfo. Its
' arguments carry the encrypted update path and the module name, joined by a tilde. Before each
' step the method rewrites update_file_response, so any error report names the step that failed.
Imports System.Management

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Calling this again does not start duplicates as long as each started monitor is still alive,
    ''' because a module named in a running monitor's command line is skipped. Nothing is returned.
    ''' Every failure is reported through soltazo_trycatch.try_catch_error and then swallowed. When
    ''' the monitor executable is missing, the method only writes debug log lines.
    ''' </summary>
    Public Sub start_device_scanners()
        ' One start-info object serves every launch. FileName is set once below and only Arguments
        ' changes per module, so each launch overwrites the previous module's arguments.
        Dim startInfo As New Diagnostics.ProcessStartInfo()
        ' LOG_LEVEL is upper-cased before comparing, so any casing of debug turns on the detailed
        ' log lines around each launch.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "starting device scanners.")
        End If
        ' Holds the module name for the launch in progress. It becomes the text after the tilde in
        ' the arguments and the name written to the log.
        Dim current_exec_path As String
        ' Each *_exists flag records that some node row asks for that module. Each status integer
        ' stays 0 until a running monitor is found for its module, and then becomes -1. A module
        ' is launched only when its flag is True and its status is still 0.
        Dim usb_update_exists As Boolean = False

        ' VB starts these integer locals at 0. The status names do not follow the module names:
        ' usb_device_status belongs to keba_scanner, usb_network_status to power_scanner,
        ' usb_sensors_status to sensors_scanner, and dev_module_status to clicker_scanner.
        Dim usb_device_status As Integer
        Dim usb_network_status As Integer
        Dim usb_sensors_status As Integer
        Dim dev_module_status As Integer

        Dim clicker_scanner_exists As Boolean = False
        Dim keyboard_scanner_exists As Boolean = False
        Dim keyboard_scanner_status As Integer
        Dim keba_scanner_exists As Boolean = False
        Dim power_scanner_exists As Boolean = False
        Dim sensors_scanner_exists As Boolean = False
        Dim kss_scanner_exists As Boolean = False
        Dim kss_scanner_status As Integer

        Dim occupancy_scanner_exists As Boolean = False
        Dim occupancy_scanner_status As Integer
        Dim network_bypass_scanner_exists As Boolean = False
        Dim network_bypass_scanner_status As Integer
        ' selvelio_controller has a status but no exists flag of its own. Its launch is paired
        ' with new_update_exists instead.
        Dim selvelio_controller_status As Integer

        Dim azuga_scanner_exists As Boolean = False
        Dim azuga_scanner_status As Integer
        Dim pop_scanner_exists As Boolean = False
        Dim pop_scanner_status As Integer

        Dim new_update_exists As Boolean = False
        ' A breadcrumb, not a result. Each step overwrites it, and the no-arguments report and
        ' both catch blocks pass its current value to try_catch_error, so the error record shows
        ' the last step reached.
        Dim update_file_response As String = "none"
        Dim update_file_path As String
        '------------------------------------------------------------------------------------------------------------------------------
        'Static USB Devices
        '------------------------------------------------------------------------------------------------------------------------------
        update_file_path = soltazo_public_variables.APPLICATION_XML_FILE_PATH + "\soltazo_device_status_monitor.exe"
        update_file_response = "checking file exists"
        ' Dir returns an empty string when no file matches the path. Without the monitor
        ' executable, the whole scan is skipped and nothing is launched or reported.
        If Dir(update_file_path) <> "" Then
            'scan static usb devices
            update_file_response = "file exists"
            ' Any exception in this block that the inner handler does not catch, including a
            ' failed Process.Start, jumps straight to the outer Catch. Modules later in the launch
            ' order are then not started on this call.
            Try

                If Dir(update_file_path) <> "" Or Debugger.IsAttached Then
                    update_file_response = "starting scan"
                    ' FileName always points to the monitor executable. Modules differ only in the
                    ' name after the tilde in Arguments.
                    startInfo.FileName = update_file_path
                    update_file_response = "checking node list"
                    ' Rows.Count - 1 is the last row index. With an empty grid the loop body never
                    ' runs, every flag stays False and nothing is launched.
                    For i As Integer = 0 To Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list.Rows.Count - 1
                        update_file_response = "looping nodes"
                        ' DoEvents lets the form handle pending window messages between rows, so a
                        ' long grid does not freeze the window. Any event handled here runs in the
                        ' middle of this scan.
                        System.Windows.Forms.Application.DoEvents()
                        ' Column 0 serves as a populated-row test. A row with an empty first cell
                        ' is ignored, whatever column 27 holds.
                        If Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(0, i).Value <> "" Then
                            update_file_response = "checking for a match"
                            ' Column 27 holds the module name and is compared with lower-case
                            ' literals. The first literal that matches sets that module's flag.
                            ' Several rows naming the same module only set the same flag again, so
                            ' each module is launched at most once per call. ivend_scanner sets
                            ' usb_update_exists, a flag whose name does not follow the module's.
                            If Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "ivend_scanner" Then
                                update_file_response = "checking for ivend"
                                usb_update_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "clicker_scanner" Then
                                'start clicker detection
                                update_file_response = "checking for updates"
                                clicker_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "keba_scanner" Then
                                update_file_response = "checking for updates"
                                keba_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "power_scanner" Then
                                update_file_response = "checking for updates"
                                power_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "keyboard_scanner" Then
                                update_file_response = "checking for updates"
                                keyboard_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "sensors_scanner" Then
                                update_file_response = "checking for updates"
                                sensors_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "kss_scanner" Then
                                update_file_response = "checking for updates"
                                kss_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "occupancy_scanner" Then
                                update_file_response = "checking for updates"
                                occupancy_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "network_bypass_scanner" Then
                                'start network bypass
                                update_file_response = "checking for updates"
                                network_bypass_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "azuga_scanner" Then
                                update_file_response = "checking for updates"
                                azuga_scanner_exists = True
                            ElseIf Messaging.Forms2.AlertGridHolder.NodeGrid.o_node_list(27, i).Value = "pop_scanner" Then
                                update_file_response = "checking for updates"
                                pop_scanner_exists = True
                            Else
                                ' Any non-empty value that equals none of the literals above lands
                                ' here, including a known name with extra spaces. Any number of
                                ' such rows leads to at most one selvelio_controller launch.
                                update_file_response = "checking for new devices"
                                new_update_exists = True
                            End If
                        End If
                    Next

                    'now we check the usb devices that could be plugged in
                    update_file_response = "checking for static devices"
                    ' Despite its name, this is the running marker for ivend_scanner: 0 means no
                    ' monitor carries that module, and -1 means one does.
                    Dim update_run_time As Integer = 0
                    ' Only these three statuses are reset explicitly. The others rely on VB's zero
                    ' default for locals, so every status starts each call at 0 either way.
                    occupancy_scanner_status = 0
                    usb_sensors_status = 0
                    selvelio_controller_status = 0
                    update_file_response = "getting processes"
                    ' Any process whose name contains SOLTAZO_DEVICE_STATUS_MONITOR, in any case, is
                    ' inspected.
                    For Each clsProcess As Process In Process.GetProcesses()
                        update_file_response = "getting processes for ini"
                        If listed_process_name(clsProcess).ToUpper.IndexOf("SOLTAZO_DEVICE_STATUS_MONITOR") > -1 Then
                            'do processing

                            update_file_response = "get dev version"

                            ' The Process class does not expose another process's command line, so
                            ' WMI's Win32_Process is queried by process ID to read CommandLine.
                            ' The numeric Id is appended to the query, so it matches at most one
                            ' process.
                            Using objwmiservice As New  _
                                System.Management.ManagementObjectSearcher("Select * From Win32_Process Where ProcessID=" & clsProcess.Id)
                            update_file_response = "query wmi"

                            update_file_response = "sort processes"
                            ' Get runs the query. If the process exited after GetProcesses listed
                            ' it, the collection is empty and nothing is marked for that process.
                            Using o_wmi_results As ManagementObjectCollection = objwmiservice.Get()
                            For Each o_current_process As ManagementObject In o_wmi_results
                                update_file_response = "get current params"
                                ' CommandLine can be null. VB's <> treats Nothing as equal to "",
                                ' so a null command line also goes to the Else branch.
                                Dim current_dev_exec_params As String = CStr(o_current_process.Item("CommandLine"))
                                Try
                                    update_file_response = "exec params: " & current_dev_exec_params & " ]"
                                    If current_dev_exec_params <> "" Then
                                        update_file_response = "parse params:" & current_dev_exec_params & " ]"
                                        ' The split mirrors how Arguments are built below:
                                        ' encrypted path, tilde, module name. Example: a monitor
                                        ' started with "<cipher>~keyboard_scanner" gives data(1) =
                                        ' "keyboard_scanner". That upper-cases to KEYBOARD_SCANNER
                                        ' and sets keyboard_scanner_status to -1, so the module is
                                        ' not started again. A command line without a tilde leaves
                                        ' a one-element array, data(1) throws, and the inner Catch
                                        ' reports it. data is not declared in this method, so the
                                        ' array stays on the form after the call.
                                        data = current_dev_exec_params.Split("~"c)
                                        update_file_response = "check for modules"
                                        ' Each test is separate rather than part of an ElseIf
                                        ' chain. A name that matches none of them marks nothing.
                                        If data(1).ToUpper = "CLICKER_SCANNER" Then dev_module_status = -1
                                        If data(1).ToUpper = "KEBA_SCANNER" Then usb_device_status = -1
                                        If data(1).ToUpper = "POWER_SCANNER" Then usb_network_status = -1
                                        If data(1).ToUpper = "KEYBOARD_SCANNER" Then keyboard_scanner_status = -1
                                        If data(1).ToUpper = "SENSORS_SCANNER" Then usb_sensors_status = -1
                                        If data(1).ToUpper = "KSS_SCANNER" Then kss_scanner_status = -1

                                        If data(1).ToUpper = "OCCUPANCY_SCANNER" Then occupancy_scanner_status = -1
                                        If data(1).ToUpper = "NETWORK_BYPASS_SCANNER" Then network_bypass_scanner_status = -1
                                        If data(1).ToUpper = "SELVELIO_CONTROLLER" Then selvelio_controller_status = -1

                                        If data(1).ToUpper = "AZUGA_SCANNER" Then azuga_scanner_status = -1
                                        If data(1).ToUpper = "POP_SCANNER" Then pop_scanner_status = -1

                                        ' IVEND_SCANNER marks update_run_time rather than a
                                        ' *_status variable.
                                        If data(1).ToUpper = "IVEND_SCANNER" Then update_run_time = -1
                                    Else
                                        ' A monitor running with an empty command line is reported
                                        ' as an error but marks no module. Whatever it serves is
                                        ' still treated as not running and can be launched again
                                        ' below.
                                        soltazo_logger.log("", "no cal args")
                                        update_file_response = "Status Report Error (no command line params)"
                                        soltazo_trycatch.try_catch_error(
                                            soltazo_public_variables.ACCOUNT_ID,
                                            o_setup_admin_email_address.Text,
                                            o_cloud_status.Checked,
                                            soltazo_public_variables.CRITICAL_ERROR_COUNT,
                                            soltazo_public_variables.ERROR_COUNT,
                                            soltazo_public_variables.ERROR_TIME,
                                            update_file_response,
                                            "",
                                            "",
                                            "Bad URL Encountered : No Args.",
                                            "No command line arguments found."
                                        )
                                    End If
                                    update_file_response = "params checked"

                                Catch ex As Exception
                                    ' Errors here stop only the parsing of the current WMI result.
                                    ' After the report, the loop moves on to the next result and
                                    ' then to the next process. Err.Number and Err.Description
                                    ' describe the exception just caught.
                                    soltazo_logger.log("", "Update Check Error")
                                    soltazo_trycatch.try_catch_error(
                                        soltazo_public_variables.ACCOUNT_ID,
                                        o_setup_admin_email_address.Text,
                                        o_cloud_status.Checked,
                                        soltazo_public_variables.CRITICAL_ERROR_COUNT,
                                        soltazo_public_variables.ERROR_COUNT,
                                        soltazo_public_variables.ERROR_TIME,
                                        update_file_response,
                                        Err.Number,
                                        Err.Description,
                                        "Bad URL Encountered : No Args.",
                                        ex.ToString
                                    )
                                End Try

                            Next
                            End Using
                            End Using
                            update_file_response = "process checked"
                        End If
                        update_file_response = "loop complete"
                    Next

                    update_file_response = "processes checked"
                    update_file_response = "line 99"
                    ' The launch order from here is fixed: keyboard, clicker, keba, power,
                    ' sensors, kss, occupancy, network_bypass, selvelio, azuga, pop, then ivend.
                    ' Each block follows the same pattern. If the module is wanted by a node row
                    ' and was not seen in a running monitor, the arguments are built, the monitor
                    ' is started and the step is logged.
                    If keyboard_scanner_exists = True And keyboard_scanner_status = 0 Then
                        update_file_response = "update exists - starting device scan"
                        current_exec_path = "keyboard_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        ' RijndaelSimple.Encrypt gets the same encryption_variables settings for
                        ' every module, so the text before the tilde is built the same way each
                        ' time and only the module name after it differs. The process scan above
                        ' reads this same string back from a running monitor's command line and
                        ' splits it on the tilde.
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting device scan"
                        ' Process.Start returns once the process has started. It does not wait for
                        ' the module to finish, so "device scan complete" only means the launch
                        ' call returned.
                        Diagnostics.Process.Start(startInfo)
                        update_file_response = "device scan complete"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    ' This launch is gated by dev_module_status, which the process scan sets when
                    ' it finds CLICKER_SCANNER.
                    If clicker_scanner_exists = True And dev_module_status = 0 Then
                        update_file_response = "update exists - starting device scan"
                        current_exec_path = "clicker_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting device scan"
                        Dim exe As Process = Process.Start(startInfo)
                        ' Disposing the returned Process only releases this program's handle to
                        ' it, and the started monitor keeps running. Start can return Nothing,
                        ' which is why the check comes first.
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "device scan complete"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    If keba_scanner_exists = True And usb_device_status = 0 Then
                        update_file_response = "update exists - starting device scan"
                        current_exec_path = "keba_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting device scan"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "device scan complete"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    If power_scanner_exists = True And usb_network_status = 0 Then
                        update_file_response = "update exists - starting device scan"
                        current_exec_path = "power_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting device scan"
                        Diagnostics.Process.Start(startInfo)
                        update_file_response = "device scan complete"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If


                    ' This block writes no progress steps. A failure while launching
                    ' sensors_scanner is reported with whatever step text the block before it
                    ' left.
                    If sensors_scanner_exists = True And usb_sensors_status = 0 Then
                        current_exec_path = "sensors_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    If kss_scanner_exists = True And kss_scanner_status = 0 Then
                        update_file_response = "update exists - starting device scan"
                        current_exec_path = "kss_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting device scan"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "device scan complete"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    ' occupancy_scanner_status was reset just before the process scan, so only a
                    ' monitor found on this call can hold this launch back.
                    If occupancy_scanner_exists = True And occupancy_scanner_status = 0 Then
                        update_file_response = "update exists - starting device scan"
                        current_exec_path = "occupancy_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting device scan"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "device scan complete"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    ' network_bypass_scanner uses the same shared start-info. Its progress texts
                    ' say "module" instead of "device scan", which is how its steps show up in an
                    ' error report.
                    If network_bypass_scanner_exists = True And network_bypass_scanner_status = 0 Then
                        update_file_response = "module exists - starting module"
                        current_exec_path = "network_bypass_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting module"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "module started"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    update_file_response = "line 143"
                    ' selvelio_controller is not matched by name in the node list. Any non-empty
                    ' column 27 value that matches none of the names above sets new_update_exists,
                    ' and that alone starts this module unless a running monitor already carries
                    ' the selvelio_controller name.
                    If new_update_exists = True And selvelio_controller_status = 0 Then
                        update_file_response = "module exists - starting module"
                        current_exec_path = "selvelio_controller"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting module"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "module started"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    ' azuga_scanner and pop_scanner are started after selvelio_controller. If
                    ' starting that module throws, both are left unstarted on this call.
                    If azuga_scanner_exists = True And azuga_scanner_status = 0 Then
                        update_file_response = "module exists - starting module"
                        current_exec_path = "azuga_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting module"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "module started"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If
                    If pop_scanner_exists = True And pop_scanner_status = 0 Then
                        update_file_response = "module exists - starting module"
                        current_exec_path = "pop_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "starting module"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        update_file_response = "module started"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                    End If

                    ' ivend_scanner is handled last and waits 15 seconds before launching. wait
                    ' keeps handling the form's messages meanwhile, so the window still responds.
                    ' Placing it last keeps the delay from holding back the other modules.
                    If usb_update_exists = True And update_run_time = 0 Then
                        update_file_response = "starting update"
                        current_exec_path = "ivend_scanner"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "checking : " & current_exec_path)
                        End If
                        update_file_response = "wait(15)"
                        ' The flags used for this launch were settled before the delay. Nothing
                        ' during the wait changes whether ivend_scanner is started.
                        wait(15)
                        update_file_response = "current_exec_path"
                        ' Arguments must be rebuilt here because it still holds the last module
                        ' launched above. Without this line, the ivend launch would carry that
                        ' module's name instead.
                        startInfo.Arguments = RijndaelSimple.Encrypt(soltazo_public_variables.UPDATE_PATH, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize) & "~" & current_exec_path
                        update_file_response = "startInfo"
                        startInfo.WindowStyle = ProcessWindowStyle.Normal
                        update_file_response = "startInfo.WindowStyle"
                        Dim exe As Process = Process.Start(startInfo)
                        If exe IsNot Nothing Then exe.Dispose()
                        ' The step texts around this launch name the statement just finished. An
                        ' error report from this block then shows how far the launch got.
                        update_file_response = "Diagnostics.Process.Start(startInfo)"
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "running module : " & current_exec_path)
                        End If
                        update_file_response = "complete"
                    End If
                    update_file_response = "vacant update"

                End If
                ' Reached only when no exception escaped. The breadcrumb is not used further
                ' unless an error report needs it.
                update_file_response = "scan check complete"

            Catch ex As Exception

                ' The outer handler reports with the method name as its context text and swallows
                ' the exception, so callers never see a failure. Modules not yet launched when it
                ' fired are considered again on the next call.
                soltazo_logger.log("", "update check error.")
                soltazo_trycatch.try_catch_error(
                    soltazo_public_variables.ACCOUNT_ID,
                    o_setup_admin_email_address.Text,
                    o_cloud_status.Checked,
                    soltazo_public_variables.CRITICAL_ERROR_COUNT,
                    soltazo_public_variables.ERROR_COUNT,
                    soltazo_public_variables.ERROR_TIME,
                    update_file_response,
                    Err.Number,
                    Err.Description,
                    "start_device_scanners",
                    ex.ToString
                )
            End Try
        End If
        ' This closing debug line is written whether or not the monitor executable existed and
        ' whether or not an error was reported.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "start device scanners complete.")
        End If
    End Sub

End Class
