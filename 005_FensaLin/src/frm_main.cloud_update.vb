Imports System.Data.SqlClient
Imports System.Web
Imports System.Net.Mail
Imports System.Text
Imports System.Xml.XPath
Imports System.Management
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Messaging
Imports NodeGrid = Messaging.Forms2.AlertGridHolder.NodeGrid


Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Sub update_cloud(ByVal cmd)
        '----------------------------------------------------------------------------------------------
        'update node for disabled
        Dim node_array1(99) As String
        Dim node_array2(99) As String
        Dim root_node, root_node_index, myUpdate, update_step As String
        Dim cn3, cn4 As SqlConnection
        Dim myReader As SqlDataReader
        Dim myTime As DateTime
        Dim masterHint As String
        Dim trans3 As SqlTransaction
        Dim counter, KillProcess, myCount As Integer
        Dim root_node_parent As String
        Dim nodes_changed, node_live, config_changed As Integer
        Dim hours_adjust As Integer
        Dim secondary_server As String
        Dim Program_disabilities(5000) As String
        If LOG_LEVEL.ToUpper = "TRACE" Then
            log("", "trace|database connections|")
        End If
        update_step = ""
        Dim comm_test_value As Integer = 0
        If cmd.ToString.ToUpper = StringTable.GetString(76275) Then
            nodes_changed = -1
        End If
        KillProcess = -1
        Dim FILE_NAME1 As String = UPDATE_PATH & "cloud_data.sql"
        If Not Dir(FILE_NAME1, vbNormal) = "" Then
            KillProcess = 0
        End If
        If KillProcess = -1 Then
            If LOG_LEVEL.ToUpper = "TRACE" Then
                log("", "trace|cloud_data.sql does not exist, returning.|")
            End If
            Try
                update_step = "update_cloud"
                If o_hidden_update_cloud.Checked Then
                    If LICENSE_DAYS_REMAINING > 0 Then
                        check_cloud_status()
                        If o_cloud_status.Checked Then
                            Try
                                If Not cmd.ToString.ToUpper = StringTable.GetString(76275) Then nodes_changed = 0
                                node_live = 0
                                config_changed = 0
                                For location_controller = NodeGrid.o_node_list.Rows.Count - 1 To 0 Step -1
                                    System.Windows.Forms.Application.DoEvents()
                                    If NodeGrid.o_node_list(0, location_controller).Value <> "" Then
                                        If WEB_RELOAD.IndexOf(ACCOUNT_ID & "~" & NodeGrid.o_node_list(11, location_controller).Value) > -1 Then
                                            NodeGrid.o_node_list(36, location_controller).Value = StringTable.GetString(69539)
                                            nodes_changed = -1
                                        End If
                                        Select Case NodeGrid.o_node_list(36, location_controller).Value
                                            Case StringTable.GetString(69539)
                                                node_live = -1
                                            Case StringTable.GetString(22910)
                                                config_changed = -1
                                        End Select
                                    End If
                                Next location_controller
                                For location_controller = NodeGrid.o_node_list.Rows.Count - 1 To 0 Step -1
                                    If Not NodeGrid.o_node_list(0, location_controller).Value = "" Then
                                        If WEB_RELOAD.IndexOf(ACCOUNT_ID & "~" & NodeGrid.o_node_list(11, location_controller).Value) > -1 Then
                                            WEB_RELOAD = WEB_RELOAD.Replace(ACCOUNT_ID & "~" & NodeGrid.o_node_list(11, location_controller).Value.ToString & "|", "")
                                        End If
                                    End If
                                Next location_controller
                                Dim contr_changed As Integer = 0
                                For location_controller = 0 To NodeGrid.o_config_list.Rows.Count - 1
                                    If Not NodeGrid.o_config_list(0, location_controller).Value = "" Then
                                        If NodeGrid.o_config_list(2, location_controller).Value = StringTable.GetString(69539) Then
                                            If LOG_LEVEL.ToUpper = "TRACE" Then
                                                log("", "trace|Controller has been changed|")
                                            End If
                                            contr_changed = True
                                            Exit For
                                        End If
                                    End If
                                Next location_controller
                                Dim log_changed As Integer = 0
                                For location_controller = NodeGrid.o_log_list.Rows.Count - 1 To 0 Step -1
                                    If Not NodeGrid.o_log_list(0, location_controller).Value = "" Then
                                        If NodeGrid.o_log_list(2, location_controller).Value = StringTable.GetString(69539) Then
                                            log_changed = True
                                            Exit For
                                        End If
                                    End If
                                Next location_controller
                                KillProcess = 0
                                If nodes_changed = True Then
                                    KillProcess = -1
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|** DO NNNNODES **|")
                                    End If
                                End If
                                If node_live = True Then
                                    KillProcess = -1
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|** DO LLLLIVE **|")
                                    End If
                                End If
                                If config_changed = True Then
                                    KillProcess = -1
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|** DO CCCCONFIG **|")
                                    End If
                                End If
                                If contr_changed = True Then
                                    KillProcess = -1
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|** DO CCCCONTROLLER **|")
                                    End If
                                End If
                                If log_changed = True Then
                                    KillProcess = -1
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|** DO LOGGGGG **|")
                                    End If
                                End If
                                If KillProcess = -1 Then
                                    connection_count += 1
                                    cn3 = New SqlClient.SqlConnection(SOLTAZO_USER_CONNECTIONSTRING)
                                    cn3.Open()

                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|Nodes and nodes not live.|")
                                    End If
                                    If node_live = True Then
                                        save_device_xml("")
                                    End If
                                    connection_count += 1
                                    cn4 = New SqlClient.SqlConnection(SOLTAZO_USER_CONNECTIONSTRING)
                                    cn4.Open()
                                    If contr_changed = True Then
                                        KillProcess = -1
                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                            log("", StringTable.GetString(100667))
                                        End If
                                        If contr_changed = -1 Then
                                            For index1 = 0 To NodeGrid.o_config_list.Rows.Count - 1
                                                If LOG_LEVEL.ToUpper = "TRACE" Then
                                                    log("", "trace|controller loop ")
                                                End If
                                                If Not NodeGrid.o_config_list(0, index1).Value = "" Then
                                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                                        log("", "trace|Not blank.|")
                                                    End If
                                                    If NodeGrid.o_config_list(2, index1).Value = StringTable.GetString(69539) Then
                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                            log("", "trace|Config controller found " & NodeGrid.o_config_list(1, index1).Value)
                                                            log("", "trace|Config controller val " & NodeGrid.o_config_list(0, index1).Value)
                                                        End If
                                                        myUpdate = StringTable.GetString(100866) & EscapeSqlValue(NodeGrid.o_config_list(1, index1).Value) & StringTable.GetString(100945) & ACCOUNT_ID & StringTable.GetString(100990) & EscapeSqlValue(NodeGrid.o_config_list(0, index1).Value) & StringTable.GetString(4828)

                                                        NodeGrid.o_config_list(2, index1).Value = ""
                                                        Dim myCmd As New SqlClient.SqlCommand(myUpdate, cn3)
                                                        myCmd.ExecuteNonQuery()
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                            log("", "trace|** DO CCCCONTROLLER **|")
                                        End If
                                    End If
                                    If log_changed = True Then
                                        Dim log_failed As Boolean = False
                                        For index1 = 0 To NodeGrid.o_log_list.Rows.Count - 1
                                            If Not NodeGrid.o_log_list(0, index1).Value = "" Then
                                                If NodeGrid.o_log_list(2, index1).Value = StringTable.GetString(69539) Then
                                                    Try
                                                        myUpdate = StringTable.GetString(101019)
                                                        myUpdate &= StringTable.GetString(6535)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & ACCOUNT_ID & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_log_list(0, index1).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_log_list(1, index1).Value) & StringTable.GetString(12476)
                                                        myUpdate &= StringTable.GetString(12545)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_log_list(3, index1).Value) & StringTable.GetString(4828)
                                                        Dim myCmd As New SqlClient.SqlCommand(myUpdate, cn3)
                                                        myCmd.ExecuteNonQuery()
                                                        NodeGrid.o_log_list(2, index1).Value = ""
                                                    Catch ex As Exception
                                                        log_failed = True
                                                        log("", "trace|UPDATE LOG Failed : " & NodeGrid.o_log_list(0, index1).Value)
                                                        log("", "trace|UPDATE LOG Failed : " & NodeGrid.o_log_list(1, index1).Value)
                                                        log("", "trace|UPDATE LOG Failed : " & NodeGrid.o_log_list(3, index1).Value)
                                                        If Err.Number = 5 Then
                                                            try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, StringTable.GetString(101250), Err.Number & StringTable.GetString(95372), Err.Description, StringTable.GetString(101281), RijndaelSimple.Encrypt(ex.ToString, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                        Else
                                                            try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, StringTable.GetString(101250), Err.Number, Err.Description, StringTable.GetString(101281), ex.ToString)
                                                        End If
                                                    End Try
                                                End If
                                            End If
                                        Next
                                        If log_failed Then
                                            For index1 = NodeGrid.o_log_list.Rows.Count - 1 To 0 Step -1
                                                If Not NodeGrid.o_log_list(0, index1).Value = "" AndAlso Not NodeGrid.o_log_list(2, index1).Value = StringTable.GetString(69539) Then
                                                    NodeGrid.o_log_list.Rows.RemoveAt(index1)
                                                End If
                                            Next
                                        Else
                                            NodeGrid.o_log_list.Rows.Clear()
                                        End If
                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                            log("", "trace|** DO LOGGGGG **|")
                                        End If
                                    End If
                                    If config_changed = True AndAlso config_changed = True Then
                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                            log("", "trace|Web Reload|")
                                        End If
                                        'if it gets here we need to repace nodes disabled
                                        masterHint = ""
                                        For i = NodeGrid.o_node_list.Rows.Count - 1 To 0 Step -1
                                            If Not NodeGrid.o_node_list(0, i).Value = "" Then
                                                If NodeGrid.o_node_list(36, i).Value = StringTable.GetString(22910) Then
                                                    masterHint = masterHint & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(4, i).Value) & StringTable.GetString(12476)
                                                    NodeGrid.o_node_list.Rows.RemoveAt(i)
                                                End If
                                            End If
                                        Next i
                                        If masterHint > "" Then
                                            masterHint = masterHint.Substring(0, masterHint.Length - 1)
                                            myUpdate = StringTable.GetString(101387) & ACCOUNT_ID & StringTable.GetString(101468) & masterHint & StringTable.GetString(14559)
                                            myCount = New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()

                                        End If
                                    End If
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|Post nodes groel_in disabled and removed for export to cloud|")
                                    End If

                                    If node_live = True Or nodes_changed = True Then
                                        If nodes_changed = True Then
                                            myUpdate = StringTable.GetString(101554) & ACCOUNT_ID & StringTable.GetString(4828)
                                            Call New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                        End If
                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                            log("", "trace|** DO LIVE **|")

                                        End If
                                        For node_location = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                            If LOG_LEVEL.ToUpper = "TRACE" Then
                                                log("", "trace|CHECK FOR NODE CHANGES 1|")
                                            End If

                                            root_node = NodeGrid.o_node_list(0, node_location).Value
                                            If Not NodeGrid.o_node_list(0, node_location).Value = "" Then
                                                If nodes_changed = True Then
                                                    NodeGrid.o_node_list(36, node_location).Value = StringTable.GetString(69539)
                                                End If


                                                If NodeGrid.o_node_list(36, node_location).Value = StringTable.GetString(69539) Then
                                                    hours_adjust = 0
                                                    If NodeGrid.o_finger(1, 0).Value = "ibss" Then
                                                        For z = 0 To 999
                                                            If tz(z, 0) = ACCOUNT_ID Then
                                                                If tz(z, 1) = NodeGrid.o_node_list(12, node_location).Value Then
                                                                    hours_adjust = tz(z, 2)
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                    counter = 0
                                                    For z = 0 To 999
                                                        If node_cnt(z, 0) = ACCOUNT_ID Then
                                                            If node_cnt(z, 1) = RijndaelSimple.Encrypt(NodeGrid.o_node_list(4, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) Then
                                                                counter = node_cnt(z, 2)
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    secondary_server = ""
                                                    For z = 0 To NodeGrid.o_device_specification.Rows.Count - 1
                                                        If Not NodeGrid.o_device_specification(0, z).Value = "" Then
                                                            If NodeGrid.o_device_specification(0, z).Value = NodeGrid.o_node_list(47, node_location).Value Then
                                                                If NodeGrid.o_device_specification(1, z).Value = NodeGrid.o_node_list(48, node_location).Value Then

                                                                    secondary_server = NodeGrid.o_device_specification(29, z).Value


                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If

                                                    Next z

                                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                                        log("", "trace|Node will update nodes ")
                                                    End If
                                                    If counter = 0 Then
                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                            log("", "trace|Do not map node|")
                                                        End If
                                                        comm_test_value = -1
                                                        'insert node
                                                        myUpdate = StringTable.GetString(101851)
                                                        myUpdate = myUpdate & StringTable.GetString(13181) & ACCOUNT_ID & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(24291) & EscapeSqlValue(NodeGrid.o_node_list(11, node_location).Value) & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(101983) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(0, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(4828)
                                                        Dim myCmd As New SqlClient.SqlCommand(myUpdate, cn3)
                                                        myReader = myCmd.ExecuteReader
                                                        root_node_parent = ""
                                                        root_node_index = ""
                                                        'trying to pupulate the node list
                                                        While myReader.Read
                                                            root_node_parent = myReader.Item("node_id")
                                                            root_node_index = myReader.Item("external_file_name")
                                                        End While
                                                        myReader.Close()
                                                        myUpdate = StringTable.GetString(102044)
                                                        myUpdate &= StringTable.GetString(18606)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & ACCOUNT_ID & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(11, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(0, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(1, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(3, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(5, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(2, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(4, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(7, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(8, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(16, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(38, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(12, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(18, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(secondary_server, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(23, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(27, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(13, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(24, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(35, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(22, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(40, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(30, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(50, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(51, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(47, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(48, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(10, node_location).Value) & StringTable.GetString(6550)
                                                        If NodeGrid.o_finger(1, 0).Value = "ibss" Then
                                                            myUpdate = myUpdate & StringTable.GetString(4828) & root_node_parent & StringTable.GetString(6550)
                                                            myUpdate = myUpdate & StringTable.GetString(4828) & root_node_index & StringTable.GetString(6550)
                                                            myUpdate = myUpdate & StringTable.GetString(4828) & StringTable.GetString(6550)
                                                        Else
                                                            myUpdate = myUpdate & StringTable.GetString(4828) & StringTable.GetString(6550)
                                                            myUpdate = myUpdate & StringTable.GetString(4828) & StringTable.GetString(6550)
                                                            myUpdate = myUpdate & StringTable.GetString(4828) & StringTable.GetString(6550)
                                                        End If
                                                        myUpdate = myUpdate & StringTable.GetString(4828) & EscapeSqlValue(NodeGrid.o_node_list(61, node_location).Value) & StringTable.GetString(6550)
                                                        myTime = CDate(FormatDateTime(CDate(NodeGrid.o_node_list(14, node_location).Value), DateFormat.GeneralDate))
                                                        myTime = DateAdd(DateInterval.Hour, hours_adjust, myTime)
                                                        myUpdate = myUpdate & StringTable.GetString(103102) & CStr(myTime) & StringTable.GetString(103149)
                                                        update_step = StringTable.GetString(103190)
                                                        Call New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                                        For x = 0 To 999
                                                            If node_cnt(x, 0) = "" Then
                                                                node_cnt(x, 0) = ACCOUNT_ID
                                                                node_cnt(x, 1) = RijndaelSimple.Encrypt(NodeGrid.o_node_list(4, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                                node_cnt(x, 2) = StringTable.GetString(40050)
                                                                Exit For
                                                            End If
                                                        Next
                                                        update_step = StringTable.GetString(103199)
                                                    Else
                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                            log("", "trace|Map node|")
                                                        End If
                                                        'map node
                                                        myUpdate = StringTable.GetString(103255)
                                                        myUpdate = myUpdate & StringTable.GetString(103304) & EscapeSqlValue(NodeGrid.o_node_list(11, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103351) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(0, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103382) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(1, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103409) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(3, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103444) & EscapeSqlValue(NodeGrid.o_node_list(5, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103471) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(2, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103496) & EscapeSqlValue(NodeGrid.o_node_list(7, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103515) & EscapeSqlValue(NodeGrid.o_node_list(8, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103536) & EscapeSqlValue(NodeGrid.o_node_list(16, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103573) & RijndaelSimple.Encrypt(secondary_server, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103612) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(23, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103655) & EscapeSqlValue(NodeGrid.o_node_list(24, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103704) & EscapeSqlValue(NodeGrid.o_node_list(38, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103723) & EscapeSqlValue(NodeGrid.o_node_list(40, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103760) & EscapeSqlValue(NodeGrid.o_node_list(30, node_location).Value) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103817) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(47, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103848) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(48, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103881) & StringTable.GetString(12476)
                                                        myUpdate = myUpdate & StringTable.GetString(103910) & EscapeSqlValue(NodeGrid.o_node_list(50, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(103951) & EscapeSqlValue(NodeGrid.o_node_list(10, node_location).Value) & StringTable.GetString(6550)
                                                        If NodeGrid.o_finger(1, 0).Value = "ibss" Then
                                                            myUpdate = myUpdate & StringTable.GetString(103984) & ACCOUNT_ID & StringTable.GetString(104130) & EscapeSqlValue(NodeGrid.o_node_list(11, node_location).Value) & StringTable.GetString(104189) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(0, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(104218) & StringTable.GetString(30850)
                                                            myUpdate = myUpdate & StringTable.GetString(104223) & ACCOUNT_ID & StringTable.GetString(104130) & EscapeSqlValue(NodeGrid.o_node_list(11, node_location).Value) & StringTable.GetString(104189) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(0, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(104218) & StringTable.GetString(30850)
                                                            Try
                                                                If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                    log("", StringTable.GetString(104373) & NodeGrid.o_node_list(3, node_location).Value & "~" & secondary_server & "~")
                                                                End If
                                                                If NodeGrid.o_node_list(3, node_location).Value = StringTable.GetString(104424) And secondary_server = StringTable.GetString(104437) Then
                                                                    If NodeGrid.o_node_list(7, node_location).Value <> StringTable.GetString(13958) Then
                                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                            log("", StringTable.GetString(104480))
                                                                        End If
                                                                        root_node = StringTable.GetString(104525)
                                                                        root_node &= StringTable.GetString(104604)
                                                                        root_node &= StringTable.GetString(104908)
                                                                        root_node &= StringTable.GetString(105110)
                                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                            log("", StringTable.GetString(105268))
                                                                        End If
                                                                        root_node = root_node & StringTable.GetString(105313) & EscapeSqlValue(NodeGrid.o_node_list(5, node_location).Value) & StringTable.GetString(104218)
                                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                            log("", StringTable.GetString(105416) & RijndaelSimple.Encrypt(root_node, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                                                        End If
                                                                        Dim myCmd As New SqlClient.SqlCommand(root_node, cn3)
                                                                        myReader = myCmd.ExecuteReader
                                                                        While myReader.Read
                                                                            If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                                log("", StringTable.GetString(105465))
                                                                            End If
                                                                            root_node = RijndaelSimple.Decrypt(myReader.Item(StringTable.GetString(105510)), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                                                            If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                                log("", StringTable.GetString(105527))
                                                                            End If
                                                                        End While
                                                                        myReader.Close()
                                                                        If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                            log("", StringTable.GetString(105572) & NodeGrid.o_node_list(7, node_location).Value)
                                                                        End If
                                                                        myUpdate = myUpdate & StringTable.GetString(105621) & FormatNumber(Int(NodeGrid.o_node_list(7, node_location).Value) / Int(root_node) * 100, 2) & StringTable.GetString(6550)
                                                                    End If
                                                                End If
                                                            Catch ex As Exception
                                                                If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                    log("", StringTable.GetString(105674))
                                                                End If
                                                                If LOG_LEVEL.ToUpper = "TRACE" Then
                                                                    log("", StringTable.GetString(105735) & ex.ToString)
                                                                End If
                                                            End Try
                                                        End If
                                                        myUpdate = myUpdate & StringTable.GetString(105796) & EscapeSqlValue(NodeGrid.o_node_list(61, node_location).Value) & StringTable.GetString(6550)
                                                        myTime = CDate(FormatDateTime(CDate(NodeGrid.o_node_list(14, node_location).Value), DateFormat.GeneralDate))
                                                        myTime = DateAdd(DateInterval.Hour, hours_adjust, myTime)
                                                        myUpdate = myUpdate & StringTable.GetString(105835) & CStr(myTime) & StringTable.GetString(105908)
                                                        myUpdate = myUpdate & StringTable.GetString(105953) & EscapeSqlValue(NodeGrid.o_node_list(51, node_location).Value) & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(13181) & ACCOUNT_ID & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(105976) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(4, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(4828)
                                                        myCount = New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                                        myUpdate = StringTable.GetString(103255)
                                                        myUpdate = myUpdate & StringTable.GetString(106017) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(103910) & EscapeSqlValue(NodeGrid.o_node_list(50, node_location).Value) & StringTable.GetString(6550)
                                                        myUpdate = myUpdate & StringTable.GetString(105953) & EscapeSqlValue(NodeGrid.o_node_list(51, node_location).Value) & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(13181) & ACCOUNT_ID & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(106048) & RijndaelSimple.Encrypt(NodeGrid.o_node_list(12, node_location).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(4828)
                                                        Call New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                                    End If
                                                    If NodeGrid.o_node_list(36, node_location).Value <> StringTable.GetString(22910) Then
                                                        NodeGrid.o_node_list(36, node_location).Value = ""
                                                    End If
                                                End If
                                            End If
                                        Next node_location
                                        If comm_test_value = -1 Then
                                            For node_location2 = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                If NodeGrid.o_node_list(10, node_location2).Value = StringTable.GetString(6587) Then
                                                    Program_disabilities(node_location2) = NodeGrid.o_node_list(11, node_location2).Value & StringTable.GetString(13222) & NodeGrid.o_node_list(0, node_location2).Value & StringTable.GetString(13222) & "0" & StringTable.GetString(13222) & NodeGrid.o_node_list(1, node_location2).Value & StringTable.GetString(106089)
                                                Else
                                                    Program_disabilities(node_location2) = NodeGrid.o_node_list(11, node_location2).Value & StringTable.GetString(13222) & NodeGrid.o_node_list(0, node_location2).Value & StringTable.GetString(13222) & StringTable.GetString(40050) & StringTable.GetString(13222) & NodeGrid.o_node_list(1, node_location2).Value & StringTable.GetString(106089)
                                                End If
                                            Next node_location2

                                            Array.Sort(Program_disabilities) ' String sort
                                            counter = 0
                                            For node_location = 0 To Program_disabilities.Length - 1
                                                If Not Program_disabilities(node_location) = "" Then
                                                    node_array1 = Program_disabilities(node_location).Split("~"c)
                                                    If Not node_array1(0) = "" Then
                                                        counter += 1
                                                        root_node = CStr(counter)
                                                        While root_node.Length < 6
                                                            root_node = "0" & root_node
                                                        End While

                                                        myUpdate = StringTable.GetString(106096) & root_node & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(106167) & EscapeSqlValue(node_array1(0)) & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(106226) & RijndaelSimple.Encrypt(node_array1(1), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(10366)
                                                        myUpdate = myUpdate & StringTable.GetString(106265) & RijndaelSimple.Encrypt(node_array1(3), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) & StringTable.GetString(10366)
                                                        Call New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If nodes_changed = True Then
                                            myUpdate = StringTable.GetString(101387) & ACCOUNT_ID & StringTable.GetString(106300)
                                            Call New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                        End If
                                        myUpdate = StringTable.GetString(106347) & ACCOUNT_ID & StringTable.GetString(106563)
                                        Dim myCmd3 As New SqlClient.SqlCommand(myUpdate, cn3)
                                        myReader = myCmd3.ExecuteReader
                                        While myReader.Read
                                            For node_location3 = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                If RijndaelSimple.Encrypt(NodeGrid.o_node_list(4, node_location3).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize) = myReader.Item(StringTable.GetString(66087)) Then
                                                    myUpdate = StringTable.GetString(106640)
                                                    myUpdate = myUpdate & StringTable.GetString(103910) & EscapeSqlValue(NodeGrid.o_node_list(50, node_location3).Value) & StringTable.GetString(6550)
                                                    myUpdate = myUpdate & StringTable.GetString(106689) & EscapeSqlValue(NodeGrid.o_node_list(51, node_location3).Value) & StringTable.GetString(10366)
                                                    myUpdate = myUpdate & StringTable.GetString(13181) & ACCOUNT_ID & StringTable.GetString(10366)
                                                    myUpdate = myUpdate & StringTable.GetString(106714) & myReader.Item(StringTable.GetString(106745))
                                                    myCount = New SqlClient.SqlCommand(myUpdate, cn4).ExecuteNonQuery()
                                                End If
                                            Next
                                        End While
                                        myReader.Close()
                                        myUpdate = StringTable.GetString(103255)
                                        myUpdate = myUpdate & StringTable.GetString(106758) & StringTable.GetString(10366)
                                        myUpdate = myUpdate & StringTable.GetString(13181) & ACCOUNT_ID & StringTable.GetString(106563)
                                        Call New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                        myUpdate = StringTable.GetString(103255)
                                        myUpdate = myUpdate & StringTable.GetString(103881) & StringTable.GetString(10366)
                                        myUpdate = myUpdate & StringTable.GetString(13181) & ACCOUNT_ID & StringTable.GetString(106793)
                                        myCount = New SqlClient.SqlCommand(myUpdate, cn3).ExecuteNonQuery()
                                        'master Command
                                        myUpdate = StringTable.GetString(106842) & ACCOUNT_ID & StringTable.GetString(106965)
                                        myCount = New SqlClient.SqlCommand(myUpdate, cn3, trans3).ExecuteNonQuery()
                                    End If
                                    If LOG_LEVEL.ToUpper = "TRACE" Then
                                        log("", "trace|Closing connection|")
                                    End If
                                    cn3.Close()
                                    cn4.Close()
                                End If

                            Catch ex As Exception
                                log(update_step, StringTable.GetString(107099) & ex.ToString)
                                try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, StringTable.GetString(101250), Err.Number, Err.Description, StringTable.GetString(101281), StringTable.GetString(107146) & RijndaelSimple.Encrypt(myUpdate, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                                try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, StringTable.GetString(101250), Err.Number, Err.Description, StringTable.GetString(101281), StringTable.GetString(107146) & RijndaelSimple.Encrypt(ex.ToString, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
                            Finally
                                If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then myReader.Close()
                                If cn3 IsNot Nothing Then cn3.Close()
                                If cn4 IsNot Nothing Then cn4.Close()
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
                log(update_step, StringTable.GetString(107167))
            End Try
        End If
        If LOG_LEVEL.ToUpper = "TRACE" Then
            log("", "trace|Exited|")
        End If
    End Sub

End Class
