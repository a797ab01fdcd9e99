' Refreshes the trend feedback columns of the node grid from live readings. The method walks every
' active controller row and picks the node rows tagged TREND whose tilde-separated key in column 4
' names that controller. For each one it asks get_trend_data for a value, using a SET request
' built from the controller id and location. Each command family turns the reply into a raw value
' for column 7 and a display value for column 8, and stamps column 15. It then flags the row as
' changed when column 7 differs from the baseline held in column 16.
Imports System.Windows.Forms.ListView
Imports System.Net.Sockets
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports Microsoft.CSharp
Imports System.Security
Imports System.Security.Cryptography
Imports System.Xml.XPath
Imports System.ServiceProcess
Imports System.Web
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks frm_Data.o_controller_list and, for each active controller, scans all of
    ''' frm_Data.o_node_list, so the work grows with controllers times nodes. One outer Try wraps
    ''' everything: the first exception ends the scan for every remaining controller and node. The
    ''' log line then carries the node_value marker showing how far the code got. Example: a column
    ''' 4 value with only two tilde fields fails at data1(2) after node_value was set to "7.5", so
    ''' the log ends "@ 7.5 ".
    ''' </summary>
    Private Sub opc_scan_update_controller_trend_feedback_status()
        Dim sql As String, node_value As String, controller_value As String, command As String, action As String, content As String

        ' The fixed sizes given to translator_data, analog_addresses and temp_arr limit nothing,
        ' since each is replaced by a Split result before it is read.
        Dim translator_data() As String = New String(5) {}

        Dim _buoutput() As String = New String(256) {}
        Dim _aoutput() As String = New String(100) {}
        Dim _aiinput(,) As String = New String(256, 1) {}
        Dim _addresses(,) As String = New String(255, 2) {}
        Dim _analog_data(,) As String = New String(20, 4) {}

        Dim _controller_id As String, _node_id As Integer
        Dim _m As Integer
        Dim data1() As String = New String(10) {}
        Dim _controller_temperature_command, _j, _e, _operand, _node_operand, _translator_value, _controller_ip, _serial_port, _controller_temperature_unit, _controller_status, _find_table, _k, _mm, _ai_translator_data, _controller_fault_tolerance, _remove_controller_temperature_command, _new_value, _node_list_value, _bi_translator_data, _controller_temperature, _default_value, _controller_fault_time, _node_value_data, _error_at_previous_check, _controller_destination, _controller_status_last_checked, _usb_status, _node_value_fault_delay As String

        Dim _ip_and_port, _ip, _port, _data, _node_name, _translator As String
        Dim _location, _command, _action, _action_verbose, _status, _previous_value, translator_value, _content, _raw_action As String
        Dim analog_addresses() As String = New String(99) {}
        Dim temp_arr() As String = New String(2) {}

        ' Start and end markers are written only when LOG_LEVEL is DEBUG in any letter case, while
        ' the outer Catch logs errors at every level.
        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "START UPDATE TREND FEEDBACK STATUS")
        Try
            ' node_value holds no reading here; it is a progress marker overwritten at each stage
            ' and reported only by the outer Catch.
            node_value = ""
            ' Both grids are addressed by row index and numbered columns, so the column order of
            ' o_controller_list and o_node_list is part of this method's contract.
            For _i As Integer = 0 To frm_Data.o_controller_list.Rows.Count - 1

                ' Lets the form process pending window messages between rows, keeping the UI
                ' responsive while readings are fetched; the same call is repeated inside the node
                ' loop and the map lookups.
                Application.DoEvents()

                node_value = "1"
                ' Controllers with an empty status in column 1 are skipped, and only a status
                ' equal to ACTIVE, in any letter case, is scanned.
                If frm_Data.o_controller_list.Item(1, _i).Value <> "" Then
                    node_value = "2"

                    If frm_Data.o_controller_list.Item(1, _i).Value.ToString.ToUpper = "ACTIVE" Then

                        node_value = "3"

                        ' Column 2 supplies the id and column 6 the location that go into every
                        ' request for this controller's nodes; for example, id 3 and location 12
                        ' give "SET~A3~N12~BCV".
                        _controller_id = frm_Data.o_controller_list.Item(2, _i).Value
                        _location = frm_Data.o_controller_list.Item(6, _i).Value
                        'first loop through nodes relative to a controller here
                        For _m = 0 To frm_Data.o_node_list.Rows.Count - 1
                            Application.DoEvents()
                            ' A node is handled only when column 51 is TREND, column 0 is not
                            ' empty, column 27 is YES in any case, and column 50 is not TREND in
                            ' any case; other rows keep their current values.
                            If frm_Data.o_node_list.Item(51, _m).Value = "TREND" Then

                                If frm_Data.o_node_list.Item(0, _m).Value <> "" Then
                                    If frm_Data.o_node_list.Item(51, _m).Value = "TREND" Then

                                        node_value = "5"
                                        If frm_Data.o_node_list.Item(27, _m).Value.ToString.ToUpper = "YES" Then
                                            If frm_Data.o_node_list.Item(50, _m).Value.ToString.ToUpper <> "TREND" Then

                                                node_value = "6"

                                                Application.DoEvents()
                                                node_value = "7"

                                                Application.DoEvents()
                                                ' Column 4 holds the node key as tilde-separated
                                                ' fields: field 0 names the controller (matched
                                                ' against controller column 0), field 1 the
                                                ' translator and field 3 the command, as in
                                                ' "PLANT1~TR1~A1~BCV TEMP".
                                                Dim _node1 As String = frm_Data.o_node_list.Item(4, _m).Value
                                                ' Column 13 gives the point type and column 12 the
                                                ' translator; both are passed on to get_trend_data.
                                                Dim _type1 As String = frm_Data.o_node_list.Item(13, _m).Value
                                                Dim _translator1 As String = frm_Data.o_node_list.Item(12, _m).Value
                                                data1 = (frm_Data.o_node_list.Item(4, _m).Value).ToString.Split(New Char() {"~"c})
                                                Dim existing_data_1 As String = frm_Data.o_node_list.Item(39, _m).Value
                                                translator_value = data1(0)
                                                _data = (frm_Data.o_node_list.Item(47, _m).Value)
                                                _operand = (frm_Data.o_node_list.Item(48, _m).Value)
                                                ' When column 39 is empty, _data becomes "" and the
                                                ' node goes on. When it holds text, the translator
                                                ' is taken from field 1 of column 4 instead of
                                                ' column 12, and _data ends up as that text. In that
                                                ' case column 4 must have at least four fields, or
                                                ' the IndexOutOfRangeException ends the whole scan.
                                                If existing_data_1 <> "" Then
                                                    If _type1 = "BI Input" Then
                                                        If existing_data_1 = "OFF" Then
                                                            _data = "0"
                                                        Else
                                                            _data = "1"
                                                        End If

                                                    End If
                                                    node_value = "7.5"
                                                    Dim _data1_ As String = data1(0)
                                                    _translator1 = data1(1)
                                                    Dim _address1_ As String = data1(2)
                                                    _command = data1(3)
                                                    _data = existing_data_1
                                                    _node1 = frm_Data.o_node_list.Item(4, _m).Value
                                                    node_value = "7.6"
                                                Else
                                                    _data = ""
                                                End If
                                                node_value = "7.7"
                                                ' Nodes whose column 39 reads UNKNOWN, in any letter
                                                ' case, are left untouched on this pass.
                                                If _data.ToUpper <> "UNKNOWN" Then

                                                    node_value = "7.8"
                                                    ' Compares the controller name with field 0 of
                                                    ' column 4 after trimming and lowercasing both; the
                                                    ' check after the split below repeats the test on
                                                    ' the untrimmed values, and both must pass.
                                                    If frm_Data.o_controller_list.Item(0, _i).Value.ToString.ToLower.Trim = translator_value.ToLower.Trim Then

                                                        node_value = "8"
                                                        ' translator_data(3) below needs at least four
                                                        ' fields. With column 39 empty and column 4 as
                                                        ' "PLANT1~TR1", the read of field 3 fails and the
                                                        ' scan ends with marker "10".
                                                        translator_data = (frm_Data.o_node_list.Item(4, _m).Value).ToString.Split(New Char() {"~"c})
                                                        node_value = "9"
                                                        If translator_data(0) = frm_Data.o_controller_list.Item(0, _i).Value Then

                                                            node_value = "10"
                                                            ' Per-node outputs are cleared so values from the
                                                            ' previous node cannot leak into this one;
                                                            ' _controller_temperature_unit stays empty for the
                                                            ' rest of the node, since nothing below assigns it.
                                                            _action = ""
                                                            _node_name = ""
                                                            _content = ""
                                                            _controller_temperature = ""
                                                            _controller_temperature_unit = ""
                                                            _command = translator_data(3)
                                                            ' Passes columns 47, 48 and 3. Afterwards
                                                            ' _controller_temperature is read as the value map
                                                            ' for this node: a tilde list of label|value pairs
                                                            ' such as "OFF|0~ON|1".
                                                            get_operand_and_commands(frm_Data.o_node_list.Item(47, _m).Value, frm_Data.o_node_list.Item(48, _m).Value, frm_Data.o_node_list.Item(3, _m).Value, _node_name, _content, _controller_temperature, _previous_value)
                                                            ' Commands are matched in upper case. A command
                                                            ' outside these cases writes nothing to columns 7, 8
                                                            ' or 15, but still runs the first-scan and change
                                                            ' checks below.
                                                            Select Case _command.ToUpper
                                                                Case "BCV CHLORINE", "BCV FS"

                                                                    node_value = "11"
                                                                    Application.DoEvents()
                                                                    _action = ""
                                                                    _operand = ""

                                                                    ' BCV CHLORINE and BCV FS send a request ending in
                                                                    ' ~BCVCL, the other commands ~BCV. The return value
                                                                    ' is the status, while _action (the reading) and
                                                                    ' _operand (the no-response marker) are read after
                                                                    ' the call.
                                                                    _status = get_trend_data(_type1, _location, "SET~A" & _controller_id & "~N" & _location & "~BCVCL", _translator1, _command, _action, _operand)
                                                                    _raw_action = _action
                                                                    analog_addresses = _controller_temperature.Split(New Char() {"~"c})

                                                                    ' A status of ERROR takes precedence over a
                                                                    ' no-response operand; the reading is mapped only
                                                                    ' when neither applies.
                                                                    If _status = "ERROR" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR"

                                                                    ElseIf _operand = "ERROR-NO RESPONSE" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR-NO RESPONSE"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR-NO RESPONSE"
                                                                    Else
                                                                        Try

                                                                            _action_verbose = "UNKNOWN"
                                                                            ' Looks up the reading in the value map by its value
                                                                            ' part, ignoring case, and takes the label of the
                                                                            ' first match. Example: map "OFF|0~ON|1" and reading
                                                                            ' "1" give column 7 "1" and column 8 "ON". A reading
                                                                            ' with no match keeps its raw value in column 7 and
                                                                            ' UNKNOWN in column 8.
                                                                            For j_ As Integer = 0 To ((analog_addresses.Length) - 1)
                                                                                Application.DoEvents()
                                                                                temp_arr = analog_addresses(j_).Split(New Char() {"|"c})
                                                                                If temp_arr(1).ToUpper = _action.ToString.ToUpper Then
                                                                                    _action_verbose = temp_arr(0)
                                                                                    Exit For
                                                                                End If
                                                                            Next
                                                                        Catch ex As Exception
                                                                            ' An entry without a '|' throws on temp_arr(1), and
                                                                            ' both columns then get UNKNOWN. This includes an
                                                                            ' empty map, which splits into one empty entry.
                                                                            _action = "UNKNOWN"
                                                                            _action_verbose = "UNKNOWN"
                                                                        End Try

                                                                        Try
                                                                            ' Column 7 gets the reading in upper case and column
                                                                            ' 8 the label; any failure while writing the cells
                                                                            ' turns both into ERROR.
                                                                            frm_Data.o_node_list.Item(7, _m).Value = _action.ToUpper
                                                                            frm_Data.o_node_list.Item(8, _m).Value = _action_verbose

                                                                        Catch ex As Exception
                                                                            frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                            frm_Data.o_node_list.Item(8, _m).Value = "ERROR"
                                                                        End Try
                                                                    End If
                                                                    ' Column 15 records when the node was last read, and
                                                                    ' is set even when an error text was written.
                                                                    frm_Data.o_node_list.Item(15, _m).Value = Now

                                                                Case "BCV PSW"

                                                                    Application.DoEvents()
                                                                    _action = ""
                                                                    _operand = ""

                                                                    ' BCV PSW shows the reading itself rather than a map
                                                                    ' label: column 7 in upper case, column 8 as
                                                                    ' returned, since the appended unit is empty.
                                                                    _status = get_trend_data(_type1, _location, "SET~A" & _controller_id & "~N" & _location & "~BCV", _translator1, _command, _action, _operand)

                                                                    If _status = "ERROR" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR"

                                                                    ElseIf _operand = "ERROR-NO RESPONSE" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR-NO RESPONSE"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR-NO RESPONSE"
                                                                    Else
                                                                        Try
                                                                            frm_Data.o_node_list.Item(7, _m).Value = _action.ToUpper
                                                                            frm_Data.o_node_list.Item(8, _m).Value = _action & _controller_temperature_unit

                                                                        Catch ex As Exception
                                                                            frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                            frm_Data.o_node_list.Item(8, _m).Value = "ERROR"
                                                                        End Try
                                                                    End If
                                                                    frm_Data.o_node_list.Item(15, _m).Value = Now

                                                                Case "BCV HS"

                                                                    Application.DoEvents()
                                                                    command = _command.ToUpper
                                                                    _action = ""
                                                                    _operand = ""

                                                                    ' BCV HS sends the same request as BCV PSW but maps
                                                                    ' the reply before the status is checked.
                                                                    _status = get_trend_data(_type1, _location, "SET~A" & _controller_id & "~N" & _location & "~BCV", _translator1, _command, _action, _operand)
                                                                    _raw_action = _action

                                                                    ' _action starts as UNKNOWN and is replaced only by
                                                                    ' a matching map entry. So, unlike BCV CHLORINE, an
                                                                    ' unmatched reading shows UNKNOWN in both columns
                                                                    ' instead of the raw value. The match is taken in
                                                                    ' the map's own spelling: reading "on" against
                                                                    ' "Running|ON" gives "ON" and "Running". An entry
                                                                    ' without '|' ends the loop silently and leaves both
                                                                    ' as UNKNOWN.
                                                                    Try
                                                                        analog_addresses = _controller_temperature.Split(New Char() {"~"c})
                                                                        _action = "UNKNOWN"
                                                                        _action_verbose = "UNKNOWN"
                                                                        For j_ As Integer = 0 To ((analog_addresses.Length) - 1)
                                                                            Application.DoEvents()
                                                                            temp_arr = analog_addresses(j_).Split(New Char() {"|"c})
                                                                            If temp_arr(1).ToUpper = _raw_action.ToUpper Then
                                                                                _action = temp_arr(1)
                                                                                _action_verbose = temp_arr(0)
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                    Catch ex As Exception

                                                                    End Try

                                                                    If _status = "ERROR" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR"

                                                                    ElseIf _operand = "ERROR-NO RESPONSE" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR-NO RESPONSE"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR-NO RESPONSE"
                                                                    Else
                                                                        Try
                                                                            frm_Data.o_node_list.Item(7, _m).Value = _action.ToUpper
                                                                            frm_Data.o_node_list.Item(8, _m).Value = _action_verbose

                                                                        Catch ex As Exception
                                                                            frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                            frm_Data.o_node_list.Item(8, _m).Value = "ERROR"
                                                                        End Try
                                                                    End If
                                                                    frm_Data.o_node_list.Item(15, _m).Value = Now

                                                                Case "BCV RH"

                                                                    Application.DoEvents()
                                                                    command = _command.ToUpper
                                                                    _action = ""
                                                                    _operand = ""

                                                                    ' BCV RH writes the reading unchanged to column 8
                                                                    ' and in upper case to column 7, with no map lookup.
                                                                    _status = get_trend_data(_type1, _location, "SET~A" & _controller_id & "~N" & _location & "~BCV", _translator1, _command, _action, _operand)

                                                                    If _status = "ERROR" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR"

                                                                    ElseIf _operand = "ERROR-NO RESPONSE" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR-NO RESPONSE"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR-NO RESPONSE"
                                                                    Else
                                                                        Try
                                                                            frm_Data.o_node_list.Item(7, _m).Value = _action.ToUpper
                                                                            frm_Data.o_node_list.Item(8, _m).Value = _action

                                                                        Catch ex As Exception
                                                                            frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                            frm_Data.o_node_list.Item(8, _m).Value = "ERROR"
                                                                        End Try
                                                                    End If
                                                                    frm_Data.o_node_list.Item(15, _m).Value = Now

                                                                Case "BCV TEMP"

                                                                    Application.DoEvents()
                                                                    command = _command.ToUpper
                                                                    _action = ""
                                                                    _operand = ""

                                                                    ' BCV TEMP checks the status first and converts the
                                                                    ' reading before the operand is looked at.
                                                                    _status = get_trend_data(_type1, _location, "SET~A" & _controller_id & "~N" & _location & "~BCV", _translator1, _command, _action, _operand)

                                                                    If _status = "ERROR" Then
                                                                        frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                        frm_Data.o_node_list.Item(8, _m).Value = "ERROR"
                                                                    Else
                                                                        Try
                                                                            ' Treats the reading as hundredths of a degree
                                                                            ' Celsius and converts it to whole degrees
                                                                            ' Fahrenheit, with Int rounding down. For example,
                                                                            ' "2150" gives 21.5 * 1.8 + 32 = 70.7, stored as
                                                                            ' "70". An empty or non-numeric reading fails CDbl,
                                                                            ' so a no-response reply with an empty reading is
                                                                            ' reported as ERROR rather than ERROR-NO RESPONSE.
                                                                            _action = Int(CDbl(_action) / 100 * 1.8 + 32)
                                                                        Catch ex As Exception
                                                                            _action = "ERROR"
                                                                            soltazo_logger.log(SCAN_GROUP, "ERROR CONVERTING TEMPERATURE VALUE")
                                                                        End Try

                                                                        If _action = "ERROR" Then
                                                                            frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                            frm_Data.o_node_list.Item(8, _m).Value = "ERROR"

                                                                        ElseIf _operand = "ERROR-NO RESPONSE" Then
                                                                            frm_Data.o_node_list.Item(7, _m).Value = "ERROR-NO RESPONSE"
                                                                            frm_Data.o_node_list.Item(8, _m).Value = "ERROR-NO RESPONSE"
                                                                        Else
                                                                            Try
                                                                                frm_Data.o_node_list.Item(7, _m).Value = _action.ToUpper
                                                                                ' Column 8 gets the Fahrenheit number followed by
                                                                                ' the unit, which is empty here, so both columns
                                                                                ' hold the same text.
                                                                                frm_Data.o_node_list.Item(8, _m).Value = _action & _controller_temperature_unit

                                                                            Catch ex As Exception
                                                                                frm_Data.o_node_list.Item(7, _m).Value = "ERROR"
                                                                                frm_Data.o_node_list.Item(8, _m).Value = "ERROR"
                                                                            End Try
                                                                        End If
                                                                    End If
                                                                    frm_Data.o_node_list.Item(15, _m).Value = Now

                                                            End Select

                                                            ' On the first scan column 16 is seeded from column
                                                            ' 7, so the comparison below finds no change on that
                                                            ' pass.
                                                            If o_first_scan.Checked = True Then
                                                                frm_Data.o_node_list.Item(16, _m).Value = frm_Data.o_node_list.Item(7, _m).Value
                                                            End If
                                                            Try
                                                                ' Column 16 is the baseline and is written only on
                                                                ' the first scan. Any later difference therefore
                                                                ' sets column 36 to CHANGED and column 38 to ADDED
                                                                ' on every pass while the values differ. This method
                                                                ' never clears either flag. A failing comparison is
                                                                ' swallowed so that one bad cell does not end the
                                                                ' scan.
                                                                If frm_Data.o_node_list.Item(7, _m).Value <> frm_Data.o_node_list.Item(16, _m).Value Then
                                                                    frm_Data.o_node_list.Item(36, _m).Value = "CHANGED"
                                                                    frm_Data.o_node_list.Item(38, _m).Value = "ADDED"
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        frm_Data.o_node_list.Item(7, _m).Value = "UNKNOWN"
                                        frm_Data.o_node_list.Item(8, _m).Value = "UNKNOWN"
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next


        Catch ex As Exception
            ' Reports the last marker reached. Because this Try encloses both loops, controllers
            ' and nodes after the failing row are not refreshed on this pass.
            soltazo_logger.log(SCAN_GROUP, "ERROR POPULATING (NODE LIST) WITH VALUES @ " & node_value & " ")
        End Try
        If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "END UPDATE TREND FEEDBACK STATUS")
    End Sub

End Class
