' Saves in-memory node and controller tables to XML files and looks up per-device command
' settings. save_console_node_status_xml builds a timestamped, randomly suffixed file name and
' writes the first o_node_list row whose column 4 equals refid, passing each value through
' RijndaelSimple.Encrypt, with up to three attempts. get_operand_and_commands scans
' o_node_commands for the first row matching a manufacturer, model and device class and hands four
' of its columns back through ByRef parameters. add_node_list_record appends rows to the same
' o_node_list the status writer reads, save_controller_xml rewrites controllers.xml from
' o_controller_list, and save_json_file passes its value to common_file.save_generic_file.
Imports System.Xml
Imports System.Net.Dns
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Xml.XPath
Imports System.Threading
Imports Microsoft.VisualBasic

Imports System.Security.Permissions
Imports System.Security
Imports System.Security.Cryptography
Imports App.Support

Partial Public Class soltazo_general1

    ''' <summary>
    ''' Writes nothing unless the process named by c_ss6OVFZiILqRWRaotfPgkI is running and
    ''' o_node_list has more than one row. update_path is the target folder, scan_group goes into
    ''' the file name, and refid selects the row. Failures are logged and never reach the caller.
    ''' </summary>
    Public Shared Sub save_console_node_status_xml(ByVal refid As String, update_path As String, scan_group As String)
        Dim field_list(99) As String
        Dim field_types(2) As String
        Dim field_values(99) As String
        Dim fname, month, day, hour, minute, second, ampm As String
        Dim current_time As DateTime
        Dim field_name As String = ""

        Try
            ' Trace lines like this one are written only when LOG_LEVEL, uppercased, equals
            ' c_drcAZTaCaoAeXD0nwFsovoMjLPm. At other levels only the error logs in the Catch
            ' blocks appear.
            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml begin - ")

            If IsProcessRunning(soltazo_constants.c_ss6OVFZiILqRWRaotfPgkI) Then

                current_time = Now
                ' Each part is zero-padded to two digits by testing its string length. For
                ' example, month 3 becomes "03" and day 14 stays "14", and hour 9, minute 5,
                ' second 7 give "090507" in the name.
                If current_time.Month.ToString.Length = 1 Then month = "0" & current_time.Month Else month = current_time.Month
                If current_time.Day.ToString.Length = 1 Then day = "0" & current_time.Day Else day = current_time.Day
                If current_time.Hour.ToString.Length = 1 Then hour = "0" & current_time.Hour Else hour = current_time.Hour
                If current_time.Minute.ToString.Length = 1 Then minute = "0" & current_time.Minute Else minute = current_time.Minute
                If current_time.Second.ToString.Length = 1 Then second = "0" & current_time.Second Else second = current_time.Second

                ' The marker is chosen by searching the time's default ToString text, which
                ' follows the current culture. If c_zJ9ClOobEwJ4iTTR5zNE is absent, the other
                ' constant is used. The hour written is DateTime.Hour, 0 to 23, whichever marker
                ' is chosen.
                If current_time.ToString.ToUpper.IndexOf(soltazo_constants.c_zJ9ClOobEwJ4iTTR5zNE) > -1 Then
                    ampm = soltazo_constants.c_zJ9ClOobEwJ4iTTR5zNE
                Else
                    ampm = soltazo_constants.c_pKlkq6Nm5rCVBkV8HKYHnia
                End If

                ' The name is a prefix constant, scan_group, a separator, the year, month, day,
                ' marker, hour, minute and second, another separator, a number from RND.Next(1111,
                ' 99999) (1111 to 99998), and a suffix constant. The random part keeps two files
                ' for one group written in the same second from sharing a name in nearly all
                ' cases.
                fname = soltazo_constants.c_qxn0ToathUBd9z7rOIRR & scan_group & soltazo_constants.c_kzdCSgif6MGS8SasZKqS & current_time.Year & month & day & ampm & hour & minute & second & soltazo_constants.c_kzdCSgif6MGS8SasZKqS & soltazo_public_variables.RND.Next(1111, 99999) & soltazo_constants.c_vz6HSev49t2ZYCm
                ' Up to three attempts are made. The Exit For after the write ends the loop on
                ' success, so only an exception leads to another try.
                For process_loops = 1 To 3
                    Try
                        ' With one or zero rows no file is created, and the Exit For below still
                        ' ends the attempts.
                        If ProjectInfo.Database.NodeTables.o_node_list.Rows.Count > 1 Then
                            ' Opening the writer creates the file, or overwrites it, in
                            ' update_path joined by the c_dqfzJHe7SGAzJEU1iHNP separator.
                            Dim writer As XmlTextWriter = New XmlTextWriter(update_path & soltazo_constants.c_dqfzJHe7SGAzJEU1iHNP & fname, Nothing)
                            writer.Indentation = 2
                            writer.Formatting = Formatting.Indented

                            writer.WriteStartDocument()
                            ' The root element and its single attribute take their names and value
                            ' from constants.
                            writer.WriteStartElement(soltazo_constants.c_hiRhr5rNyqUyNG2VcZyq)
                            writer.WriteStartAttribute(soltazo_constants.c_sg8TCc8PDFrAP5ELAnef)
                            writer.WriteString(soltazo_constants.c_uoLr18eqoir7t2tEMiax)
                            writer.WriteEndAttribute()

                            Try
                                If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml node loop - ")

                                ' Rows are scanned in order and the scan stops at the first match.
                                For row = 0 To ProjectInfo.Database.NodeTables.o_node_list.Rows.Count - 1

                                    ' field_name is captured before any checks so the Catch below
                                    ' can log which row was being read when a failure happened.
                                    field_name = ProjectInfo.Database.NodeTables.o_node_list.Item(0, row).Value
                                    ' Lets pending UI messages be processed between rows during
                                    ' the scan.
                                    System.Windows.Forms.Application.DoEvents()
                                    ' Rows with an empty column 0 are skipped.
                                    If ProjectInfo.Database.NodeTables.o_node_list.Item(0, row).Value <> "" Then

#Disable Warning IDE0059 ' Unnecessary assignment of a value
                                        ' Only the first row whose column 4 equals refid is
                                        ' written. For example, if rows 2 and 5 both match, only
                                        ' row 2 appears in the file.
                                        If ProjectInfo.Database.NodeTables.o_node_list.Item(4, row).Value = refid Then
#Enable Warning IDE0059 ' Unnecessary assignment of a value
                                            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml node - " & ProjectInfo.Database.NodeTables.o_node_list.Item(0, row).Value)

                                            writer.WriteStartElement(soltazo_constants.c_wQW0A0fDaZOVpT76KGAA)
                                            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml site - " & ProjectInfo.Database.NodeTables.o_node_list.Item(4, row).Value)

                                            ' Columns 4, 7, 8 and 15 are written in that fixed
                                            ' order as child elements. Each value goes through
                                            ' RijndaelSimple.Encrypt with the same shared
                                            ' encryption_variables settings, so a reader must
                                            ' apply the matching inverse to every child.
                                            writer.WriteElementString(soltazo_constants.c_esmOcDy62xPtV75EY1qL, RijndaelSimple.Encrypt(ProjectInfo.Database.NodeTables.o_node_list.Item(4, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))

                                            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml status - " & ProjectInfo.Database.NodeTables.o_node_list.Item(7, row).Value)
                                            writer.WriteElementString(soltazo_constants.c_tsrcIGuACuBhn0ba5TgH, RijndaelSimple.Encrypt(ProjectInfo.Database.NodeTables.o_node_list.Item(7, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))

                                            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml final_level - " & ProjectInfo.Database.NodeTables.o_node_list.Item(8, row).Value)
                                            writer.WriteElementString(soltazo_constants.c_mPOYofNpW0PTlrmY5LpY, RijndaelSimple.Encrypt(ProjectInfo.Database.NodeTables.o_node_list.Item(8, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))

                                            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml last_change - " & ProjectInfo.Database.NodeTables.o_node_list.Item(15, row).Value)
                                            writer.WriteElementString(soltazo_constants.c_W1ohY1pkFO2i5Pksrt0T, RijndaelSimple.Encrypt(ProjectInfo.Database.NodeTables.o_node_list.Item(15, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))

                                            writer.WriteEndElement()
                                            ' Stops at the first match, so the file holds at most
                                            ' one node element.
                                            Exit For
                                        End If
                                    End If
                                Next
                            Catch ex As Exception
                                ' Logs the row's column 0 value, then the exception. Execution
                                ' then falls through to close the root element, so the document is
                                ' still finished, possibly without a node element.
                                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_k0P7rp6ofgjWo1bdukzE & field_name)
                                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_aOHChyifVJmyC2qGtyiJ & ex.ToString)
                            End Try

                            ' Closes the root element and the document. Close releases the file.
                            writer.WriteEndElement()
                            writer.WriteEndDocument()
                            writer.Close()
                        End If
                        ' Reached after a successful write or after the row-count check fails.
                        Exit For
                    Catch ex As Exception
                        soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_iwghwXcfMVkv5EgUJAj5)
                        ' Waits half a second before the next attempt. After the third failure the
                        ' method moves on to its end log without raising.
                        System.Threading.Thread.Sleep(500)
                    End Try
                Next process_loops
            End If

            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "save_console_node_status_xml end - ")

        Catch ex As Exception
            ' Catches anything outside the retry loop, such as a failure in the process check or
            ' the name building.
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_b2nWkxqhI2Ky0p3FQdhf)
        End Try

    End Sub

    ''' <summary>
    ''' Results come back only through the ByRef parameters. When nothing matches, they keep
    ''' whatever the caller passed in, so callers should set defaults beforehand.
    ''' </summary>
    Public Shared Sub get_operand_and_commands(ByVal mfg_name As String, ByVal mfg_model As String, ByVal device_class As String, ByRef operand_list As String, ByRef option_list As String, ByRef status_list As String, ByRef default_status As String)

        Try
            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_wlPLMCe6cWZyff8Z9PG9)

            ' If any of the three inputs is empty, no scan happens and the ByRef values are left
            ' untouched.
            If mfg_name <> "" And mfg_model <> "" And device_class <> "" Then
                Try
                    For i = 0 To ProjectInfo.Database.NodeTables.o_node_commands.Rows.Count - 1
                        System.Windows.Forms.Application.DoEvents()
                        ' Each row has its own Try with an empty Catch, so a row whose cells fail
                        ' to convert is skipped silently and the scan continues.
                        Try
                            If ProjectInfo.Database.NodeTables.o_node_commands.Item(0, i).Value <> "" Then

                                Dim my_mfg_name = mfg_name.ToUpper.Trim & soltazo_constants.c_j0048aoyTc09Dnce1BTC & ProjectInfo.Database.NodeTables.o_node_commands.Item(2, i).Value.ToString.ToUpper.Trim
                                ' Matching is case-insensitive and ignores surrounding spaces.
                                ' Manufacturer is compared with column 2, model with column 3, and
                                ' device class with column 4, and all three must be equal.
                                If mfg_name.ToUpper.Trim = ProjectInfo.Database.NodeTables.o_node_commands.Item(2, i).Value.ToString.ToUpper.Trim Then
                                    Dim my_mfg_model = mfg_model.ToUpper.Trim & soltazo_constants.c_j0048aoyTc09Dnce1BTC & ProjectInfo.Database.NodeTables.o_node_commands.Item(3, i).Value.ToString.ToUpper.Trim
                                    If mfg_model.ToUpper.Trim = ProjectInfo.Database.NodeTables.o_node_commands.Item(3, i).Value.ToString.ToUpper.Trim Then
                                        Dim my_device_class = device_class.ToUpper.Trim & soltazo_constants.c_j0048aoyTc09Dnce1BTC & ProjectInfo.Database.NodeTables.o_node_commands.Item(4, i).Value.ToString.ToUpper.Trim
                                        If device_class.ToUpper.Trim = ProjectInfo.Database.NodeTables.o_node_commands.Item(4, i).Value.ToString.ToUpper.Trim Then
                                            ' Column 10 goes to operand_list, 11 to option_list,
                                            ' 12 to default_status and 13 to status_list. Note
                                            ' that this is not the order of the parameters.
                                            Dim new_operand_list As String = ProjectInfo.Database.NodeTables.o_node_commands.Item(10, i).Value
                                            Dim new_option_list As String = ProjectInfo.Database.NodeTables.o_node_commands.Item(11, i).Value
                                            Dim new_default_status As String = ProjectInfo.Database.NodeTables.o_node_commands.Item(12, i).Value
                                            Dim new_status_list As String = ProjectInfo.Database.NodeTables.o_node_commands.Item(13, i).Value
                                            operand_list = new_operand_list
                                            option_list = new_option_list
                                            default_status = new_default_status
                                            status_list = new_status_list
                                            ' The first matching row wins, and later duplicates
                                            ' are ignored.
                                            Exit For
                                        End If

                                    End If

                                End If


                            End If
                        Catch ex As Exception

                        End Try
                    Next
                Catch ex As Exception
                    ' Logs failures that escape the per-row handling, such as reading the row
                    ' count.
                    soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_nK9yRJG5AQnxnfpQbIsh & ex.ToString)

                End Try

            End If

            If soltazo_public_variables.LOG_LEVEL.ToUpper = soltazo_constants.c_drcAZTaCaoAeXD0nwFsovoMjLPm Then soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "get_operand_and_commands end")

        Catch ex As Exception
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, soltazo_constants.c_7HGuu8woTmsOUfXRPdo0 & ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Both parameters are untyped Objects and are forwarded unchanged, together with
    ''' APPLICATION_XML_FILE_PATH and the "write" mode.
    ''' </summary>
    Public Shared Sub save_json_file(value, bridge_type)
        common_file.save_generic_file(value, bridge_type, soltazo_public_variables.APPLICATION_XML_FILE_PATH, "write")

    End Sub

    ''' <summary>
    ''' Appends one o_node_list row holding the 63 values in column order.
    ''' </summary>
    Public Shared Sub add_node_list_record(ByVal field_01, ByVal field_02, ByVal field_03, ByVal field_04, ByVal field_05, ByVal field_06, ByVal field_07, ByVal field_08, ByVal field_09, ByVal field_10, ByVal field_11, ByVal field_12, ByVal field_13, ByVal field_14, ByVal field_15, ByVal field_16, ByVal field_17, ByVal field_18, ByVal field_19, ByVal field_20, ByVal field_21, ByVal field_22, ByVal field_23, ByVal field_24, ByVal field_25, ByVal field_26, ByVal field_27, ByVal field_28, ByVal field_29, ByVal field_30, ByVal field_31, ByVal field_32, ByVal field_33, ByVal field_34, ByVal field_35, ByVal field_36, ByVal field_37, ByVal field_38, ByVal field_39, ByVal field_40, ByVal field_41, ByVal field_42, ByVal field_43, ByVal field_44, ByVal field_45, ByVal field_46, ByVal field_47, ByVal field_48, ByVal field_49, ByVal field_50, ByVal field_51, ByVal field_52, ByVal field_53, ByVal field_54, ByVal field_55, ByVal field_56, ByVal field_57, ByVal field_58, ByVal field_59, ByVal field_60, ByVal field_61, ByVal field_62, ByVal field_63)
        ' Values map to columns by position only, so callers must keep the column order. For
        ' example, field_05 lands in column 4, which save_console_node_status_xml compares with
        ' refid.
        ProjectInfo.Database.NodeTables.o_node_list.Rows.Add(field_01, field_02, field_03, field_04, field_05, field_06, field_07, field_08, field_09, field_10, field_11, field_12, field_13, field_14, field_15, field_16, field_17, field_18, field_19, field_20, field_21, field_22, field_23, field_24, field_25, field_26, field_27, field_28, field_29, field_30, field_31, field_32, field_33, field_34, field_35, field_36, field_37, field_38, field_39, field_40, field_41, field_42, field_43, field_44, field_45, field_46, field_47, field_48, field_49, field_50, field_51, field_52, field_53, field_54, field_55, field_56, field_57, field_58, field_59, field_60, field_61, field_62, field_63)
    End Sub

    ''' <summary>
    ''' Writes o_controller_list to controllers.xml in the application folder, one article element per
    ''' row with a reference, in the form generic.read_controller_xml reads it back.
    ''' </summary>
    Public Shared Sub save_controller_xml()
        ' Opening the writer replaces any existing controllers.xml. There is no retry or Try here,
        ' so errors go to the caller.
        Dim writer As XmlTextWriter = New XmlTextWriter(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\controllers.xml", Nothing)
        writer.Formatting = Formatting.Indented
        writer.WriteStartDocument()
        writer.WriteStartElement("controllers")
        For row As Integer = 0 To frm_Data.o_controller_list.Rows.Count - 1
            ' Rows with an empty column 0 are left out of the file.
            If frm_Data.o_controller_list(0, row).Value <> "" Then
                writer.WriteStartElement("article")
                ' Concatenating with "" turns a Nothing cell into an empty string before it is
                ' written.
                writer.WriteElementString("controller_reference", "" & frm_Data.o_controller_list(0, row).Value)
                writer.WriteElementString("controller_uuid", "" & frm_Data.o_controller_list(1, row).Value)
                writer.WriteElementString("controller_tcp_ip_address", "" & frm_Data.o_controller_list(2, row).Value)
                ' Only the UI name, brand and firmware update body, columns 3, 4 and 6, pass
                ' through RijndaelSimple.Encrypt. The reference, uuid, address and bridge name are
                ' stored as plain text.
                writer.WriteElementString("controller_ui_name", RijndaelSimple.Encrypt("" & frm_Data.o_controller_list(3, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                writer.WriteElementString("controller_brand", RijndaelSimple.Encrypt("" & frm_Data.o_controller_list(4, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                writer.WriteElementString("controller_bridge_name", "" & frm_Data.o_controller_list(5, row).Value)
                writer.WriteElementString("controller_last_firmware_update_body", RijndaelSimple.Encrypt("" & frm_Data.o_controller_list(6, row).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                writer.WriteEndElement()
            End If
        Next
        ' Closes the controllers root element and the document. Close then flushes and releases
        ' the file.
        writer.WriteEndElement()
        writer.WriteEndDocument()
        writer.Close()
    End Sub

End Class
