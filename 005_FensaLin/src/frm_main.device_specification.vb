' Reads controller specification XML files, keeps a scan-delay combo box on a listed value, and
' runs update commands for the main form. get_device_specification fills a caller-supplied
' two-dimensional array with OBJECT, OPERATION, EVENT and ACTION rows from ITEM elements whose
' controller identifiers match its arguments. FindDeviceAddress walks a second specification file
' to turn a manufacturer id, product type and address into a "controller!point_address" string.
' Both take file names from Messaging.StringTable and paths from APPLICATION_XML_FILE_PATH, and
' send outer errors to soltazo_trycatch.try_catch_error with the account and alert settings shared
' by the form. ExecuteUpdateCommand picks its work by comparing its argument to string-table
' entries, and in one case stops matching processes and deletes matching files in UPDATE_PATH.
Imports System
Imports System.IO
Imports System.Drawing.Color
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports EASendMail
Imports System.Environment
Imports System.Management
Imports System.Text
Imports System.Data.OleDb
Imports System.net
Imports system.IO.File
Imports System.Windows.Forms
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Twilio
Imports Twilio.Rest.Api
Imports System.Xml
Imports Twilio.Rest.Api.V2010.Account

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scan delay selector; the WithEvents declaration lets the form bind handlers to it, and
    ''' EnsureScanDelayText forces its text back to an item in its list.
    ''' </summary>
    Friend WithEvents o_setup_scan_delay As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Fills device_config with one row per matching ITEM and reports the outcome through the ByRef
    ''' arguments. device_config must be a two-dimensional array with at least four columns and a
    ''' row for each match. device_count ends as the index of the last row written, so the row count
    ''' is device_count + 1, and it stays -1 when nothing matched. Only SE7000 and SE10000, compared
    ''' case-insensitively, do any work; any other name leaves the outputs at False and -1.
    ''' </summary>
    Public Sub get_device_specification(controller_name As Object, mfg_id As Object, product_type As Object, product_id As Object, ByRef device_config As Object, ByRef device_count As Object, ByRef device_flag As Object) 'o_devices_grid_controller_specification

        Try
            Dim mfg_id_flag As Integer = 0
            Dim product_type_flag As Integer = 0
            Dim product_id_flag As Integer = 0
            Dim specification_file As String = Messaging.StringTable.GetString(77387)
            ' Outputs are reset before any lookup, so a failed load still leaves a defined False /
            ' -1 result rather than values from a previous call.
            device_flag = False
            device_count = -1

            ' controller_name is upper-cased, so "se7000" selects the first branch; a Nothing
            ' value throws here and is reported by the outer handler.
            Select Case controller_name.ToString.ToUpper

                Case "SE7000"

                    Try
                        Dim XMLDoc As New XmlDocument
                        ' The file sits in a subfolder of APPLICATION_XML_FILE_PATH; both
                        ' controller branches load the same file and differ only in which child
                        ' tags they match.
                        XMLDoc.Load(APPLICATION_XML_FILE_PATH + Messaging.StringTable.GetString(4569) + specification_file)
                        Dim List As XmlNodeList = XMLDoc.GetElementsByTagName("ITEM")
                        Dim node As XmlNode

                        For Each node In List
                            Dim object_ As String = ""
                            Dim operation As String = ""
                            Dim event_condition As String = ""
                            Dim action_ As String = ""
                            ' Match flags are reset for every ITEM so one item's matches never
                            ' carry into the next. They are Integers assigned True, which stores
                            ' -1; the later "= True" tests convert True to -1 again, so a set flag
                            ' compares equal.
                            mfg_id_flag = 0
                            product_type_flag = 0
                            product_id_flag = 0
                            If node.NodeType <> XmlNodeType.XmlDeclaration Then
                                For count As Integer = 0 To node.ChildNodes.Count - 1
                                    Dim temp1 As String = node.ChildNodes.Item(count).Name.ToString
                                    If node.ChildNodes.Item(count).Name.ToString = "CONTROLLER_MFG_ID" Then
                                        ' When both are strings, the id is compared to the element
                                        ' text exactly, without the zero padding or lower-casing
                                        ' FindDeviceAddress applies, so "12" in the file does not
                                        ' match a caller's "0012".
                                        If node.ChildNodes.Item(count).InnerText = mfg_id Then
                                            mfg_id_flag = True
                                        End If
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "CONTROLLER_PRODUCT_TYPE" Then
                                        If node.ChildNodes.Item(count).InnerText = product_type Then
                                            product_type_flag = True
                                        End If
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "CONTROLLER_PRODUCT_ID" Then
                                        If node.ChildNodes.Item(count).InnerText = product_id Then
                                            product_id_flag = True
                                        End If
                                    End If
                                    ' If an ITEM holds one of these tags more than once, the text
                                    ' of the last occurrence is the one kept.
                                    If node.ChildNodes.Item(count).Name.ToString = "OBJECT" Then
                                        object_ = node.ChildNodes.Item(count).InnerText
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "OPERATION" Then
                                        operation = node.ChildNodes.Item(count).InnerText
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "EVENT" Then
                                        event_condition = node.ChildNodes.Item(count).InnerText
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "ACTION" Then
                                        action_ = node.ChildNodes.Item(count).InnerText
                                    End If
                                Next

                                ' All three identifiers must match for SE7000; a tag absent from
                                ' an ITEM leaves its flag at 0, so such an item is never selected.
                                If mfg_id_flag = True And product_type_flag = True And product_id_flag = True Then
                                    ' Pre-increment from -1 puts the first match in row 0. Writing
                                    ' past the array's upper bound throws and is absorbed by this
                                    ' branch's empty Catch, which keeps the rows already written
                                    ' and ends the scan.
                                    device_count += 1
                                    device_config(device_count, 0) = object_
                                    device_config(device_count, 1) = operation
                                    device_config(device_count, 2) = event_condition
                                    device_config(device_count, 3) = action_
                                    device_flag = True 'Indicates specs are mounted

                                End If

                            End If
                        Next
                    Catch ex As Exception
                    End Try

                ' SE10000 items use DEVICE_-prefixed tag names and are matched on manufacturer id
                ' and product type only; product_id is not consulted, so every product of that
                ' type is taken.
                Case "SE10000"
                    Try
                        Dim XMLDoc As New XmlDocument
                        XMLDoc.Load(APPLICATION_XML_FILE_PATH + Messaging.StringTable.GetString(4569) + specification_file)
                        Dim List As XmlNodeList = XMLDoc.GetElementsByTagName("ITEM")
                        Dim node As XmlNode

                        For Each node In List
                            Dim object_ As String = ""
                            Dim operation As String = ""
                            Dim event_condition As String = ""
                            Dim action_ As String = ""
                            ' These flags are declared inside the loop, so each ITEM starts from 0
                            ' without an explicit reset.
                            Dim temp_mfg_id_flag As Integer = 0
                            Dim temp_product_type_flag As Integer = 0
                            If node.NodeType <> XmlNodeType.XmlDeclaration Then
                                For count As Integer = 0 To node.ChildNodes.Count - 1
                                    Dim temp1 As String = node.ChildNodes.Item(count).Name.ToString
                                    If node.ChildNodes.Item(count).Name.ToString = "DEVICE_CONTROLLER_MFG_ID" Then
                                        If node.ChildNodes.Item(count).InnerText = mfg_id Then
                                            temp_mfg_id_flag = True
                                        End If
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "DEVICE_CONTROLLER_PRODUCT_TYPE" Then
                                        If node.ChildNodes.Item(count).InnerText = product_type Then
                                            temp_product_type_flag = True
                                        End If
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "OBJECT" Then
                                        object_ = node.ChildNodes.Item(count).InnerText
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "OPERATION" Then
                                        operation = node.ChildNodes.Item(count).InnerText
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "EVENT" Then
                                        event_condition = node.ChildNodes.Item(count).InnerText
                                    End If
                                    If node.ChildNodes.Item(count).Name.ToString = "ACTION" Then
                                        action_ = node.ChildNodes.Item(count).InnerText
                                    End If
                                Next
                                If temp_mfg_id_flag = True And temp_product_type_flag = True Then
                                    device_count += 1
                                    device_config(device_count, 0) = object_
                                    device_config(device_count, 1) = operation
                                    device_config(device_count, 2) = event_condition
                                    device_config(device_count, 3) = action_
                                    device_flag = True 'Indicates specs are mounted
                                End If

                            End If
                        Next
                    Catch ex As Exception
                    End Try
            End Select

        Catch ex As Exception

            ' Errors inside either controller branch are absorbed by that branch's own Catch, so
            ' only failures outside them, such as a Nothing controller_name, reach this report.
            soltazo_trycatch.try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "get_device_specification", ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Resolves a point to "controller_name!point_address" by scanning a specification file, or
    ''' returns Nothing when no entry matches or an error is raised. Arguments are first zero-padded
    ''' to four characters, so 5 becomes "0005" and "A1" becomes "00A1", the same padding applied to
    ''' values read from the file.
    ''' </summary>
    Private Function FindDeviceAddress(point_mfg_id As Object, point_product_type As Object, point_address As Object) As Object

        Try

            While point_mfg_id.ToString.Length <> 4
                point_mfg_id = "0" & point_mfg_id
            End While

            While point_product_type.ToString.Length <> 4
                point_product_type = "0" & point_product_type
            End While

            While point_address.ToString.Length <> 4
                point_address = "0" & point_address
            End While

            Dim controller_name As String

            ' Select Case True with a single Case True always enters its branch.
            Select Case True

                Case True
                    Try
                        Dim specification_file As String = Messaging.StringTable.GetString(77658)
                        Dim XMLDoc As New XmlDocument
                        XMLDoc.Load(APPLICATION_XML_FILE_PATH + specification_file)
                        Dim List As XmlNodeList = XMLDoc.GetElementsByTagName("ITEM")
                        Dim node As XmlNode

                        Dim find_mfg_id As String
                        Dim find_point_type As String
                        Dim mfg_match_found As Integer = 0
                        Dim find_flag As Integer = 0
                        Dim point_address_ As String

                        ' find_flag and mfg_match_found are reset per ITEM, so a match found in
                        ' one item is never applied to another.
                        For Each node In List
                            find_flag = 0
                            mfg_match_found = 0
                            If node.NodeType <> XmlNodeType.XmlDeclaration Then
                                For count As Integer = 0 To node.ChildNodes.Count - 1

                                    ' Children are visited in document order, so only those after
                                    ' a matching CONTROLLER_MFG_ID are examined for that ITEM; a
                                    ' CONTROLLER_PRODUCT_TYPE or ADDRESS placed before it is
                                    ' ignored.
                                    If node.ChildNodes.Item(count).Name.ToString = "CONTROLLER_MFG_ID" Then
                                        ' The file value is lower-cased and padded before the
                                        ' comparison, so a file value of "1A" becomes "001a" and
                                        ' matches a point_mfg_id of "001A".
                                        find_mfg_id = node.ChildNodes.Item(count).InnerText.ToLower
                                        While find_mfg_id.ToString.Length <> 4
                                            find_mfg_id = "0" + find_mfg_id
                                        End While
                                        If find_mfg_id = point_mfg_id.ToString.ToLower Then
                                            find_flag = True
                                        End If
                                    End If

                                    If find_flag = True Then

                                        If node.ChildNodes.Item(count).Name.ToString = "CONTROLLER_PRODUCT_TYPE" Then
                                            controller_name = node.ChildNodes.Item(count).InnerText

                                            ' Only "se7000", in any case and with surrounding
                                            ' spaces, is normalized to "SE7000"; any other product
                                            ' type is returned as written in the file.
                                            Select Case controller_name.ToLower.Trim
                                                Case "se7000" : controller_name = "SE7000"
                                            End Select

                                        End If

                                        ' Children of ADDRESS are visited in order, so the value
                                        ' returned is the first POINT_ADDRESS that follows the
                                        ' matching OBJECT, and controller_name is whatever
                                        ' CONTROLLER_PRODUCT_TYPE was read before this ADDRESS
                                        ' element.
                                        If node.ChildNodes.Item(count).Name.ToString = "ADDRESS" Then
                                            For temp_count As Integer = 0 To node.ChildNodes.Item(count).ChildNodes.Count - 1
                                                If node.ChildNodes.Item(count).ChildNodes.Item(temp_count).Name.ToString = "OBJECT" Then
                                                    find_mfg_id = ""
                                                    find_point_type = ""

                                                    ' Once an OBJECT has matched, later OBJECT entries
                                                    ' in the same ITEM are skipped, which keeps the
                                                    ' match in place until a POINT_ADDRESS is reached.
                                                    If mfg_match_found = 0 Then
                                                        For find_count As Integer = 0 To node.ChildNodes.Item(count).ChildNodes.Item(temp_count).ChildNodes.Count - 1
                                                            ' Tag names inside an OBJECT are compared
                                                            ' lower-cased, so their case in the file does not
                                                            ' matter, unlike the outer tags.
                                                            If node.ChildNodes.Item(count).ChildNodes.Item(temp_count).ChildNodes.Item(find_count).Name.ToString.ToLower = "controller_mfg_id" Then
                                                                find_mfg_id = node.ChildNodes.Item(count).ChildNodes.Item(temp_count).ChildNodes.Item(find_count).InnerText

                                                                While find_mfg_id.ToString.Length <> 4
                                                                    find_mfg_id = "0" + find_mfg_id
                                                                End While
                                                            End If

                                                            If node.ChildNodes.Item(count).ChildNodes.Item(temp_count).ChildNodes.Item(find_count).Name.ToString.ToLower = "point_type" Then
                                                                find_point_type = node.ChildNodes.Item(count).ChildNodes.Item(temp_count).ChildNodes.Item(find_count).InnerText

                                                                While find_point_type.ToString.Length <> 4
                                                                    find_point_type = "0" + find_point_type
                                                                End While

                                                            End If

                                                            ' The test runs after each grandchild, using the
                                                            ' values read so far. The padded controller_mfg_id
                                                            ' is compared to point_product_type and the padded
                                                            ' point_type to point_address; for example
                                                            ' point_product_type "0007" and point_address "0012"
                                                            ' match an OBJECT holding controller_mfg_id 7 and
                                                            ' point_type 12.
                                                            If find_mfg_id.ToLower = point_product_type.ToString.ToLower Then

                                                                If find_point_type.ToLower = point_address.ToString.ToLower Then
                                                                    mfg_match_found = True
                                                                    Exit For
                                                                End If

                                                            End If

                                                        Next
                                                    End If

                                                End If

                                                If mfg_match_found = True Then
                                                    If node.ChildNodes.Item(count).ChildNodes.Item(temp_count).Name.ToString.ToLower = "point_address" Then
                                                        point_address_ = node.ChildNodes.Item(count).ChildNodes.Item(temp_count).InnerText
                                                        ' Example: controller_name "SE7000" and a
                                                        ' POINT_ADDRESS text of 40001 give "SE7000!40001";
                                                        ' the address text is used unpadded.
                                                        FindDeviceAddress = controller_name & "!" & point_address_

                                                        Exit Function
                                                    End If
                                                End If

                                            Next

                                        End If

                                    End If
                                Next
                            End If
                        Next
                    Catch ex As Exception
                    End Try
            End Select

        Catch ex As Exception
            ' Errors from the padding loops reach this report; XML load and search errors are
            ' absorbed by the inner Catch, and the function then returns Nothing.
            soltazo_trycatch.try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "get_device_point_address", ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Keeps o_setup_scan_delay on a listed choice: if its text matches no item, ignoring case, the
    ''' text is set to "5 Minutes". It has the EventArgs handler signature but no Handles clause, so
    ''' it runs only where it is attached as a handler.
    ''' </summary>
    Private Sub EnsureScanDelayText(sender As Object, e As EventArgs)

        Dim combobox_flag As Integer = 0
        For i As Integer = 0 To o_setup_scan_delay.Items.Count - 1
            If o_setup_scan_delay.Items.Item(i).ToString.ToUpper = o_setup_scan_delay.Text.ToUpper Then
                combobox_flag = True
                Exit For
            End If
        Next
        ' combobox_flag holds -1 after a match, so only the no-match case is still 0.
        If combobox_flag = 0 Then
            o_setup_scan_delay.Text = "5 Minutes"
        End If

    End Sub

    ''' <summary>
    ''' Runs one of two update commands chosen by comparing command to string-table entries; any
    ''' other value does nothing but the debug logging and the cursor change. The cursor is restored
    ''' after the Try, so it returns to Default both after success and after an error has been
    ''' reported.
    ''' </summary>
    Private Sub ExecuteUpdateCommand(command As Object)

        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", Messaging.StringTable.GetString(77925))
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim process_list As String

            Select Case command

                Case Messaging.StringTable.GetString(77968)
                    PrepareGroupEvents()
                    generic.execute_group_events(Messaging.StringTable.GetString(77979))

                Case Messaging.StringTable.GetString(78008)
                    process_list = ""
                    generic.save_update_file("", Messaging.StringTable.GetString(78017))
                    generic.execute_group_events(Messaging.StringTable.GetString(78088))

                    ' Every running process name is appended to process_list with a separator
                    ' taken from the string table.
                    For Each running_process As Process In Process.GetProcesses()
                        process_list = process_list + listed_process_name(running_process) + Messaging.StringTable.GetString(4169)
                        Try
                            ' The process name is upper-cased before the search, so the table
                            ' value is found only if its letters match in upper case. Kill is
                            ' repeated while IsProcessRunning still reports the named process, and
                            ' an exception from one process is swallowed so the remaining
                            ' processes are still checked.
                            If listed_process_name(running_process).ToUpper.IndexOf(Messaging.StringTable.GetString(78119)) > -1 Then
                                While IsProcessRunning(Messaging.StringTable.GetString(78142))
                                    running_process.Kill()
                                End While
                            End If
                        Catch ex As Exception
                        End Try
                    Next

                    ' Files are cleared only after the process loop. A missing UPDATE_PATH throws
                    ' here and ends the command; the error is reported below.
                    Dim update_directory As New DirectoryInfo(UPDATE_PATH)
                    For Each update_file As FileInfo In update_directory.GetFiles()
                        Try
                            ' Only files whose upper-cased full path contains the table value are
                            ' deleted; a file that cannot be deleted is skipped and the rest are
                            ' still tried.
                            If update_file.FullName.ToUpper.IndexOf(Messaging.StringTable.GetString(78165)) > -1 Then
                                Kill(update_file.FullName)
                            End If
                        Catch ex As Exception
                        End Try
                    Next

            End Select

        Catch ex As Exception
            soltazo_trycatch.try_catch_error(ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, CRITICAL_ERROR_COUNT, ERROR_COUNT, ERROR_TIME, "", Err.Number, Err.Description, "ExecuteUpdateCommand", ex.ToString)
        End Try

        Me.Cursor = Cursors.Default
        If LOG_LEVEL.ToUpper = "DEBUG" Then log("", Messaging.StringTable.GetString(78198))

    End Sub

End Class
