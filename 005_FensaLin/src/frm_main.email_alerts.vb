' Processes the pending alert rows in NodeGrid.o_email_list. For each row whose scheduled time has
' passed, it builds a subject and a body from string-table pieces plus row and node data, then
' hands the message to XferQueue.SubmitXfer. Node details come from NodeGrid.o_node_list, found by
' matching the row's source or node column. One status branch also attaches recently written image
' files, which it first passes through CopyFileToArchive, and it limits how often it sends using
' LAST_EMAIL_ALERT. A handled row has its column 7 blanked, and a second pass removes those rows,
' so any row that keeps a time stays queued for the next call. email_status is updated as a
' progress marker so that a caught exception logs how far processing got.
Imports System.ComponentModel
Imports EASendMail
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Text
Imports Twilio
Imports Twilio.Rest.Api.V2010.Account
Imports Twilio.Types
Imports ChilkatDotNet46
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports Messaging
Imports Messaging.Forms2.AlertGridHolder

Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' Runs one pass over the alert queue, and only when the support-expiration text is one of the
    ''' accepted never-expiring forms. Every piece of state is a method-level local, so values such
    ''' as node_location, node_description, alert_node_name and parts are set once per row but are
    ''' not cleared between rows. When a lookup for the current row finds no match, the value from
    ''' an earlier row is still in place when the body is built.
    ''' </summary>
    Private Sub ProcessEmailAlertRows()

        ' email_status is never sent. It records the last step reached, so the catch blocks can
        ' log it as context when an exception is thrown.
        Dim email_status As String = ""
        Dim alert_node_name As String
        Dim node_description As String
        Dim node_location As String
        Dim node_account As String
        Dim node_alert_enabled As String
        Dim node_folder As String
        Dim camera_lookup_account As String
        Dim camera_lookup_name As String
        ' Only camera_info_02 is read after get_camera_info fills these 27 ByRef outputs. It
        ' decides whether the node description line goes into the camera branches' bodies.
        Dim camera_info_01, camera_info_02, camera_info_03, camera_info_04, camera_info_05, camera_info_06, camera_info_07, camera_info_08, camera_info_09 As String
        Dim camera_info_10, camera_info_11, camera_info_12, camera_info_13, camera_info_14, camera_info_15, camera_info_16, camera_info_17, camera_info_18 As String
        Dim camera_info_19, camera_info_20, camera_info_21, camera_info_22, camera_info_23, camera_info_24, camera_info_25, camera_info_26, camera_info_27 As String
        Dim archive_file As String
        Dim alert_index As Integer
        Dim attachment_count As Integer
        Dim current_countdown As String
        Dim result As Integer
        Dim SUBJECT As String
        Dim BODY As String
        Dim attachments As String
        ' parts is reassigned by each Split below, so its length after that is whatever the split
        ' produced, not 100. Code that reads parts(1) needs the split string to hold at least one
        ' "~" separator.
        Dim parts(99) As String
        Dim current_status As String
        Dim current_source As String
        Dim current_title As String
        Dim current_id As String
        Dim current_type As String
        Dim current_info As String
        Dim current_admin_email As String
        Dim file_count As Integer
        ' file_list has a fixed 1000 slots, indexes 0 to 999. The file collection loop stops
        ' before writing past index 999, and unused slots stay Nothing.
        Dim file_list(999) As String
        Dim file_name As String

        If LOG_LEVEL.ToUpper = "FULL" Then log("", "O - Running More Notification Checks...")
        If LOG_LEVEL.ToUpper = "FULL" Then log("", "O - email_list Row Count = " & NodeGrid.o_email_list.Rows.Count)

        If LOG_LEVEL.ToUpper = "FULL" Then log("", "O - Maintenance Subscription Expiration Date = " & Me.o_setup_support_expiration.Text)
        ' The check is a case-insensitive text match on the expiration field. Any text containing
        ' NEVER, or exactly LIFETIME or NEVER EXPIRES, lets the queue run. Any other value,
        ' including a real date, skips to the Else branch, and no row is touched.
        If Me.o_setup_support_expiration.Text.ToUpper.IndexOf("NEVER") > -1 Or Me.o_setup_support_expiration.Text.ToUpper = "LIFETIME" Or Me.o_setup_support_expiration.Text.ToUpper = "NEVER EXPIRES" Then
            Dim alert_time As Date
            Try
                ' The forward pass only sends and marks rows; removal happens in the reverse loop
                ' after it. That way the row indexes stay stable while c1 advances.
                For c1 = 0 To NodeGrid.o_email_list.Rows.Count - 1
                    ' Rows with an empty column 0 (status) are skipped entirely. They are never
                    ' sent and never removed by the cleanup pass.
                    If NodeGrid.o_email_list(0, c1).Value <> "" Then
                        If LOG_LEVEL.ToUpper = "FULL" Then log("", "camera [" & NodeGrid.o_email_list(0, c1).Value & "] row=" & c1)
                        ' Column 7 holds the time the row becomes due. This assignment sits
                        ' outside the inner Try, so a value that can't convert to Date is caught
                        ' by the outer handler, which ends the whole pass.
                        alert_time = NodeGrid.o_email_list(7, c1).Value
                        ' DateDiff(Second, Now, alert_time) is negative once the due time is in
                        ' the past. For example, due 10:00:05 and Now 10:00:10 gives -5, so the
                        ' alert fires. Due 10:00:15 gives +5, so the row waits for a later call.
                        If CInt(DateDiff(DateInterval.Second, Now, alert_time)) < 0 Then
                            ' Time Exceeded Retry Delay Time - Generate Alert
                            Try
                                ' From here on, a failure inside this row's Try is logged with
                                ' email_status and the loop moves on to the next row. The failed
                                ' row keeps its column 7 time, so it is retried on the next call.
                                email_status = "A"
                                current_status = NodeGrid.o_email_list(0, c1).Value
                                current_source = NodeGrid.o_email_list(1, c1).Value
                                current_title = NodeGrid.o_email_list(8, c1).Value
                                current_id = NodeGrid.o_email_list(3, c1).Value
                                current_type = NodeGrid.o_email_list(4, c1).Value
                                current_info = NodeGrid.o_email_list(5, c1).Value
                                current_admin_email = NodeGrid.o_email_list(6, c1).Value
                                ' An empty per-row recipient falls back to the admin address from
                                ' the setup screen. Every branch below sends to
                                ' current_admin_email.
                                If current_admin_email = "" Then current_admin_email = o_setup_admin_email_address.Text
                                ' Two statuses carry a countdown value in column 8, the same
                                ' column read as current_title. Only these statuses copy it into
                                ' current_countdown. For other statuses current_countdown keeps
                                ' whatever an earlier row set.
                                If current_status = StringTable.GetString(22918) Then
                                    current_countdown = NodeGrid.o_email_list(8, c1).Value
                                End If
                                If current_status = StringTable.GetString(24130) Then
                                    current_countdown = NodeGrid.o_email_list(8, c1).Value
                                End If
                                ' get node id
                                Dim current_node_id As String = ""
                                ' This matches the email row's column 10 against column 4 of every
                                ' node row and takes the node's column 0. There is no Exit For, so
                                ' if several nodes match, the last match wins.
                                For c = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                    If NodeGrid.o_node_list(4, c).Value = NodeGrid.o_email_list(10, c1).Value Then
                                        current_node_id = NodeGrid.o_node_list(0, c).Value
                                    End If
                                Next
                                ' If no node row matched but column 10 has text, the raw column 10
                                ' value is used as the node id. This is why the body code below
                                ' has to cope with both a node name and a "~"-separated value.
                                If current_node_id = "" And NodeGrid.o_email_list(10, c1).Value <> "" Then current_node_id = NodeGrid.o_email_list(10, c1).Value

                                email_status = "B"
                                ' The source decides how the node name and details are found. One
                                ' string-table value marks a source with no node behind it. Any
                                ' other non-empty source is treated as a "~"-separated key and
                                ' looked up in the node list.
                                Select Case current_source.ToUpper
                                    ' For this special source only alert_node_name is set.
                                    ' node_description, node_location, node_account and
                                    ' node_folder are not looked up, so they keep earlier values
                                    ' or stay unassigned.
                                    Case StringTable.GetString(17602)
                                        alert_node_name = StringTable.GetString(92095)
                                    Case Else
                                        email_status = StringTable.GetString(66358)
                                        If current_source <> "" Then
                                            ' The node name comes from the node whose column 12
                                            ' equals the second "~" field of the source. A source
                                            ' with no "~" makes parts(1) out of range, and the
                                            ' row's catch handles it.
                                            parts = current_source.Split("~"c)
                                            For c2 = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                ' DoEvents inside the lookup loops keeps the form
                                                ' responsive while long node lists are scanned. It
                                                ' also lets other UI events run in the middle of
                                                ' this row's processing.
                                                Application.DoEvents()
                                                email_status = StringTable.GetString(66394)
                                                If NodeGrid.o_node_list(12, c2).Value = parts(1) Then
                                                    email_status = StringTable.GetString(66430)
                                                    email_status = StringTable.GetString(66497)
                                                    alert_node_name = NodeGrid.o_node_list(0, c2).Value
                                                    Exit For
                                                End If
                                            Next
                                            email_status = StringTable.GetString(68436)
                                            ' The second lookup matches the full source string
                                            ' against column 4, not just the split field, and
                                            ' copies the node's descriptive columns. Column 47
                                            ' feeds both node_account and camera_lookup_account.
                                            For c3 = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                                Application.DoEvents()
                                                If NodeGrid.o_node_list(4, c3).Value = current_source Then
                                                    node_description = NodeGrid.o_node_list(8, c3).Value
                                                    node_location = NodeGrid.o_node_list(2, c3).Value
                                                    node_account = NodeGrid.o_node_list(47, c3).Value
                                                    camera_lookup_account = NodeGrid.o_node_list(47, c3).Value
                                                    camera_lookup_name = NodeGrid.o_node_list(48, c3).Value
                                                    node_folder = NodeGrid.o_node_list(12, c3).Value
                                                    Exit For
                                                End If
                                            Next
                                            email_status = StringTable.GetString(65148)
                                        End If
                                End Select

                                email_status = StringTable.GetString(66533)
                                If LOG_LEVEL.ToUpper = "FULL" Then log("", "current_camera_status=" & current_status)
                                ' Each Case builds the body as a series of lines. Every line is
                                ' wrapped between the same opening string-table piece (36983) and
                                ' closing piece (37043), with a fixed header (92348) first and a
                                ' fixed footer (37418) last.
                                Select Case current_status
                                    ' This branch uses no row or node data in the body, only
                                    ' free_space_limit and the current time. It sends to
                                    ' current_admin_email, which can still be the per-row address
                                    ' from column 6.
                                    Case StringTable.GetString(85359)
                                        email_status = StringTable.GetString(88349)
                                        SUBJECT = StringTable.GetString(92275)
                                        attachments = ""
                                        BODY = StringTable.GetString(92348)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92387)
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92527) & free_space_limit & StringTable.GetString(92707)
                                        BODY = BODY & StringTable.GetString(92712)
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92850) & Now
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(37418)
                                        ' SubmitXfer receives the account and credential values,
                                        ' recipient, body, subject and attachment list, and
                                        ' reports back through result. All branches treat a result
                                        ' of -1 the same way, by calling set_config6.
                                        XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                        If result = -1 Then set_config6()
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(92889))
                                        ' Blanking column 7 is what marks the row as sent. The
                                        ' reverse cleanup loop removes only rows whose column 7 is
                                        ' empty.
                                        NodeGrid.o_email_list(7, c1).Value = ""

                                    ' Two status values share this branch. The subject and body
                                    ' name the node from alert_node_name, and the body includes
                                    ' the countdown that the status check near the top stored for
                                    ' 22918.
                                    Case StringTable.GetString(22918), StringTable.GetString(92173)
                                        email_status = StringTable.GetString(88349)
                                        SUBJECT = StringTable.GetString(92966) & alert_node_name
                                        attachments = ""
                                        BODY = StringTable.GetString(92348)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93017)
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93189) & ACCOUNT_ID
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93224) & current_countdown
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93281) & alert_node_name
                                        BODY = BODY & StringTable.GetString(37043)
                                        If current_node_id <> "" Then
                                            ' If the node id contains this string-table marker,
                                            ' only its second "~" field is printed. parts is
                                            ' overwritten here, which doesn't matter within this
                                            ' row because this branch reads parts nowhere else.
                                            If current_node_id.ToUpper.IndexOf(StringTable.GetString(93338)) > -1 Then
                                                parts = current_node_id.Split("~"c)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(93351) & parts(1)
                                                BODY = BODY & StringTable.GetString(37043)
                                            Else
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(93394) & current_node_id
                                                BODY = BODY & StringTable.GetString(37043)
                                            End If
                                        End If
                                        ' The id, info and location lines appear only when the
                                        ' source is not the special node-less value. That matches
                                        ' the lookup above, which fills node_location only for
                                        ' real node sources.
                                        If current_source.ToUpper <> StringTable.GetString(17602) Then
                                            BODY = BODY & StringTable.GetString(36983)
                                            BODY = BODY & StringTable.GetString(93457) & current_id & StringTable.GetString(93488) & current_info
                                            BODY = BODY & StringTable.GetString(37043)
                                            ' An empty location is omitted instead of printing an
                                            ' empty line.
                                            If node_location <> "" Then
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(93505) & node_location
                                                BODY = BODY & StringTable.GetString(37043)
                                            End If
                                        End If
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92850) & Now
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(37418)
                                        XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                        If result = -1 Then set_config6()
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(93542) & current_admin_email)
                                        NodeGrid.o_email_list(7, c1).Value = ""

                                    ' This branch uses the row's title and type fields together
                                    ' with node_description from the column 4 lookup.
                                    Case StringTable.GetString(92198)
                                        email_status = StringTable.GetString(67448)
                                        SUBJECT = StringTable.GetString(93615) & current_title
                                        attachments = ""
                                        BODY = StringTable.GetString(92348)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93662)
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93189) & ACCOUNT_ID
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93896) & current_title
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93925) & node_description
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        ' This line has no leading label. It starts with the raw
                                        ' current_id, then joins current_type and current_info
                                        ' with string-table separators.
                                        BODY = BODY & current_id & StringTable.GetString(93974) & current_type & StringTable.GetString(94015) & current_info
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92850) & Now
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(37418)
                                        XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                        If result = -1 Then set_config6()
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94034) & current_admin_email)
                                        NodeGrid.o_email_list(7, c1).Value = ""

                                    ' This branch asks get_camera_info for the node's column 47
                                    ' and column 48 values. It attaches one file, whose name comes
                                    ' from get_snapshot_filename for this source.
                                    Case StringTable.GetString(92217)
                                        email_status = StringTable.GetString(67522)
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94117))
                                        ' Only camera_info_02 is used from the 27 outputs; its
                                        ' comparison with string-table value 6587 below decides
                                        ' whether the node description is added.
                                        get_camera_info(camera_lookup_account, camera_lookup_name, camera_info_01, camera_info_02, camera_info_03, camera_info_04, camera_info_05, camera_info_06, camera_info_07, camera_info_08, camera_info_09, camera_info_10, camera_info_11, camera_info_12, camera_info_13, camera_info_14, camera_info_15, camera_info_16, camera_info_17, camera_info_18, camera_info_19, camera_info_20, camera_info_21, camera_info_22, camera_info_23, camera_info_24, camera_info_25, camera_info_26, camera_info_27)
                                        SUBJECT = StringTable.GetString(94186) & current_title
                                        attachments = ""
                                        BODY = StringTable.GetString(92348)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(94261)
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93189) & ACCOUNT_ID
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(94360) & alert_node_name
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93505) & node_location
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        ' parts(1) is the second "~" field of current_source, left
                                        ' there by the source lookup earlier in this row. If the
                                        ' source took the node-less branch, parts still holds
                                        ' whatever an earlier split produced.
                                        BODY = BODY & StringTable.GetString(94403) & parts(1)
                                        BODY = BODY & StringTable.GetString(37043)
                                        If camera_info_02 = StringTable.GetString(6587) Then
                                            BODY = BODY & StringTable.GetString(36983)
                                            BODY = BODY & StringTable.GetString(93925) & node_description
                                            BODY = BODY & StringTable.GetString(37043)
                                        End If
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92850) & Now
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(37418)
                                        ' attachments is set after the body is built. The body
                                        ' doesn't depend on it, so this one snapshot path goes
                                        ' straight to SubmitXfer.
                                        attachments = get_snapshot_filename(current_source)
                                        XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                        If result = -1 Then set_config6()
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94444) & current_admin_email)
                                        NodeGrid.o_email_list(7, c1).Value = ""

                                    ' This branch sends only when new files have appeared since
                                    ' the node's trigger file was written, alerts are enabled for
                                    ' the node, and enough time has passed since the last alert
                                    ' for this source. In any other case column 7 is left set, and
                                    ' the row is re-checked on the next pass.
                                    Case StringTable.GetString(92250)
                                        email_status = StringTable.GetString(67611)
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94529))
                                        ' Column 38 of the node whose column 4 equals the source
                                        ' gives the per-node alert switch. If no node matches,
                                        ' node_alert_enabled keeps its previous value.
                                        For c4 = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                            Application.DoEvents()
                                            If NodeGrid.o_node_list(4, c4).Value = current_source Then
                                                node_alert_enabled = NodeGrid.o_node_list(38, c4).Value
                                                If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94598) & NodeGrid.o_node_list(0, c4).Value)
                                                Exit For
                                            End If
                                        Next
                                        email_status = StringTable.GetString(67690)
                                        email_status = StringTable.GetString(68704)
                                        ' The trigger file path is built from UPDATE_PATH and
                                        ' node_folder, with one string-table substring replaced by
                                        ' another. node_folder comes from the column 4 lookup in
                                        ' this row.
                                        Dim trigger_file As String = UPDATE_PATH & StringTable.GetString(86099) & node_folder.Replace(StringTable.GetString(14605), StringTable.GetString(14599)) & StringTable.GetString(77349)
                                        Dim trigger_time As Date
                                        ' The trigger file's last write time marks when the event
                                        ' began. With no trigger file, the window starts at Now.
                                        If Dir(trigger_file, FileAttribute.Normal) <> "" Then
                                            trigger_time = File.GetLastWriteTime(trigger_file)
                                        Else
                                            trigger_time = Now
                                        End If
                                        ' The 10-second step back widens the window. With no
                                        ' trigger file written at 12:00:00, any file written after
                                        ' 11:59:50 counts as new.
                                        trigger_time = DateAdd(DateInterval.Second, -10, trigger_time)
                                        ' This is only a presence check, so counting stops once
                                        ' more than 10 new files are found. The actual attachment
                                        ' list is built again further down.
                                        Dim new_file_count As Integer = 0
                                        Try
                                            ' The folder is built from APPLICATION_XML_FILE_PATH
                                            ' and the second "~" field of the source, with the
                                            ' same substring replacement used for the trigger
                                            ' path. Only names containing a string-table marker
                                            ' (compared upper-case) are counted.
                                            For Each found_file As String In Directory.GetFiles(APPLICATION_XML_FILE_PATH & StringTable.GetString(19272) & parts(1).Replace(StringTable.GetString(14605), StringTable.GetString(14599)) & StringTable.GetString(86136))
                                                If found_file.ToUpper.IndexOf(StringTable.GetString(86147)) > -1 Then
                                                    If DateDiff(DateInterval.Second, trigger_time, File.GetLastWriteTime(found_file)) > 0 Then
                                                        new_file_count = new_file_count + 1
                                                        If new_file_count > 10 Then Exit For
                                                    End If
                                                End If
                                            Next
                                        Catch ex As Exception

                                        End Try
                                        email_status = StringTable.GetString(68697)
                                        ' With no new files the branch does nothing. The row stays
                                        ' queued until files appear or a later pass runs.
                                        If new_file_count > 0 Then
                                            ' last_alert_time starts as a fixed date parsed from
                                            ' the string table. It is used when the source has no
                                            ' entry in LAST_EMAIL_ALERT, which normally makes the
                                            ' elapsed time large enough to pass the throttle.
                                            Dim last_alert_time As Date = FormatDateTime(StringTable.GetString(86174), DateFormat.GeneralDate)
                                            alert_index = -1
                                            ' LAST_EMAIL_ALERT is scanned in order. The first
                                            ' empty slot or the slot already holding this source
                                            ' becomes alert_index. A full table with no match
                                            ' leaves -1, so the send still goes ahead but no time
                                            ' is recorded.
                                            For c5 = 0 To LAST_EMAIL_ALERT.GetLength(0) - 1
                                                ' Stopping at the first empty slot assumes entries
                                                ' are packed from index 0. An entry placed after a
                                                ' gap would not be found.
                                                If LAST_EMAIL_ALERT(c5, 0) = "" Then
                                                    alert_index = c5
                                                    Exit For
                                                End If
                                                If LAST_EMAIL_ALERT(c5, 0) = current_source Then
                                                    last_alert_time = FormatDateTime(LAST_EMAIL_ALERT(c5, 1), DateFormat.GeneralDate)
                                                    alert_index = c5
                                                    Exit For
                                                End If
                                            Next
                                            email_status = StringTable.GetString(68711)
                                            If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(86215) & last_alert_time)
                                            ' This is the number of seconds from the last recorded
                                            ' alert for this source to now. It is compared with
                                            ' the configured minimum interval below.
                                            Dim seconds_since_last_alert As Integer = CInt(DateDiff(DateInterval.Second, last_alert_time, Now))
                                            If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94645) & seconds_since_last_alert)
                                            If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94696) & node_alert_enabled)
                                            ' The minimum interval is entered in minutes and
                                            ' converted to seconds. For example, 5 gives 300, so
                                            ' an alert 240 seconds after the previous one is held
                                            ' back, while one at 301 seconds is sent. Text that
                                            ' CDbl can't convert throws, and the row's catch
                                            ' handles it.
                                            If node_alert_enabled = StringTable.GetString(6587) And seconds_since_last_alert > CDbl(o_setup_min_time_between_camera_alerts.Text) * 60 Then
                                                If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94751) & current_source)
                                                SUBJECT = StringTable.GetString(94842) & alert_node_name
                                                ' Clearing file_list and starting file_count at -1
                                                ' lets the first match land at index 0. Entries left
                                                ' over from an earlier row are removed first.
                                                Array.Clear(file_list, 0, file_list.Length)
                                                file_count = -1
                                                parts = current_source.Split("~"c)
                                                email_status = StringTable.GetString(88541)
                                                For Each found_file As String In Directory.GetFiles(APPLICATION_XML_FILE_PATH & StringTable.GetString(19272) & parts(1).Replace(StringTable.GetString(14605), StringTable.GetString(14599)) & StringTable.GetString(86136))
                                                    If found_file.ToUpper.IndexOf(StringTable.GetString(86147)) > -1 Then
                                                        If DateDiff(DateInterval.Second, trigger_time, File.GetLastWriteTime(found_file)) > 0 Then
                                                            If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(86282) & found_file)
                                                            file_count = file_count + 1
                                                            ' file_count is raised before the bounds check, so
                                                            ' at most 1000 files (indexes 0 to 999) are stored.
                                                            If file_count > 999 Then Exit For
                                                            file_list(file_count) = found_file
                                                        End If
                                                    End If
                                                Next
                                                email_status = StringTable.GetString(88790)
                                                email_status = StringTable.GetString(88860)
                                                If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94899) & file_count)
                                                ' Sorting orders the paths by full name, and the
                                                ' unused Nothing slots sort to the front. The loop
                                                ' below skips them by checking for empty values.
                                                Array.Sort(file_list)
                                                attachments = ""
                                                Try
                                                    ' file_count is reused here. It now counts files
                                                    ' that are recent and whose archive copy exists, not
                                                    ' files found on disk.
                                                    file_count = 0
                                                    email_status = StringTable.GetString(88860)
                                                    For c6 = 0 To file_list.Length - 1
                                                        If file_list(c6) <> "" Then
                                                            Dim file_time As Date = FormatDateTime(File.GetLastWriteTime(file_list(c6)), DateFormat.GeneralDate)
                                                            ' file_age is the file time minus Now, so it is
                                                            ' negative for past files. A file written 30 seconds
                                                            ' ago gives -30.
                                                            Dim file_age As Integer = CInt(DateDiff(DateInterval.Second, Now, file_time))
                                                            file_name = file_list(c6)
                                                            If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(94958) & file_name & StringTable.GetString(14565) & archive_file)
                                                            ' Every non-empty file in the list is copied through
                                                            ' CopyFileToArchive, including ones the age test
                                                            ' then rejects. The returned archive path is what
                                                            ' gets attached.
                                                            archive_file = CopyFileToArchive(file_name, current_source)
                                                            Dim min_file_age As Integer = -61
                                                            ' Only files written from 60 seconds ago up to now
                                                            ' pass this test. -30 passes, -90 fails, and a
                                                            ' future time of +5 fails because the value must be
                                                            ' below 1.
                                                            If file_age > min_file_age And file_age < 1 Then
                                                                If Dir(archive_file, FileAttribute.Normal) <> "" Then
                                                                    file_count = file_count + 1
                                                                    ' Only the first 10 qualifying archive copies, in
                                                                    ' sorted path order, are attached. Later ones are
                                                                    ' still counted in file_count but are left out.
                                                                    If file_count < 11 Then
                                                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(95039) & archive_file)
                                                                        If attachments = "" Then
                                                                            attachments = archive_file
                                                                            attachment_count = 1
                                                                        Else
                                                                            ' The attachment paths are joined with a
                                                                            ' string-table separator. The log count further down
                                                                            ' splits the same string on ';'.
                                                                            attachments = attachments & StringTable.GetString(14525) & archive_file
                                                                            attachment_count = attachment_count + 1
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                Catch ex As Exception
                                                    ' If any file step fails, the whole attachment list
                                                    ' is dropped and the alert is sent as text only.
                                                    ' attachment_count is not reset here.
                                                    log(email_status, StringTable.GetString(95108))
                                                    attachments = ""
                                                End Try
                                                email_status = StringTable.GetString(88867)
                                                BODY = StringTable.GetString(92348)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(95173)
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(93189) & ACCOUNT_ID
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(95274) & node_account
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(94360) & alert_node_name
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(93505) & node_location
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(94403) & parts(1)
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(95319) & attachment_count
                                                ' When nothing could be attached, two extra
                                                ' string-table pieces are added inside the same body
                                                ' line as the attachment count.
                                                If attachments = "" Then
                                                    BODY = BODY & StringTable.GetString(95372)
                                                    BODY = BODY & StringTable.GetString(95381)
                                                End If
                                                BODY = BODY & StringTable.GetString(37043)
                                                If camera_info_02 = StringTable.GetString(6587) Then
                                                    BODY = BODY & StringTable.GetString(36983)
                                                    BODY = BODY & StringTable.GetString(93925) & node_description
                                                    BODY = BODY & StringTable.GetString(37043)
                                                End If
                                                BODY = BODY & StringTable.GetString(36983)
                                                BODY = BODY & StringTable.GetString(92850) & Now
                                                BODY = BODY & StringTable.GetString(37043)
                                                BODY = BODY & StringTable.GetString(37418)
                                                email_status = StringTable.GetString(88874)
                                                ' Both paths make the same SubmitXfer call. The only
                                                ' difference is the log line, and an empty
                                                ' attachments string sends no files.
                                                If attachments <> "" Then
                                                    If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(95517) & attachments.Split(";"c).Length)
                                                    XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                                    If result = -1 Then set_config6()
                                                Else
                                                    If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(95584))
                                                    XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                                    If result = -1 Then set_config6()
                                                End If
                                                If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(95691) & current_admin_email)
                                                ' Recording the source and the send time here is
                                                ' what the throttle check reads on later passes.
                                                If alert_index > -1 Then
                                                    LAST_EMAIL_ALERT(alert_index, 0) = current_source
                                                    LAST_EMAIL_ALERT(alert_index, 1) = Now
                                                End If
                                                Try
                                                    ' The trigger file is deleted after sending so the
                                                    ' next event starts a new window. If deletion fails,
                                                    ' it is logged and the row is still marked sent.
                                                    Kill(trigger_file)
                                                Catch ex As Exception
                                                    log(email_status, StringTable.GetString(95766))
                                                End Try
                                                If alert_index > -1 AndAlso LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(95851) & LAST_EMAIL_ALERT(alert_index, 1) & StringTable.GetString(14556) & LAST_EMAIL_ALERT(alert_index, 0) & StringTable.GetString(14559))
                                                ' Column 7 is blanked only inside the send path. The
                                                ' no-files, disabled and throttled cases keep the
                                                ' row for another attempt.
                                                NodeGrid.o_email_list(7, c1).Value = ""
                                                email_status = StringTable.GetString(89108)
                                            Else
                                                If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(95916))
                                            End If
                                        End If

                                    ' This branch reports the countdown, info and type of the row.
                                    ' The type decides which one of several fixed string-table
                                    ' lines goes into the body.
                                    Case StringTable.GetString(24130)
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(96009))
                                        SUBJECT = StringTable.GetString(96072) & current_countdown
                                        attachments = ""
                                        BODY = StringTable.GetString(92348)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(96115)
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93189) & ACCOUNT_ID
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(96309) & current_countdown
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(96352) & current_info
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        ' An empty type defaults to a string-table value before
                                        ' the Select, so it can match one of the cases.
                                        If current_type = "" Then current_type = StringTable.GetString(13958)
                                        ' A type that matches none of these cases adds nothing
                                        ' between the wrapper pieces, so the body gets an empty
                                        ' line.
                                        Select Case current_type
                                            Case StringTable.GetString(19239)
                                                BODY = BODY & StringTable.GetString(96456)
                                            Case StringTable.GetString(91844)
                                                BODY = BODY & StringTable.GetString(96527)
                                            Case StringTable.GetString(91821)
                                                BODY = BODY & StringTable.GetString(96588)
                                            Case StringTable.GetString(96415)
                                                BODY = BODY & StringTable.GetString(96691)
                                            Case StringTable.GetString(96426)
                                                BODY = BODY & StringTable.GetString(96750)
                                            Case StringTable.GetString(96441)
                                                BODY = BODY & StringTable.GetString(96823)
                                        End Select
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(93505) & node_location
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(36983)
                                        BODY = BODY & StringTable.GetString(92850) & Now
                                        BODY = BODY & StringTable.GetString(37043)
                                        BODY = BODY & StringTable.GetString(37418)
                                        XferQueue.SubmitXfer(MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, current_admin_email, BODY, SUBJECT, attachments, result)
                                        If result = -1 Then set_config6()
                                        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(96920) & current_admin_email)
                                        NodeGrid.o_email_list(7, c1).Value = ""
                                End Select
                            Catch ex As Exception
                                ' Only this row is abandoned. Its column 7 still holds its time,
                                ' so the cleanup pass keeps it and the next call tries it again.
                                log(email_status, StringTable.GetString(97011) & email_status)
                                log(email_status, StringTable.GetString(97084))
                            End Try
                        End If
                    End If
                Next
                ' The loop runs backwards because RemoveAt shifts every later row up one. Going
                ' forward would skip the row that moves into the removed index.
                For c1 = NodeGrid.o_email_list.Rows.Count - 1 To 0 Step -1
                    Try
                        ' Only rows with a status whose column 7 was blanked during this pass, or
                        ' was already empty, are removed. A failure on one row is ignored, and the
                        ' loop moves on to the next index.
                        If NodeGrid.o_email_list(0, c1).Value <> "" Then
                            If NodeGrid.o_email_list(7, c1).Value = "" Then
                                NodeGrid.o_email_list.Rows.RemoveAt(c1)
                                If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(97135) & c1)
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception
                ' This outer handler catches failures outside the per-row Try, such as a bad
                ' column 7 date. It ends the pass, so the cleanup loop doesn't run, and the error
                ' details go to try_catch_error along with the current email_status.
                log(email_status, StringTable.GetString(97212))
                try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, email_status, Err.Number, Err.Description, StringTable.GetString(97261), ex.ToString)
            End Try
        Else
            ' An expiration text that isn't one of the accepted forms leaves the queue untouched.
            ' Rows pile up until a later call passes the check.
            If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(97290))
        End If
        If LOG_LEVEL.ToUpper = "FULL" Then log("", StringTable.GetString(97393))

    End Sub

End Class
