' Walks the node rows of frm_Data.o_node_list and refreshes each row whose poll interval has run
' out, writing state text into columns 7 and 8 and stamping column 15 with the current time. Both
' routines use the same test for whether a row is due: column 15 holds the last poll time and
' column 54 the interval in seconds, and a value that cannot be read counts as due. do_IF_scans
' handles rows whose mode column 27 is "1", fetches identifiers through get_scanned_token, and
' stops after the first row it fills in. do_scans_output handles mode "2" and updates every due
' row, saving a node's status through save_console_node_status_xml only when its state changes.
Imports System.IO
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.FileIO
Imports System.IO.Ports
Imports System.Net.Mail
Imports RestSharp
Imports Newtonsoft.Json

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

#Region "scanner_functions"

#Region "scanner_functions_if"
    ''' <summary>
    ''' For a due mode "1" row, chooses one of four identifiers returned by get_scanned_token, based
    ''' on column 48, and stores it as the row's state.
    ''' </summary>
    Private Sub do_IF_scans()
        ' The directory listing runs before the Try, so an exception raised while reading
        ' UPDATE_PATH reaches the caller instead of being logged here.
        Dim IF_path As DirectoryInfo = New DirectoryInfo(soltazo_public_variables.UPDATE_PATH)
        Dim IF_Files As FileInfo() = IF_path.GetFiles()
        Dim source_file As String
        Dim destination_path As String
        Dim dest_file As String
        Dim filePath As String
        Dim line As String

        Dim fileArray(99) As String
        Dim destination_ps(99) As String
        Dim scannumber(9) As String
        Dim output_file(99) As String
        Dim selected_id As String


        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "DO TRAFFIC LIGHTS - start")
        Try
            ' The outer Try wraps the whole loop, so one exception stops the scan of all remaining
            ' rows.
            For index As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
                ' Pumps pending window messages on each row so the form stays responsive while the
                ' rows are scanned.
                Application.DoEvents()
                If frm_Data.o_node_list(0, index).Value <> "" Then
                    If frm_Data.o_node_list(0, index).Value <> "" Then
                        Dim server_scantime As Integer
                        Try
                            Dim deviceid = frm_Data.o_node_list(15, index).Value & "|" & frm_Data.o_node_list(54, index).Value
                            ' The row starts as not due, and the code below marks it due by
                            ' setting -1.
                            server_scantime = 0
                            ' Column 15 is converted with CDate, formatted as general date text
                            ' and converted back to DateTime, so a blank or malformed value throws
                            ' and is handled by the Catch below.
                            Dim last_power_time As DateTime = FormatDateTime(CDate(frm_Data.o_node_list(15, index).Value), DateFormat.GeneralDate)
                            Dim current_time As DateTime = Now
                            Dim time_difference As Integer
                            time_difference = DateDiff(DateInterval.Second, last_power_time, current_time)
                            ' The test uses strictly greater than. For example, a last poll at
                            ' 10:00:00, a current time of 10:01:30 and a column 54 of "60" give 90
                            ' > 60, so the row is due; at exactly 60 seconds it is not due yet.
                            If time_difference > Int(frm_Data.o_node_list(54, index).Value) Then
                                server_scantime = -1
                            End If
                        Catch ex As Exception
                            ' Any failure to read the timestamp or the interval makes the row due,
                            ' so a row with no last poll time is processed on the first pass.
                            server_scantime = -1
                        End Try
                        If server_scantime = -1 Then
                            ' Only rows whose column 27 is "1" are handled here; mode "2" rows are
                            ' left to do_scans_output.
                            If frm_Data.o_node_list(27, index).Value = "1" Then
                                ' A row is refreshed only when column 51 is empty and column 50
                                ' has a value; a non-empty column 51 clears the state columns
                                ' instead.
                                If frm_Data.o_node_list(51, index).Value = "" Then
                                    If frm_Data.o_node_list(50, index).Value.ToString.ToUpper <> "" Then
                                        Application.DoEvents()
                                        Select Case frm_Data.o_node_list(47, index).Value.ToString.ToUpper
                                            Case "YES"
                                                ' Column 12 of each refreshed row is added to the
                                                ' visible scanned_list.
                                                scanned_list.Items.Add(frm_Data.o_node_list(12, index).Value)
                                                Dim scanned_id As String
                                                Dim token_1 As String
                                                Dim token_2 As String
                                                Dim token_3 As String
                                                'get scanned id
                                                get_scanned_token(soltazo_public_variables.MSGWHEEL_ACCOUNT_ID, soltazo_public_variables.MSGWHEEL_USERID, soltazo_public_variables.MSGWHEEL_PASSWORD, scanned_id, token_1, token_2, token_3)
                                                'make scanned id based on folder
                                                Select Case frm_Data.o_node_list(48, index).Value.ToString.ToUpper
                                                    ' Column 48 picks the identifier: ONE takes
                                                    ' scanned_id, TWO takes token_1, THREE takes token_3
                                                    ' and FOUR takes token_2. Any other value leaves
                                                    ' selected_id unchanged.
                                                    Case "ONE"
                                                        selected_id = scanned_id
                                                    Case "TWO"
                                                        selected_id = token_1
                                                    Case "THREE"
                                                        selected_id = token_3
                                                    Case "FOUR".ToUpper
                                                        selected_id = token_2
                                                End Select
                                        End Select
                                        'set values in table
                                        frm_Data.o_node_list(7, index).Value = selected_id
                                        ' Column 8 gets the chosen identifier followed by the
                                        ' literal suffix "|PULSE|0", and column 15 restarts this
                                        ' row's interval.
                                        frm_Data.o_node_list(8, index).Value = selected_id & "|PULSE|0"
                                        frm_Data.o_node_list(15, index).Value = Now
                                        ' Leaves the loop after the first row that is filled in,
                                        ' so each call updates at most one row. Rows that are only
                                        ' cleared do not end the loop.
                                        Exit For
                                    Else
                                        'nothing
                                    End If
                                Else
                                    'set default values
                                    frm_Data.o_node_list(7, index).Value = ""
                                    ' Clearing does not touch column 15, so the row stays due and
                                    ' is checked again on the next call.
                                    frm_Data.o_node_list(8, index).Value = ""
                                End If
                            End If

                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            ' The exception itself is not logged, only a fixed message.
            soltazo_logger.log(SCAN_GROUP, "DO TRAFFIC LIGHTS - with error")
        End Try
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "DO TRAFFIC LIGHTS - finish")
    End Sub
    ''' <summary>
    ''' For due mode "2" rows, copies save_pulse_state into the row and saves the node's status file
    ''' only when the state has changed.
    ''' </summary>
    Private Sub do_scans_output()
        Dim script_path As DirectoryInfo = New DirectoryInfo(soltazo_public_variables.UPDATE_PATH)
        Dim script_Files As FileInfo() = script_path.GetFiles()
        Dim source_file As String
        Dim destination_path As String
        Dim dest_file As String
        Dim filePath As String
        Dim line As String

        Dim fileArray(99) As String
        Dim destination_ps(99) As String
        Dim scannumber(9) As String
        Dim output_file(99) As String
        Dim save_pulse_state As String
        Dim state_prefix As String
        Dim state_suffix As String


        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log(SCAN_GROUP, "DO SCANS AND OUTPUTS - start")
        Try
            For index As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
                Application.DoEvents()
                If frm_Data.o_node_list(0, index).Value <> "" Then
                    If frm_Data.o_node_list(0, index).Value <> "" Then
                        Dim server_scantime As Integer
                        Try
                            Dim deviceid = frm_Data.o_node_list(15, index).Value & "|" & frm_Data.o_node_list(54, index).Value
                            server_scantime = 0
                            Dim last_power_time As DateTime = FormatDateTime(CDate(frm_Data.o_node_list(15, index).Value), DateFormat.GeneralDate)
                            Dim current_time As DateTime = Now
                            Dim time_difference As Integer
                            time_difference = DateDiff(DateInterval.Second, last_power_time, current_time)
                            ' Uses the same due test as do_IF_scans: seconds since column 15
                            ' compared with the interval in column 54.
                            If time_difference > Int(frm_Data.o_node_list(54, index).Value) Then
                                server_scantime = -1
                            End If
                        Catch ex As Exception
                            server_scantime = -1
                        End Try
                        If server_scantime = -1 Then
                            ' Only rows whose column 27 is "2" are handled; unlike do_IF_scans,
                            ' this loop has no Exit For, so every due row is processed.
                            If frm_Data.o_node_list(27, index).Value = "2" Then
                                'do the scans
                                If frm_Data.o_node_list(51, index).Value = "" Then
                                    If frm_Data.o_node_list(50, index).Value.ToString.ToUpper <> "" Then
                                        Application.DoEvents()
                                        Select Case frm_Data.o_node_list(47, index).Value.ToString.ToUpper
                                            Case "YES"
                                                scanned_list.Items.Add(frm_Data.o_node_list(12, index).Value)
                                        End Select
                                        ' The compare keeps repeated passes from saving an
                                        ' unchanged state again.
                                        If save_pulse_state <> frm_Data.o_node_list(7, index).Value Then
                                            frm_Data.o_node_list(7, index).Value = save_pulse_state
                                            ' "OFF" is stored as-is in column 8; any other state
                                            ' is wrapped in state_prefix and state_suffix.
                                            If save_pulse_state = "OFF" Then
                                                frm_Data.o_node_list(8, index).Value = save_pulse_state
                                            Else
                                                frm_Data.o_node_list(8, index).Value = state_prefix & save_pulse_state & state_suffix
                                            End If
                                            ' Column 4 of the row is passed as the node key,
                                            ' together with UPDATE_PATH and SCAN_GROUP, to persist
                                            ' the status just written.
                                            save_console_node_status_xml(frm_Data.o_node_list(4, index).Value, soltazo_public_variables.UPDATE_PATH, SCAN_GROUP)
                                        End If
                                        ' The poll time is stamped even when the state did not
                                        ' change, so the row's next check waits a full interval.
                                        frm_Data.o_node_list(15, index).Value = Now
                                    End If
                                Else
                                    'set default values
                                    frm_Data.o_node_list(7, index).Value = ""
                                    frm_Data.o_node_list(8, index).Value = ""
                                End If
                            End If
                        End If

                    End If
                End If
            Next

        Catch ex As Exception
            ' This handler writes no DEBUG finish entry, unlike do_IF_scans, and it also ends
            ' processing of any remaining rows.
            soltazo_logger.log(SCAN_GROUP, "DO SCANS/OUTPUT - with error")
        End Try
    End Sub

#End Region

#End Region

End Class
