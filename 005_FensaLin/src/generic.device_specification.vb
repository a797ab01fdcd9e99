' Loads device_specification.xml from the folder in
' soltazo_public_variables.APPLICATION_XML_FILE_PATH and fills the shared o_device_specification
' table held by Messaging.Forms2.AlertGridHolder.NodeGrid with one row per o_device_specification
' element in the file. Each row is built from that element's named child elements. Most of the
' values are decrypted with RijndaelSimple.Decrypt using the shared settings in
' encryption_variables, and a few are copied as plain text. The whole load runs inside a loop of
' up to five attempts, and the table is emptied at the start of each one. Entry and exit are
' logged through soltazo_logger only when the log level is DEBUG.
Imports System.Threading
Imports System.Xml

Partial Public Class generic

    ''' <summary>
    ''' Takes no arguments and returns nothing, so its only result is the contents of the shared
    ''' table, which it replaces rather than appends to. If all five attempts fail, the table keeps
    ''' whatever rows the fifth attempt added before its exception, so callers may see an empty or
    ''' partly filled table. Nothing tells the caller that the load failed; the only trace is the
    ''' log lines written in the Catch block.
    ''' </summary>
    Public Shared Sub read_device_specification_xml()
        ' The level is upper-cased before the comparison, so "debug", "Debug" and "DEBUG" all turn
        ' on the entry and exit messages.
        If soltazo_public_variables.LOG_LEVEL.ToUpper() = "DEBUG" Then
            soltazo_logger.log("", "Started Subroutine.")
        End If
        ' These locals are declared once for the whole method, but each is reset to "" for every
        ' element at the top of the element branch. That reset keeps one element's values from
        ' leaking into the next element's row.
        Dim o_strId As String
        Dim uuid As String
        Dim device_serial As String
        Dim device_label As String
        Dim key As String
        Dim pwd As String
        Dim host_name As String
        Dim system_model As String
        Dim system_manufacturer As String
        Dim qcloud_device_expiration As String
        Dim device_specification_update_in_progress As String
        Dim device_specification_update_request_timestamp As String
        Dim device_specification_updated_timestamp As String
        Dim physical_device_model As String
        Dim client_sourced_uuid As String
        Dim original_host_name As String
        Dim operating_system_info As String
        Dim physical_address1 As String
        Dim physical_address2 As String
        Dim physical_city As String
        Dim physical_state As String
        Dim physical_postal_code As String
        Dim physical_country As String
        Dim location_gps_latitude As String
        Dim location_gps_longitude As String
        Dim playlist_parameter As String
        Dim site_ip_address As String
        Dim cpu_usage_percentage As String
        Dim physical_memory_usage_percentage As String
        Dim last_reboot As String
        Dim last_sync_start As String
        Dim last_sync_complete As String
        Dim last_heartbeat As String
        ' The two modified_ values are read as plain text and end up in the last two columns of
        ' the row, after an always-empty column.
        Dim modified_device_label As String
        Dim modified_uuid As String
        Dim nodes As XmlNodeList
        Dim node As XmlNode
        Dim specification_file_path = "device_specification.xml"
        ' Used both as the loop counter and in the retry log message, so the logged number runs
        ' from 1 to 5.
        Dim retry_count As Integer

        ' initialize the datatable
        Messaging.Forms2.AlertGridHolder.NodeGrid.o_device_specification.Rows.Clear()
        ' The table is cleared before the first attempt and again at the start of each attempt. Up
        ' to five attempts are made. Any exception ends an attempt: a locked file, malformed XML,
        ' or a throw while decrypting or adding a row. The attempt's number is logged, then the
        ' thread sleeps 500 ms. The sleep also follows the fifth failure, so the method can block
        ' for up to 5 × 500 ms = 2.5 s before returning. Nothing is rethrown after the last
        ' failure.
        For retry_count = 1 To 5
            Try
                ' Clearing inside the Try throws away rows that a failed earlier attempt had
                ' already added. Without it, a retry after a failure partway through the file
                ' would add those elements a second time.
                Messaging.Forms2.AlertGridHolder.NodeGrid.o_device_specification.Rows.Clear()
                ' obtain the results from the device_specification.xml file.
                Dim xml_document = New XmlDocument
                ' Reads and parses the entire file before any rows are added. A missing file, a
                ' locked file or malformed XML throws here, and that counts as one failed attempt.
                xml_document.Load(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & specification_file_path)
                ' Matches elements with this name at any depth and returns them in document order,
                ' so nesting in the file does not change which rows are produced. A file with no
                ' such elements produces an empty table and still counts as a successful attempt.
                nodes = xml_document.GetElementsByTagName("o_device_specification")
                For Each node In nodes
                    If node.NodeType = XmlNodeType.XmlDeclaration Then
                        ' pass this child node.
                    Else
                        ' Any child element that is absent from this element leaves its column as
                        ' an empty string rather than Nothing. For example, an element without a
                        ' pwd child gets "" in the sixth column.
                        o_strId = ""
                        uuid = ""
                        device_serial = ""
                        device_label = ""
                        key = ""
                        pwd = ""
                        host_name = ""
                        system_model = ""
                        system_manufacturer = ""
                        qcloud_device_expiration = ""
                        device_specification_update_in_progress = ""
                        device_specification_update_request_timestamp = ""
                        device_specification_updated_timestamp = ""
                        physical_device_model = ""
                        client_sourced_uuid = ""
                        original_host_name = ""
                        operating_system_info = ""
                        physical_address1 = ""
                        physical_address2 = ""
                        physical_city = ""
                        physical_state = ""
                        physical_postal_code = ""
                        physical_country = ""
                        location_gps_latitude = ""
                        location_gps_longitude = ""
                        playlist_parameter = ""
                        site_ip_address = ""
                        cpu_usage_percentage = ""
                        physical_memory_usage_percentage = ""
                        last_reboot = ""
                        last_sync_start = ""
                        last_sync_complete = ""
                        last_heartbeat = ""
                        modified_device_label = ""
                        modified_uuid = ""
                        ' Every child node is visited, including text and comment nodes. Their
                        ' Name values begin with "#", match none of the tests below and are
                        ' ignored. If a tag occurs twice under one element, the later occurrence
                        ' overwrites the earlier one. Tags that are not listed below are skipped
                        ' without any error.
                        For i = 0 To node.ChildNodes.Count - 1
                            If node.ChildNodes.Item(i).Name.ToString = "o_strId" Then
                                ' o_strId, uuid, device_serial and device_label are stored exactly
                                ' as they appear in the file, with no decryption.
                                o_strId = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "uuid" Then
                                uuid = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "device_serial" Then
                                device_serial = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "device_label" Then
                                device_label = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "key" Then
                                ' Every encrypted field uses the same seven shared settings from
                                ' encryption_variables. If the stored text cannot be decrypted and
                                ' Decrypt throws, the whole attempt is abandoned, not just this
                                ' field. A value that can never be decrypted therefore makes all
                                ' five attempts fail in the same way.
                                key = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "pwd" Then
                                pwd = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "host_name" Then
                                host_name = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "system_model" Then
                                system_model = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "system_manufacturer" Then
                                system_manufacturer = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "qcloud_device_expiration" Then
                                qcloud_device_expiration = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "device_specification_update_in_progress" Then
                                device_specification_update_in_progress = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "device_specification_update_request_timestamp" Then
                                device_specification_update_request_timestamp = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "device_specification_updated_timestamp" Then
                                device_specification_updated_timestamp = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "physical_device_model" Then
                                physical_device_model = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "client_sourced_uuid" Then
                                ' client_sourced_uuid, original_host_name and
                                ' operating_system_info are copied as plain text, unlike the
                                ' decrypted fields on either side of them.
                                client_sourced_uuid = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "original_host_name" Then
                                original_host_name = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "operating_system_info" Then
                                operating_system_info = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "location_address1" Then
                                ' Here the XML tag name and the variable name differ: the tag
                                ' location_address1 fills physical_address1. The same holds for
                                ' the other location tags down to location_country. Renaming
                                ' either side means editing the string literal, not only the
                                ' variable.
                                physical_address1 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "location_address2" Then
                                physical_address2 = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "location_city" Then
                                physical_city = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "location_state" Then
                                physical_state = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "location_postal_code" Then
                                physical_postal_code = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "location_country" Then
                                physical_country = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            ' The file uses the short tags loc_gps_lat and loc_gps_long, and these
                            ' are decrypted into the latitude and longitude columns.
                            If node.ChildNodes.Item(i).Name.ToString = "loc_gps_lat" Then
                                location_gps_latitude = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "loc_gps_long" Then
                                location_gps_longitude = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "playlist_parameter" Then
                                playlist_parameter = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "site_ip_address" Then
                                site_ip_address = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "cpu_usage_percentage" Then
                                cpu_usage_percentage = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "physical_memory_usage_percentage" Then
                                physical_memory_usage_percentage = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            ' last_reboot and last_heartbeat are stored as plain text, while
                            ' last_sync_start and last_sync_complete between them are decrypted.
                            ' Moving a field between these groups changes how it must be written
                            ' to the file.
                            If node.ChildNodes.Item(i).Name.ToString = "last_reboot" Then
                                last_reboot = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "last_sync_start" Then
                                last_sync_start = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "last_sync_complete" Then
                                last_sync_complete = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "last_heartbeat" Then
                                last_heartbeat = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "modified_device_label" Then
                                modified_device_label = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "modified_uuid" Then
                                modified_uuid = node.ChildNodes.Item(i).InnerText
                            End If
                            If node.ChildNodes.Item(i).Name.ToString = "modified_uuid" Then
                                modified_uuid = node.ChildNodes.Item(i).InnerText
                            End If
                        Next

                        ' Values are matched to the table's columns by position, not by name, so
                        ' this argument order must follow the table's column order. There are 36
                        ' values, and the 34th is a literal empty string with no tag read for it.
                        ' Inserting or reordering a field means changing both this list and the
                        ' table's column definitions together. If the add throws, the attempt
                        ' fails like a read failure.
                        Messaging.Forms2.AlertGridHolder.NodeGrid.o_device_specification.Rows.Add(o_strId,
                                                                                        uuid,
                                                                                        device_serial,
                                                                                        device_label,
                                                                                        key,
                                                                                        pwd,
                                                                                        host_name,
                                                                                        system_model,
                                                                                        system_manufacturer,
                                                                                        qcloud_device_expiration,
                                                                                        device_specification_update_in_progress,
                                                                                        device_specification_update_request_timestamp,
                                                                                        device_specification_updated_timestamp,
                                                                                        physical_device_model,
                                                                                        client_sourced_uuid,
                                                                                        original_host_name,
                                                                                        operating_system_info,
                                                                                        physical_address1,
                                                                                        physical_address2,
                                                                                        physical_city,
                                                                                        physical_state,
                                                                                        physical_postal_code,
                                                                                        physical_country,
                                                                                        location_gps_latitude,
                                                                                        location_gps_longitude,
                                                                                        playlist_parameter,
                                                                                        site_ip_address,
                                                                                        cpu_usage_percentage,
                                                                                        physical_memory_usage_percentage,
                                                                                        last_reboot,
                                                                                        last_sync_start,
                                                                                        last_sync_complete,
                                                                                        last_heartbeat,
                                                                                        "",
                                                                                        modified_device_label,
                                                                                        modified_uuid)
                    End If

                Next
            Catch ex As Exception
                ' Every exception type lands here, not only a locked file: parse errors,
                ' decryption failures and row-add failures alike. The exception's own message is
                ' not logged, so the log shows only which attempt number failed.
                soltazo_logger.log("", "Failed reading the current device_specification.xml file into memory.  May be locked by another process.  Retry: #" & retry_count & ".")
                Thread.Sleep(500)
                ' Jumps to the next attempt and skips the Exit For below, so a failure never ends
                ' the loop early. After the fifth failure the loop simply ends.
                Continue For
            End Try
            ' Reached only when an attempt has read every matching element and added its row
            ' without an exception. It stops any further attempts, so the file is loaded at most
            ' once on success.
            Exit For
        Next
        ' The same case-insensitive level check as at entry, written without parentheses on
        ' ToUpper.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            ' Logged whether the table was filled or all five attempts failed, so this message
            ' alone does not mean the load succeeded.
            soltazo_logger.log("", "Completed Subroutine.")
        End If
    End Sub

End Class
