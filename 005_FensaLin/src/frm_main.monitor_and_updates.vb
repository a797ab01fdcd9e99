' Runs periodic upkeep for the main form, sharing three timestamp fields and the NodeGrid rows.
' MonitorProcess stops the fensalin service when a watched process has been absent for over a
' minute since its last recorded action. CheckConnection requests an IP lookup service and
' discards the reply. ProcessNodeList flags nodes whose status changed since the previous pass and
' clears their events, and ApplyUpdates keeps one marker file of each pair per node on disk.
' ProcessNodeList needs column 16 to hold the status copied by its own previous call.
Imports System.IO
Imports System.Net
Imports Messaging

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

#Region "Timers"

    ''' <summary>
    ''' Each holds the last time MonitorProcess acted on its process. Until set, the Date default is
    ''' far in the past, so the first absence seen acts at once.
    ''' </summary>
    Public tmr_soltazo_action As Date
    Public tmr_soltazo_background As Date
    Public tmr_soltazo_utilities As Date

#End Region
    ''' <summary>
    ''' CheckConnection appends this as the ipv4 query value; if it is Nothing, the &amp; operator
    ''' concatenates it as an empty string.
    ''' </summary>
    Public MyIPAddress As String


    ''' <summary>
    ''' The name is matched upper-cased, and any other name reaches Case Else, so only the debug
    ''' separator is logged. For example, with SOLTAZO_ACTION not running and its timestamp 90
    ''' seconds old, 90 &gt; 60 saves a message, sets the timestamp to Now and stops the service. At
    ''' 30 seconds nothing happens. Because the timestamp is reset, a further stop needs another
    ''' full minute of absence.
    ''' </summary>
    Private Sub MonitorProcess(ByVal process_name As String)

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "KILLING PROCESSES...")
        End If

        ' Acts only as a flag: -1 means a case acted and the service must be stopped after the
        ' Select.
        Dim mycounter As Integer = 0

        Select Case process_name.ToUpper

            Case "SOLTAZO_ACTION"
                If Not IsProcessRunning(process_name) Then
                    If DateDiff(DateInterval.Second, tmr_soltazo_action, Now) > 60 Then
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "tmr_soltazo_action = " & DateDiff(DateInterval.Second, tmr_soltazo_action, Now))
                        End If
                        norvadex.save_message_xml("started", StringTable.GetString(6587), "KILL ACTION PROCESS FOR SET TIME LAPSE", "", "started")
                        tmr_soltazo_action = Now
                        mycounter = -1
                    End If
                End If
                ' Each case jumps to check_all, the same point control reaches after End Select.
                GoTo check_all


            Case "SOLTAZO_BACKGROUND"
                If Not IsProcessRunning(process_name) Then
                    If DateDiff(DateInterval.Second, tmr_soltazo_background, Now) > 60 Then
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "tmr_soltazo_background = " & DateDiff(DateInterval.Second, tmr_soltazo_background, Now))
                        End If
                        norvadex.save_message_xml("started", StringTable.GetString(6587), "KILL BACKGROUND PROCESS FOR SET TIME LAPSE", "", "started")
                        tmr_soltazo_background = Now
                        mycounter = -1
                    End If
                End If
                GoTo check_all


            Case "SOLTAZO_UTILITIES"
                If Not IsProcessRunning(process_name) Then
                    If DateDiff(DateInterval.Second, tmr_soltazo_utilities, Now) > 60 Then
                        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                            soltazo_logger.log("", "tmr_soltazo_utilities = " & DateDiff(DateInterval.Second, tmr_soltazo_utilities, Now))
                        End If
                        norvadex.save_message_xml("started", StringTable.GetString(6587), "KILL UTILITIES PROCESS FOR SET TIME LAPSE", "", "started")
                        tmr_soltazo_utilities = Now
                        mycounter = -1
                    End If
                End If
                GoTo check_all


            Case Else
        End Select

check_all:

        ' The same fensalin service is stopped whichever of the three processes was found missing.
        If mycounter = -1 Then
            soltazo_logger.log("", "SOLTAZO IS IN NONRESPONSIVE STATE")
            soltazo_windows_service.stop_service("fensalin")

        End If

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "===============================================")
        End If

    End Sub


    ''' <summary>
    ''' The base address comes from IP_CHECK_URL when that variable is set, since If(a, b) yields b
    ''' only when a is Nothing. The URL is fetched twice, first through HttpWebRequest read to the
    ''' end and then through WebClient, and both bodies are discarded. Any exception, including a
    ''' WebException for an error status, is swallowed.
    ''' </summary>
    Private Sub CheckConnection()
        Try


            ' The setting IP_CHECK_URL points the address check elsewhere (runs and tests).
            Dim ReportString As String = If(Environment.GetEnvironmentVariable("IP_CHECK_URL"), "https://api.ipify.org") & "?format=xml&ipv4=" & MyIPAddress & "&callback=parseData"
            Dim MyRequest As HttpWebRequest = DirectCast(WebRequest.Create(ReportString), HttpWebRequest)
            Using MyResponse As HttpWebResponse = DirectCast(MyRequest.GetResponse(), HttpWebResponse)
                Dim ResponseStream As Stream = MyResponse.GetResponseStream()
                Using MyStreamReader As New StreamReader(ResponseStream)
                    MyStreamReader.ReadToEnd()
                End Using
            End Using
            Dim MyClient As WebClient = New WebClient()
            MyClient.DownloadString(ReportString)
        Catch myErr As Exception
        End Try
    End Sub



    ''' <summary>
    ''' Column 7 holds a node's current status, and column 16 holds the status stored by the
    ''' previous pass. For example, if 16 is "UP" and 7 is "DOWN", the node's column 36 becomes
    ''' "ALARMED". Every event row whose column 2 equals the node's column 4 then gets column 33 set
    ''' to "CLEARED".
    ''' </summary>
    Private Sub ProcessNodeList()

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "CHECKING FOR GHOST NODES AND CLEARING ALARMS")
        End If

        Try
            With NodeGrid

                Dim mystatus As String


                For x As Integer = 0 To .o_node_list.Rows.Count - 1

                    ' Rows with a blank first cell are skipped entirely, so their column 16 is not
                    ' updated.
                    If .o_node_list.Rows(x).Cells(0).Value <> "" Then
                        ' Lets the UI process pending messages between rows, so form event
                        ' handlers may run in the middle of the loop.
                        System.Windows.Forms.Application.DoEvents()
                        mystatus = .o_node_list.Rows(x).Cells(16).Value
                        If CStr(.o_node_list.Rows(x).Cells(7).Value) <> mystatus Then
                            .o_node_list.Rows(x).Cells(36).Value = "ALARMED"

                            For y As Integer = 0 To .o_event_list.Rows.Count - 1
                                If .o_event_list.Rows(y).Cells(2).Value = .o_node_list.Rows(x).Cells(4).Value Then
                                    .o_event_list.Rows(y).Cells(33).Value = "CLEARED"
                                End If
                            Next

                            If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                                soltazo_logger.log("", "GHOST NODE FOUND - " & .o_node_list.Rows(x).Cells(0).Value & " - since " & .o_node_list.Rows(x).Cells(8).Value & StringTable.GetString(4828))
                            End If
                        End If
                        ' The copy happens whether or not the statuses differed. The next call
                        ' therefore compares against this call's status and does not alarm the
                        ' same change twice.
                        .o_node_list.Rows(x).Cells(16).Value = .o_node_list.Rows(x).Cells(7).Value
                    End If
                Next
            End With

        Catch myErr As Exception
            ' An exception ends the loop, leaving later rows unchecked. The error helper receives
            ' the account, admin address, cloud flag, error counters and a fixed context label.
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, "GHOST NODE CHECK", myErr.ToString)
        End Try

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "FINISHED GHOST NODE CHECK")
        End If

    End Sub

    ''' <summary>
    ''' For each non-blank row, four marker names are built from column 12, and each is joined to
    ''' UPDATE_PATH with a "fensalin_" prefix. Each pair is kept to one file: the unchosen file is
    ''' deleted and the chosen one is created through save_app_update_file if absent. For example,
    ''' column 50 "CLEARED" deletes c and creates d. Column 8 differing from 40 deletes a and
    ''' creates b.
    ''' </summary>
    Private Sub ApplyUpdates()

        Dim file_list(9) As String

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "CLEANING UP APP UPDATES...")
        End If


        Dim myfile As String
        Dim update_file_a As String
        Dim update_file_b As String
        Dim update_file_c As String
        Dim update_file_d As String

        With NodeGrid
            For x As Integer = 0 To .o_node_list.Rows.Count - 1
                If .o_node_list.Rows(x).Cells(0).Value <> "" Then
                    update_file_a = StringTable.GetString(84821) & .o_node_list.Rows(x).Cells(12).Value & StringTable.GetString(84836)
                    update_file_b = StringTable.GetString(84821) & .o_node_list.Rows(x).Cells(12).Value & StringTable.GetString(84857)
                    update_file_c = StringTable.GetString(84878) & .o_node_list.Rows(x).Cells(12).Value & StringTable.GetString(84893)
                    update_file_d = StringTable.GetString(84878) & .o_node_list.Rows(x).Cells(12).Value & StringTable.GetString(84918)


                    If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                        soltazo_logger.log("", StringTable.GetString(84945) & .o_node_list.Rows(x).Cells(0).Value & " - " & .o_node_list.Rows(x).Cells(1).Value & " - " & .o_node_list.Rows(x).Cells(50).Value)
                    End If

                    ' Or evaluates both cells, and either one being "CLEARED" selects file d over
                    ' file c.
                    If .o_node_list.Rows(x).Cells(50).Value = "CLEARED" Or .o_node_list.Rows(x).Cells(51).Value = "CLEARED" Then
                        ' Dir returns an empty string when nothing matches, so a non-empty result
                        ' means the file exists.
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_c, FileAttribute.Normal) <> "" Then
                            Kill(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_c)
                        End If
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_d, FileAttribute.Normal) = "" Then
                            save_app_update_file("", update_file_d)
                        End If
                    Else
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_d, FileAttribute.Normal) <> "" Then
                            Kill(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_d)
                        End If
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_c, FileAttribute.Normal) = "" Then
                            save_app_update_file("", update_file_c)
                        End If
                    End If


                    myfile = .o_node_list.Rows(x).Cells(8).Value & " - " & .o_node_list.Rows(x).Cells(40).Value
                    ' Equal values in columns 8 and 40 keep file a; any difference keeps file b.
                    If .o_node_list.Rows(x).Cells(8).Value = .o_node_list.Rows(x).Cells(40).Value Then
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_b, FileAttribute.Normal) <> "" Then
                            Kill(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_b)
                        End If
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_a, FileAttribute.Normal) = "" Then
                            save_app_update_file("", update_file_a)
                        End If
                    Else
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_a, FileAttribute.Normal) <> "" Then
                            Kill(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_a)
                        End If
                        If Dir(soltazo_public_variables.UPDATE_PATH & "fensalin_" & update_file_b, FileAttribute.Normal) = "" Then
                            save_app_update_file("", update_file_b)
                        End If
                    End If
                End If
            Next
        End With

        ' Only this delete is guarded and its failure ignored. File errors in the loop above
        ' propagate to the caller.
        Try
            If Dir(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "application_updates_SOLTAZO-S.xml", FileAttribute.Normal) <> "" Then
                Kill(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "application_updates_SOLTAZO-S.xml")
            End If
        Catch myErr As Exception

        End Try


        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "FINISHED APP UPDATE CLEANUP")
        End If


    End Sub


End Class
