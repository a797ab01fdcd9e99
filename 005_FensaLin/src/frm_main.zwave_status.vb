' Checks Z-Wave devices against their controllers and writes each result into column 30 of
' frm_Data's node grid. It then merges those results across rows that share a column 12 value and
' saves the device XML. check_zwave_device_status does the HTTP polling for one device on behalf
' of check_zwaves_status. load_zscan_records moves lines from matching update files into the
' hidden o_hidden_zscan_records list, deleting each file as it goes, and get_zwave_name searches
' that list, so it finds nothing until the records are loaded. The grids are shared form state,
' addressed by row and column index, and Application.DoEvents lets the form handle events during
' the long loops.
Imports System.ComponentModel
Imports System.Text
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports Messaging

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    Private Sub check_zwaves_status()
        Dim str_full_temp_zwave(99) As String

        Try
            Dim u_return As String
            Dim controller_add_method As String
            Dim zcount As Integer

            ' Each controller row whose upper-cased column 1 matches the string table entry is
            ' checked against every Z-Wave node; rows with an empty or Nothing type are skipped,
            ' because VB compares Nothing as equal to "".
            For count2750 = 0 To frm_Data.o_controller_list.Rows.Count - 1 Step +1
                Application.DoEvents()
                If frm_Data.o_controller_list.Rows(count2750).Cells(1).Value <> "" Then
                    Select Case frm_Data.o_controller_list.Rows(count2750).Cells(1).Value.ToString.ToUpper
                        Case StringTable.GetString(76977)

                            ' Column 2 of the controller row is what check_zwave_device_status
                            ' puts into the request URL as the host.
                            controller_add_method = frm_Data.o_controller_list.Rows.Item(count2750).Cells(2).Value
                            For z_loop = 0 To frm_Data.o_node_list.Rows.Count - 1 Step +1
                                Application.DoEvents()
                                If frm_Data.o_node_list.Rows.Item(z_loop).Cells(27).Value = "zwave" Then

                                    If frm_Data.o_node_list.Rows.Item(z_loop).Cells(0).Value <> "" Then
                                        ' Column 4 holds pipe-separated parts: part 0 is matched
                                        ' to the controller's column 0, and parts 1 to 3 become
                                        ' node, instance and command class in the request. A value
                                        ' with fewer than four parts throws at the call below, and
                                        ' the outer Catch then ends the whole pass, skipping the
                                        ' merge and the save.
                                        str_full_temp_zwave = frm_Data.o_node_list.Rows.Item(z_loop).Cells(4).Value.Split("|")
                                        ' Nodes already marked not working are neither given
                                        ' command classes nor polled in this pass; only the merge
                                        ' below can set them back to online.
                                        If frm_Data.o_node_list.Rows.Item(z_loop).Cells(30).Value <> "Device Not Working Properly" Then
                                            add_zwave_command_classes(frm_Data.o_node_list.Rows.Item(z_loop).Cells(4).Value)
                                        End If

                                        If frm_Data.o_node_list.Rows.Item(z_loop).Cells(30).Value <> "Device Not Working Properly" Then
                                            ' The match ignores case, but only the node's part is
                                            ' trimmed, so spaces around the controller's column 0
                                            ' prevent a match.
                                            If str_full_temp_zwave(0).ToLower.Trim = frm_Data.o_controller_list.Rows(count2750).Cells(0).Value.ToString.ToLower Then

                                                u_return = check_zwave_device_status(controller_add_method, str_full_temp_zwave(1), str_full_temp_zwave(2), str_full_temp_zwave(3))
                                                frm_Data.o_node_list.Rows.Item(z_loop).Cells(30).Value = u_return

                                            End If
                                        End If
                                    End If

                                End If
                            Next

                        Case Else

                    End Select
                End If
            Next


            ' Rows with the same column 12 value form a group. Every Z-Wave row in a group is set
            ' online if any row in it reads "Device Online", whether or not that row is Z-Wave and
            ' including the row itself; otherwise it is set not working. For example, two rows
            ' with column 12 "A", one online and one not, both end up online. The nested loop
            ' makes rows-squared comparisons.
            For i275 = 0 To frm_Data.o_node_list.Rows.Count - 1 Step +1
                Application.DoEvents()
                If frm_Data.o_node_list.Rows.Item(i275).Cells(27).Value = "zwave" Then
                    zcount = 0
                    For i2750 = 0 To frm_Data.o_node_list.Rows.Count - 1 Step +1
                        Application.DoEvents()
                        If frm_Data.o_node_list.Rows.Item(i2750).Cells(12).Value = frm_Data.o_node_list.Rows.Item(i275).Cells(12).Value Then
                            If frm_Data.o_node_list.Rows.Item(i2750).Cells(30).Value = "Device Online" Then
                                ' -1 only flags that an online row was found; nothing counts
                                ' upward.
                                zcount = -1
                            End If
                        End If
                    Next
                    If zcount = 0 Then
                        frm_Data.o_node_list.Rows.Item(i275).Cells(30).Value = "Device Not Working Properly"
                    Else
                        frm_Data.o_node_list.Rows.Item(i275).Cells(30).Value = "Device Online"
                    End If
                End If
            Next

            soltazo_logger.log("", "Checked zwaves status")
            generic.save_device_xml("frm_main")
        Catch ex As Exception
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, "check_zwaves_status", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "Device Online" or "Device Not Working Properly" for one node by requesting its
    ''' command class from the controller's web service on port 8083. The parameters are untyped, so
    ''' late-bound values are concatenated straight into the URL.
    ''' </summary>
    Private Function check_zwave_device_status(in_controller_ip, in_node_id, in_instance_id, in_command_class)
        Try
            Dim get_max_tries As Integer = 3
            Dim get_tries_count As Integer = 0
            Dim device_status As String = "Device Online"
            Dim url_response As String
            Try
                ' url_response starts as Nothing, which is not "false", so the first request
                ' always runs. The loop stops on the first "false" reply or after three requests,
                ' so a device that answers is queried three times, and a single "false" reply
                ' marks it not working.
                While url_response <> "false"
                    Dim device_url As String = "http://" & in_controller_ip & ":8083/JS/Writer?CONTENT_TYPE=text%2Fxml&XPATH=%2Fdevices%2Fitem%5B" & in_node_id & "%5D%2Finstances%2Fitem%5B" & in_instance_id & "%2F0%5D%2FcommandClasses%2Fitem%5B" & in_command_class & "%5D"
                    url_response = get_url_content(device_url, "zwave", in_controller_ip, "False")
                    ' After a "false" reply, a second request with a different XPath ending is
                    ' sent, its reply ignored, and five seconds pass before the loop condition
                    ' ends the loop.
                    If url_response = "false" Then
                        ' this will prevent duplicate calls overloading and causing issues
                        device_url = "http://" & in_controller_ip & ":8083/JS/Writer?CONTENT_TYPE=text%2Fxml&XPATH=%2Fdevices%2Fitem%5B" & in_node_id & "%5D%2Finstances%2Fitem%5B" & in_instance_id & "%2F0%5D%2FcommandClasses%2Fitem%5B" & in_command_class & StringTable.GetString(77262)
                        get_url_content(device_url, "zwave", in_controller_ip, "False")
                        wait(5)
                    End If
                    Application.DoEvents()
                    get_tries_count = get_tries_count + 1

                    If get_tries_count >= get_max_tries Then
                        Exit While
                    End If
                End While


                If url_response = "false" Then
                    device_status = "Device Not Working Properly"
                End If

            Catch ex As Exception
                ' Any exception while requesting is reported as online, so a failed request never
                ' yields "not working" from this path.
                device_status = "Device Online"
            End Try


            Return device_status


        Catch ex As Exception

            ' If this outer handler runs, the function returns Nothing, which the caller writes
            ' into column 30.
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, "Add_zwave_command_classes", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Reloads the hidden record list from files in UPDATE_PATH whose upper-cased paths contain
    ''' both string table entries, consuming each file as it is read.
    ''' </summary>
    Private Sub load_zscan_records()
        Dim zscan_file_count As Integer
        Dim zscan_files(99) As String
        zscan_file_count = -1
        o_hidden_zscan_records.Items.Clear()
        Dim zscan_all_records As String
        Dim zscan_line As String
        ' This scan sits outside the Try, and zscan_files holds 100 paths, so a 101st match throws
        ' out of this method to its caller.
        For Each zscan_file As String In Directory.GetFiles(soltazo_public_variables.UPDATE_PATH)
            Application.DoEvents()
            If zscan_file.ToUpper.IndexOf(StringTable.GetString(77336)) > -1 And zscan_file.ToUpper.IndexOf(StringTable.GetString(77349)) > -1 Then
                zscan_file_count = zscan_file_count + 1
                zscan_files(zscan_file_count) = zscan_file
            End If
        Next
        ' Unused slots are Nothing and sort first; they are skipped below, since Nothing compares
        ' equal to "". Files are read in sorted path order, and their lines enter the list in that
        ' order.
        Array.Sort(zscan_files)
        Try
            For file_index = 0 To zscan_files.Length - 1
                Application.DoEvents()
                If zscan_files(file_index) <> "" Then
                    ' Dir returns "" when the file no longer exists, so a file removed since the
                    ' scan is skipped.
                    If Dir(zscan_files(file_index), FileAttribute.Normal) <> "" Then
                        ' This ends once the file has been read and deleted. A failed open or
                        ' delete leaves the file and goes on to the next one.
                        Do
                            Application.DoEvents()
                            Try
                                Using zscan_reader As New StreamReader(zscan_files(file_index))
                                    Try
                                        Do
                                            Application.DoEvents()
                                            zscan_line = zscan_reader.ReadLine
                                            ' ReadLine returns Nothing at end of file, which also
                                            ' equals "", so reading stops at the end or at the
                                            ' first blank line; any lines after a blank line are
                                            ' lost when the file is deleted below.
                                            If zscan_line = "" Then
                                                Exit Do
                                            End If
                                            ' Both string table substrings are removed before the
                                            ' line is stored; get_zwave_name later splits the
                                            ' stored line on "|".
                                            zscan_line = zscan_line.Replace(StringTable.GetString(4166), "")
                                            zscan_line = zscan_line.Replace(StringTable.GetString(4169), "")
                                            o_hidden_zscan_records.Items.Add(zscan_line)
                                            zscan_all_records = zscan_all_records & zscan_line & StringTable.GetString(4169)
                                        Loop
                                    Catch ex As Exception

                                    End Try
                                End Using
                                ' A read error swallowed above still reaches Kill, so the file is
                                ' deleted keeping only the lines read before the error.
                                Kill(zscan_files(file_index))
                                Exit Do
                            Catch ex As Exception
                                Exit Do
                            End Try
                        Loop
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Looks for a record whose fields 1 to 5 equal in_zwave_vid(0) to (4) joined with "|", and
    ''' puts that record's field 6 in out_zwave_added_value; field 0 is ignored. For example, record
    ''' "x|a|b|c|d|e|Lamp" matches vid {a,b,c,d,e} and sets the name to Lamp.
    ''' </summary>
    Private Sub get_zwave_name(ByVal in_zwave_vid As Object, ByRef out_zwave_added_value As Object)
        Dim zwave_str(99) As String

        With Me
            Dim zwave_temp_converted As String
            Dim ms_count As Integer
            For ms_count = 0 To .o_hidden_zscan_records.Items.Count - 1
                zwave_str = CType(.o_hidden_zscan_records.Items.Item(ms_count), Object).Split("|")
                Try
                    zwave_temp_converted = zwave_str(1) & "|" & zwave_str(2) & "|" & zwave_str(3) & "|" & zwave_str(4) & "|" & zwave_str(5)

                    If in_zwave_vid(0) & "|" & in_zwave_vid(1) & "|" & in_zwave_vid(2) & "|" & in_zwave_vid(3) & "|" & in_zwave_vid(4) = zwave_temp_converted Then
                        ' A match whose name already equals the current value, ignoring case, does
                        ' not stop the search, so a later matching record with a different name
                        ' wins. out_zwave_added_value must not be Nothing, because its ToString
                        ' then throws, the Catch swallows it and no record can set it. Records
                        ' with fewer than seven fields are skipped in the same way.
                        If out_zwave_added_value.ToString.ToUpper <> zwave_str(6).ToUpper Then
                            out_zwave_added_value = zwave_str(6)
                            Exit For
                        End If
                    End If

                Catch ex As Exception

                End Try

            Next
        End With
    End Sub

    ''' <summary>
    ''' Stops at the first row with a non-empty column 0 whose column 50 or 51 is "False", writing
    ''' the same string table value into that row's columns 7, 8 and 16; later rows are left
    ''' unchanged.
    ''' </summary>
    Private Sub check_add_modes()
        For count2750 = 0 To frm_Data.o_node_list.Rows.Count - 1 Step +1
            Application.DoEvents()

            If frm_Data.o_node_list.Rows.Item(count2750).Cells(0).Value <> "" Then
                If frm_Data.o_node_list.Rows.Item(count2750).Cells(50).Value = "False" Or frm_Data.o_node_list.Rows.Item(count2750).Cells(51).Value = "False" Then
                    frm_Data.o_node_list.Rows.Item(count2750).Cells(7).Value = StringTable.GetString(13958)
                    frm_Data.o_node_list.Rows.Item(count2750).Cells(8).Value = StringTable.GetString(13958)
                    frm_Data.o_node_list.Rows.Item(count2750).Cells(16).Value = StringTable.GetString(13958)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Private Sub solo_ssl_create_my_service(in_controller_ip, in_service_data)

    End Sub

    Private Sub correct_window_cover_status()

        Try
            For i2750 = 0 To frm_Data.o_node_list.Rows.Count - 1 Step +1
                Application.DoEvents()
            Next

        Catch ex As Exception
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, StringTable.GetString(77358), ex.ToString)
        End Try

    End Sub

End Class
