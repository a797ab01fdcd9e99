' Scans the update directory for drop files, recognises each file's kind by a marker substring in
' its path, reads its text with NUL characters removed, and applies it to the form's node,
' category, config, event, controller and log grids and to the form-level enable flags. The
' directory is enumerated in five passes in a fixed order: category and device; then system
' alerts; then cameras; then power, alarm, action, log and device-command files; then
' last-event-time and cloud files. Local -1/0 flags record which kinds were seen, so that action
' and category XML are saved and config rows are marked once at the end, before update_cloud is
' called. Any exception in the body is logged as one fixed line and stops the remaining passes.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Timers
Imports System.IO
Imports System.Net.Mail
Imports System.Xml
Imports Messaging.Forms2.AlertGridHolder.NodeGrid

Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' Does nothing while the first-scan box is checked. Within this method every file kind except
    ''' last-event-time is read but not deleted, so the same files are applied again on the next
    ''' call.
    ''' </summary>
    Private Sub ProcessUpdateFiles(ByRef sender As Object)
        If o_first_scan.Checked = False Then
            ' The hidden cloud-update box stays cleared while the passes run. It is set back after
            ' the Try/Catch, so it ends checked even when the body throws.
            o_hidden_update_cloud.Checked = False
            Try
                Dim my_affimation As String = ""
                Dim result As String = ""
                ' Works as a latch. It is set to -1 when a power, alarm, action or class-action
                ' file matches, and reset to 0 after the first log row, so each such file adds at
                ' most one log row however many grid rows it changes.
                Dim already_updated As Integer = 0
                Dim xml_nodelist As XmlNodeList
                Dim xml_node As XmlNode
                Dim new_message As String = ""
                Dim delimitedstring As String = ""
                ' These flags use -1 for seen and 0 for not seen. They are only read after all
                ' passes, so each save or config marking happens once per call rather than once
                ' per file.
                Dim category_file_updated As Integer = 0
                Dim device_file_updated As Integer = 0
                Dim action_file_updated As Integer = 0

                ' Dir returns "" when the file is absent. The name is appended directly to the
                ' path, so the file is found only when APPLICATION_XML_FILE_PATH ends with a
                ' separator. The device case XML is reloaded before any update file is applied.
                If Dir(APPLICATION_XML_FILE_PATH & XML_DEVICE_FILE_NAME, vbNormal) <> "" Then
                    If LOG_LEVEL.ToUpper = "DEBUG" Then
                        log("", "----> initial reading of the case updates")
                    End If

                    read_device_update_xml()
                End If

                ' GetFiles returns full paths, and matching is IndexOf on the uppercased path. A
                ' marker therefore matches anywhere in the path and must itself be uppercase to
                ' match at all. One file can match several markers and be handled by each block
                ' that matches.
                For Each update_file As String In Directory.GetFiles(UPDATE_PATH)
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_CATEGORY) > -1 Then
                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> category update")
                        End If

                        ' This flag makes the end of the method mark every config row and save the
                        ' category XML a second time.
                        category_file_updated = -1

                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")
                        ' data is not declared in this method and is overwritten by every split
                        ' below. The content is tilde-separated: data(0) is a target name, or
                        ' FIELD_NAME/FIELD_CATEGORY to mean every row, and data(1) is the status.
                        ' With no tilde, data(1) throws, and the outer Catch ends the run.
                        data = result.Split("~"c)

                        ' Compares each node row's column 23 with the target. Rows with an empty
                        ' column 23 are skipped.
                        For ix = 0 To o_node_list.Rows.Count - 1
                            Application.DoEvents()
                            If o_node_list.Item(23, ix).Value <> "" Then
                                ' With the FIELD_NAME wildcard, the row's own value is used as the
                                ' target, so the case-insensitive test below succeeds for every
                                ' non-empty row. This test itself is case-sensitive, unlike the
                                ' one at the category loop.
                                If data(0) = FIELD_NAME Then
                                    'use the system field and not literal. this is what the system is set to utilize.
                                    delimitedstring = o_node_list.Item(23, ix).Value
                                Else
                                    delimitedstring = data(0)
                                End If

                                If delimitedstring.ToUpper = o_node_list.Item(23, ix).Value.ToString.ToUpper Then
                                    ' Exact match on ALARM_ACTIVE sets the alarmed status in
                                    ' column 50. Any other status disarms the row and also resets
                                    ' columns 7, 8 and 16.
                                    If data(1) = ALARM_ACTIVE Then
                                        o_node_list.Item(50, ix).Value = ARMED_STATUS_ALARMED
                                    Else
                                        o_node_list.Item(50, ix).Value = ARMED_STATUS_DISARMED
                                        o_node_list.Item(7, ix).Value = text_04
                                        o_node_list.Item(8, ix).Value = text_04
                                        o_node_list.Item(16, ix).Value = text_04
                                    End If
                                    ' Column 36 set to text_99 is the change mark used on every
                                    ' row this method alters.
                                    o_node_list.Item(36, ix).Value = text_99
                                End If
                            End If
                        Next
                        For ix = 0 To o_category_list.Rows.Count - 1
                            If o_category_list.Item(0, ix).Value <> "" Then
                                ' Here data(0) is uppercased before it is compared with the
                                ' wildcard, so a lower-case wildcard matches categories but not
                                ' nodes.
                                If data(0).ToUpper = FIELD_CATEGORY Then
                                    delimitedstring = o_category_list.Item(0, ix).Value
                                Else
                                    delimitedstring = data(0)
                                End If

                                If delimitedstring.ToUpper.ToUpper = o_category_list.Item(0, ix).Value.ToString.ToUpper Then
                                    If data(1) = ALARM_ACTIVE Then
                                        ' Category column 2 takes text_33 for active and text_34
                                        ' for inactive, the same pair the power, alarm and action
                                        ' blocks use below.
                                        o_category_list.Item(2, ix).Value = text_33
                                    Else
                                        o_category_list.Item(2, ix).Value = text_34
                                    End If
                                End If
                            End If
                        Next
                        ' Adds one log row per category file: a prefix plus the target, the
                        ' current time, the change mark and text_39. The prefix chosen depends on
                        ' the status.
                        If data(1) = ALARM_ACTIVE Then
                            Dim newRow4 As String() = New String() {text_54 & data(0), Now, text_99, text_39}
                            Dim intRowAdded4 As Integer = o_log_list.Rows.Add(newRow4)
                        Else
                            Dim newRow4 As String() = New String() {text_55 & data(0), Now, text_99, text_39}
                            Dim intRowAdded4 As Integer = o_log_list.Rows.Add(newRow4)
                        End If
                        save_category_xml()
                    End If

                    ' Device files are not split. The whole content is searched for the status
                    ' markers.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_DEVICE) > -1 Then

                        device_file_updated = -1
                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating devices " & result.Replace(vbNullChar, ""))
                        End If

                        If result <> "" Then

                            ' Both tests run, so content containing both markers first arms and
                            ' then disarms; the later test decides. Each change calls
                            ' system_armed_status_changed and then blocks this thread for one
                            ' second.
                            If result.ToUpper.IndexOf(ALARM_ACTIVE) > -1 Then
                                SYSTEM_ENABLED = -1
                                system_armed_status_changed()
                                Thread.Sleep(1000)
                            End If

                            If result.ToUpper.IndexOf(ALARM_INACTIVE) > -1 Then
                                SYSTEM_ENABLED = 0
                                system_armed_status_changed()
                                Thread.Sleep(1000)

                                ' Disarming also resets columns 7, 8 and 16 on every node row
                                ' whose column 0 is non-empty.
                                For ix = 0 To o_node_list.Rows.Count - 1
                                    Application.DoEvents()
                                    If o_node_list.Item(0, ix).Value <> "" Then
                                        o_node_list.Item(7, ix).Value = text_04
                                        o_node_list.Item(8, ix).Value = text_04
                                        o_node_list.Item(16, ix).Value = text_04
                                    End If
                                Next
                            End If

                            ' Mirrors SYSTEM_ENABLED into the first config row keyed text_10, then
                            ' stops searching. This runs even when neither marker was found, and
                            ' writes whatever value the flag already held.
                            For ix = 0 To o_config_list.Rows.Count - 1
                                If o_config_list.Item(0, ix).Value <> "" Then
                                    If o_config_list.Item(0, ix).Value = text_10 Then
                                        If SYSTEM_ENABLED = -1 Then
                                            o_config_list.Item(1, ix).Value = ALARM_ACTIVE
                                        Else
                                            o_config_list.Item(1, ix).Value = ALARM_INACTIVE
                                        End If
                                        o_config_list.Item(2, ix).Value = text_99
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' A separate pass, so system-alert files are applied only after every category and
                ' device file in the directory.
                For Each update_file As String In Directory.GetFiles(UPDATE_PATH)
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_SYSTEM) > -1 Then

                        ' Setting the device flag here also makes the end of the method mark every
                        ' config row.
                        device_file_updated = -1
                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating system statues " & result)
                        End If

                        If result <> "" Then

                            ' Same two-test order as the device block: content with both markers
                            ' ends with alerts disabled. system_status_changed is called once for
                            ' each marker found.
                            If result.ToUpper.IndexOf(ALARM_ACTIVE) > -1 Then
                                ALERTS_ENABLED = -1
                                system_status_changed()
                            End If

                            If result.ToUpper.IndexOf(ALARM_INACTIVE) > -1 Then
                                ALERTS_ENABLED = 0
                                system_status_changed()
                            End If

                            ' The content is handed to save_update_file with the alerts-only
                            ' marker, unless the content already contains that marker.
                            If result.ToUpper.IndexOf(UPDATE_FILE_ALERTS_ONLY) = -1 Then
                                save_update_file(result, UPDATE_FILE_ALERTS_ONLY)
                            End If


                            If LOG_LEVEL.ToUpper = "DEBUG" Then
                                log("", "----> writing alert togle" & result)
                            End If

                            ' Mirrors ALERTS_ENABLED into the first config row keyed text_35.
                            For ix = 0 To o_config_list.Rows.Count - 1
                                If o_config_list.Item(0, ix).Value <> "" Then
                                    If o_config_list.Item(0, ix).Value = text_35 Then
                                        If ALERTS_ENABLED = -1 Then
                                            o_config_list.Item(1, ix).Value = ALARM_ACTIVE
                                        Else
                                            o_config_list.Item(1, ix).Value = ALARM_INACTIVE
                                        End If
                                        o_config_list.Item(2, ix).Value = text_99
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' The camera pass runs after the system pass.
                For Each update_file As String In Directory.GetFiles(UPDATE_PATH)
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_CAMERA) > -1 Then

                        device_file_updated = -1
                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating camera statues " & result)
                        End If

                        'updates the grid.

                        If result <> "" Then

                            ' Enabling only sets the flag and notifies. Node rows are not touched.
                            If result.ToUpper.IndexOf(ALARM_ACTIVE) > -1 Then
                                CAMERAS_ENABLED = -1
                                system_status_changed()
                            End If

                            ' Disabling first resets columns 7, 8 and 16 on camera-class nodes
                            ' whose state in column 13 is timer or normal, and only then clears
                            ' the flag and notifies. Camera nodes in other states keep their
                            ' values.
                            If result.ToUpper.IndexOf(ALARM_INACTIVE) > -1 Then
                                For ix = 0 To o_node_list.Rows.Count - 1
                                    Application.DoEvents()
                                    If o_node_list.Item(0, ix).Value <> "" Then
                                        If o_node_list.Item(27, ix).Value = node_class_camera Then
                                            Dim zty As Object = o_node_list.Item(13, ix).Value
                                            ' zty is an Object, so both comparisons are made
                                            ' late-bound at run time.
                                            If zty = node_state_timer OrElse zty = node_state_normal Then
                                                'so when you select a delay or are waiting on a response.
                                                o_node_list.Item(7, ix).Value = text_04
                                                o_node_list.Item(8, ix).Value = text_04
                                                o_node_list.Item(16, ix).Value = text_04
                                            End If
                                        End If
                                    End If
                                Next
                                CAMERAS_ENABLED = 0
                                system_status_changed()
                            End If

                            ' Same rule as for alerts, with the cameras-only marker.
                            If result.ToUpper.IndexOf(UPDATE_FILE_CAMERAS_ONLY) = -1 Then
                                save_update_file(result, UPDATE_FILE_CAMERAS_ONLY)
                            End If


                            If LOG_LEVEL.ToUpper = "DEBUG" Then
                                log("", "----> writing camera alert togle" & result.Replace(vbNullChar, ""))
                            End If

                            ' Mirrors CAMERAS_ENABLED into the first config row keyed text_37.
                            For ix = 0 To o_config_list.Rows.Count - 1
                                If o_config_list.Item(0, ix).Value <> "" Then
                                    If o_config_list.Item(0, ix).Value = text_37 Then
                                        If CAMERAS_ENABLED = -1 Then
                                            o_config_list.Item(1, ix).Value = ALARM_ACTIVE
                                        Else
                                            o_config_list.Item(1, ix).Value = ALARM_INACTIVE
                                        End If
                                        o_config_list.Item(2, ix).Value = text_99
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' This pass checks each path against six markers in turn. A path matching more
                ' than one is handled by each matching block.
                For Each update_file As String In Directory.GetFiles(UPDATE_PATH)

                    If update_file.ToUpper.IndexOf(UPDATE_FILE_POWER) > -1 Then
                        already_updated = -1
                        device_file_updated = -1

                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating power end points statues " & result)
                        End If

                        If result <> "" Then
                            ' The outer loop finds rows whose column 4 equals the content exactly,
                            ' case-sensitively. The inner loop then visits every row sharing that
                            ' row's column 12, including the row itself. Example: A(col12=G1,
                            ' col4=U1), B(col12=G1) and C(col12=G2) with content U1: A and B get
                            ' text_34 in column 51 and C is untouched. The log row uses A's column
                            ' 0.
                            For ix = 0 To o_node_list.Rows.Count - 1
                                Application.DoEvents()
                                If o_node_list.Item(0, ix).Value <> "" Then
                                    If o_node_list.Item(4, ix).Value = result Then
                                        For ivx = 0 To o_node_list.Rows.Count - 1
                                            Application.DoEvents()
                                            If o_node_list.Item(12, ix).Value = o_node_list.Item(12, ivx).Value Then
                                                If already_updated = -1 Then
                                                    Dim newRow10 As String() = New String() {text_56 & o_node_list.Item(0, ix).Value, Now, text_99, text_08}
                                                    Dim intRowAdded10 As Integer = o_log_list.Rows.Add(newRow10)

                                                    already_updated = 0
                                                End If
                                                ' These three resets are written to the outer
                                                ' matched row, not to the group member being
                                                ' visited. The group member gets the status and the
                                                ' change mark.
                                                o_node_list.Item(7, ix).Value = text_04
                                                o_node_list.Item(8, ix).Value = text_04
                                                o_node_list.Item(16, ix).Value = text_04

                                                o_node_list.Item(51, ivx).Value = text_34
                                                o_node_list.Item(36, ivx).Value = text_99
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Same group walk as the power block, but it sets text_33 and leaves columns
                    ' 7, 8 and 16 alone.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_CLASS_ALARM) > -1 Then
                        already_updated = -1
                        device_file_updated = -1

                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating alarm end points statues " & result)
                        End If

                        If result <> "" Then
                            For ix = 0 To o_node_list.Rows.Count - 1
                                Application.DoEvents()
                                If o_node_list.Item(0, ix).Value <> "" Then
                                    If o_node_list.Item(4, ix).Value = result Then
                                        For ivx = 0 To o_node_list.Rows.Count - 1
                                            Application.DoEvents()
                                            If o_node_list.Item(12, ix).Value = o_node_list.Item(12, ivx).Value Then
                                                If already_updated = -1 Then
                                                    Dim newRow10 As String() = New String() {text_57 & o_node_list.Item(0, ix).Value, Now, text_99, text_08}
                                                    Dim intRowAdded10 As Integer = o_log_list.Rows.Add(newRow10)

                                                    already_updated = 0
                                                End If

                                                o_node_list.Item(51, ivx).Value = text_33
                                                o_node_list.Item(36, ivx).Value = text_99
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' The action XML is reloaded before the event rows are changed. The action
                    ' flag makes the end of the method save it once.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_ACTION) > -1 Then
                        already_updated = -1
                        action_file_updated = -1
                        device_file_updated = -1

                        read_action_xml()

                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating actions statues " & result)
                        End If

                        If result <> "" Then
                            For ix = 0 To o_event_list.Rows.Count - 1
                                ' Every event row whose column 30 equals the content gets text_34
                                ' in column 4 and the change mark in column 3. The single log row
                                ' names the first match by column 13.
                                If o_event_list.Item(30, ix).Value = result Then
                                    If already_updated = -1 Then
                                        Dim newRow10 As String() = New String() {text_58 & o_event_list.Item(13, ix).Value, Now, text_99, text_41}
                                        Dim intRowAdded10 As Integer = o_log_list.Rows.Add(newRow10)

                                        already_updated = 0
                                    End If
                                    o_event_list.Item(4, ix).Value = text_34
                                    o_event_list.Item(3, ix).Value = text_99
                                End If
                            Next
                        End If
                    End If

                    ' Mirror of the action block that sets text_33 instead. Its log row names the
                    ' match by column 0.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_CLASS_ACTION) > -1 Then
                        already_updated = -1
                        action_file_updated = -1
                        device_file_updated = -1

                        read_action_xml()

                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")
                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating class actions statues " & result)
                        End If

                        If result <> "" Then
                            For ix = 0 To o_event_list.Rows.Count - 1
                                If o_event_list.Item(30, ix).Value = result Then
                                    If already_updated = -1 Then
                                        Dim newRow10 As String() = New String() {text_59 & o_event_list.Item(0, ix).Value, Now, text_99, text_41}
                                        Dim intRowAdded10 As Integer = o_log_list.Rows.Add(newRow10)

                                        already_updated = 0
                                    End If

                                    o_event_list.Item(4, ix).Value = text_33
                                    o_event_list.Item(3, ix).Value = text_99
                                End If
                            Next
                        End If
                    End If

                    ' Log files add a log row with the content, then look the content up in the
                    ' command XML and queue matching events in the action list.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_LOG) > -1 Then
                        device_file_updated = -1
                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating log status " & result)
                        End If

                        If result <> "" Then
                            Dim newRow4 As String() = New String() {text_60 & result, Now, text_99, text_41}
                            Dim intRowAdded4 As Integer = o_log_list.Rows.Add(newRow4)

                            Try
                                ' The XML is loaded from disk for every log file. Any load or
                                ' lookup error is swallowed by the empty Catch, and the log row
                                ' above stays added.
                                Dim doc_xml_from3 As New XmlDocument

                                doc_xml_from3.Load(APPLICATION_XML_FILE_PATH & X10_CM17A_ELK_FILE_NAME)

                                xml_nodelist = doc_xml_from3.GetElementsByTagName(field_commands)
                                ' Children of each commands element are read in order. A child
                                ' whose text equals the content latches new_message. A later child
                                ' named field_code, or that same child, then has its text matched
                                ' against event column 13. Example: children [X="ON", code="C5"]
                                ' with content "ON" queue every event whose column 13 is "C5".
                                For Each xml_node In xml_nodelist
                                    If xml_node.NodeType <> XmlNodeType.XmlDeclaration Then
                                        For idx = 0 To xml_node.ChildNodes.Count - 1
                                            my_affimation = xml_node.ChildNodes.Item(idx).InnerText
                                            If xml_node.ChildNodes.Item(idx).InnerText = result Then
                                                new_message = xml_node.ChildNodes.Item(idx).InnerText
                                            End If
                                            If xml_node.ChildNodes.Item(idx).Name.ToString = field_code And new_message = result Then
                                                For zx = 0 To o_event_list.Rows.Count - 1
                                                    Dim vxc = xml_node.ChildNodes.Item(idx).InnerText
                                                    If o_event_list.Item(13, zx).Value = xml_node.ChildNodes.Item(idx).InnerText Then
                                                        ' The queued text comes from column 27 when column
                                                        ' 25 holds the enabled state, or when column 2 is
                                                        ' empty and column 25 is not. Otherwise it comes
                                                        ' from column 30. Each entry has text_22 appended.
                                                        If o_event_list.Item(25, zx).Value = node_state_enabled Then
                                                            Dim newItemIndex3 As Integer = o_action_list.Items.Add(o_event_list.Item(27, zx).Value & text_22)
                                                        ElseIf o_event_list.Item(2, zx).Value = "" And o_event_list.Item(25, zx).Value <> "" Then
                                                            Dim newItemIndex3 As Integer = o_action_list.Items.Add(o_event_list.Item(27, zx).Value & text_22)
                                                        Else
                                                            Dim newItemIndex3 As Integer = o_action_list.Items.Add(o_event_list.Item(30, zx).Value & text_22)
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Next
                                        ' Resets the latch so a match in one commands element does
                                        ' not carry over to the next.
                                        new_message = ""
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    ' Device-command files match device-type events by column 30. Other events are
                    ' matched by name further down.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_DEVICE_CMD) > -1 Then
                        device_file_updated = -1
                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log("", "----> updating device command status " & result)
                        End If

                        If result <> "" Then
                            For ix = 0 To o_event_list.Rows.Count - 1
                                If o_event_list.Item(13, ix).Value <> "" Then
                                    If o_event_list.Item(7, ix).Value = event_type_device Then
                                        If o_event_list.Item(30, ix).Value = result Then
                                            ' Column 6 is split on node_spliter, and its second
                                            ' field replaces result. Event rows after this one are
                                            ' therefore compared with that field, not with the
                                            ' file content. A column 6 without the separator
                                            ' throws, and the outer Catch ends the run.
                                            data = o_event_list.Item(6, ix).Value.Split(node_spliter)
                                            result = data(1)
                                            Try
                                                Dim doc_xml_from3 As New XmlDocument

                                                ' Same lookup as the log block, keyed by the second
                                                ' field of column 6 instead of the file content.
                                                doc_xml_from3.Load(APPLICATION_XML_FILE_PATH & X10_CM17A_ELK_FILE_NAME)

                                                xml_nodelist = doc_xml_from3.GetElementsByTagName(field_commands)
                                                For Each xml_node In xml_nodelist
                                                    If xml_node.NodeType <> XmlNodeType.XmlDeclaration Then
                                                        For idx = 0 To xml_node.ChildNodes.Count - 1
                                                            my_affimation = xml_node.ChildNodes.Item(idx).InnerText
                                                            If xml_node.ChildNodes.Item(idx).InnerText = result Then
                                                                new_message = xml_node.ChildNodes.Item(idx).InnerText
                                                            End If
                                                            If xml_node.ChildNodes.Item(idx).Name.ToString = field_code And new_message = result Then
                                                                For zx = 0 To o_event_list.Rows.Count - 1
                                                                    Dim vxc = xml_node.ChildNodes.Item(idx).InnerText

                                                                    If o_event_list.Item(13, zx).Value = xml_node.ChildNodes.Item(idx).InnerText Then
                                                                        If o_event_list.Item(25, zx).Value = node_state_enabled Then
                                                                            Dim newItemIndex3 As Integer = o_action_list.Items.Add(o_event_list.Item(27, zx).Value & text_22)
                                                                        ElseIf o_event_list.Item(2, zx).Value = "" And o_event_list.Item(25, zx).Value <> "" Then
                                                                            Dim newItemIndex3 As Integer = o_action_list.Items.Add(o_event_list.Item(27, zx).Value & text_22)
                                                                        Else
                                                                            Dim newItemIndex3 As Integer = o_action_list.Items.Add(o_event_list.Item(30, zx).Value & text_22)
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        new_message = ""
                                                    End If
                                                Next
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    ElseIf o_event_list.Item(27, ix).Value.ToString.ToUpper = result.ToString.ToUpper Or o_event_list.Item(30, ix).Value.ToString.ToUpper = result.ToString.ToUpper Then
                                        ' For non-device events, a case-insensitive match on
                                        ' column 27 or column 30 queues the content itself, or the
                                        ' replaced value if an earlier device row reassigned it.
                                        o_action_list.Items.Add(result & text_22)
                                    End If
                                End If
                            Next
                            Application.DoEvents()
                        End If
                    End If
                Next

                ' The last pass runs after all command files. Its files are the only scanned kind
                ' deleted after use.
                For Each update_file As String In Directory.GetFiles(UPDATE_PATH)
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_LAST_EVENT_TIME) > -1 Then
                        result = read_update_files(update_file)
                        ' The marker text is removed from the content before splitting, and at
                        ' least four tilde fields are then needed. Example: "A~B~on~off" matches
                        ' event-class nodes whose column 4 is A, node_spliter, B; it sets column 7
                        ' to "on", column 8 to "off" and column 14 to now. Fewer fields throw
                        ' before the delete, so the file stays for the next run.
                        result = result.Replace(UPDATE_FILE_LAST_EVENT_TIME, "")
                        result = result.Replace(vbNullChar, "")

                        data = result.Split("~"c)

                        For ivx = 0 To o_node_list.Rows.Count - 1
                            Application.DoEvents()
                            If o_node_list.Item(0, ivx).Value <> "" Then
                                If o_node_list.Item(27, ivx).Value = node_class_event Then
                                    If o_node_list.Item(4, ivx).Value = data(0) & node_spliter & data(1) Then
                                        Application.DoEvents()
                                        o_node_list.Item(7, ivx).Value = data(2)
                                        o_node_list.Item(8, ivx).Value = data(3)
                                        o_node_list.Item(14, ivx).Value = Now

                                        ' The change mark is set only when the new column 7
                                        ' differs from the column 16 value.
                                        If o_node_list.Item(7, ivx).Value <> o_node_list.Item(16, ivx).Value Then
                                            o_node_list.Item(36, ivx).Value = text_99
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        Try
                            ' A failed delete is ignored, so the file is applied again on the next
                            ' call.
                            Kill(update_file)
                        Catch ex As Exception
                        End Try
                    End If

                    ' Cloud files are decrypted with the form-level cipher settings and then split
                    ' on "@". A decryption failure reaches the outer Catch and ends the run.
                    If update_file.ToUpper.IndexOf(UPDATE_FILE_CLOUD) > -1 Then
                        device_file_updated = -1

                        result = read_update_files(update_file)
                        result = result.Replace(vbNullChar, "")

                        result = RijndaelSimple.Decrypt(result, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)

                        data = result.Split("@")
                        Try
                            ' Nine fields are needed. Too few throws inside the inner Try, which
                            ' skips the rest of this cloud file but still clears the command grid.
                            If data(0) <> "" Then
                                'zone nodename node_unit node_channel node_value uid node_category oldvalue

                                Dim zone As String = data(0)
                                Dim nodename As String = data(1)
                                Dim node_unit As String = data(2)
                                Dim node_channel As String = data(3)
                                Dim node_value As String = data(4)
                                Dim node_uid As String = data(5)
                                Dim statusk As String = data(6)
                                Dim oldvalue As String = data(7)
                                Dim deviceid As String = data(8)

                                ' Only the first controller row whose column 0 equals the zone
                                ' forwards the command, through bridge_sendit with that row's
                                ' columns 4, 2 and 6. An unknown zone sends nothing.
                                For ix = 0 To o_controller_list.Rows.Count - 1
                                    If o_controller_list.Item(0, ix).Value <> "" Then
                                        If o_controller_list.Item(0, ix).Value = zone Then
                                            bridge_sendit(zone, o_controller_list.Item(4, ix).Value, o_controller_list.Item(2, ix).Value, nodename, node_unit, node_channel, node_value, node_uid, o_controller_list.Item(6, ix).Value)
                                            Exit For
                                        End If
                                    End If
                                Next
                                node_value.ToUpper()

                                ' Only the first node whose column 4 equals the uid gets the old
                                ' value, a separator and text_49 in column 8, plus the change
                                ' mark.
                                For ix = 0 To o_node_list.Rows.Count - 1
                                    Application.DoEvents()
                                    If o_node_list.Item(4, ix).Value = node_uid Then
                                        o_node_list.Item(8, ix).Value = oldvalue & node_spliter & " " & text_49
                                        o_node_list.Item(36, ix).Value = text_99
                                        Exit For
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                        ' Runs for every decrypted cloud file, whether or not its fields parsed.
                        o_device_command_list.Rows.Clear()
                        Application.DoEvents()
                    End If
                Next


                ' Saved once here, after every action and class-action file has been applied.
                If action_file_updated = -1 Then
                    save_action_xml()
                End If

                ' The heartbeat file is looked up by name rather than through the scans, so
                ' UPDATE_PATH must end with a separator for the concatenation to find it.
                If Dir(UPDATE_PATH & UPDATE_FILE_HEARTBEAT_ONLY, vbNormal) <> "" Then
                    result = read_update_files(UPDATE_PATH & UPDATE_FILE_HEARTBEAT_ONLY)

                    If result <> "" Then
                        ' Only an exact text_11 or text_24 changes the label. Any other content
                        ' leaves it as it is, and the file is deleted either way.
                        If result = text_11 Then
                            o_setup_heartbeat_alerts.Text = text_14
                        End If
                        If result = text_24 Then
                            o_setup_heartbeat_alerts.Text = text_15
                        End If
                    End If

                    Try
                        Kill(UPDATE_PATH & UPDATE_FILE_HEARTBEAT_ONLY)
                    Catch ex As Exception
                    End Try
                End If

                ' Every config row's column 2 gets the change mark when any file other than a
                ' last-event-time or heartbeat file was applied.
                If device_file_updated = -1 Or category_file_updated = -1 Then
                    For ix = 0 To o_config_list.Rows.Count - 1
                        o_config_list.Item(2, ix).Value = text_99
                    Next

                    ' The category XML is saved a second time here, after it was already saved
                    ' inside the category block.
                    If category_file_updated = -1 Then
                        save_category_xml()
                    End If
                End If

                ' Reached only when no exception escaped the passes. A thrown error skips the
                ' cloud update for this call.
                update_cloud("")

            Catch ex As Exception
                ' Only a fixed message is logged. The exception's details are dropped.
                log("", "----> updating cases function error")
            End Try
            o_hidden_update_cloud.Checked = True
        End If
    End Sub
End Class
