' Runs the processor console's whole startup sequence from the form's Load event, and leaves the
' form waiting in a monitor loop. It first resets shared globals and connection settings, prepares
' folders and logs, and checks whether the Windows service is already running. It continues only
' when the service is stopped. It then needs the cloud-status box to be checked and the user to be
' an Administrator. After that it loads configuration, compares the versions of sibling
' executables, checks the license, refreshes account data from SQL Server, loads the XML grids and
' stamps the timer start times. Many branches call End, which ends the process at once. Every path
' that does not end it goes on to bridge checks, saves the configuration, then starts the file
' watchers and RunMonitorLoop.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub frm_main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Two different connections use this variable in turn: one built from the user connection
        ' string for the account refresh, and later one built from the admin connection string for
        ' the scan-delay lookup.
        Dim SQL_connection As System.Data.SqlClient.SqlConnection
        ' Gets one "version<TAB>[file name]" line for each executable whose version differs. It
        ' stays Nothing when none differ, and VB string comparison treats Nothing as equal to ""
        ' in the test further down.
        Dim update_history As String
        Dim sql_statement As String
        ' A new reader is assigned for each query, so the Finally in the account block closes
        ' whichever reader was opened last.
        Dim myReader As System.Data.SqlClient.SqlDataReader
        Dim file_ext As String
        ' Holds the name of the stage in progress, so that the inner Catch can pass it to
        ' try_catch_error. After a failure it names the last stage that started.
        Dim step_name As String

        ' The principal built from the current Windows identity is tested later for membership in
        ' the built-in Administrators role, and that test decides whether any update or device
        ' work runs.
        Dim identity0 As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim principal As System.Security.Principal.WindowsPrincipal = New System.Security.Principal.WindowsPrincipal(identity0)

        Dim config_list(99) As String

        ' VERBOSE logging stays off from here until some later step assigns LOG_LEVEL; every
        ' verbose check does a case-insensitive compare against this value.
        LOG_LEVEL = ""

        ' Set one day back, so that any elapsed-time check against this timestamp sees at least a
        ' full day already gone on its first use.
        last_RMSDelta_date = DateAdd(DateInterval.Day, -1, Now())

        Messaging.ConsoleLog.Write(";soltazo_console Startup")
        Messaging.ConsoleLog.Listener.Notify("variable_reload")

        SOLTAZO_CMD_HWND = 0

        If System.Net.Dns.GetHostName().ToUpper = "PROCESSOR-PC" Then customer_simulation = 0 Else customer_simulation = 0

        XML_VERSION = 101


        ' Set one day back for the same reason as the RMS delta time: the first bridge check
        ' compares against a time that is already a day old.
        last_bridge_check = DateAdd(DateInterval.Day, -1, Now)


        get_connectionstrings()

        If System.Net.Dns.GetHostName().ToUpper = "PROCESSOR-PC" Then DEVELOPMENT_DB_SW = 0 Else DEVELOPMENT_DB_SW = 0
        backup_date = Now()


        ' Lets pending window messages be handled before the connection string file is rewritten.
        Application.DoEvents()
        Application.DoEvents()
        save_connectionstring_file() 'Reset to point to the Live database to protect from inadvertant updates specifying a different connection

        ' End stops the whole process at once. On that host, a copy started from a path that
        ' contains FACTORY_2_DEVELOPMENT never reaches any of the startup steps below.
        If System.Net.Dns.GetHostName().ToUpper = "PROCESSOR-PC" And Application.StartupPath.ToUpper.IndexOf("FACTORY_2_DEVELOPMENT") > -1 Then End


        Call set_path("")
        SyncApplicationXmlFiles()

        create_folders()
        Application.DoEvents()
        purge_xml_update_files()


        ' The blank entry separates this run from earlier entries in the same log.
        soltazo_logger.log("", "")
        soltazo_logger.log("", "Program Startup")

        Dim processing_start_time As DateTime
        Dim host As String

        host = System.Net.Dns.GetHostName()
        ' Takes the first entry of the address list for the host name. An empty list raises an
        ' exception here, and this handler does not catch it.
        MyIPAddress = System.Net.Dns.GetHostByName(host).AddressList(0).ToString()


        soltazo_logger.log("", "    Processor:               " & My.Application.Info.Version.ToString)
        soltazo_logger.log("", "    XML Path:                " & APPLICATION_XML_FILE_PATH)
        soltazo_logger.log("", "    XML Path:                " & ENCRYPTED_UPDATE_PATH)


        If customer_simulation = -1 Then soltazo_logger.log("", "Customer Simulation SW: -1")

        Dim soltazo_service_status As String
        ' With a debugger attached the service query is skipped and the status is forced to
        ' "Stopped", so the console always takes the startup branch under the debugger. Otherwise
        ' get_service_status decides.
        If (Debugger.IsAttached) Then soltazo_service_status = "Stopped" Else soltazo_service_status = get_service_status(service_name)
        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "      SOLTAZOService status: " & soltazo_service_status)

        ' Startup work happens only when the service reports a stopped state, compared
        ' case-insensitively. Any other status reaches the final Else, which logs and ends, so the
        ' console does not keep running alongside the service.
        If soltazo_service_status.ToUpper = "STOPPED" Then

            ' Catches failures in the cloud check, the admin check and the work outside the inner
            ' Try. It logs one generic line, and execution then falls through to the post-startup
            ' steps below the Try.
            Try
                processing_start_time = Now()


                CheckCloudStatus()


                Dim elapsed_time As TimeSpan = (Now - processing_start_time)

                ' The checkbox state as left by CheckCloudStatus gates everything that follows.
                ' When it is unchecked, the code logs and ends the process.
                If o_cloud_status.Checked Then

                    ' Without Administrator membership the code logs a message and ends, so file
                    ' and update steps never run under a non-admin account.
                    If principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then

                        processing_start_time = Now()

                        step_name = "Test & Set soltazo_launcher_step2.bat"
                        ' These flags follow VB's convention that True converts to -1 and False to
                        ' 0. The rest of this method tests its switches, such as db_sw, against -1
                        ' in the same way.
                        zautomation_sw = -1
                        check_internet_calls = -1
                        add_balance_log_entry = -1
                        internet_call_pending_sw = 0


                        save_file(ENCRYPTED_UPDATE_PATH, APPLICATION_XML_FILE_PATH & "soltazo_launcher_step2.bat")


                        activate_driver_configs()
                        Application.DoEvents()


                        elapsed_time = (Now - processing_start_time)


                        Try
                            ' Dir returns "" when the folder does not exist, and MkDir then
                            ' creates it. Any failure is swallowed so that startup goes on without
                            ' the folder.
                            If Dir(UPDATE_PATH, FileAttribute.Directory) = "" Then MkDir(UPDATE_PATH)
                        Catch fcopy_ex As System.Exception
                        End Try

                        connection_start_time = Now()

                        Dashboard_page = 1
                        ' db_sw = -1 lets the device and timer startup go ahead further down. It
                        ' is set to 0 only if the scan-delay lookup fails.
                        db_sw = -1
                        free_space_limit = 1
                        Try

                            processing_start_time = Now()


                            read_system_state()

                            update_configuration_list("Configuration")
                            Application.DoEvents()


                            step_name = "Set Program Configuration"
                            set_configuration_variables()

                            ' GetFiles without a search option lists only the top level of
                            ' APPLICATION_XML_FILE_PATH, so executables in subfolders are never
                            ' compared.
                            Dim di As New IO.DirectoryInfo(APPLICATION_XML_FILE_PATH)
                            Dim aryFi As IO.FileInfo() = di.GetFiles()
                            Dim fi As IO.FileInfo

                            For Each fi In aryFi
                                Try
                                    file_ext = IO.Path.GetExtension(fi.FullName.ToUpper)


                                    ' The extension is upper-cased before the match, so ".exe" and
                                    ' ".EXE" both pass. Files with any other extension are
                                    ' skipped.
                                    If IO.Path.GetExtension(fi.FullName.ToUpper).IndexOf(".EXE") > -1 Then
                                        Dim NoExt As String = IO.Path.GetFileNameWithoutExtension(fi.FullName.ToUpper)

                                        ' An executable is skipped when its base name matches this
                                        ' program or the service program. Of the rest, only names
                                        ' that contain POLICY, or the exact name
                                        ' SOLTAZO_SERVICE.EXE, are compared.
                                        If NoExt <> prog_name.ToUpper Then
                                            If NoExt <> service_program.ToUpper Then
                                                If IO.Path.GetFileName(fi.FullName.ToUpper).IndexOf("POLICY") > -1 Or
                                                        IO.Path.GetFileName(fi.FullName.ToUpper) = "SOLTAZO_SERVICE.EXE" Then

                                                    Dim myFileVersionInfo As FileVersionInfo
                                                    myFileVersionInfo = FileVersionInfo.GetVersionInfo(fi.FullName)

                                                    If Application.ProductVersion <> myFileVersionInfo.FileVersion Then
                                                        update_history &= myFileVersionInfo.FileVersion & vbTab & "[" & IO.Path.GetFileName(fi.FullName) & "]" & vbCrLf

                                                        soltazo_logger.log("", vbTab & IO.Path.GetFileName(fi.FullName) & "" & "  Version: " & myFileVersionInfo.FileVersion & " <> " & Application.ProductVersion & " Updating")
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                Catch app_ex As System.Exception

                                End Try
                            Next fi

                            ' On any host other than PROCESSOR-PC, a non-empty history sends a
                            ' notice, stops both services and ends. On that host, version
                            ' differences are ignored and startup continues.
                            If System.Net.Dns.GetHostName().ToUpper <> "PROCESSOR-PC" Then
                                If update_history <> "" Then
                                    Dim email_sub As String
                                    Dim email_body As String
                                    email_sub = "Processor software update"
                                    email_body = ""
                                    email_body &= vbTab
                                    email_body &= "A Processor software update has been found"
                                    email_body &= " and will be installed now."
                                    email_body &= vbCrLf
                                    email_body &= vbTab
                                    email_body &= vbTab & "Processor is about to be updated to:                           " & vbTab & "Version: " & Application.ProductVersion & vbCrLf
                                    email_body &= vbTab & "The Processor software has changed from version:         " & vbTab & vbCrLf & vbCrLf
                                    email_body &= update_history
                                    email_body &= vbCrLf
                                    email_body &= vbTab
                                    email_body &= "Processor will be restarted when the update has completed."
                                    email_body &= " Device communication is paused while the update is installed."
                                    email_body &= " No action is required."
                                    email_body &= " Please check the console once the Processor is running again."
                                    email_body &= vbCrLf
                                    email_body &= vbTab
                                    email_body &= "If the Processor does not restart, start the service from the Windows Services console."
                                    email_body &= vbCrLf
                                    email_body &= vbTab
                                    email_body &= "Have an excellent day!"
                                    email_body &= vbCrLf
                                    email_body &= vbTab
                                    email_body &= "Processor Update Service"
                                    email_body &= vbCrLf
                                    ' The notice goes to Messaging.XferQueue with the admin
                                    ' address before either stop_service call, so it is submitted
                                    ' while the process is still running.
                                    Messaging.XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, soltazo_public_variables.ADMIN_EMAIL_ADDRESS, email_body, email_sub, "", Messaging.MessageStatus.SendResult)
                                    soltazo_logger.log("", vbTab & "Processor Update Warning Message/Email sent")
                                    stop_service(service_name)
                                    soltazo_logger.log("", "SOLTAZOService stopped...")
                                    ' Besides the service, stop_service is also called with the
                                    ' program's own name. End follows, so nothing after this runs.
                                    stop_service(prog_name)
                                    soltazo_logger.log("", vbTab & "Exiting " & My.Application.Info.AssemblyName)
                                    End
                                End If
                            End If
                            ' Reached only when no differing executable was found, or on the
                            ' excluded host.
                            update_system_state()
                            Application.DoEvents()


                            processing_start_time = Now()
                            step_name = "Updating Configuration List"

                            update_configuration_list("Configuration")

                            elapsed_time = Now - processing_start_time

                            get_finger_data(ACCOUNT_ID)

                            ' LOCKED_DAYS_REMAINING is not read here; LICENSE_DAYS_REMAINING is
                            ' read only after validate_license and set_sec_controls have run. A
                            ' value of zero or less takes the expired branch, which stops both
                            ' services and ends.
                            validate_license()

                            set_sec_controls()

                            If LOG_LEVEL.ToUpper = "VERBOSE" Then
                                soltazo_logger.log("", "        Days remaining on License: " & LICENSE_DAYS_REMAINING)
                            End If


                            If LICENSE_DAYS_REMAINING > 0 Then

                                elapsed_time = Now - processing_start_time

                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Set device Specification")

                                read_device_specification_xml()

                                ' Exactly one row is this code's test for an empty grid. The same
                                ' count is used for the node and event lists. Here the list is
                                ' rebuilt and saved to XML.
                                If NodeGrid.o_device_specification.Rows.Count = 1 Then
                                    update_device_specification_list()
                                    save_device_specification_xml()
                                End If
                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Set Device Assignments")

                                ' The account refresh from the database runs only when the cell in
                                ' column 2, row 0 of o_finger holds "*".
                                If NodeGrid.o_finger(2, 0).Value = "*" Then
                                    connection_count += 1
                                    ' The Finally below closes this connection whether or not a
                                    ' query fails. Calling SqlConnection.Close on a connection
                                    ' that is already closed is allowed, so the second close after
                                    ' the normal one does no harm.
                                    SQL_connection = New System.Data.SqlClient.SqlConnection(SOLTAZO_USER_CONNECTIONSTRING)
                                    Try
                                    SQL_connection.Open()

                                    sql_statement = "SELECT Enterprise, [Site], [Location] FROM Account WHERE ID_index=@account_id"
                                    Dim myCommand_0 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                    ' If() replaces a Nothing ACCOUNT_ID with "". A parameter
                                    ' whose value is Nothing is treated as not supplied, and the
                                    ' query would fail.
                                    myCommand_0.Parameters.AddWithValue("@account_id", If(ACCOUNT_ID, ""))
                                    myReader = myCommand_0.ExecuteReader
                                    ' index_2 starts at -1, so the first row lands at index 0. tz
                                    ' must have room for every row the query returns.
                                    Dim index_2 As Integer = -1

                                    While myReader.Read()
                                        index_2 += 1

                                        tz(index_2, 0) = ACCOUNT_ID
                                        tz(index_2, 1) = myReader.Item("Enterprise")
                                        tz(index_2, 2) = myReader.Item("Site")

                                    End While

                                    myReader.Close()


                                    sql_statement = "SELECT PAC_Type, View_Site_Reload FROM soltazo_reports INNER JOIN " & "account ON soltazo_reports.type = account.PAC_TYPE WHERE account.ID_index=@account_id"
                                    Dim myCommand_1 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                    myCommand_1.Parameters.AddWithValue("@account_id", If(ACCOUNT_ID, ""))

                                    myReader = myCommand_1.ExecuteReader

                                    WEB_RELOAD = ""
                                    While myReader.Read()


                                        ' Builds comma-terminated "type:reload" pairs. Example:
                                        ' rows (A,1) and (B,0) give "A:1,B:0,", with a trailing
                                        ' comma.
                                        WEB_RELOAD = WEB_RELOAD & myReader.Item("PAC_Type") & ":" & myReader.Item("View_Site_Reload") & ","
                                    End While

                                    myReader.Close()


                                    ' The reload values above are read before this DELETE clears
                                    ' the account's soltazo_reports rows.
                                    sql_statement = "DELETE FROM soltazo_reports WHERE account_id=@account_id"

                                    Dim myCommand_3 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                    myCommand_3.Parameters.AddWithValue("@account_id", If(ACCOUNT_ID, ""))
                                    myCommand_3.ExecuteNonQuery()

                                    sql_statement = "SELECT Node_ID FROM Node_cnt WHERE account_id=@account_id"
                                    Dim myCommand_4 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                    myCommand_4.Parameters.AddWithValue("@account_id", If(ACCOUNT_ID, ""))
                                    myReader = myCommand_4.ExecuteReader
                                    ' Reset so that node_cnt is filled from row 0. Each entry
                                    ' stores the account id, the node id and "0" as its starting
                                    ' count.
                                    index_2 = -1

                                    While myReader.Read()
                                        index_2 += 1

                                        node_cnt(index_2, 0) = ACCOUNT_ID
                                        node_cnt(index_2, 1) = myReader.Item("Node_ID")
                                        node_cnt(index_2, 2) = "0"
                                    End While
                                    myReader.Close()

                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Verify soltazo_reports table is populated")

                                    ' Node_cnt rows are deleted only when Updates.xml is absent.
                                    ' They were already copied into node_cnt above, so the copy in
                                    ' memory is kept.
                                    If Not System.IO.File.Exists(APPLICATION_XML_FILE_PATH & "Updates.xml") Then

                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Removing node counts for Account")

                                        sql_statement = "DELETE FROM Node_cnt WHERE account_id=@account_id"
                                        Dim myCommand_5 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                        myCommand_5.Parameters.AddWithValue("@account_id", If(ACCOUNT_ID, ""))


                                        myCommand_5.ExecuteNonQuery()

                                    End If


                                    SQL_connection.Close()
                                    Finally
                                        ' Closes the last reader and the connection on every path.
                                        ' An exception still goes on to the inner Catch, which
                                        ' reports step_name.
                                        If myReader IsNot Nothing Then myReader.Close()
                                        SQL_connection.Close()
                                    End Try

                                End If

                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Process configuration.xml file")


                                processing_start_time = Now()
                                step_name = "Read controller xml"

                                read_controller_xml()

                                elapsed_time = (Now - processing_start_time)

                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Read controller xml")
                                processing_start_time = Now()
                                step_name = "Read category xml"

                                read_category_xml()

                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "     Read category xml")


                                processing_start_time = Now()
                                step_name = "Read license xml"

                                Dim xml_info As String
                                elapsed_time = (Now - processing_start_time)

                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Read license xml")
                                processing_start_time = Now()
                                step_name = "Read device xml"
                                read_device_xml()

                                update_cloud("")

                                xml_info = NodeGrid.o_node_list.Rows.Count
                                ' If device.xml gave only one row, last_good_xml is asked for
                                ' device.xml. When its result converts to -1, read_device_xml runs
                                ' again. A result that is not numeric makes CInt throw, and that
                                ' goes to the inner Catch.
                                If NodeGrid.o_node_list.Rows.Count = 1 Then
                                    If CInt(last_good_xml("xml\", "device.xml")) = -1 Then

                                        read_device_xml()

                                    End If
                                End If


                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Read action xml")
                                processing_start_time = Now()
                                step_name = "Read event xml"


                                read_action_xml()
                                xml_info = NodeGrid.o_event_list.Rows.Count

                                ' The same single-row check and reload through last_good_xml,
                                ' applied to event.xml and read_action_xml.
                                If NodeGrid.o_event_list.Rows.Count = 1 Then

                                    If CInt(last_good_xml("xml\", "event.xml")) = -1 Then

                                        read_action_xml()

                                    End If
                                End If
                                xml_info = NodeGrid.o_event_list.Rows.Count


                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Download/read image.xml")

                                processing_start_time = Now()
                                step_name = "Decrypt configuration list"


                                elapsed_time = (Now - processing_start_time)
                                If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Decrypt and read configuration list")


                                ' db_sw is still -1 unless something above changed it. Any other
                                ' value logs "LOCKED" and skips device startup, without ending the
                                ' process.
                                If db_sw = -1 Then


                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Trigger State Change (80  00)")

                                    system_status_changed()
                                    Application.DoEvents()


                                    start_device_scanners()
                                    Application.DoEvents()


                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Start Timer_SOLTAZO (ACTION) tick")


                                    ' ApplyUpdates runs after the scanners start and before the
                                    ' timer start times are stamped.
                                    ApplyUpdates()
                                    error_time = Now()


                                    start_tmr_soltazo_email()
                                    ' These tmr_soltazo_* variables hold start timestamps taken
                                    ' from Now, not timer objects. Each verbose line prints the
                                    ' timestamp set just before it.
                                    tmr_soltazo_action = Now()

                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Start Timer_SOLTAZO (BACKGROUND) tick " & tmr_soltazo_action)
                                    tmr_soltazo_background = Now()

                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Start Timer_SOLTAZO (CMD) tick " & tmr_soltazo_background)
                                    tmr_soltazo_cmd = Now()

                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Start Timer_SOLTAZO (UTILITIES) tick " & tmr_soltazo_cmd)
                                    tmr_soltazo_utilities = Now()


                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Set Trouble codes " & tmr_soltazo_utilities)


                                    If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Reset update timestamps")


                                    ' An empty ACCOUNT_ID leads to the matching Else, which logs
                                    ' "Device Communication disabled" and ends the process.
                                    If ACCOUNT_ID <> "" Then
                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Set Scan Delay")
                                        Try
                                            processing_start_time = Now()
                                            step_name = "Set Scan Delay timer"

                                            connection_count += 1

                                            sql_statement = SOLTAZO_ADMIN_CONNECTIONSTRING

                                            ' This connection is not closed in a Finally. The
                                            ' success path closes it at the end of the Try, and
                                            ' the Catch closes it on failure.
                                            SQL_connection = New System.Data.SqlClient.SqlConnection(SOLTAZO_ADMIN_CONNECTIONSTRING)


                                            SQL_connection.Open()


                                            ' Dir returns "" when updates.xml is missing. Either
                                            ' way the result is only logged.
                                            If Dir(APPLICATION_XML_FILE_PATH & "updates.xml") <> "" Then
                                                soltazo_logger.log("", vbTab & "Found update.xml file")
                                            Else
                                                soltazo_logger.log("", vbTab & "Did NOT find update.xml file")
                                            End If


                                            sql_statement = "SELECT variable_index, variable_value FROM soltazo_controls where variable_index='base_scan_delay'"

                                            Dim myCommand_6 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                            myReader = myCommand_6.ExecuteReader

                                            ' If several rows match, the last one wins. If none
                                            ' match, base_scan_delay keeps whatever value it had
                                            ' before.
                                            While myReader.Read()
                                                If myReader.Item("variable_index") = "base_scan_delay" Then
                                                    base_scan_delay = myReader.Item("variable_value")
                                                End If
                                            End While
                                            myReader.Close()

                                            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        get connection string")


                                            ' The user connection string is fetched only when it
                                            ' is still empty. It is read from the account's
                                            ' Admin_Connection_String column and decrypted with
                                            ' RijndaelSimple, using the module's stored key
                                            ' parameters. With several rows, the last one wins.
                                            If SOLTAZO_USER_CONNECTIONSTRING = "" Then

                                                sql_statement = "SELECT * FROM account WHERE ID_Index=@account_id"

                                                Dim myCommand_7 As New System.Data.SqlClient.SqlCommand(sql_statement, SQL_connection)
                                                myCommand_7.Parameters.AddWithValue("@account_id", If(ACCOUNT_ID, ""))
                                                myReader = myCommand_7.ExecuteReader

                                                While myReader.Read()
                                                    sql_statement = myReader.Item("Admin_Connection_String")

                                                    SOLTAZO_USER_CONNECTIONSTRING = myReader.Item("Admin_Connection_String")

                                                    SOLTAZO_USER_CONNECTIONSTRING = RijndaelSimple.Decrypt(SOLTAZO_USER_CONNECTIONSTRING, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                    encrypted_userid = myReader.Item("account_name")
                                                End While
                                                myReader.Close()
                                            End If

                                            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        get user - hard coded")


                                            ' When DEVELOPMENT_DB_SW is -1, the admin connection
                                            ' string replaces the user one, whatever was fetched
                                            ' above.
                                            If DEVELOPMENT_DB_SW = -1 Then
                                                SOLTAZO_USER_CONNECTIONSTRING = SOLTAZO_ADMIN_CONNECTIONSTRING
                                            End If


                                            SQL_connection.Close()


                                        Catch ex As Exception
                                            ' On any failure, database work is marked off and a
                                            ' default 30000 scan delay is used. Startup then
                                            ' continues with the node command and schedule steps
                                            ' below.
                                            db_sw = 0
                                            base_scan_delay = "30000"
                                            SQL_connection.Close()
                                        End Try
                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        read node command list file")
                                        read_node_commands_xml()

                                        ' Fewer than two rows, which includes an empty grid, makes
                                        ' the code write a fresh node command list for the
                                        ' account.
                                        If NodeGrid.o_node_commands.Rows.Count < 2 Then
                                            save_node_commands_xml(ACCOUNT_ID)
                                        End If

                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        load schedule tmr_soltazo action list items")

                                        processing_start_time = Now()

                                        step_name = "Load Scedule"

                                        load_action_list()
                                        elapsed_time = (Now - processing_start_time)


                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        update enterprise status field in database")

                                        processing_start_time = Now()


                                        step_name = "update cloud"

                                        update_cloud("")
                                        elapsed_time = (Now - processing_start_time)


                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        update APPLICATION_XML_FILE_PATH with images from the current enterprise/site/location")

                                        Try
                                            ' MkDir throws when the folder already exists, and the
                                            ' empty Catch makes that harmless.
                                            MkDir(APPLICATION_XML_FILE_PATH & "images\")
                                        Catch dir_ex As System.Exception
                                        End Try

                                        processing_start_time = Now()

                                        step_name = "Update configuration image path"

                                        Dim file_name As String
                                        Dim im_index As Integer
                                        For im_index = 0 To NodeGrid.o_node_list.Rows.Count - 1

                                            ' A folder is created only for rows that have "*" in
                                            ' column 27 and "*" or "N/A" in column 13.
                                            If NodeGrid.o_node_list(27, im_index).Value = "*" Then
                                                Select Case NodeGrid.o_node_list(13, im_index).Value
                                                    Case "*", "N/A"
                                                        ' The folder is named from column 0 with spaces
                                                        ' replaced by underscores. Example: "Front Door"
                                                        ' becomes APPLICATION_XML_FILE_PATH &
                                                        ' "Assets\\Front_Door". The doubled separator comes
                                                        ' from joining "Assets\" and "\".
                                                        file_name = APPLICATION_XML_FILE_PATH & "Assets\" & "\" & NodeGrid.o_node_list(0, im_index).Value.Replace(" ", "_")

                                                        If Dir(file_name, FileAttribute.Directory) = "" Then
                                                            Try
                                                                MkDir(file_name)
                                                            Catch png_ex As System.Exception
                                                            End Try
                                                        End If

                                                End Select
                                            End If
                                        Next

                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Update node image list")

                                        elapsed_time = (Now - processing_start_time)
                                        ' Runs after the asset folders exist, so that
                                        ' update_node_images sees the folders just created.
                                        update_node_images()

                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Execute Group Events")

                                        processing_start_time = Now()
                                        step_name = "Run Group Events"

                                        execute_group_events("SOLTAZO_Starting...")
                                        elapsed_time = (Now - processing_start_time)


                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Calculate reserved location")
                                        processing_start_time = Now()
                                        step_name = "Calculate reserved location"


                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Remove (delete) old zwave dropped packet check")


                                        check_for_zwave_index_cleanup()


                                        If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "        Start scanner timer")


                                        ' UI checkboxes serve as state flags here: the scanner
                                        ' timer is switched on and the startup marker is cleared,
                                        ' and only a successful path through this block does so.
                                        o_timer_scanner.Checked = True

                                        o_startup.Checked = False


                                        elapsed_time = (Now - processing_start_time)

                                    Else
                                        soltazo_logger.log("", "Device Communication disabled")
                                        End
                                    End If
                                Else
                                    soltazo_logger.log("", vbCrLf & "Not starting device communication because program is LOCKED")

                                End If
                            Else
                                ' An expired license stops the service and this program, then ends
                                ' the process.
                                soltazo_logger.log("", "SOLTAZO Processor LICENSE IS EXPIRED - Processor will shutdown")

                                stop_service(service_name)
                                stop_service(prog_name)
                                End
                            End If

                        Catch ex As System.Exception
                            ' Reports the failure together with the stage held in step_name and
                            ' the admin email address. Execution then goes on to the post-startup
                            ' steps.
                            Call try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, step_name, Err.Number, Err.Description, "Timer_OSC.vb", ex.ToString)

                        End Try
                    Else
                        ' Ending here means a non-admin launch never writes the launcher file or
                        ' changes the configuration.
                        soltazo_logger.log("", vbCrLf & vbTab & "MUST OPEN THE PROCESSOR AS ADMIN TO COMPLETE UPDATE" & vbCrLf & vbCrLf)
                        End
                    End If
                Else
                    soltazo_logger.log("", vbCrLf & vbCrLf & vbTab & vbTab & "IS_CLOUD_SIMULATION <> 0" & vbTab & "Not updating s3_balance log" & vbCrLf & vbCrLf)
                    End
                End If

            Catch ex As System.Exception
                ' Only logs. Execution continues with the post-startup steps, which therefore also
                ' run after a failed startup.
                soltazo_logger.log("", "SOLTAZOService failed to start properly - Check services and Task Manager")

            End Try


            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "      Update System State file")
            ' Every path that reaches this point runs these steps, including startups that failed
            ' or were locked.
            group_upload = -1
            processing_start_time = Now()
            step_name = "Start Master Timer"

            Dim description As String
            ' Each controller's bridge status is checked. An exception for one row is swallowed,
            ' and the controller check time is updated only when the check succeeds.
            For jj As Integer = 0 To NodeGrid.o_controller_list.Rows.Count - 1
                Try
                    description = check_bridge_status(NodeGrid.o_controller_list(0, jj).Value)
                    last_zwave_controller_check = Now
                Catch ex As Exception
                End Try
            Next
            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "    Start Timer (tmr_soltazo_web_opps)")
            last_cmd_restart = Now
            o_first_scan.Checked = False
            console_reload_dashboard_sw = 0
            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "    Save Configuration XML")
            ' The configuration is saved after all the loading above, so the file reflects the
            ' state held in memory at this point.
            save_configuration_xml(APPLICATION_XML_FILE_PATH)
            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "    Start frm_setup")
            If LOG_LEVEL.ToUpper = "VERBOSE" Then soltazo_logger.log("", "    Start soltazo_console Visible")

        Else
            ' A running service means this console is not needed, so it ends straight away.
            soltazo_logger.log("", "SOLTAZOService is executing - stopping the console")
            End
        End If

        soltazo_logger.log("", "Leaving App")
        start_file_watchers()
        ' Called from inside the Load handler, so the form's Load event does not finish until
        ' RunMonitorLoop returns. The file watchers are started before it.
        RunMonitorLoop()

    End Sub

End Class
