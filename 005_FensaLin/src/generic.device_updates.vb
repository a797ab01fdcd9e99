' Applies a one-time device update file to the in-memory node grid, then saves the grid and
' restarts dependent services. read_device_update_xml reads each data_element, decrypts its
' ENCRYPTED_ELEMENT_VALUE, and overwrites the fields of the first grid row whose column 4 matches
' that decrypted value and whose column 49 matches FEATURE_VALUE. After the pass it calls
' AlertState.update_cloud and save_device_xml, optionally save_update_file, then restarts CamSnap
' and the scanner. The update file is deleted after any attempt to process it, even a failed one,
' so each file is applied at most once.
Imports System.Xml
Imports System.Threading
Imports Messaging.Forms2.AlertGridHolder

Partial Public Class generic

#Region "Device XML Processing"
    ''' <summary>
    ''' Returns without doing anything, beyond the debug log lines, when the update file is absent.
    ''' Most errors are logged or ignored rather than raised to the caller.
    ''' </summary>
    Public Shared Sub read_device_update_xml()
        Dim _FileNames() As String = New String(99) {}
        ' ToUpper makes the level check case-insensitive, so "debug" and "Debug" both enable the
        ' start and end trace lines.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "Start read_device_update_xml in 47.vb")
        End If
        Dim xml_inventory_file As String = "update_OT_code.generic"

        ' Dir returns an empty string when no file matches, so a missing update file skips both
        ' the processing and the delete below.
        If Dir(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & xml_inventory_file, vbNormal) <> "" Then
            Try
                Dim doc_inventory As New XmlDocument()
                doc_inventory.Load(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & xml_inventory_file)
                ' GetElementsByTagName searches the whole document, so data_element nodes are
                ' found at any nesting depth, in document order.
                Dim nodeList_inventory As XmlNodeList = doc_inventory.GetElementsByTagName("data_element")
                Dim data_element As XmlNode

                For Each data_element In nodeList_inventory
                    If data_element.NodeType <> XmlNodeType.XmlDeclaration Then
                        ' Each element starts with empty fields, so a child tag that is absent
                        ' writes "" into its grid column instead of keeping the value from the
                        ' previous element.
                        Dim _DATA_TYPE As String = ""
                        Dim _ELEMENT_NAME As String = ""
                        Dim _PARAMETER_VALUE As String = ""
                        Dim _ENCRYPTED_ELEMENT_VALUE As String = ""
                        Dim _LONG_DESCRIPTION As String = ""
                        Dim _SHORT_DESCRIPTION As String = ""
                        Dim _ATTRIBUTE_TYPE As String = ""
                        Dim _FEATURE_VALUE As String = ""
                        Dim _XML_UPDATE_VALUE As String = ""
                        Dim _XML_UPDATE_COMMENT As String = ""
                        Dim _COM_PORT_4_DISPLAY As String = ""
                        Dim _COM_PORT_8_DISPLAY As String = ""
                        Dim _pos_UPC_code As String = ""

                        ' Children are matched by exact tag name. If a tag appears twice, the
                        ' later value overwrites the earlier one. Tags with empty branches are
                        ' recognised but their values are dropped.
                        For index As Integer = 0 To data_element.ChildNodes.Count - 1
                            If data_element.ChildNodes.Item(index).Name.ToString = "DATA_TYPE" Then
                                _DATA_TYPE = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "ELEMENT_NAME" Then
                                _ELEMENT_NAME = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "PARAMETER_VALUE" Then
                                _PARAMETER_VALUE = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "ENCRYPTED_ELEMENT_VALUE" Then
                                ' This call sits outside the per-element Try, so an exception here
                                ' reaches the outer Catch. That aborts all remaining elements and
                                ' skips the save and restart steps, though the file is still
                                ' deleted afterwards.
                                _ENCRYPTED_ELEMENT_VALUE = RijndaelSimple.Decrypt(data_element.ChildNodes.Item(index).InnerText, CStr(encryption_variables.passPhrase), CStr(encryption_variables.saltValue), CStr(encryption_variables.hashAlgorithm), CInt(encryption_variables.passwordIterations), CStr(encryption_variables.initVector), CInt(encryption_variables.keySize))
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "LONG_DESCRIPTION" Then
                                _LONG_DESCRIPTION = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "ELEMENT_VALUE" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "XML_UPDATE_FEATURE_VALUE" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "LANGUAGE" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "XML_UPDATE_FEATURE_VALUE_ENCRYPT_FLAG" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "XML_UPDATE_DISABLE" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "SHORT_DESCRIPTION" Then
                                _SHORT_DESCRIPTION = ""
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "ATTRIBUTE_TYPE" Then
                                _ATTRIBUTE_TYPE = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "DISPLAY_IN_FEATURES_MANAGEMENT" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "DISPLAY_IN_SYSTEM_MANAGEMENT" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "LOGIN_REQUIRED_TO_ACCESS" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "URL" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "DESCRIPTION_LANGUAGE" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "PARAMETER_DESCRIPTION" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "PARAMETER_UNITS" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "PARAMETER_VALUE_TYPE" Then
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "FEATURE_VALUE" Then
                                _FEATURE_VALUE = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "XML_UPDATE_VALUE" Then
                                _XML_UPDATE_VALUE = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "XML_UPDATE_COMMENT" Then
                                _XML_UPDATE_COMMENT = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "COM_PORT_4_DISPLAY" Then
                                _COM_PORT_4_DISPLAY = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "COM_PORT_8_DISPLAY" Then
                                _COM_PORT_8_DISPLAY = data_element.ChildNodes.Item(index).InnerText
                            End If
                            If data_element.ChildNodes.Item(index).Name.ToString = "POS_UPC_CODE" Then
                                _pos_UPC_code = data_element.ChildNodes.Item(index).InnerText
                            End If
                        Next
                        ' Elements whose decrypted value is blank or whitespace-only are skipped
                        ' entirely and never touch the grid.
                        If _ENCRYPTED_ELEMENT_VALUE.Trim <> "" Then
                            ' Any exception while scanning or writing the grid is swallowed for
                            ' this element only, and the loop moves on to the next data_element.
                            Try
                                ' Rows are searched from the top, and Exit For stops at the first
                                ' match, so duplicate matching rows below it stay unchanged.
                                For ZX = 0 To NodeGrid.o_node_list.Rows.Count - 1
                                    ' A row must match on two keys. Column 4 must equal the
                                    ' decrypted value and column 49 must equal FEATURE_VALUE. For
                                    ' example, decrypted "A" with FEATURE_VALUE "F" updates only a
                                    ' row holding "A" in column 4 and "F" in column 49. A row with
                                    ' "A" and "G" is left alone.
                                    If NodeGrid.o_node_list(4, ZX).Value = _ENCRYPTED_ELEMENT_VALUE Then
                                        If NodeGrid.o_node_list(49, ZX).Value = _FEATURE_VALUE Then
                                            NodeGrid.o_node_list(0, ZX).Value = _DATA_TYPE
                                            NodeGrid.o_node_list(1, ZX).Value = _ELEMENT_NAME
                                            NodeGrid.o_node_list(2, ZX).Value = _PARAMETER_VALUE
                                            NodeGrid.o_node_list(23, ZX).Value = _LONG_DESCRIPTION
                                            NodeGrid.o_node_list(36, ZX).Value = _SHORT_DESCRIPTION
                                            NodeGrid.o_node_list(40, ZX).Value = _ATTRIBUTE_TYPE
                                            ' Column 49 is a match key, so this write stores the
                                            ' value it already holds.
                                            NodeGrid.o_node_list(49, ZX).Value = _FEATURE_VALUE
                                            NodeGrid.o_node_list(50, ZX).Value = _XML_UPDATE_VALUE
                                            NodeGrid.o_node_list(51, ZX).Value = _XML_UPDATE_COMMENT
                                            NodeGrid.o_node_list(52, ZX).Value = _COM_PORT_4_DISPLAY
                                            NodeGrid.o_node_list(53, ZX).Value = _COM_PORT_8_DISPLAY
                                            NodeGrid.o_node_list(54, ZX).Value = _pos_UPC_code
                                            _SHORT_DESCRIPTION = "ok"
                                            Exit For
                                        End If
                                    End If
                                Next
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                Next

                ' This runs once after all elements are applied, before the grid is saved.
                AlertState.update_cloud("")

                soltazo_logger.log("", "End read config page 52.xml file to data grid view")
                ' The grid is saved only after every element has been applied, so a save reflects
                ' the whole update file.
                save_device_xml("cleanup until dataview")
                soltazo_logger.log("", "all records uploaded to SQL Table")

                ' The update-file save runs only while a process named fensaLin is running,
                ' and any failure in it is ignored.
                If IsProcessRunning("fensaLin") Then
                    Try
                        ' The current time is passed as Now, taken at the moment of the call.
                        save_update_file(Now, "46.vb")
                    Catch ex As Exception
                    End Try
                End If
                ' The restarts come after the saves, so the services start with the updated
                ' configuration already persisted.
                AlertState.restart_CamSnap()
                AlertState.restart_scanner()
                ' A second update_cloud call follows the restarts, this time with a non-empty
                ' message.
                AlertState.update_cloud("Reset MSR after Config page 48")

            Catch ex As Exception
                ' Only a fixed message is logged. The exception details are not recorded.
                soltazo_logger.log("", "CRITICAL ERROR 5251")

                ' This pauses half a second after a failure, before the file is deleted.
                Thread.Sleep(500)
            End Try

            ' Deletion sits outside the processing Try, so it runs whether processing succeeded or
            ' failed, and a malformed file is not retried on the next call.
            Try
                ' Failures to delete are ignored, and a file left in place would be processed
                ' again on the next call.
                Kill(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & xml_inventory_file)
            Catch ex As Exception
            End Try
        End If

        ' This end trace line is written whether or not the file existed or processing failed.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "End read_device_update_xml in 47.vb")
        End If

    End Sub
#End Region
End Class
