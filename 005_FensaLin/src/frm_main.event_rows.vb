' Checks event rules held in the o_event_list grid against node readings in o_node_list, then
' raises or clears alerts. ProcessEventRows scans the event grid and takes the first row that
' applies to the event at event_table_row. It then finds the first node whose column 4 equals that
' row's column 16, and picks a comparison from the row's column 19. A raise path counts the event
' up in column 14 while the count stays below column 13, marks event column 10 and node column 38
' with string entry 6587, stores a message through norvadex.save_message_xml and calls
' Send_Node_Alert; a clear path sends a second kind of alert and resets those marks and the count.
' The outcome goes back through the ByRef flags new_event and event_procesed_OK, which follow the
' VB convention of -1 for set and 0 for not set.
Imports FensaLin.soltazo_public_variables
Imports System.Data.OleDb
Imports System.Globalization.CultureInfo
Imports Microsoft.Win32
Imports System.Management
Imports EASendMail
Imports Messaging
Imports Messaging.Forms2.AlertGridHolder.NodeGrid

Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' Evaluates one event against its node and reports through the ByRef flags. event_table_row
    ''' indexes the o_event_list row whose state columns (3, 10, 11, 13, 14 and 21) are read and
    ''' written. The rule itself, in columns 16, 18, 19, 20 and 21, comes from the scanned row
    ''' event_row, which need not be the same row. On return new_event is 0 when a node was handled
    ''' and its rule ended with new_event 0, and -1 otherwise, including when no row or node
    ''' matched. event_procesed_OK is only ever set to -1 here, so the caller's starting value
    ''' survives when nothing changes.
    ''' </summary>
    Private Sub ProcessEventRows(ByVal event_table_row As Integer, ByRef new_event As Integer, ByRef event_procesed_OK As Integer)

        ' command_prefix and command_postfix wrap threshold_value in each alert text.
        ' node_normal_value is the value compared with node column 7 in the tests that clear node
        ' column 38 and in the timed rule.
        Dim command_prefix, command_postfix, node_operand, node_command, node_command_alt, node_normal_value As String
        ' node_value starts as node column 7 upper-cased. In the difference cases it is replaced
        ' by the result of Int arithmetic, which VB stores back as its string form.
        ' threshold_value is event column 20 upper-cased.
        Dim node_value, threshold_value, alert_text As String
        Dim row_matches As Integer
        ' Filled only by the timed form of the rule selected by entry 122318.
        Dim last_update_time As Date
        ' Set to -1 the first time event column 14 is incremented, so the counter rises by at most
        ' one per call, whichever case reaches it.
        Dim counter_updated As Integer = 0
        ' Becomes 0 when the handled node's rule ends with new_event 0. Only this value carries
        ' the outcome past the loops and decides the final new_event.
        Dim result_flag As Integer = -1

        ' Scans every event row, but the Exit For near the end stops the scan at the first row
        ' that passes the match test, so later rows are not looked at in the same call.
        For event_row As Integer = 0 To o_event_list.Rows.Count - 1

            ' new_event restarts at -1 for each scanned row. In this method -1 means the rule's
            ' condition holds, until a comparison below sets it to 0.
            new_event = -1
            row_matches = 0

            ' A row becomes a candidate when both its column 0 and column 15 are filled, or when
            ' its column 2 equals entry 24130. The second test lets such a row through even when
            ' its key columns are empty.
            If o_event_list(0, event_row).Value <> "" And o_event_list(15, event_row).Value <> "" Then
                row_matches = -1
            End If

            If o_event_list(2, event_row).Value = StringTable.GetString(24130) Then
                row_matches = -1
            End If

            If row_matches = -1 Then

                ' A candidate must then pass a narrower test. The entry-24130 marker still
                ' qualifies it; otherwise its column 0 must equal column 0 of event_table_row. A
                ' row that was a candidate only through columns 0 and 15, but carries a different
                ' column 0, is skipped and the scan goes on.
                row_matches = 0
                If o_event_list(2, event_row).Value = StringTable.GetString(24130) Then
                    row_matches = -1
                ElseIf o_event_list(0, event_table_row).Value = o_event_list(0, event_row).Value Then
                    row_matches = -1
                End If

                If row_matches = -1 Then

                    ' A matched row is evaluated only when it names a node in column 16 and its
                    ' column 18 equals entry 6587. A row that fails either test still ends the
                    ' scan at the Exit For below, and the method then returns new_event -1.
                    If o_event_list(16, event_row).Value <> "" Then
                        If o_event_list(18, event_row).Value = StringTable.GetString(6587) Then

                            ' Looks for the node whose column 4 equals event column 16, skipping
                            ' rows with an empty column 0. Only the first such node is handled,
                            ' because of the Exit For after the Select Case.
                            For node_row As Integer = 0 To o_node_list.Rows.Count - 1
                                If o_node_list(0, node_row).Value <> "" Then
                                    If o_node_list(4, node_row).Value = o_event_list(16, event_row).Value Then

                                        ' Node columns 30 and 36 are set to entries 6587 and 69539
                                        ' before evaluation, but only when column 30 differs, so a
                                        ' node already in that state is not rewritten.
                                        If o_node_list(30, node_row).Value <> StringTable.GetString(6587) Then
                                            o_node_list(30, node_row).Value = StringTable.GetString(6587)
                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                        End If

                                        ' The reading is upper-cased so that the text comparisons
                                        ' in the equality and inequality cases match the
                                        ' threshold, which is upper-cased in the same way.
                                        node_value = o_node_list(7, node_row).Value.ToString.ToUpper
                                        ' Every log call in this method, except the exception log
                                        ' in the timed form, runs only when the upper-cased
                                        ' LOG_LEVEL equals entry 15668. At any other level nothing
                                        ' is written.
                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                            soltazo_logger.log("", StringTable.GetString(122106) & node_value)
                                        End If

                                        ' The threshold is read from the scanned row event_row,
                                        ' not from event_table_row.
                                        threshold_value = o_event_list(20, event_row).Value.ToString.ToUpper
                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                            soltazo_logger.log("", StringTable.GetString(122157) & threshold_value)
                                        End If

                                        ' Both helpers receive node columns 47, 48 and 3. The
                                        ' strings left in command_prefix, command_postfix and
                                        ' node_normal_value are what the alert texts and the reset
                                        ' tests below use.
                                        soltazo_general2.get_node_command_prefix_postfix_strings(o_node_list(47, node_row).Value, o_node_list(48, node_row).Value, o_node_list(3, node_row).Value, command_prefix, command_postfix)
                                        soltazo_general1.get_operand_and_commands(o_node_list(47, node_row).Value, o_node_list(48, node_row).Value, o_node_list(3, node_row).Value, node_operand, node_command, node_command_alt, node_normal_value)

                                        ' Event column 19 (upper-cased) selects one of six
                                        ' comparison rules. A value matching none of them runs no
                                        ' case, which leaves new_event at -1 for this node, so
                                        ' result_flag stays -1.
                                        Select Case o_event_list(19, event_row).Value.ToString.ToUpper

                                            ' Difference rule: the condition holds when node
                                            ' column 7 minus the stored column 16 stays below the
                                            ' threshold.
                                            Case StringTable.GetString(122208)

                                                If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                    soltazo_logger.log("", StringTable.GetString(122362))
                                                End If

                                                Try
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(122425) & node_value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(122508) & threshold_value)
                                                    End If
                                                    If node_value = StringTable.GetString(13958) Then
                                                        node_value = StringTable.GetString(122591)
                                                    End If
                                                    ' The difference is computed from the raw grid
                                                    ' cells, not from node_value. Int floors each
                                                    ' operand, so Int("7.9") is 7 and Int("-2.5") is -3.
                                                    ' A non-numeric or empty cell throws, and the Catch
                                                    ' turns that into new_event 0.
                                                    node_value = Int(o_node_list(7, node_row).Value) - Int(o_node_list(16, node_row).Value)
                                                    ' With column 7 = 120, column 16 = 100 and threshold
                                                    ' 30, the difference is 20. Since 20 >= 30 is false,
                                                    ' new_event stays -1 and the raise path runs. With
                                                    ' threshold 15, 20 >= 15 sets new_event to 0 and the
                                                    ' clear path runs instead.
                                                    If Int(node_value) >= Int(threshold_value) Then
                                                        new_event = 0
                                                    End If
                                                Catch ex As Exception
                                                    ' Any conversion failure in the Try lands here, so a
                                                    ' bad reading or threshold never raises an alert in
                                                    ' this case.
                                                    new_event = 0
                                                End Try

                                                ' Raise path. The alert goes out only while the
                                                ' event's count in column 14 is below its limit in
                                                ' column 13, or when this call has already
                                                ' incremented the count.
                                                If new_event = -1 Then

                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        ' These two logs record, prefixed by event column
                                                        ' 21, the event's limit (column 13) and its current
                                                        ' count (column 14).
                                                        soltazo_logger.log("", StringTable.GetString(122604) & o_event_list(21, event_table_row).Value & StringTable.GetString(122683) & o_event_list(13, event_table_row).Value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(122604) & o_event_list(21, event_table_row).Value & StringTable.GetString(122710) & o_event_list(14, event_table_row).Value)
                                                    End If

                                                    ' With a limit of 3, counts 0, 1 and 2 pass and each
                                                    ' pass adds one. At count 3 the Else branch only
                                                    ' sets new_event to 0, so no alert is sent until a
                                                    ' clear path resets column 14 to 0.
                                                    If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Or counter_updated = -1 Then
                                                        o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                        o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                        ' Event column 11 gets the time as a formatted
                                                        ' string, while node column 14 below gets the Date
                                                        ' value itself.
                                                        o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                        If counter_updated = 0 Then
                                                            o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                            counter_updated = -1
                                                        End If
                                                        ' Copying column 7 into column 16 makes the current
                                                        ' reading the baseline for the next difference and
                                                        ' for the change test that later clears node column
                                                        ' 38.
                                                        o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                        o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                        o_node_list(14, node_row).Value = Now
                                                        ' Node column 38 = entry 6587 marks the node as
                                                        ' raised. The change test at the end of the clear
                                                        ' path, and the timed form, look for this mark.
                                                        o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(122604) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                        End If
                                                        ' The message is stored through
                                                        ' norvadex.save_message_xml before the alert is
                                                        ' sent. Node columns 0, 1 and 8 go into its text,
                                                        ' and column 8 is also passed as a separate
                                                        ' argument.
                                                        norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122745) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                        alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix
                                                        ' Send_Node_Alert receives node column 11, the text,
                                                        ' the raise type entry 122853, two empty strings and
                                                        ' node column 4.
                                                        Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), "", "", o_node_list(4, node_row).Value)
                                                        ' Tells the caller that grid state changed in this
                                                        ' call.
                                                        event_procesed_OK = -1
                                                    Else
                                                        ' The condition holds but the count is at its limit,
                                                        ' so the alert is held back. The 0 still feeds
                                                        ' result_flag after the Select.
                                                        new_event = 0
                                                    End If

                                                Else

                                                    ' Clear path. Event column 10 still holding entry
                                                    ' 6587 from an earlier raise means an alert is
                                                    ' outstanding. It is cleared only when node column 8
                                                    ' is filled: an alert of type entry 122967 is sent
                                                    ' and the count is reset, so later raises can fire
                                                    ' again.
                                                    If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(8, node_row).Value <> "" Then
                                                            norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122876) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                            alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122918) & command_prefix & threshold_value & command_postfix
                                                            Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), "", "", o_node_list(4, node_row).Value)
                                                            ' Writing entry 12712 to event column 10 stops this
                                                            ' clear alert from repeating on the next call.
                                                            o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                            o_event_list(14, event_table_row).Value = 0
                                                            ' Node column 14 is stamped on clear as well as on
                                                            ' raise.
                                                            o_node_list(14, node_row).Value = Now
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                    ' A node still marked raised in column 38 is
                                                    ' unmarked once its reading differs from the
                                                    ' baseline in column 16 or equals node_normal_value,
                                                    ' and the baseline then moves to the current
                                                    ' reading. This runs whether or not a clear alert
                                                    ' was sent just above.
                                                    If o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                        ' Example: with the baseline at 120 from the raise,
                                                        ' a reading of 125 differs and clears the mark. A
                                                        ' repeat of 120 keeps the mark unless 120 is also
                                                        ' node_normal_value.
                                                        If o_node_list(7, node_row).Value <> o_node_list(16, node_row).Value Or o_node_list(7, node_row).Value = node_normal_value Then
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                End If

                                            ' Rise rule: the same difference as in the first case,
                                            ' but the condition holds when it exceeds the
                                            ' threshold.
                                            Case StringTable.GetString(122239)

                                                If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                    soltazo_logger.log("", StringTable.GetString(122990))
                                                End If

                                                Try
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123059) & node_value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123148) & threshold_value)
                                                    End If
                                                    If node_value = StringTable.GetString(13958) Then
                                                        node_value = StringTable.GetString(13706)
                                                    End If
                                                    ' Example: column 7 = 120, column 16 = 100 and
                                                    ' threshold 15 give 20, which is not <= 15, so
                                                    ' new_event stays -1 and the raise path runs. A
                                                    ' threshold of 25 holds the alert back.
                                                    node_value = Int(o_node_list(7, node_row).Value) - Int(o_node_list(16, node_row).Value)
                                                    If Int(node_value) <= Int(threshold_value) Then
                                                        new_event = 0
                                                    End If
                                                Catch ex As Exception
                                                    new_event = 0
                                                End Try

                                                ' The raise and clear paths that follow repeat the
                                                ' first case's steps. Their logs are prefixed by
                                                ' entry 123237, and the clear alert text uses entry
                                                ' 123322 where the first case uses entry 122918.
                                                If new_event = -1 Then

                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123237) & o_event_list(21, event_table_row).Value & StringTable.GetString(122683) & o_event_list(13, event_table_row).Value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123237) & o_event_list(21, event_table_row).Value & StringTable.GetString(122710) & o_event_list(14, event_table_row).Value)
                                                    End If

                                                    If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Or counter_updated = -1 Then
                                                        o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                        o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                        o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                        If counter_updated = 0 Then
                                                            o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                            counter_updated = -1
                                                        End If
                                                        o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                        o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                        o_node_list(14, node_row).Value = Now
                                                        o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123237) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                        End If
                                                        norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122745) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                        alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix
                                                        Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), "", "", o_node_list(4, node_row).Value)
                                                        event_procesed_OK = -1
                                                    Else
                                                        new_event = 0
                                                    End If

                                                Else

                                                    If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(8, node_row).Value <> "" Then
                                                            norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122876) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                            alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(123322) & command_prefix & threshold_value & command_postfix
                                                            Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), "", "", o_node_list(4, node_row).Value)
                                                            o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                            o_event_list(14, event_table_row).Value = 0
                                                            o_node_list(14, node_row).Value = Now
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                    If o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(7, node_row).Value <> o_node_list(16, node_row).Value Or o_node_list(7, node_row).Value = node_normal_value Then
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                End If

                                            ' Equality rule: the upper-cased reading and threshold
                                            ' are compared as text with no numeric conversion, and
                                            ' the condition holds only when they are identical.
                                            Case StringTable.GetString(122276)

                                                If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                    soltazo_logger.log("", StringTable.GetString(123377))
                                                End If

                                                Try
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123426) & node_value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123495) & threshold_value)
                                                    End If
                                                    ' A reading equal to entry 13958 is replaced by
                                                    ' threshold_value followed by entry 123564 before
                                                    ' the comparison.
                                                    If node_value = StringTable.GetString(13958) Then
                                                        node_value = threshold_value & StringTable.GetString(123564)
                                                    End If
                                                    ' Example: a reading "x1" and a threshold "X1" both
                                                    ' become "X1", so new_event stays -1 and the raise
                                                    ' path runs. A reading "x2" sets new_event to 0.
                                                    If node_value <> threshold_value Then
                                                        new_event = 0
                                                    End If
                                                Catch ex As Exception
                                                    new_event = 0
                                                End Try

                                                If new_event = -1 Then

                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123567) & o_event_list(21, event_table_row).Value & StringTable.GetString(122683) & o_event_list(13, event_table_row).Value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(123567) & o_event_list(21, event_table_row).Value & StringTable.GetString(122710) & o_event_list(14, event_table_row).Value)
                                                    End If

                                                    ' Unlike the numeric cases, this branch logs when it
                                                    ' enters the raise and when the count limit holds
                                                    ' the raise back (the Else below).
                                                    If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Or counter_updated = -1 Then
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123632))
                                                        End If
                                                        o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                        o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                        o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                        If counter_updated = 0 Then
                                                            o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                            counter_updated = -1
                                                        End If
                                                        ' When node column 48 (upper-cased) equals entry
                                                        ' 99429, the baseline is not copied. If column 3
                                                        ' (upper-cased) also equals entry 123693, both the
                                                        ' reading and the baseline are set to entry 13958,
                                                        ' which the check near the top of this case handles
                                                        ' on the next call. If column 48 matches but column
                                                        ' 3 does not, columns 7 and 16 are left as they are.
                                                        If o_node_list(48, node_row).Value.ToString.ToUpper = StringTable.GetString(99429) Then
                                                            If o_node_list(3, node_row).Value.ToString.ToUpper = StringTable.GetString(123693) Then
                                                                o_node_list(16, node_row).Value = StringTable.GetString(13958)
                                                                o_node_list(7, node_row).Value = StringTable.GetString(13958)
                                                            End If
                                                        Else
                                                            ' Otherwise the current reading becomes the
                                                            ' baseline, as in the other cases.
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                        End If
                                                        o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                        o_node_list(14, node_row).Value = Now
                                                        o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123708) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                        End If
                                                        norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122745) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                        alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix
                                                        Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), "", "", o_node_list(4, node_row).Value)
                                                        event_procesed_OK = -1
                                                    Else
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123759))
                                                        End If
                                                        new_event = 0
                                                    End If

                                                Else

                                                    ' Clear path as in the first case, with extra debug
                                                    ' logs. The alert text uses entry 123881.
                                                    If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) Then
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123820))
                                                        End If
                                                        If o_node_list(8, node_row).Value <> "" Then
                                                            norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122876) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                            alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(123881) & command_prefix & threshold_value & command_postfix
                                                            Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), "", "", o_node_list(4, node_row).Value)
                                                            o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                            o_event_list(14, event_table_row).Value = 0
                                                            o_node_list(14, node_row).Value = Now
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                    ' Same node-mark reset as in the first case,
                                                    ' preceded by a debug log.
                                                    If o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123916))
                                                        End If
                                                        If o_node_list(7, node_row).Value <> o_node_list(16, node_row).Value Or o_node_list(7, node_row).Value = node_normal_value Then
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                End If

                                            ' Inequality rule: the mirror of the previous case.
                                            ' The condition holds when the upper-cased reading
                                            ' differs from the threshold.
                                            Case StringTable.GetString(122293)

                                                If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                    soltazo_logger.log("", StringTable.GetString(123977))
                                                End If

                                                Try
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(124034) & node_value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(124105) & threshold_value)
                                                    End If
                                                    ' A reading equal to entry 13958 is treated as
                                                    ' matching the threshold, so that reading never
                                                    ' raises this rule.
                                                    If node_value = StringTable.GetString(13958) Then
                                                        node_value = threshold_value
                                                    End If
                                                    ' Example: a reading "X2" against a threshold "X1"
                                                    ' differs, so new_event stays -1 and the raise path
                                                    ' runs. A reading "x1" sets new_event to 0.
                                                    If node_value = threshold_value Then
                                                        new_event = 0
                                                    End If
                                                Catch ex As Exception
                                                    new_event = 0
                                                End Try

                                                ' Raise and clear paths as in the first case. Logs
                                                ' are prefixed by entry 124176, and the clear alert
                                                ' text uses entry 124308.
                                                If new_event = -1 Then

                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(124176) & o_event_list(21, event_table_row).Value & StringTable.GetString(122683) & o_event_list(13, event_table_row).Value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(124176) & o_event_list(21, event_table_row).Value & StringTable.GetString(122710) & o_event_list(14, event_table_row).Value)
                                                    End If

                                                    If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Or counter_updated = -1 Then
                                                        o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                        o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                        o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                        If counter_updated = 0 Then
                                                            o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                            counter_updated = -1
                                                        End If
                                                        o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                        o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                        o_node_list(14, node_row).Value = Now
                                                        o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(124249) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                        End If
                                                        norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122745) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                        alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix
                                                        Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), "", "", o_node_list(4, node_row).Value)
                                                        event_procesed_OK = -1
                                                    Else
                                                        new_event = 0
                                                    End If

                                                Else

                                                    If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(8, node_row).Value <> "" Then
                                                            norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122876) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                            alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(124308) & command_prefix & threshold_value & command_postfix
                                                            Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), "", "", o_node_list(4, node_row).Value)
                                                            o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                            o_event_list(14, event_table_row).Value = 0
                                                            o_node_list(14, node_row).Value = Now
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                    If o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(7, node_row).Value <> o_node_list(16, node_row).Value Or o_node_list(7, node_row).Value = node_normal_value Then
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                End If

                                            ' Event column 21 chooses between two forms of this
                                            ' rule. The timed form counts minutes since node
                                            ' column 14 was last stamped while the reading equals
                                            ' node_normal_value. The numeric form compares the
                                            ' reading itself with the threshold.
                                            Case StringTable.GetString(122318)

                                                If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                    soltazo_logger.log("", StringTable.GetString(124351))
                                                End If

                                                ' Both the scanned row's column 21 and entry 124408
                                                ' are upper-cased, so the timed form is chosen
                                                ' whatever the letter case of the cell.
                                                If o_event_list(21, event_row).Value.ToString.ToUpper = StringTable.GetString(124408).ToUpper Then

                                                    Try
                                                        ' In the timed form, new_event starts at 0 and
                                                        ' becomes -1 only when a timed alert is actually
                                                        ' sent below.
                                                        new_event = 0

                                                        ' Timing is checked only while the reading equals
                                                        ' node_normal_value. Any other reading goes straight
                                                        ' to the block under new_event = 0.
                                                        If o_node_list(7, node_row).Value = node_normal_value Then
                                                            ' Column 14 must hold a value that FormatDateTime
                                                            ' accepts and that converts back to a Date.
                                                            ' Otherwise the Catch below logs the exception and
                                                            ' new_event stays 0.
                                                            last_update_time = FormatDateTime(o_node_list(14, node_row).Value)

                                                            ' DateDiff in minutes counts minute boundaries
                                                            ' crossed, and the threshold is reduced by one. With
                                                            ' threshold 10, a stamp at 10:00:30 and the clock at
                                                            ' 10:09:05 give 9 >= 9, so the rule goes on. With
                                                            ' threshold 1 the limit is 0, so there is no wait.
                                                            If DateDiff(DateInterval.Minute, last_update_time, Now) >= Int(threshold_value) - 1 Then

                                                                ' If the event is marked (column 10 = entry 6587)
                                                                ' but node column 38 holds entry 12712, the node is
                                                                ' marked raised again without sending anything.
                                                                If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) And o_node_list(38, node_row).Value = StringTable.GetString(12712) Then
                                                                    o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                                    o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                                    event_procesed_OK = -1
                                                                End If

                                                                ' The timed alert is sent only while the count is
                                                                ' below its limit. This test has no counter_updated
                                                                ' alternative, so once the count reaches its limit
                                                                ' timed alerts stop until a clear resets column 14.
                                                                If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Then
                                                                    new_event = -1
                                                                    o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                                    o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                                    o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                                    If counter_updated = 0 Then
                                                                        o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                                        counter_updated = -1
                                                                    End If
                                                                    ' Stamping column 14 restarts the timer. With
                                                                    ' threshold 10, the next timed alert needs about
                                                                    ' nine more minutes of normal readings.
                                                                    o_node_list(14, node_row).Value = Now
                                                                    o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                                    o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                                    o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                                        soltazo_logger.log("", StringTable.GetString(124441) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                                    End If
                                                                    ' The timed message and alert append entry 124577
                                                                    ' after the threshold. The alert text uses node
                                                                    ' column 2 with entries 30850 and 124598 instead of
                                                                    ' column 8.
                                                                    norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122745) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(124506) & command_prefix & threshold_value & command_postfix & StringTable.GetString(124577), o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                                    alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(30850) & o_node_list(2, node_row).Value & StringTable.GetString(124598) & command_prefix & threshold_value & command_postfix & StringTable.GetString(124577)
                                                                    ' This call passes entry 98457 and node column 8 in
                                                                    ' the two arguments that the other alerts leave
                                                                    ' empty.
                                                                    Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), StringTable.GetString(98457), o_node_list(8, node_row).Value, o_node_list(4, node_row).Value)
                                                                    event_procesed_OK = -1
                                                                End If

                                                            End If
                                                        End If

                                                        ' Reached whenever no timed alert was sent. If the
                                                        ' reading has left node_normal_value while both the
                                                        ' event and the node are marked raised, an alert of
                                                        ' type entry 122967 is sent, and the count, marks
                                                        ' and timestamps are reset.
                                                        If new_event = 0 Then
                                                            If o_node_list(7, node_row).Value <> node_normal_value Then
                                                                If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) And o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                                    norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122876) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(124506) & command_prefix & threshold_value & command_postfix & StringTable.GetString(124577), o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                                    alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(30850) & o_node_list(2, node_row).Value & StringTable.GetString(124598) & command_prefix & threshold_value & command_postfix & StringTable.GetString(124577)
                                                                    Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), StringTable.GetString(98457), o_node_list(8, node_row).Value, o_node_list(4, node_row).Value)
                                                                    o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                                    ' This clear also stamps event column 11, which the
                                                                    ' clear paths of the other cases leave unchanged.
                                                                    o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                                    o_event_list(14, event_table_row).Value = 0
                                                                    o_node_list(14, node_row).Value = Now
                                                                    o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                                    o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                                    event_procesed_OK = -1
                                                                End If
                                                            End If
                                                            ' The baseline follows the reading on every call
                                                            ' that did not send a timed alert, whether or not a
                                                            ' clear was sent.
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                        End If

                                                    Catch ex As Exception
                                                        ' This log is written whatever LOG_LEVEL is, and it
                                                        ' includes the full exception text.
                                                        soltazo_logger.log("", StringTable.GetString(124671) & ex.ToString())
                                                        new_event = 0
                                                    End Try

                                                Else

                                                    ' Numeric form: the reading itself, not a
                                                    ' difference, is compared with the threshold, and
                                                    ' the condition holds when the reading is greater.
                                                    Try
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(124742) & node_value)
                                                        End If
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(124819) & threshold_value)
                                                        End If
                                                        ' A reading equal to entry 13958 is replaced by
                                                        ' entry 13706 before conversion.
                                                        If node_value = StringTable.GetString(13958) Then
                                                            node_value = StringTable.GetString(13706)
                                                        End If
                                                        ' Example: with a reading "12" and threshold "10",
                                                        ' 12 <= 10 is false, so new_event stays -1 and the
                                                        ' raise path runs. A reading "10" holds it back, and
                                                        ' a non-numeric reading throws and also holds it
                                                        ' back.
                                                        If Int(node_value) <= Int(threshold_value) Then
                                                            new_event = 0
                                                        End If
                                                    Catch ex As Exception
                                                        new_event = 0
                                                    End Try

                                                    ' Raise and clear paths match the first case. Logs
                                                    ' are prefixed by entry 123567, and the clear alert
                                                    ' text uses entry 123881.
                                                    If new_event = -1 Then

                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123567) & o_event_list(21, event_table_row).Value & StringTable.GetString(122683) & o_event_list(13, event_table_row).Value)
                                                        End If
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(123567) & o_event_list(21, event_table_row).Value & StringTable.GetString(122710) & o_event_list(14, event_table_row).Value)
                                                        End If

                                                        If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Or counter_updated = -1 Then
                                                            o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                            o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                            o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                            If counter_updated = 0 Then
                                                                o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                                counter_updated = -1
                                                            End If
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(14, node_row).Value = Now
                                                            o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                            If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                                soltazo_logger.log("", StringTable.GetString(123567) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                            End If
                                                            norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122745) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                            alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix
                                                            Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), "", "", o_node_list(4, node_row).Value)
                                                            event_procesed_OK = -1
                                                        Else
                                                            new_event = 0
                                                        End If

                                                    Else

                                                        If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) Then
                                                            If o_node_list(8, node_row).Value <> "" Then
                                                                norvadex.save_message_xml(StringTable.GetString(15745), StringTable.GetString(12712), StringTable.GetString(122876) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix, o_node_list(8, node_row).Value, StringTable.GetString(15745))
                                                                alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(123881) & command_prefix & threshold_value & command_postfix
                                                                Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), "", "", o_node_list(4, node_row).Value)
                                                                o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                                o_event_list(14, event_table_row).Value = 0
                                                                o_node_list(14, node_row).Value = Now
                                                                o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                                o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                                event_procesed_OK = -1
                                                            End If
                                                        End If

                                                        ' Same node-mark reset as in the other cases, run
                                                        ' after the clear check.
                                                        If o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                            If o_node_list(7, node_row).Value <> o_node_list(16, node_row).Value Or o_node_list(7, node_row).Value = node_normal_value Then
                                                                o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                                o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                                o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                                event_procesed_OK = -1
                                                            End If
                                                        End If

                                                    End If

                                                End If

                                            ' Below rule on the reading itself: the condition
                                            ' holds when the integer part of the reading is less
                                            ' than that of the threshold.
                                            Case StringTable.GetString(122343)

                                                If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                    soltazo_logger.log("", StringTable.GetString(124896))
                                                End If

                                                Try
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(124947) & node_value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(125018) & threshold_value)
                                                    End If
                                                    ' A reading equal to entry 13958 becomes entry
                                                    ' 122591, as in the first case, before Int is
                                                    ' applied.
                                                    If node_value = StringTable.GetString(13958) Then
                                                        node_value = StringTable.GetString(122591)
                                                    End If
                                                    ' Example: a reading "8" against a threshold "10"
                                                    ' leaves new_event at -1 and raises, while "12" sets
                                                    ' it to 0. Because Int floors, "9.9" counts as 9 and
                                                    ' still raises against 10.
                                                    If Int(node_value) >= Int(threshold_value) Then
                                                        new_event = 0
                                                    End If
                                                Catch ex As Exception
                                                    new_event = 0
                                                End Try

                                                If new_event = -1 Then

                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(125089) & o_event_list(21, event_table_row).Value & StringTable.GetString(122683) & o_event_list(13, event_table_row).Value)
                                                    End If
                                                    If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                        soltazo_logger.log("", StringTable.GetString(125089) & o_event_list(21, event_table_row).Value & StringTable.GetString(122710) & o_event_list(14, event_table_row).Value)
                                                    End If

                                                    ' Here only the count limit decides the alert, with
                                                    ' no counter_updated alternative.
                                                    If o_event_list(14, event_table_row).Value < o_event_list(13, event_table_row).Value Then
                                                        o_event_list(3, event_table_row).Value = StringTable.GetString(69539)
                                                        o_event_list(10, event_table_row).Value = StringTable.GetString(6587)
                                                        o_event_list(11, event_table_row).Value = FormatDateTime(Now)
                                                        If counter_updated = 0 Then
                                                            o_event_list(14, event_table_row).Value = o_event_list(14, event_table_row).Value + 1
                                                            counter_updated = -1
                                                        End If
                                                        o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                        o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                        o_node_list(14, node_row).Value = Now
                                                        o_node_list(38, node_row).Value = StringTable.GetString(6587)
                                                        If LOG_LEVEL.ToUpper = StringTable.GetString(15668) Then
                                                            soltazo_logger.log("", StringTable.GetString(125089) & o_event_list(21, event_table_row).Value & StringTable.GetString(99473) & o_event_list(1, event_table_row).Value & StringTable.GetString(14559))
                                                        End If
                                                        ' This raise builds the alert text and sends it with
                                                        ' no save_message_xml call before it.
                                                        alert_text = StringTable.GetString(122826) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(122760) & o_node_list(8, node_row).Value & StringTable.GetString(122799) & command_prefix & threshold_value & command_postfix
                                                        Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122853), "", "", o_node_list(4, node_row).Value)
                                                        event_procesed_OK = -1
                                                    Else
                                                        new_event = 0
                                                    End If

                                                Else

                                                    ' The clear path likewise only sends the alert, with
                                                    ' text using entry 125156, then resets the count and
                                                    ' the marks.
                                                    If o_event_list(10, event_table_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(8, node_row).Value <> "" Then
                                                            alert_text = StringTable.GetString(122891) & o_node_list(0, node_row).Value & StringTable.GetString(99478) & o_node_list(1, node_row).Value & StringTable.GetString(125156) & command_prefix & threshold_value & command_postfix
                                                            Send_Node_Alert(o_node_list(11, node_row).Value, alert_text, StringTable.GetString(122967), "", "", o_node_list(4, node_row).Value)
                                                            o_event_list(10, event_table_row).Value = StringTable.GetString(12712)
                                                            o_event_list(14, event_table_row).Value = 0
                                                            o_node_list(14, node_row).Value = Now
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                    ' Same node-mark reset as in the other cases.
                                                    If o_node_list(38, node_row).Value = StringTable.GetString(6587) Then
                                                        If o_node_list(7, node_row).Value <> o_node_list(16, node_row).Value Or o_node_list(7, node_row).Value = node_normal_value Then
                                                            o_node_list(36, node_row).Value = StringTable.GetString(69539)
                                                            o_node_list(38, node_row).Value = StringTable.GetString(12712)
                                                            o_node_list(16, node_row).Value = o_node_list(7, node_row).Value
                                                            event_procesed_OK = -1
                                                        End If
                                                    End If

                                                End If

                                        End Select

                                        ' Records that the handled node ended with new_event 0, so
                                        ' the final result reports it after the loops are left.
                                        If new_event = 0 Then
                                            result_flag = 0
                                        End If
                                        ' Only the first node whose column 4 matches event column
                                        ' 16 is evaluated.
                                        Exit For

                                    End If
                                End If
                            Next

                        End If
                    End If

                    ' The scan ends at the first row that passed the match test, whether or not a
                    ' node was evaluated for it.
                    Exit For
                End If
            End If

        Next

        ' new_event is rebuilt from result_flag, overriding the value the loop left. It is 0 when
        ' the handled node's rule ended with 0, and -1 otherwise, which includes the case where no
        ' row or node matched.
        If result_flag = 0 Then
            new_event = 0
        Else
            new_event = -1
        End If

    End Sub
End Class
