Imports System.Data.SqlClient

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    '*******************************************************************************
    'Name.........: fun_correct_status
    'Description..: correct a status to SOLTAZO predefined.
    '********************************************************************************
    Private Sub fun_correct_status(ByVal node_index As Integer, ByVal status_text As String, ByVal status_prefix As String, ByVal status_suffix As String, ByVal status_ranges As String, ByVal data_value As String, ByVal th_input9 As String, ByVal th_input10 As String, ByVal th_input11 As String, ByVal th_input12 As String)
        ' Holds the text that becomes the long status. It starts as the raw status_text and keeps
        ' it unless a status_ranges entry maps it to another name. An entry that cannot be read as
        ' name|value sets it to "Error w/ value" instead.
        Dim new_var1 = "0"
        Dim file_content = ""
        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        ' Row index into sql_timestamp. It starts at 0 and, after the scan below, points either at
        ' the cached row of this device or at the first empty row. The cache refresh and the
        ' inserts further down both write to the row it names.
        Dim x_pos = 0
        Dim old_reg As Integer
        Dim new_reg As Integer
        Dim new_ts = ""
        Dim new_datetime As Date
        Dim date_limit As String
        Dim last_value As Double
        ' Counter delta written to ied_data and passed to update_daily_counter. It is new_reg
        ' minus old_reg, unless it is replaced by last_value or by a value read back from the
        ' database.
        Dim number_added_to_existing_number = 0
        Dim n_rows_afected As Integer
        ' Each of these three arrays is replaced by the result of a Split before it is read, so
        ' the declared size of 9 has no effect.
        Dim parts(9) As String
        Dim parts_value(9) As String
        Dim parts_content(9) As String

        ' The debug check upper-cases LOG_LEVEL first, so "debug", "Debug" and "DEBUG" all turn
        ' the trace on.
        If LOG_LEVEL.ToUpper = "DEBUG" Then
            log(SCAN_GROUP, "f_correct_status")
        End If
        Try

            If LOG_LEVEL.ToUpper = "DEBUG" Then
                log(SCAN_GROUP, "about to start loop status table ")
            End If

            ' If no entry in status_ranges matches, the raw status is used unchanged as the mapped
            ' text.
            new_var1 = status_text

            ' For "OPEN" the prefix and suffix are cleared, so the long status is the mapped text
            ' alone. The STATUS range entries are also not evaluated as ranges for this value.
            If status_text = "OPEN" Then
                status_prefix = ""
                status_suffix = ""
            End If
            'check for matching ranges first
            parts = status_ranges.Split("~")
            ' status_ranges is a "~"-separated list of "name|value" pairs or "STATUS|low-high"
            ' ranges. Example: with "STATUS|10-20~TRIP|3", status "15" falls in the range and
            ' stays "15", while status "3" fails the range and then maps to "TRIP".
            For i = 0 To parts.Length - 1
                ' An empty status_ranges still yields one entry, the empty string. That entry has
                ' no index 1, so the exact-match check below throws and the result becomes "Error
                ' w/ value".
                parts_content = parts(i).Split("|")

                ' A STATUS entry is handled here only for a status other than "OPEN". For "OPEN"
                ' the entry drops through to the exact-match check, which compares its range text
                ' (for example "10-20") with "OPEN" and does not match.
                If parts_content(0).ToUpper = "STATUS" And status_text <> "OPEN" Then
                    Try
                        parts_value = parts_content(1).Split("-")
                        ' The range includes both ends. A non-numeric status, or a range without
                        ' "-", throws; the catch then moves on to the next entry. A value outside
                        ' the range also skips that entry's exact-match check.
                        If Int(status_text) >= parts_value(0) And Int(status_text) <= parts_value(1) Then
                            ' On a range hit the raw status is kept as the mapped text. The loop
                            ' stops, so later exact entries cannot override it.
                            new_var1 = new_var1
                            Exit For 'No need to continue with subrange values if we found a match
                        Else
                            Continue For
                        End If
                    Catch ex As Exception
                        Continue For
                    End Try
                End If
                'exact matches will be found 
                Try
                    ' The comparison ignores case and the first matching entry wins. For example,
                    ' "trip" matches "TRIP|Trip" and maps to "TRIP".
                    If parts_content(1).ToUpper = status_text.ToUpper Then
                        new_var1 = parts_content(0)
                        Exit For
                    End If

                Catch ex As Exception
                    ' Reached when an entry has no "|" part. The loop stops, and this marker is
                    ' later stored as the long status without prefix or suffix.
                    new_var1 = "Error w/ value"
                    Exit For
                End Try
            Next 'checkfor ranges

            If LOG_LEVEL.ToUpper = "DEBUG" Then
                log(SCAN_GROUP, "loop ended ")
                ' Column 7 holds the last short status seen for this node. Columns 59 and 60 are
                ' the file-type tags that the CB.TXT and STATUS.TXT checks below test.
                log(SCAN_GROUP, "th_input2=" & status_text & "!" & o_node_list(7, node_index).Value)
                log(SCAN_GROUP, "th_input5=" & o_node_list(59, node_index).Value)
                log(SCAN_GROUP, "th_input6=" & o_node_list(60, node_index).Value)
            End If

            ' The cache and counter logic runs only when o_finger(1, 0) is "0". In this logic, i
            ' and j at -1 mean the current data_value is already recorded for this device, and 0
            ' means it is new.
            If o_finger(1, 0).Value = "0" Then
                i = 0
                j = 0
                ' sql_timestamp is scanned over 1000 rows, keyed on columns 0 to 3 (account,
                ' column 11, column 5, column 1). Column 4 holds the last data value cached for
                ' that key.
                For x = 0 To 999 'search for TS value the one stored for the whole group of devices
                    If sql_timestamp(x, 0) = "" Then
                        ' x_pos moves to an empty row only while the row it points to is occupied.
                        ' Example: rows 0 and 1 are filled and rows 2 and 3 are empty; x_pos
                        ' becomes 2 at x=2 and stays 2 at x=3.
                        If sql_timestamp(x_pos, 0) <> "" Then x_pos = x 'first free position, used unless the device's own is found
                        Continue For
                    End If
                    If sql_timestamp(x, 0) = ACCOUNT_ID Then
                        If sql_timestamp(x, 1) = o_node_list(11, node_index).Value Then
                            If sql_timestamp(x, 2) = o_node_list(5, node_index).Value Then ' compare for IED
                                If sql_timestamp(x, 3) = o_node_list(1, node_index).Value Then
                                    x_pos = x 'we found where the position is
                                    ' The cached value equals the incoming one, so both flags
                                    ' become -1. The database lookup and every insert below are
                                    ' then skipped. An empty data_value never counts as unchanged.
                                    If sql_timestamp(x, 4) = data_value And data_value <> "" Then ' value no changed
                                        i = -1
                                        j = -1
                                        Exit For
                                    End If
                                    ' The key matched but the value changed. x_pos now names this
                                    ' device's own row, so the refresh below overwrites it rather
                                    ' than taking a free row.
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                Next

                ' i stays 0 when there was no cache hit or the cached value differed. The latest
                ' ied_data row with this same data_value is then used to decide whether the value
                ' is already stored.
                If i = 0 Then 'didn't get TS for the whole group, search in DB
                    ' The device keys are concatenated into the text as unquoted values, so they
                    ' must be numeric for the query to run. Only data_value is passed as a
                    ' parameter.
                    SQL = "select top (1) time_stamp, data_value from ied_data  "
                    SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                    SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                    SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                    SQL = SQL & "parent_node_id=" & o_node_list(1, node_index).Value & " and "
                    SQL = SQL & "data_value=@data_value order by id_key desc"

                    If LOG_LEVEL.ToUpper = "DEBUG" Then
                        log(SCAN_GROUP, "about to read last non successful date related with data_value")
                    End If

                    ' drMisc is cleared first, so that when the connection is closed or
                    ' ExecuteReader throws, the Read in the block below fails on Nothing and j
                    ' falls back to 0.
                    drMisc = Nothing
                    Try
                        cmMisc = New SqlCommand(SQL, connMisc)
                        cmMisc.Parameters.AddWithValue("@data_value", data_value)

                        If connMisc.State = ConnectionState.Open Then
                            If LOG_LEVEL.ToUpper = "DEBUG" Then
                                log(SCAN_GROUP, "coonction is open ts reading data value")
                            End If
                            drMisc = cmMisc.ExecuteReader
                            If LOG_LEVEL.ToUpper = "DEBUG" Then
                                log(SCAN_GROUP, "start looping ")
                            End If
                        End If

                    Catch ex As Exception
                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log(SCAN_GROUP, "Error q-2894 = " + ex.ToString)
                        End If
                    End Try

                    If LOG_LEVEL.ToUpper = "DEBUG" Then
                        log(SCAN_GROUP, "finished loop")
                    End If

                    ' No reader, no row or a value that can't be compared with 0: the value counts as new.
                    Try
                        drMisc.Read()
                        ' A stored data_value of 0 is treated as not recorded (j=0). Any other
                        ' value sets j=-1 and copies the key and value into sql_timestamp(x_pos),
                        ' so the next call with the same value is caught by the cache scan.
                        If drMisc("data_value") = 0 Then
                            j = 0
                        Else
                            j = -1
                            sql_timestamp(x_pos, 0) = ACCOUNT_ID
                            sql_timestamp(x_pos, 1) = o_node_list(11, node_index).Value
                            sql_timestamp(x_pos, 2) = o_node_list(5, node_index).Value
                            sql_timestamp(x_pos, 3) = o_node_list(1, node_index).Value
                            sql_timestamp(x_pos, 4) = data_value
                        End If
                    Catch ex As Exception
                        j = 0
                    End Try
                    ' The same connMisc runs the following commands, so this reader is closed
                    ' before another command is issued on it.
                    If drMisc IsNot Nothing Then drMisc.Close()
                End If
            End If

            ' Work here happens only when the short status differs from the one stored in column
            ' 7. Column 7 is updated first, so the note inserted below records the new status.
            If status_text <> o_node_list(7, node_index).Value Then
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "new status found")

                o_node_list(7, node_index).Value = status_text
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "value long status for file not empty")
                ' The error marker is stored bare. Otherwise the long status in column 8 is prefix
                ' + mapped text + suffix; for example "Brk " + "TRIP" + "" gives "Brk TRIP".
                If new_var1 = "Error w/ value" Then
                    o_node_list(8, node_index).Value = new_var1
                Else
                    o_node_list(8, node_index).Value = status_prefix & new_var1 & status_suffix
                End If
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "saving message")
                ' The message combines the long status with columns 0 and 2 of the node, and is
                ' saved under the "i_scan" name with type "I".
                Call save_message_xml("i_scan", "I", "" & o_node_list(8, node_index).Value & " - " & o_node_list(0, node_index).Value & " now is in " & o_node_list(2, node_index).Value & " - ", "", "i_scan")
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "message saved")

                ' For CB.TXT nodes on a status change, save_cmd_status runs here, and it runs
                ' again in the CB.TXT block that follows, which does not depend on a change.
                If o_node_list(59, node_index).Value = "CB.TXT" Then
                    Call save_cmd_status(o_node_list(4, node_index).Value, o_node_list(7, node_index).Value, o_node_list(8, node_index).Value, UPDATE_PATH, "", data_value)
                    If o_finger(1, 0).Value = "0" Then
                        ' j=0 means the value was not found as recorded. The cache row is
                        ' refreshed and one ied_data row is written with the new status as its
                        ' note.
                        If j = 0 Then
                            sql_timestamp(x_pos, 0) = ACCOUNT_ID
                            sql_timestamp(x_pos, 1) = o_node_list(11, node_index).Value
                            sql_timestamp(x_pos, 2) = o_node_list(5, node_index).Value
                            sql_timestamp(x_pos, 3) = o_node_list(1, node_index).Value
                            sql_timestamp(x_pos, 4) = data_value

                            SQL = "insert into ied_data (account_id, plant_id, node_id, data_value, parent_node_id, note) "
                            SQL = SQL & "values ("
                            SQL = SQL & "'" & ACCOUNT_ID & "', "
                            SQL = SQL & "'" & o_node_list(11, node_index).Value & "', "
                            SQL = SQL & "'" & o_node_list(5, node_index).Value & "', "
                            SQL = SQL & "@data_value, "
                            SQL = SQL & "'" & o_node_list(1, node_index).Value & "', "
                            SQL = SQL & "'" & o_node_list(7, node_index).Value & "')"

                            cmMisc = New SqlCommand(SQL, connMisc)
                            cmMisc.Parameters.AddWithValue("@data_value", data_value)
                            n_rows_afected = cmMisc.ExecuteNonQuery()
                        End If
                    End If

                End If 'if cb.txt
            End If 'different status

            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt2")
            ' This block runs for every CB.TXT node on every call, whether or not the status
            ' changed. Its database work still depends on o_finger(1, 0) and on j.
            If o_node_list(59, node_index).Value = "CB.TXT" Then
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt3")
                Call save_cmd_status(o_node_list(4, node_index).Value, o_node_list(7, node_index).Value, o_node_list(8, node_index).Value, UPDATE_PATH, "", data_value)

                If o_finger(1, 0).Value = "0" Then
                    If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "o_finger(1, 0).Value = '0'")

                    'Number added to an actual number
                    If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "step number added to an actual number: ")

                    Try
                        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, ">getting a new number value ")

                        ' The counter steps run only when the value was not found as recorded. The
                        ' cache row is refreshed first, so a repeat of this value on the next call
                        ' hits the cache and skips all of them.
                        If j = 0 Then
                            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "")
                            sql_timestamp(x_pos, 0) = ACCOUNT_ID
                            sql_timestamp(x_pos, 1) = o_node_list(11, node_index).Value
                            sql_timestamp(x_pos, 2) = o_node_list(5, node_index).Value
                            sql_timestamp(x_pos, 3) = o_node_list(1, node_index).Value
                            sql_timestamp(x_pos, 4) = data_value

                            Try
                                ' new_reg is the status read as a number and rounded down by Int,
                                ' so "12.9" gives 12. A non-numeric status gives 0.
                                new_reg = Int(o_node_list(7, node_index).Value)
                            Catch ex As Exception
                                new_reg = 0
                            End Try

                            SQL = "insert into ied_data (account_id, plant_id, node_id, data_value, parent_node_id, note) "
                            SQL = SQL & "values ("
                            SQL = SQL & "'" & ACCOUNT_ID & "', "
                            SQL = SQL & "'" & o_node_list(11, node_index).Value & "', "
                            SQL = SQL & "'" & o_node_list(5, node_index).Value & "', "
                            SQL = SQL & "@data_value, "
                            SQL = SQL & "'" & o_node_list(1, node_index).Value & "', "
                            SQL = SQL & "'" & o_node_list(7, node_index).Value & "')"
                            cmMisc = New SqlCommand(SQL, connMisc)
                            cmMisc.Parameters.AddWithValue("@data_value", data_value)
                            n_rows_afected = cmMisc.ExecuteNonQuery()

                            ' The detailed counter sequence runs only when column 1 of the node is
                            ' empty once converted to text.
                            If o_node_list(1, node_index).Value.ToString.ToUpper = "" Then
                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "")

                                SQL = ""
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "

                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "about to read last non successful date related with data_value")

                                Try
                                    cmMisc = New SqlCommand(SQL, connMisc)
                                    If connMisc.State = ConnectionState.Open Then
                                        drMisc = cmMisc.ExecuteReader
                                    End If
                                Catch ex As Exception
                                End Try

                                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "finished loop")

                                ' new_ts ends as the decrypted time_stamp of the last row read. It
                                ' stays empty when there are no rows, and that empty value selects
                                ' the last_value rule further down.
                                new_ts = ""
                                While (drMisc.Read())
                                    new_ts = RijndaelSimple.Decrypt(drMisc("time_stamp"), passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End While
                                drMisc.Close()

                                SQL = "select top (1) note from ied_data  "
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & "time_stamp IS NOT NULL and "
                                SQL = SQL & "data_value=@data_value order by id_key desc"
                                SQL = SQL & ""
                                cmMisc = New SqlCommand(SQL, connMisc)
                                cmMisc.Parameters.AddWithValue("@data_value", data_value)
                                drMisc = cmMisc.ExecuteReader
                                ' i becomes -1 when a row with this data_value and a non-null
                                ' time_stamp exists, and 0 otherwise. The insert just below is
                                ' built only for 0.
                                If drMisc.HasRows Then
                                    Try
                                        i = -1

                                    Catch ex As Exception
                                    End Try
                                Else
                                    i = 0
                                End If

                                drMisc.Close()
                                If i = 0 Then
                                    SQL = "insert into ied_data (account_id, plant_id, node_id, parent_node_id, time_stamp, data_value, report, p_setting, historian, note, create_date) "
                                    SQL = SQL & "values ("
                                    SQL = SQL & "'" & ACCOUNT_ID & "', "
                                    SQL = SQL & "'" & o_node_list(11, node_index).Value & "', "
                                    SQL = SQL & "'" & o_node_list(5, node_index).Value & "', "
                                    SQL = SQL & "@data_value, "
                                    SQL = SQL & ""
                                    SQL = SQL & "'" & new_reg & "'"
                                End If
                                cmMisc = New SqlCommand(SQL, connMisc)
                                cmMisc.Parameters.AddWithValue("@data_value", data_value)
                                n_rows_afected = cmMisc.ExecuteNonQuery()

                                SQL = "select top (1) note from ied_data  "
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & ""
                                SQL = SQL & "data_value=@data_value order by id_key desc"
                                SQL = SQL & ""
                                cmMisc = New SqlCommand(SQL, connMisc)
                                cmMisc.Parameters.AddWithValue("@data_value", data_value)
                                drMisc = cmMisc.ExecuteReader
                                ' The same presence test is repeated after the previous write,
                                ' choosing between the insert text and the update text for
                                ' new_reg.
                                If drMisc.HasRows Then
                                    Try
                                        i = -1

                                    Catch ex As Exception
                                    End Try
                                Else
                                    i = 0
                                End If

                                drMisc.Close()
                                If i = 0 Then
                                    SQL = "insert into ied_data (account_id, plant_id, node_id, parent_node_id, time_stamp, data_value, report, p_setting, historian, note, create_date) "
                                    SQL = SQL & "values ("
                                    SQL = SQL & "'" & ACCOUNT_ID & "', "
                                    SQL = SQL & "'" & o_node_list(11, node_index).Value & "', "
                                    SQL = SQL & "'" & o_node_list(5, node_index).Value & "', "
                                    SQL = SQL & "@data_value, "
                                    SQL = SQL & ""
                                    SQL = SQL & "'" & new_reg & "'"
                                Else
                                    SQL = "update ied_data set "
                                    SQL = SQL & "data_value=@data_value, "
                                    SQL = SQL & "" & new_reg & "'"
                                    SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                    SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                    SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                    SQL = SQL & ""
                                    SQL = SQL & "data_value=@data_value order by id_key desc"
                                End If
                                cmMisc = New SqlCommand(SQL, connMisc)
                                cmMisc.Parameters.AddWithValue("@data_value", data_value)
                                n_rows_afected = cmMisc.ExecuteNonQuery()

                                SQL = "select top (1) note from ied_data  "
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & ""
                                cmMisc = New SqlCommand(SQL, connMisc)
                                drMisc = cmMisc.ExecuteReader
                                ' last_value is reset, then ends holding the value from the last
                                ' row the reader returns. It stays 0 when there are no rows.
                                last_value = 0
                                While drMisc.Read()
                                    last_value = drMisc("")
                                End While
                                drMisc.Close()

                                ' date_limit is yesterday's year, month and day joined without
                                ' zero padding. For example, month 3 and day 4 add "3" and "4", so
                                ' the text is not of fixed width.
                                new_datetime = DateAdd(DateInterval.Day, -1, Now)
                                date_limit = new_datetime.Year & "" & new_datetime.Month & "" & new_datetime.Day & ""
                                SQL = ""
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & ""
                                SQL = SQL & "" & date_limit & "'"
                                cmMisc = New SqlCommand(SQL, connMisc)
                                drMisc = cmMisc.ExecuteReader
                                drMisc.Read()
                                ' A positive data_value in the row read sets i=-1, which later
                                ' skips the insert of the computed delta. A value of 0 or less
                                ' leaves i at 0.
                                If drMisc("data_value") > 0 Then
                                    i = -1
                                Else
                                    i = 0
                                End If
                                drMisc.Close()

                                ' The window moves back to two days before today for reading the
                                ' previous counter reading.
                                new_datetime = DateAdd(DateInterval.Day, -2, Now)
                                date_limit = new_datetime.Year & "" & new_datetime.Month & "" & new_datetime.Day & ""
                                SQL = "select top (1) note from ied_data  "
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & "time_stamp IS NOT NULL and "
                                SQL = SQL & "" & Now.Year & "" & Now.Month & "" & Now.Day & ""
                                SQL = SQL & "" & date_limit & "'"
                                cmMisc = New SqlCommand(SQL, connMisc)
                                drMisc = cmMisc.ExecuteReader
                                ' old_reg ends as the value of the last row returned, or 0 when
                                ' that value is not numeric. It keeps its initial 0 when the query
                                ' returns no rows.
                                While drMisc.Read()
                                    Try
                                        old_reg = Int(drMisc(""))
                                    Catch ex As Exception
                                        old_reg = 0
                                    End Try
                                End While
                                drMisc.Close()

                                ' Example: new_reg 120 and old_reg 100 give a delta of 20. When
                                ' new_ts is empty and new_reg is above old_reg, the delta becomes
                                ' last_value converted with CInt, so a last_value of 7 gives 7.
                                number_added_to_existing_number = new_reg - old_reg
                                If new_ts = "" Then
                                    If new_reg > old_reg Then
                                        number_added_to_existing_number = CInt(last_value)
                                    End If
                                ElseIf new_ts = "" Then
                                    If new_reg < old_reg Then
                                        number_added_to_existing_number = CInt(last_value)
                                    End If
                                End If

                                ' The delta is written with the current time only when the daily
                                ' check left i at 0.
                                If i = 0 Then
                                    SQL = "insert into ied_data (account_id, plant_id, node_id, parent_node_id, time_stamp, data_value, report, p_setting, historian, note, create_date) "
                                    SQL = SQL & "values ("
                                    SQL = SQL & "'" & ACCOUNT_ID & "', "
                                    SQL = SQL & "'" & o_node_list(11, node_index).Value & "', "
                                    SQL = SQL & "'" & o_node_list(5, node_index).Value & "', "
                                    SQL = SQL & "'" & Now & "', "
                                    SQL = SQL & ""
                                    SQL = SQL & "'" & number_added_to_existing_number & "'"
                                    cmMisc = New SqlCommand(SQL, connMisc)
                                    n_rows_afected = cmMisc.ExecuteNonQuery()
                                End If

                                SQL = "" & ACCOUNT_ID & "" & o_node_list(11, node_index).Value & "" & o_node_list(5, node_index).Value & "" & Now.Year & "" & Now.Month & "" & Now.Day & ""
                                cmMisc = New SqlCommand(SQL, connMisc)
                                drMisc = cmMisc.ExecuteReader
                                ' When the query returns a row, its value replaces the computed
                                ' delta before the daily counter is updated.
                                If drMisc.HasRows Then
                                    drMisc.Read()
                                    number_added_to_existing_number = drMisc("")
                                End If
                                drMisc.Close()

                                ' The daily counter for this account, plant and node gets
                                ' whichever delta was chosen above.
                                update_daily_counter(ACCOUNT_ID, o_node_list(11, node_index).Value, o_node_list(5, node_index).Value, number_added_to_existing_number)

                                SQL = ""
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & ""
                                cmMisc = New SqlCommand(SQL, connMisc)
                                drMisc = cmMisc.ExecuteReader
                                drMisc.Read()
                                ' A positive data_value again sets i=-1. That chooses the update
                                ' branch below instead of the insert branch.
                                If drMisc("data_value") > 0 Then
                                    i = -1
                                Else
                                    i = 0
                                End If
                                drMisc.Close()

                                SQL = ""
                                SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                SQL = SQL & ""
                                SQL = SQL & ""
                                cmMisc = New SqlCommand(SQL, connMisc)
                                drMisc = cmMisc.ExecuteReader
                                last_value = 0
                                ' last_value ends as the last row's value rounded down by Int. A
                                ' non-numeric value gives 0, and no rows leaves it at 0.
                                While drMisc.Read()
                                    Try
                                        last_value = Int(drMisc(""))
                                    Catch ex As Exception
                                        last_value = 0
                                    End Try
                                End While
                                drMisc.Close()

                                If i = 0 Then
                                    SQL = "insert into ied_data (account_id, plant_id, node_id, parent_node_id, time_stamp, data_value, report, p_setting, historian, note, create_date) "
                                    SQL = SQL & "values ("
                                    SQL = SQL & "'" & ACCOUNT_ID & "', "
                                    SQL = SQL & "'" & o_node_list(11, node_index).Value & "', "
                                    SQL = SQL & "'" & o_node_list(5, node_index).Value & "', "
                                    SQL = SQL & "@data_value, "
                                    SQL = SQL & ""
                                    SQL = SQL & "'" & last_value & "'"
                                Else
                                    SQL = "update ied_data set "
                                    SQL = SQL & "data_value=@data_value, "
                                    SQL = SQL & "" & last_value & "'"
                                    SQL = SQL & "where account_id=" & ACCOUNT_ID & " and "
                                    SQL = SQL & "plant_id=" & o_node_list(11, node_index).Value & " and "
                                    SQL = SQL & "node_id=" & o_node_list(5, node_index).Value & " and "
                                    SQL = SQL & ""
                                End If
                                cmMisc = New SqlCommand(SQL, connMisc)
                                cmMisc.Parameters.AddWithValue("@data_value", data_value)
                                n_rows_afected = cmMisc.ExecuteNonQuery()
                            End If
                        End If 'if ts value exists


                    Catch ex As Exception
                        ' A failure anywhere in the counter sequence ends only that sequence and
                        ' is logged in debug mode. The node value, file and change-time steps
                        ' below still run.
                        If LOG_LEVEL.ToUpper = "DEBUG" Then
                            log(SCAN_GROUP, "inner exception error : " + ex.ToString)
                        End If

                    End Try

                    If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt4")

                End If
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "")
            End If

            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt5")
            Try
                ' Column 14 keeps the raw data value. When the value is empty, it records the
                ' current time instead.
                If data_value <> "" Then
                    o_node_list(14, node_index).Value = data_value
                Else
                    o_node_list(14, node_index).Value = Now
                End If
            Catch ex As Exception
                log(SCAN_GROUP, "error number 278" & o_node_list(0, node_index).Value)
            End Try

            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt6")

            Try
                ' Column 4 is the node key passed to save_cmd_status, save_console_node_status_xml
                ' and save_other_data_xml.
                file_content = o_node_list(4, node_index).Value
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "cb.txt is " & o_node_list(0, node_index).Value)

            Catch ex As Exception
                log(SCAN_GROUP, "error number 292" & o_node_list(0, node_index).Value)
            End Try

            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt7")

            Try
                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "saving node value from file: ")

                'Update file node and check send command if changing
                Call save_console_node_status_xml(o_node_list(4, node_index).Value, UPDATE_PATH, SCAN_GROUP)

                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "value was saved")

                ' The four extra inputs are saved only for nodes whose column 60 is "STATUS.TXT".
                If o_node_list(60, node_index).Value = "STATUS.TXT" Then
                    Call save_other_data_xml(o_node_list(4, node_index).Value, th_input9, th_input10, th_input11, th_input12)
                End If

            Catch ex As Exception
                log(SCAN_GROUP, "error nuber 1291 " & o_node_list(0, node_index).Value)

            End Try

            If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "checking cb.txt9")
            Try
                file_content = o_node_list(15, node_index).Value

                'If change node time the actual datetime is not empty do not change it
                If o_node_list(15, node_index).Value.ToString = "" Then
                    ' An empty change time is set to the current time plus RND.Next(1, 59)
                    ' seconds. A time that is already present is replaced by the current time.
                    o_node_list(15, node_index).Value = DateAdd(DateInterval.Second, RND.Next(1, 59), Now)

                Else
                    'this will confirm change node time
                    o_node_list(15, node_index).Value = Now
                End If

                If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "filee_content2")
            Catch ex As Exception
                'this will confirm change node time
                o_node_list(15, node_index).Value = Now
                log(SCAN_GROUP, "fileee_content3")

            End Try

        Catch ex As Exception
            ' This catch logs without the exception text, and any failure before it skips every
            ' remaining step of the sub except the final debug line.
            log(SCAN_GROUP, "checktc error ")
        End Try

        If LOG_LEVEL.ToUpper = "DEBUG" Then log(SCAN_GROUP, "leaving sub data checktc")

    End Sub
End Class
