' Decides, for one event id, whether its row in the event grid lies inside its time-of-day window
' and whether its schedule makes it due now, then updates status cells on that row and on the
' linked node in the node grid. Values flow from event cells (window in 5 and 6, schedule type 7,
' schedule detail 8, weekdays 9, last run 11, linked node 16) into two flags, process_event and
' event_due, which are reduced to a result of 0 or -1. A result of 0 stops a linked node that is
' IDLE, and -1 returns a STOPPED node to IDLE. Only the first row whose id matches is handled, and
' any exception is reported with the last reached step code.
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports System.Management

Imports EASendMail


Imports System.Web.HttpUtility
Imports System.ServiceProcess

Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports WMPLib
Imports Messaging.Forms2.AlertGridHolder.NodeGrid

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns i as 0 or -1, which the caller receives as Object; it is 0 when no row matches
    ''' event_id, and on an exception it is whatever i held at that point.
    ''' </summary>
    Private Function ProcessScheduledEvents(ByVal event_id As Object) As Object

        'Evaluates the Schedule, start time, end time, days of the week,

        Dim i As Integer
        ' Step code passed to the error handler, so a failure can be traced to the stage reached,
        ' for example "033" for the schedule-type parsing.
        Dim l_step As String
        Dim temp_commandline_array(99) As String
        Dim new_start_time As DateTime
        Dim new_end_time As DateTime
        Dim next_run_time As DateTime
        Dim temp_scheduled_time As Integer
        Dim processing_record As Integer
        Dim process_event As Integer
        Dim event_due As Integer
        Dim day_of_week As Integer
        Dim event_datetime As DateTime
        Dim ssql As String

        ' At FULL logging, writes an empty entry to System.Log on every call.
        If LOG_LEVEL.ToUpper = "FULL" Then
            log("", "System.Log")
        End If
        Try
            l_step = "001"
            i = 0
            ' Scans the event grid row by row, and both branches below leave the loop after the
            ' first row whose id matches.
            For processing_record = 0 To o_event_list.Rows.Count - 1
                If o_event_list.Item(0, processing_record).Value <> "" Then
                    ' An empty event_id never matches, so the function then returns the initial 0.
                    If o_event_list.Item(0, processing_record).Value = event_id And event_id <> "" Then
                        l_step = "002"
                        ' Starts as "inside the window" (-1); the checks below set it to 0 when
                        ' the current hour falls outside.
                        process_event = -1
                        If o_event_list.Item(5, processing_record).Value <> "" And o_event_list.Item(6, processing_record).Value <> "" Then
                            ' Columns 5 and 6 are times of day. They are joined to today's date as
                            ' M/d/yyyy and converted with the invariant culture.
                            new_start_time = Date.Parse(Now.Month & "/" & Now.Day & "/" & Now.Year & " " & o_event_list.Item(5, processing_record).Value, Globalization.CultureInfo.InvariantCulture)
                            new_end_time = Date.Parse(Now.Month & "/" & Now.Day & "/" & Now.Year & " " & o_event_list.Item(6, processing_record).Value, Globalization.CultureInfo.InvariantCulture)
                            'this process is to see if the command is between start and end time
                            l_step = "003"
                            'start time is greater than end time, end time is after midnight, process
                            'if end time is go past midnight.
                            If new_start_time.Hour > new_end_time.Hour Then
                                ' Overnight window, for example 22:00 to 06:00: hours 23 through
                                ' 05 are inside it.
                                If Now.Hour > new_start_time.Hour Or Now.Hour < new_end_time.Hour Then
                                    'process
                                Else
                                    ' At the start hour itself the event stays inside the window
                                    ' whatever the minutes, so 22:05 counts as inside for a 22:00
                                    ' start.
                                    If (Now.Hour <> new_start_time.Hour) = True Then
                                        ' In the end hour only the minutes are checked: with an
                                        ' end of 06:00, 06:00 exactly is still inside, while 06:30
                                        ' gives 30 minutes past and falls outside.
                                        If Now.Hour = new_end_time.Hour Then
                                            'find the value of minutes between end time and now.
                                            If CInt(DateDiff(DateInterval.Minute, new_end_time, Now())) > 0 Then
                                                'do not process
                                                process_event = 0
                                            End If
                                        Else
                                            ' Any other hour between end and start, for example
                                            ' 12:00 in a 22:00 to 06:00 window, is outside.
                                            process_event = 0
                                        End If
                                    End If
                                End If
                            Else
                                ' Same-day window at hour granularity: for 08:00 to 17:00, 16:59
                                ' is inside but 17:05 is not. When start and end share an hour,
                                ' this test and the next one put every hour of the day outside.
                                If new_start_time.Hour <= Now.Hour And new_end_time.Hour <= Now.Hour Then
                                    process_event = 0
                                Else
                                    ' Hours before the start hour, for example 07:30 for an 08:00
                                    ' start, are outside.
                                    If Now.Hour < new_start_time.Hour Then
                                        process_event = 0
                                    End If
                                End If
                            End If
                            l_step = "010"
                        Else
                            ' A row missing either window time is treated as outside the window.
                            process_event = 0
                            l_step = "011"
                        End If

                        l_step = "020"
                        ' event_due is -1 when the schedule says the command should run now and 0
                        ' otherwise.
                        event_due = 0
                        ssql = o_event_list.Item(7, processing_record).Value & "GETDOW-" & o_event_list.Item(7, processing_record).Value

                        ' A row with no schedule type skips all schedule checks and is treated as
                        ' due.
                        If o_event_list.Item(7, processing_record).Value <> "" Then
                            day_of_week = 0
                            Select Case Now.DayOfWeek
                                Case DayOfWeek.Sunday
                                    ' Column 9 is searched, ignoring case, for the two-letter code
                                    ' of today, so "Mo,We,Fr" matches on a Wednesday.
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("SU") > -1 Then
                                        day_of_week = -1
                                    End If
                                Case DayOfWeek.Monday
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("MO") > -1 Then
                                        day_of_week = -1
                                    End If
                                Case DayOfWeek.Tuesday
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("TU") > -1 Then
                                        day_of_week = -1
                                    End If
                                Case DayOfWeek.Wednesday
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("WE") > -1 Then
                                        day_of_week = -1
                                    End If
                                Case DayOfWeek.Thursday
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("TH") > -1 Then
                                        day_of_week = -1
                                    End If
                                Case DayOfWeek.Friday
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("FR") > -1 Then
                                        day_of_week = -1
                                    End If
                                Case DayOfWeek.Saturday
                                    If o_event_list.Item(9, processing_record).Value.ToString.ToUpper.IndexOf("SA") > -1 Then
                                        day_of_week = -1
                                    End If
                            End Select


                            ' This override compares the exact text "Daily", whereas the schedule
                            ' Select below ignores case, so "DAILY" still depends on the weekday
                            ' list.
                            If o_event_list.Item(7, processing_record).Value = "Daily" Then
                                day_of_week = -1
                            End If

                            ' On a day not listed, event_due stays 0.
                            If day_of_week = -1 Then 'Process the Command Line (if True)
                                l_step = "030"
                                ' Column 8 holds comma-separated fields, and the first one carries
                                ' the schedule value used by every case below.
                                temp_commandline_array = o_event_list.Item(8, processing_record).Value.ToString.Split(New Char() {","c})
                                l_step = "031"
                                Dim tstring As String
                                tstring = temp_commandline_array(0) 'This is the command
                                ' With no recorded last run, the event is treated as last run a
                                ' day ago, so interval schedules see it as overdue.
                                If o_event_list.Item(11, processing_record).Value = "" Then
                                    'no event_datetime, set one with one day ago.
                                    event_datetime = DateAdd(DateInterval.Day, -1, Now())
                                Else
                                    ' FormatDateTime returns text, which is converted back to a
                                    ' Date when it is assigned.
                                    event_datetime = FormatDateTime(o_event_list.Item(11, processing_record).Value)
                                End If
                                l_step = "033"
                                event_due = 0

                                ' Each case decides whether the command is due by comparing now
                                ' with a target time built from column 8 and the last run time.
                                Select Case o_event_list.Item(7, processing_record).Value.ToString.ToUpper
                                    Case "NONE"
                                        event_due = 0
                                    Case "DAILY"
                                        ' The first field must contain a colon, otherwise reading
                                        ' index 1 throws and the catch reports step 033.
                                        temp_commandline_array = temp_commandline_array(0).Split(New Char() {":"c})
                                        temp_commandline_array = temp_commandline_array(1).Split(New Char() {" "c})
                                        ' The target is the whole column 8 text with its commas
                                        ' turned into spaces and read as a date and time.
                                        next_run_time = FormatDateTime(o_event_list.Item(8, processing_record).Value.Replace(",", " "), DateFormat.GeneralDate)

                                        ' Due when the target falls on today's day number, is
                                        ' already past, and the last run was on a different day
                                        ' number. Only the day of the month is compared, so a last
                                        ' run on the same day number of an earlier month counts as
                                        ' today.
                                        If next_run_time.Day = Now.Day Then
                                            If DateDiff(DateInterval.Second, Now, next_run_time) < 0 Then
                                                If event_datetime.Day <> Now.Day Then
                                                    event_due = -1
                                                End If
                                            End If
                                        End If
                                    Case "MINUTE"
                                        ' The first field is a count of minutes and may be
                                        ' fractional: "5" gives 300 seconds and "0.5" gives 30.
                                        temp_scheduled_time = CInt(CDbl(temp_commandline_array(0)) * 60)
                                        ' With a 5-minute interval, a last run 6 minutes ago gives
                                        ' 360 seconds, which is over 300, so the event is due.
                                        If CInt(DateDiff(DateInterval.Second, event_datetime, Now())) > temp_scheduled_time Then
                                            event_due = -1
                                        End If
                                    Case "HOUR"
                                        ' The first field is a minute within the hour. It is
                                        ' placed in the hour and on the date of the last run, so a
                                        ' last run at 10:15 with "15" gives 10:15.
                                        next_run_time = FormatDateTime(Date.Parse(CStr(event_datetime.Hour) & ":" & temp_commandline_array(0) & ":00 " & event_datetime.Month & "/" & event_datetime.Day & "/" & event_datetime.Year, Globalization.CultureInfo.InvariantCulture), DateFormat.GeneralDate)
                                        next_run_time = DateAdd(DateInterval.Hour, 1, next_run_time)

                                        ' 10:15 plus one hour is 11:15: at 11:20 the event is due,
                                        ' but at 12:05 the minute 5 is below 15, so it waits until
                                        ' 12:15.
                                        If DateDiff(DateInterval.Second, Now(), next_run_time) < 0 And Now().Minute >= next_run_time.Minute Then
                                            event_due = -1
                                        End If
                                    Case Else
                                        ' Any other schedule type is read as a clock time "h:mm
                                        ' AM/PM" on today's date, split into hour, minute and the
                                        ' AM/PM marker.
                                        temp_commandline_array = temp_commandline_array(0).Split(New Char() {":"c})
                                        Dim tstring2 As String = temp_commandline_array(0)
                                        temp_commandline_array = temp_commandline_array(1).Split(New Char() {" "c})
                                        next_run_time = FormatDateTime(Date.Parse(tstring2 & ":" & temp_commandline_array(0) & " " & temp_commandline_array(1) & " " & Now.Month & "/" & Now.Day & "/" & Now.Year, Globalization.CultureInfo.InvariantCulture), DateFormat.GeneralDate)

                                        ' Due once today's time has passed, unless the last run
                                        ' was already on today's day number.
                                        If DateDiff(DateInterval.Second, Now(), next_run_time) < 0 Then
                                            If event_datetime.Day <> Now.Day Then
                                                event_due = -1
                                            End If
                                        End If
                                End Select
                                l_step = "055"

                            End If

                        Else
                            ' No schedule type: due at any time.
                            event_due = -1
                        End If

                        l_step = "060"
                        ' Column 2 chooses the action type, and any type not listed leaves i at 0.
                        Select Case o_event_list(2, processing_record).Value.ToString.ToUpper
                            Case "PROCESS_EVENT"
                                ' Inside the window, a PROCESS_EVENT row is marked STOPPED and
                                ' goes to the stop branch; outside it, the row goes to the release
                                ' branch.
                                If process_event = -1 Then
                                    ' Marks the event's status column 10 STOPPED; column 7 keeps
                                    ' the schedule type.
                                    o_event_list.Item(10, processing_record).Value = "STOPPED"
                                    i = 0
                                Else
                                    i = -1
                                End If
                            Case "PROCESS_COMMAND"
                                ' A PROCESS_COMMAND row is released (-1) only when it is both
                                ' outside the window and due; otherwise it goes to the stop
                                ' branch.
                                If process_event = -1 Or event_due = 0 Then
                                    i = 0
                                Else
                                    i = -1
                                End If
                        End Select

                        If i = 0 Then
                            ' Stop branch: searches every PROCESS_EVENT row that shares this
                            ' event's id and names a node in column 16.
                            For records As Integer = 0 To o_event_list.Rows.Count - 1
                                If o_event_list.Item(0, records).Value <> "" Then
                                    Dim check_command As String = o_event_list.Item(2, records).Value & "-" & o_event_list(16, records).Value
                                    If o_event_list.Item(2, records).Value.ToString.ToUpper = "PROCESS_EVENT" AndAlso o_event_list.Item(0, records).Value = o_event_list.Item(0, processing_record).Value Then
                                        If o_event_list.Item(16, records).Value <> "" Then
                                            For i_node_record As Integer = 0 To o_node_list.Rows.Count - 1
                                                If o_node_list(1, i_node_record).Value <> "" Then
                                                    ' Only the first node whose column 4 equals the
                                                    ' event's node value is examined, because both
                                                    ' outcomes leave the node loop.
                                                    If o_node_list(4, i_node_record).Value = o_event_list.Item(16, records).Value Then
                                                        Dim checklist As String = CStr(o_node_list(30, i_node_record).Value)
                                                        ' An IDLE node is switched to STOPPED and tagged in
                                                        ' column 36, and the event row is marked STOPPED
                                                        ' with column 14 reset to 0.
                                                        If o_node_list(30, i_node_record).Value = "IDLE" Then
                                                            o_event_list.Item(10, records).Value = "STOPPED"
                                                            o_event_list.Item(14, records).Value = 0
                                                            o_node_list(36, i_node_record).Value = "event_engine-330"
                                                            o_node_list(30, i_node_record).Value = "STOPPED"
                                                            Exit For
                                                        Else
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                            ' Leaves the event loop here, so the release branch below never runs
                            ' on the same call.
                            Exit For
                        End If

                        ' Release branch: walks the same matching rows and nodes as the stop
                        ' branch, but acts on nodes that are STOPPED.
                        For records As Integer = 0 To o_event_list.Rows.Count - 1
                            If o_event_list.Item(0, records).Value <> "" Then
                                Dim check_command As String = o_event_list.Item(2, records).Value & "-" & o_event_list(16, records).Value
                                If o_event_list.Item(2, records).Value.ToString.ToUpper = "PROCESS_EVENT" AndAlso o_event_list.Item(0, records).Value = o_event_list.Item(0, processing_record).Value Then
                                    If o_event_list.Item(16, records).Value <> "" Then
                                        For i_node_record As Integer = 0 To o_node_list.Rows.Count - 1
                                            If o_node_list(1, i_node_record).Value <> "" Then
                                                If o_node_list(4, i_node_record).Value = o_event_list.Item(16, records).Value Then
                                                    Dim checklist As String = CStr(o_node_list(30, i_node_record).Value)
                                                    ' A STOPPED node goes back to IDLE, gets the current
                                                    ' time in column 14, and has STOPPED written to
                                                    ' column 38.
                                                    If o_node_list(30, i_node_record).Value = "STOPPED" Then
                                                        ' Here the changes go to the row being processed and
                                                        ' not to the matching row found by the scan.
                                                        o_event_list.Item(10, processing_record).Value = "STOPPED"
                                                        o_event_list.Item(14, processing_record).Value = 0
                                                        o_node_list(14, i_node_record).Value = Now()
                                                        o_node_list(30, i_node_record).Value = "IDLE"
                                                        o_node_list(36, i_node_record).Value = "event_engine-330"
                                                        o_node_list(38, i_node_record).Value = "STOPPED"
                                                        Exit For
                                                    Else
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                        ' Ends the scan after the first matching event row, whether or not a node
                        ' was changed.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' Reports the failure together with the step code reached and the exception text, so
            ' the error does not propagate to the caller.
            Call try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, l_step, Err.Number, Err.Description, "frm_main", ex.ToString)

        End Try
        ' 0 means the stop branch ran or nothing matched, and -1 means the release branch ran.
        Return i
    End Function
End Class
