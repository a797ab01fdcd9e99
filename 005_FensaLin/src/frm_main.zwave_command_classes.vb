' Appends child rows for one registered device to frm_Data.o_node_list by querying its controller.
' add_zwave_command_classes gets a controller name and a device id from reference_id, finds the
' controller row in frm_Data.o_controller_list by that name to get its address, then finds the
' node row whose column 4 equals reference_id. For each of 31 slot numbers it asks the controller,
' through get_url_content, for the command class in that slot and its name, and asks
' soltazo_general1.get_operand_and_commands for the operand and command of that class; recognised
' classes then read values and add one row for each node id not yet listed. After the slots,
' column 30 of the registered row records whether any alarm-state check in the call failed, and
' the node search stops. All of it runs on the UI thread with Application.DoEvents between
' requests, and an exception not caught inside a class clause ends the call and goes to
' soltazo_trycatch.try_catch_error.
Imports Messaging

Partial Public Class frm_main
    Inherits Form

    ''' <summary>
    ''' reference_id has no type, so it is an Object and every use of it is late-bound: it is the
    ''' target of the CallByName below and is compared with column 4 of each node row. The Sub
    ''' returns nothing; its results are the rows it appends to frm_Data.o_node_list, the value it
    ''' writes into column 30 of the matched row, and the lines it logs.
    ''' </summary>
    Sub add_zwave_command_classes(reference_id)

        Dim file_line(20, 4) As String
        Dim display_value, sensor_value, sensor_type, node_id, command_class_name, scale, device_class, custom_alarm_name As String
        ' The field_NN and node_value_NN names match the o_node_list column each one fills:
        ' row_values lists every value at the index of its column, so field_17 goes to column 17
        ' and node_value_24 to column 24. Many of the field_NN variables are only ever cleared, so
        ' their columns receive empty text in each added row.
        Dim node_value_23, node_value_27, field_17, node_value_24, field_25, field_26, field_28, field_29 As String
        Dim alarm_state, primary_marker, field_34, raw_value, zone As String
        Dim field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46 As String
        Dim operand_source, command_source, unique_id, field_50, field_51, operand_value, command_value, command_option As String
        Dim secondary_value, command_class, alarm_index As String
        ' node_exists is set to 0 before each duplicate scan and becomes -1, the value of True in
        ' VB, when a node row with the same id is found; only 0 lets a row be added.
        Dim node_exists As Integer
        Dim alarm_on As String
        ' first_row_flag uses the same 0 / -1 convention. It is set once per call, not once per
        ' slot, so among all rows added by one call only the first gets string-table entry 6587 as
        ' its marker in column 31; every later row gets entry 12712.
        Dim first_row_flag As Integer
        Dim device_kind, filename As String
        Dim added_count As Integer
        Dim field_19, field_20, field_21, field_22, extra_value, status_value As String
        ' The 100-element allocation is replaced by whatever array the CallByName result converts
        ' to. Only element 0, matched against controller names, and element 1, the device id, are
        ' read, so a result with fewer than two elements raises an exception that the outer
        ' handler logs.
        Dim commands(99) As String
        ' object_found is a String: assigning True or False stores their text form, and the final
        ' If converts that text back to a Boolean.
        Dim REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, object_found As String
        Dim channel As Integer
        ' One Random instance serves the whole call, so the unique ids of all rows added in this
        ' call come from a single sequence.
        Dim random_generator As New Random
        Dim command_parameter As String
        Dim json_object As String

        Try
            ' Calls, late-bound, the member named by string-table entry 14733 on reference_id as a
            ' property get with one argument, entry 13222, and converts the result to a String
            ' array. Element 0 and element 1 are also the first two parts of every node id built
            ' below, where entry 13222 is the piece placed between the parts.
            commands = CType(CallByName(reference_id, StringTable.GetString(14733), CallType.Get, StringTable.GetString(13222)), String())
            ' REG_DEVICE_ID goes into every request path and every node id, and in most class
            ' clauses also into column 12 of the new rows.
            REG_DEVICE_ID = commands(1)
            raw_value = ""
            first_row_flag = 0
            ' object_found starts True and only the alarm-state mismatches change it; nothing sets
            ' it back, so one mismatch in any slot of any class decides what column 30 receives at
            ' the end. An exception inside a class clause is swallowed there and leaves it
            ' unchanged.
            object_found = True
            ' device_kind stays fixed for the whole call; it appears in the per-class and
            ' per-device request paths and as the third part of each node id.
            device_kind = StringTable.GetString(13706)
            field_50 = ""

            ' Scans every controller row. The upper bound is evaluated once, when the loop starts,
            ' and this loop has no Exit For, so each later controller row with the same name and a
            ' non-empty address repeats the whole probe.
            For i = 0 To frm_Data.o_controller_list.Rows.Count - 1

                ' Lets the form process pending window messages between rows. Event handlers that
                ' run during this call and the other DoEvents calls further in see o_node_list
                ' while rows are still being appended.
                Application.DoEvents()

                ' Controllers with an empty column 2 are skipped, since that column supplies the
                ' address used in every request.
                If frm_Data.o_controller_list.Item(2, i).Value <> "" Then

                    Select Case True
                        ' Select Case True runs the first clause whose expression is True; here
                        ' there is one, a name comparison made case-insensitive by upper-casing
                        ' both sides.
                        Case frm_Data.o_controller_list.Item(0, i).Value.ToString.ToUpper = commands(0).ToUpper
                            ' The address is kept for the whole node search; it is placed into
                            ' each request path and also passed to get_url_content as its third
                            ' argument.
                            REG_DEVICE_IP_ADDRESS = frm_Data.o_controller_list.Item(2, i).Value
                            'if the device is found then we can check for the object else we ignore the check

                            For j = 0 To frm_Data.o_node_list.Rows.Count - 1

                                ' Yields to the message loop on every node row, so a long node
                                ' list does not freeze the form while the registered row is
                                ' searched for.
                                Application.DoEvents()

                                ' Node rows with an empty column 0 are passed over here and in
                                ' every duplicate scan below. Column 0 of each added row receives
                                ' display_value, so an added row counts in later scans only when
                                ' its display text is not empty.
                                If frm_Data.o_node_list.Item(0, j).Value <> "" Then
                                    json_object = StringTable.GetString(14519) & frm_Data.o_node_list.Item(4, j).Value & StringTable.GetString(14519) & reference_id
                                    'if the ID is found then we can process the controls.

                                    If frm_Data.o_node_list.Item(4, j).Value = reference_id Then
                                        ' These starting values are mostly cleared again by the
                                        ' slot loop before use. The values read from row j come
                                        ' from the same column indexes that row_values writes: 2,
                                        ' 9, 12, 23, 24, 27, 47 and 48, so every added row copies
                                        ' these columns from the registered row, except where a
                                        ' class clause replaces column 12.
                                        zone = StringTable.GetString(12712)
                                        display_value = StringTable.GetString(14611)
                                        sensor_value = StringTable.GetString(14611)
                                        sensor_type = frm_Data.o_node_list.Item(2, j).Value
                                        node_id = StringTable.GetString(14611)
                                        command_class_name = StringTable.GetString(14611)
                                        alarm_on = frm_Data.o_node_list.Item(9, j).Value
                                        ' scale is restored to this value at the start of every
                                        ' slot, so a branch that sets it to REG_DEVICE_ID affects
                                        ' only the rows of that slot.
                                        scale = frm_Data.o_node_list.Item(12, j).Value
                                        device_class = StringTable.GetString(14611)
                                        node_value_24 = frm_Data.o_node_list.Item(24, j).Value
                                        node_value_23 = frm_Data.o_node_list.Item(23, j).Value
                                        node_value_27 = frm_Data.o_node_list.Item(27, j).Value
                                        operand_value = StringTable.GetString(14611)
                                        command_value = StringTable.GetString(14611)
                                        field_34 = ""
                                        operand_source = frm_Data.o_node_list.Item(47, j).Value
                                        command_source = frm_Data.o_node_list.Item(48, j).Value
                                        added_count = -1

                                        ' Probes slot numbers 0 through 30, 31 in all. Each slot
                                        ' costs at least one request, and classes that loop over
                                        ' sub-entries or channels make many more, all
                                        ' synchronously on the UI thread.
                                        For cc = 0 To 30
                                            Application.DoEvents()

                                            ' Every per-row field is cleared at the start of each
                                            ' slot, so a value fetched for one class never lands
                                            ' in a row for the next. scale is restored to the
                                            ' registered row's value. sensor_type, alarm_on,
                                            ' the node_value fields, operand_source and
                                            ' command_source are not cleared. Every row added in
                                            ' the scan shares those values.
                                            display_value = ""
                                            sensor_value = ""
                                            command_class = ""
                                            node_id = ""
                                            command_class_name = ""
                                            device_class = ""
                                            field_17 = ""
                                            custom_alarm_name = ""
                                            field_20 = ""
                                            field_21 = ""
                                            field_22 = ""
                                            field_25 = ""
                                            field_26 = ""
                                            field_28 = ""
                                            field_29 = ""
                                            alarm_state = ""
                                            primary_marker = ""
                                            operand_value = ""
                                            command_value = ""
                                            field_34 = ""
                                            raw_value = ""
                                            zone = ""
                                            field_37 = ""
                                            field_38 = ""
                                            field_39 = ""
                                            field_40 = ""
                                            field_41 = ""
                                            field_42 = ""
                                            field_43 = ""
                                            field_44 = ""
                                            field_45 = ""
                                            field_46 = ""
                                            unique_id = ""
                                            field_50 = ""
                                            field_51 = ""
                                            command_parameter = ""
                                            command_class_name = ""
                                            scale = frm_Data.o_node_list.Item(12, j).Value

                                            ' Builds the request path for slot cc from the
                                            ' address, the device id and the slot number,
                                            ' separated by fixed string-table pieces. The +
                                            ' operators join the String parts first and & then
                                            ' turns the Integer cc into text, so for cc = 12 the
                                            ' digits 12 appear in the path.
                                            filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(76054) & cc & StringTable.GetString(13910)
                                            ' The text returned is the command class for this
                                            ' slot; the comparison that follows treats
                                            ' string-table entry 76109 as an empty slot.
                                            command_class = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))

                                            ' An empty slot is passed over entirely: no name
                                            ' request, no operand lookup, and object_found and
                                            ' column 30 are not affected by it.
                                            If command_class <> StringTable.GetString(76109) Then
                                                ' This per-class path contains device_kind and the
                                                ' class itself; most class clauses request the
                                                ' identical path again to read sensor_value.
                                                filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                ' command_class_name goes into column 6 of every row
                                                ' added for this class.
                                                command_class_name = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                ' display_value starts as the class name, but each
                                                ' class clause replaces it with a read value before
                                                ' any row is added.
                                                display_value = command_class_name
                                                ' Logs the device id, the class, the class again and
                                                ' its name, separated by fixed string-table pieces,
                                                ' with an empty first argument to
                                                ' soltazo_logger.log.
                                                soltazo_logger.log("", StringTable.GetString(76131) + REG_DEVICE_ID + StringTable.GetString(76196) + command_class + StringTable.GetString(76196) + command_class + StringTable.GetString(76229) + command_class_name)
                                                ' operand_value and command_value are cleared right
                                                ' before the lookup, so a class for which
                                                ' get_operand_and_commands leaves them empty adds no
                                                ' rows: every clause below tests both for non-empty
                                                ' text first.
                                                operand_value = ""
                                                command_value = ""
                                                ' The lookup receives columns 47 and 48 of the
                                                ' registered row, the same values held in
                                                ' operand_source and command_source, plus the class
                                                ' just read; the clauses below then test
                                                ' operand_value and command_value.
                                                soltazo_general1.get_operand_and_commands(frm_Data.o_node_list.Item(47, j).Value, frm_Data.o_node_list.Item(48, j).Value, command_class, operand_value, command_value, command_option, command_parameter)

                                                ' Dispatches on the class text. Case 37 and Case 113
                                                ' are Integer constants, and under late binding a
                                                ' String compared with an Integer is compared as a
                                                ' number, so the text 37 matches Case 37; the other
                                                ' clauses compare with string-table entries as text.
                                                ' Clauses are tried in order and only the first
                                                ' match runs; a class matching none adds no rows and
                                                ' leaves object_found unchanged.
                                                Select Case command_class
                                                    Case 37
                                                        ' Both the operand and the command must be present
                                                        ' before any request is made for this class; without
                                                        ' them the class adds nothing and its alarm state is
                                                        ' not read.
                                                        If operand_value <> "" And command_value <> "" Then
                                                            ' device_class, written to column 13, is entry 76258
                                                            ' for this class; the clauses use either this entry
                                                            ' or entry 76302.
                                                            device_class = StringTable.GetString(76258)
                                                            Try
                                                                ' get_alarm_state gets the address, device id,
                                                                ' device_kind and class. Its result must equal entry
                                                                ' 76275, the same entry the final step writes into
                                                                ' column 30 of the registered row when no check
                                                                ' failed; any other result marks the whole call as
                                                                ' not found but later slots are still probed.
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    ' The path is the same one used for the class name,
                                                                    ' so sensor_value is a second read of that resource;
                                                                    ' it is stored in column 1 and, after truncation,
                                                                    ' shown as display_value.
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    ' A read equal to entry 76109 or entry 4509 is
                                                                    ' rejected; with either value no node id is built
                                                                    ' and no row is added.
                                                                    If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        ' The node id joins five parts with entry 13222:
                                                                        ' controller name, device id, device_kind, class,
                                                                        ' and entry 13958 as the fixed last part of a class
                                                                        ' that has one row. For controller C1, device 7 and
                                                                        ' class 37 the parts are C1, 7, device_kind, 37 and
                                                                        ' entry 13958. The id goes into column 4, the column
                                                                        ' the registered row is found by.
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        ' Looks for a node row with the same id. The loop
                                                                        ' bound is read each time the scan starts, so rows
                                                                        ' appended earlier in this call, including those
                                                                        ' from previous slots, are included; the scan stops
                                                                        ' at the first match.
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        ' Only a node id not yet in the list gets a row, so
                                                                        ' running the method again for the same device adds
                                                                        ' nothing for classes already recorded.
                                                                        If node_exists = 0 Then
                                                                            ' The first row added in the whole call receives
                                                                            ' entry 6587 in column 31 and flips the flag; every
                                                                            ' later row, whatever its class, gets entry 12712.
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            ' Column 0 is limited to 20 characters: a
                                                                            ' 26-character value keeps its first 20. Any
                                                                            ' exception here is swallowed and display_value is
                                                                            ' used as it is.
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            ' zone becomes entry 69539 for every added row; the
                                                                            ' slot reset had cleared it, so only rows that are
                                                                            ' actually added carry this value in column 36.
                                                                            zone = StringTable.GetString(69539)
                                                                            ' The unique id joins three numbers with entry
                                                                            ' 13993: the current millisecond, 0 to 999, and two
                                                                            ' draws from Random.Next(11111, 999999), each 11111
                                                                            ' to 999998 because the upper bound is excluded. At
                                                                            ' millisecond 42 with draws 123456 and 654321 the
                                                                            ' parts are 42, 123456 and 654321.
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            ' This repeats the test made when the clause was
                                                                            ' entered; no call in between receives operand_value
                                                                            ' or command_value and nothing assigns them, so it
                                                                            ' passes here.
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                ' row_values holds 52 values whose index equals the
                                                                                ' o_node_list column: 0 display text, 1 sensor
                                                                                ' value, 3 class, 4 node id, 6 class name, 12 scale,
                                                                                ' 13 device class, 14 and 15 the current time, 18
                                                                                ' custom name, 30 alarm state, 31 marker, 35 raw
                                                                                ' value, 36 zone, 49 unique id. Now is converted to
                                                                                ' text when placed in the String array, and the
                                                                                ' literal empty strings fill columns no variable
                                                                                ' supplies.
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                ' Appending to the grid raises its row-added
                                                                                ' handling synchronously, before the next slot is
                                                                                ' probed.
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' A non-matching alarm state stops this class from
                                                                    ' adding rows and marks the registered row as not
                                                                    ' found at the end; later slots are still probed.
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' This clause differs from the Case 37 one only in
                                                    ' the custom name, which it sets to entry 14531
                                                    ' instead of leaving empty; scale keeps the
                                                    ' registered row's column 12 here too.
                                                    Case StringTable.GetString(76292)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76258)
                                                            Try
                                                                ' The alarm state is read before any value, so a
                                                                ' device whose state does not match costs only this
                                                                ' one request within the clause.
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    ' The row is gated on the class value itself, read
                                                                    ' through the same per-class path as the class name.
                                                                    If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        ' Column 18 receives entry 14531 for every row of
                                                                        ' this class; no request is made for a per-row name.
                                                                        custom_alarm_name = StringTable.GetString(14531)
                                                                        ' Same five-part id as for Case 37, ending in entry
                                                                        ' 13958, so this class gets at most one row per
                                                                        ' controller and device.
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            ' The marker test reads the call-wide flag, so
                                                                            ' whether this row is marked depends on whether any
                                                                            ' earlier slot already added a row.
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                ' Every clause lists the same variables in the same
                                                                                ' order, so a change to the column layout has to be
                                                                                ' repeated in each clause.
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Setting object_found here has the same effect as
                                                                    ' in every other clause: it decides what column 30
                                                                    ' of the registered row receives after all slots.
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' A single-row class gated on the class value, like
                                                    ' Case 37, but it uses device_class entry 76302,
                                                    ' stores the device id as scale and wraps the
                                                    ' row-building steps in an inner Try.
                                                    Case StringTable.GetString(76297)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76302)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    ' An exception raised while building the row is
                                                                    ' swallowed by this inner Try; the outer one would
                                                                    ' swallow it as well, so either way the slot ends
                                                                    ' quietly and object_found keeps its value.
                                                                    Try
                                                                        If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                            added_count += 1
                                                                            custom_alarm_name = ""
                                                                            node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                            node_exists = 0
                                                                            For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                                Application.DoEvents()
                                                                                If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                    If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                        node_exists = -1
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            Next

                                                                            If node_exists = 0 Then
                                                                                ' Of all the clauses, only those for 37, entry 76292
                                                                                ' and 113 keep the registered row's column 12; this
                                                                                ' one stores the device id there.
                                                                                scale = REG_DEVICE_ID
                                                                                ' field_20 to field_22 were already cleared at the
                                                                                ' start of the slot and nothing sets them in
                                                                                ' between, so columns 20 to 22 stay empty.
                                                                                field_20 = ""
                                                                                field_21 = ""
                                                                                field_22 = ""
                                                                                If first_row_flag = 0 Then
                                                                                    primary_marker = StringTable.GetString(6587)
                                                                                    first_row_flag = -1
                                                                                Else
                                                                                    primary_marker = StringTable.GetString(12712)
                                                                                End If
                                                                                Try
                                                                                    If display_value.Length > 20 Then
                                                                                        display_value = display_value.Substring(0, 20)
                                                                                    End If
                                                                                Catch ex As Exception
                                                                                End Try
                                                                                zone = StringTable.GetString(69539)
                                                                                unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                                If operand_value <> "" And command_value <> "" Then
                                                                                    Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                    frm_Data.o_node_list.Rows.Add(row_values)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Catch ex As Exception
                                                                    End Try
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' This class can add up to ten rows, one per
                                                    ' sub-entry number 1 to 10, and reads each sub-entry
                                                    ' through a device-level path rather than through
                                                    ' the per-class one.
                                                    Case StringTable.GetString(76315)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76302)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    ' sub_index runs 1 through 10 with no early exit, so
                                                                    ' all ten sub-entries are requested even after empty
                                                                    ' ones.
                                                                    For sub_index = 1 To 10
                                                                        Application.DoEvents()
                                                                        ' Before each sub-entry, alarm_state is overwritten
                                                                        ' with entry 76320, so rows of this class carry that
                                                                        ' entry in column 30 rather than the matched value;
                                                                        ' it is the entry the final step writes to the
                                                                        ' registered row's column 30 when a check failed.
                                                                        alarm_state = StringTable.GetString(76320)
                                                                        ' The sub-entry path contains device_kind and
                                                                        ' sub_index but not the class; for sub_index 4 the
                                                                        ' digit 4 sits between entries 76341 and 76394.
                                                                        filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(76341) & sub_index & StringTable.GetString(76394)
                                                                        sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                        ' A sub-entry whose value equals entry 13958 is
                                                                        ' skipped and does not change display_value.
                                                                        If sensor_value <> StringTable.GetString(13958) Then
                                                                            display_value = sensor_value
                                                                            ' The usual rejection of entries 76109 and 4509
                                                                            ' applies on top of that.
                                                                            If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                                added_count += 1
                                                                                ' The sub-entry's name comes from the per-class path
                                                                                ' extended with the sub-entry number and entry
                                                                                ' 76443.
                                                                                filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(74620) & sub_index & StringTable.GetString(76443)
                                                                                custom_alarm_name = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                                ' A name equal to entry 4509 is stored as empty text
                                                                                ' in column 18.
                                                                                If custom_alarm_name = StringTable.GetString(4509) Then
                                                                                    custom_alarm_name = ""
                                                                                End If
                                                                                ' Here the last part of the node id is sub_index, so
                                                                                ' sub-entry 3 of class X on controller C1, device 7,
                                                                                ' gives the parts C1, 7, device_kind, X and 3; each
                                                                                ' sub-entry is checked for duplicates on its own.
                                                                                node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & sub_index
                                                                                node_exists = 0
                                                                                ' Each sub-entry runs its own full scan of the node
                                                                                ' list, so ten sub-entries mean up to ten passes
                                                                                ' over every row.
                                                                                For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                                    Application.DoEvents()
                                                                                    If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                        If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                            node_exists = -1
                                                                                            Exit For
                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                ' An already recorded sub-entry is skipped while new
                                                                                ' sub-entries of the same class are still added.
                                                                                If node_exists = 0 Then
                                                                                    scale = REG_DEVICE_ID
                                                                                    field_20 = ""
                                                                                    field_21 = ""
                                                                                    field_22 = ""
                                                                                    ' display_value is set again from sensor_value and
                                                                                    ' then mapped: each of three string-table substrings
                                                                                    ' is looked for in the lower-cased value, and a hit
                                                                                    ' replaces the display text with a fixed entry. The
                                                                                    ' checks are independent and run in order, so when a
                                                                                    ' value contains more than one substring the last
                                                                                    ' one found decides; a value containing both the
                                                                                    ' first and the third gives entry 76589.
                                                                                    display_value = sensor_value
                                                                                    If sensor_value.ToLower.IndexOf(StringTable.GetString(76482)) > -1 Then
                                                                                        display_value = StringTable.GetString(76499)
                                                                                    End If
                                                                                    If sensor_value.ToLower.IndexOf(StringTable.GetString(76516)) > -1 Then
                                                                                        display_value = StringTable.GetString(76541)
                                                                                    End If
                                                                                    If sensor_value.ToLower.IndexOf(StringTable.GetString(76566)) > -1 Then
                                                                                        display_value = StringTable.GetString(76589)
                                                                                    End If
                                                                                    If first_row_flag = 0 Then
                                                                                        primary_marker = StringTable.GetString(6587)
                                                                                        first_row_flag = -1
                                                                                    Else
                                                                                        primary_marker = StringTable.GetString(12712)
                                                                                    End If
                                                                                    Try
                                                                                        ' The cut to 20 characters comes after the mapping,
                                                                                        ' so it applies to the replacement text as well as
                                                                                        ' to unmapped values.
                                                                                        If display_value.Length > 20 Then
                                                                                            display_value = display_value.Substring(0, 20)
                                                                                        End If
                                                                                    Catch ex As Exception
                                                                                    End Try
                                                                                    zone = StringTable.GetString(69539)
                                                                                    unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                                    ' Rows added here carry the overwritten alarm state,
                                                                                    ' the mapped display text and the sub-entry name.
                                                                                    If operand_value <> "" And command_value <> "" Then
                                                                                        Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                        ' Each sub-entry row is appended as soon as it is
                                                                                        ' built, so the duplicate scan for the next
                                                                                        ' sub-entry already sees it.
                                                                                        frm_Data.o_node_list.Rows.Add(row_values)
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Else
                                                                    ' When the alarm state does not match, none of the
                                                                    ' ten sub-entries is requested.
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' This class is gated on a device-level status read
                                                    ' rather than on the class value: the row still
                                                    ' stores sensor_value in column 1 and as display
                                                    ' text, while status_value only decides whether a
                                                    ' row is added.
                                                    Case StringTable.GetString(76612)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76258)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    ' The status path contains device_kind and entry
                                                                    ' 76617 but neither the class nor a slot number.
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(76617)
                                                                    status_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    If status_value <> StringTable.GetString(76109) And status_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        ' The id has the single-row form, ending in entry
                                                                        ' 13958, whatever status_value holds.
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            scale = REG_DEVICE_ID
                                                                            field_20 = ""
                                                                            field_21 = ""
                                                                            field_22 = ""
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' Same shape as the status-gated class of entry
                                                    ' 76612: secondary_value, read from the device-level
                                                    ' path ending in entry 76695, only gates the row and
                                                    ' is not stored in it.
                                                    Case StringTable.GetString(76690)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76302)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(76695)
                                                                    secondary_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    If secondary_value <> StringTable.GetString(76109) And secondary_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            scale = REG_DEVICE_ID
                                                                            field_20 = ""
                                                                            field_21 = ""
                                                                            field_22 = ""
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' This class adds one row per channel 0 to 5, each
                                                    ' with its own value, name and node id; sensor_value
                                                    ' is read once and shared by all six rows.
                                                    Case StringTable.GetString(76770)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76258)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    ' The loop has no early exit, so six value requests
                                                                    ' are made even when channels are empty.
                                                                    For channel = 0 To 5
                                                                        Application.DoEvents()
                                                                        ' The channel value comes from the per-class path
                                                                        ' extended with the channel number and entry 76775.
                                                                        filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(74620) & channel & StringTable.GetString(76775)
                                                                        display_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                        ' raw_value keeps the value before the suffix is
                                                                        ' added and goes to column 35; no other clause sets
                                                                        ' raw_value, so its rows have that column empty.
                                                                        raw_value = display_value
                                                                        ' A channel whose value equals entry 4509 is
                                                                        ' skipped; the rejection of entry 76109 is applied
                                                                        ' only to the status read, not to this value.
                                                                        If display_value <> StringTable.GetString(4509) Then
                                                                            ' The suffix counts toward the 20-character limit
                                                                            ' applied later, so a long value loses some or all
                                                                            ' of the suffix first.
                                                                            display_value += StringTable.GetString(76808)
                                                                            ' The status path has no channel number, so the same
                                                                            ' request is repeated for every channel that passed
                                                                            ' the check above.
                                                                            filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(76695)
                                                                            status_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                            If status_value <> StringTable.GetString(76109) And status_value <> StringTable.GetString(4509) Then
                                                                                added_count += 1
                                                                                filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(74620) & channel & StringTable.GetString(76443)
                                                                                ' Unlike the sub-entry class, the per-channel name
                                                                                ' is stored as read, even when it equals entry 4509.
                                                                                custom_alarm_name = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                                ' The node id ends in the channel number, so
                                                                                ' channels 0 to 5 of one device yield six distinct
                                                                                ' ids.
                                                                                node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & channel
                                                                                node_exists = 0
                                                                                For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                                    Application.DoEvents()
                                                                                    If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                        If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                            node_exists = -1
                                                                                            Exit For
                                                                                        End If
                                                                                    End If
                                                                                Next

                                                                                If node_exists = 0 Then
                                                                                    scale = REG_DEVICE_ID
                                                                                    field_20 = ""
                                                                                    field_21 = ""
                                                                                    field_22 = ""
                                                                                    If first_row_flag = 0 Then
                                                                                        primary_marker = StringTable.GetString(6587)
                                                                                        first_row_flag = -1
                                                                                    Else
                                                                                        primary_marker = StringTable.GetString(12712)
                                                                                    End If
                                                                                    Try
                                                                                        If display_value.Length > 20 Then
                                                                                            display_value = display_value.Substring(0, 20)
                                                                                        End If
                                                                                    Catch ex As Exception
                                                                                    End Try
                                                                                    zone = StringTable.GetString(69539)
                                                                                    unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                                    If operand_value <> "" And command_value <> "" Then
                                                                                        Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                        ' Channel rows are appended one at a time, so a
                                                                                        ' later channel's duplicate scan includes the rows
                                                                                        ' of earlier channels.
                                                                                        frm_Data.o_node_list.Rows.Add(row_values)
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' extra_value, read from the device-level path
                                                    ' ending in entry 76834, gates this class the same
                                                    ' way status_value gates the class of entry 76612,
                                                    ' and is likewise not stored.
                                                    Case StringTable.GetString(76829)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76258)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(76834)
                                                                    extra_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    If extra_value <> StringTable.GetString(76109) And extra_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            scale = REG_DEVICE_ID
                                                                            field_20 = ""
                                                                            field_21 = ""
                                                                            field_22 = ""
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' A single-row class gated on sensor_value, like
                                                    ' Case 37, but storing the device id as scale and
                                                    ' using device_class entry 76302.
                                                    Case StringTable.GetString(76907)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76302)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            scale = REG_DEVICE_ID
                                                                            field_20 = ""
                                                                            field_21 = ""
                                                                            field_22 = ""
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' Case 113 ends its node id with the number of the
                                                    ' first alarm entry that answers, and keeps the
                                                    ' registered row's scale in column 12.
                                                    Case 113
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76302)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        ' alarm_number tries 1 to 10 and stops at the first
                                                                        ' whose request returns something other than entry
                                                                        ' 76109.
                                                                        For alarm_number = 1 To 10
                                                                            Application.DoEvents()
                                                                            filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(74620) & alarm_number & StringTable.GetString(13910)
                                                                            ' Each attempt uses the per-class path extended with
                                                                            ' the number and entry 13910, the same trailing
                                                                            ' entry as the slot request.
                                                                            alarm_index = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                            If alarm_index <> StringTable.GetString(76109) Then
                                                                                ' The Integer is stored as text: if entries 1 and 2
                                                                                ' return entry 76109 and entry 3 does not,
                                                                                ' alarm_index becomes 3.
                                                                                alarm_index = alarm_number
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        ' If all ten return entry 76109, alarm_index still
                                                                        ' holds that entry from the last request and is
                                                                        ' replaced by entry 13958, the same last part the
                                                                        ' single-row classes use.
                                                                        If alarm_index = StringTable.GetString(76109) Then
                                                                            alarm_index = StringTable.GetString(13958)
                                                                        End If
                                                                        ' Only one row is added for this class, identified
                                                                        ' by that first answering entry number or by entry
                                                                        ' 13958.
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & alarm_index
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                ' The row stores sensor_value and the matched alarm
                                                                                ' state; the answering entry number appears only as
                                                                                ' the last part of the node id.
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' Same steps as the class of entry 76297, including
                                                    ' the inner Try around the row-building steps.
                                                    Case StringTable.GetString(76912)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76302)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    Try
                                                                        If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                            added_count += 1
                                                                            custom_alarm_name = ""
                                                                            node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                            node_exists = 0
                                                                            For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                                Application.DoEvents()
                                                                                If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                    If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                        node_exists = -1
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            Next

                                                                            If node_exists = 0 Then
                                                                                scale = REG_DEVICE_ID
                                                                                field_20 = ""
                                                                                field_21 = ""
                                                                                field_22 = ""
                                                                                If first_row_flag = 0 Then
                                                                                    primary_marker = StringTable.GetString(6587)
                                                                                    first_row_flag = -1
                                                                                Else
                                                                                    primary_marker = StringTable.GetString(12712)
                                                                                End If
                                                                                Try
                                                                                    If display_value.Length > 20 Then
                                                                                        display_value = display_value.Substring(0, 20)
                                                                                    End If
                                                                                Catch ex As Exception
                                                                                End Try
                                                                                zone = StringTable.GetString(69539)
                                                                                unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                                If operand_value <> "" And command_value <> "" Then
                                                                                    Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                    frm_Data.o_node_list.Rows.Add(row_values)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Catch ex As Exception
                                                                    End Try
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                    ' Same steps as the class of entry 76907, except
                                                    ' that device_class is entry 76258.
                                                    Case StringTable.GetString(76919)
                                                        If operand_value <> "" And command_value <> "" Then
                                                            device_class = StringTable.GetString(76258)
                                                            Try
                                                                alarm_state = get_alarm_state(REG_DEVICE_IP_ADDRESS, REG_DEVICE_ID, device_kind, command_class)
                                                                If alarm_state = StringTable.GetString(76275) Then
                                                                    filename = StringTable.GetString(31506) + REG_DEVICE_IP_ADDRESS + StringTable.GetString(74339) + REG_DEVICE_ID + StringTable.GetString(74394) + device_kind + StringTable.GetString(74419) + command_class + StringTable.GetString(76118)
                                                                    sensor_value = get_url_content(filename, StringTable.GetString(69022), REG_DEVICE_IP_ADDRESS, StringTable.GetString(12712))
                                                                    display_value = sensor_value
                                                                    If sensor_value <> StringTable.GetString(76109) And sensor_value <> StringTable.GetString(4509) Then
                                                                        added_count += 1
                                                                        custom_alarm_name = ""
                                                                        node_id = frm_Data.o_controller_list.Item(0, i).Value & StringTable.GetString(13222) & REG_DEVICE_ID & StringTable.GetString(13222) & device_kind & StringTable.GetString(13222) & command_class & StringTable.GetString(13222) & StringTable.GetString(13958)
                                                                        node_exists = 0
                                                                        For k = 0 To frm_Data.o_node_list.Rows.Count - 1
                                                                            Application.DoEvents()
                                                                            If frm_Data.o_node_list.Item(0, k).Value <> "" Then
                                                                                If frm_Data.o_node_list.Item(4, k).Value = node_id Then
                                                                                    node_exists = -1
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        Next

                                                                        If node_exists = 0 Then
                                                                            scale = REG_DEVICE_ID
                                                                            field_20 = ""
                                                                            field_21 = ""
                                                                            field_22 = ""
                                                                            If first_row_flag = 0 Then
                                                                                primary_marker = StringTable.GetString(6587)
                                                                                first_row_flag = -1
                                                                            Else
                                                                                primary_marker = StringTable.GetString(12712)
                                                                            End If
                                                                            Try
                                                                                If display_value.Length > 20 Then
                                                                                    display_value = display_value.Substring(0, 20)
                                                                                End If
                                                                            Catch ex As Exception
                                                                            End Try
                                                                            zone = StringTable.GetString(69539)
                                                                            unique_id = Now.Millisecond & StringTable.GetString(13993) & random_generator.Next(11111, 999999) & StringTable.GetString(13993) & random_generator.Next(11111, 999999)
                                                                            If operand_value <> "" And command_value <> "" Then
                                                                                Dim row_values() As String = {display_value, sensor_value, sensor_type, command_class, node_id, "", command_class_name, "", "", alarm_on, "", "", scale, device_class, Now, Now, "", field_17, custom_alarm_name, field_19, field_20, field_21, field_22, node_value_23, node_value_24, field_25, field_26, node_value_27, field_28, field_29, alarm_state, primary_marker, "", "", field_34, raw_value, zone, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, operand_source, command_source, unique_id, field_50, field_51}
                                                                                frm_Data.o_node_list.Rows.Add(row_values)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Else
                                                                    object_found = False
                                                                End If
                                                            Catch ex As Exception
                                                            End Try
                                                        End If
                                                End Select

                                            End If
                                        Next

                                        ' object_found still holds the text True only if no
                                        ' alarm-state check in this call failed; the conversion
                                        ' back to Boolean decides which entry goes into column 30.
                                        If object_found Then

                                            With frm_Data.o_node_list
                                                ' Entry 76275, the same value get_alarm_state had to
                                                ' return for each class, marks the registered row.
                                                .Item(30, j).Value = StringTable.GetString(76275)
                                            End With

                                            ' Leaving the node loop here means only the first node
                                            ' row whose column 4 equals reference_id is updated
                                            ' for this controller.
                                            Exit For
                                        End If

                                        With frm_Data.o_node_list
                                            ' Reached only when object_found is False; entry 76320
                                            ' is also the value written into column 30 of rows
                                            ' added for the sub-entry class.
                                            .Item(30, j).Value = StringTable.GetString(76320)
                                        End With

                                        ' Both outcomes end the node search; the controller loop
                                        ' still continues with its next row.
                                        Exit For
                                    End If
                                End If
                            Next

                    End Select
                End If
            Next

        Catch ex As Exception
            ' An exception raised outside the class clauses ends the whole call and is reported
            ' with Err.Number, Err.Description, entry 76926 and the exception text. Rows already
            ' appended stay in the grid, and if the exception comes before the final step, column
            ' 30 of the registered row keeps its previous value.
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, StringTable.GetString(76926), ex.ToString)
        End Try

    End Sub

End Class
