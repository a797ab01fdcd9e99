' Loads controller definitions from XML files into the NodeGrid.o_controller_list grid, one row
' per article element, keyed by its controller_reference in column 0. read_controller_update_xml
' reads an optional Temp_controllers.xml, replaces the grid contents with it and deletes the file
' once it has been read. read_controller_xml merges controllers.xml into the grid without clearing
' it, and seeds AlertState.ZWAVE_CONTROLLER_STATUS for each row it adds. It then refreshes the
' bridge address of DEVICE_HUE rows and saves the file again when an address changed. Both retry a
' failed load up to three times with a 500 ms pause, and both decrypt some fields with
' RijndaelSimple.Decrypt using shared key settings.
Imports System.Xml
Imports System.IO
Partial Public Class generic
    Public Shared Sub read_controller_update_xml()
        Dim temp_file_name As String = "Temp_controllers.xml"
        ' Dir returns an empty string when no matching file exists, so a missing temp file leaves
        ' the grid untouched and nothing is deleted.
        If Dir(APPLICATION_XML_FILE_PATH & "\" & temp_file_name, FileAttribute.Normal) <> "" Then
            ' The grid is cleared once, before the retries, not on each attempt. Rows added by an
            ' attempt that then throws stay in the grid, and the reference check below stops a
            ' retry from adding them again.
            NodeGrid.o_controller_list.Rows.Clear()
            Dim file_loaded As Boolean = False
            ' There are up to three attempts, and each failure logs and sleeps 500 ms. Three
            ' failures cost about 1.5 s and leave file_loaded False, so the file is kept for a
            ' later call.
            For xyz As Integer = 1 To 3
                If LOG_LEVEL.ToUpper = "DEBUG" Then
                    log("", "START 1 OF read_controller_xml(" & xyz & ")")
                End If
                Try
                    Dim firmware_version_xml As XmlDocument = New XmlDocument()
                    firmware_version_xml.Load(APPLICATION_XML_FILE_PATH & "\" & temp_file_name)
                    Dim xmlnode As XmlNodeList
                    xmlnode = firmware_version_xml.GetElementsByTagName("article")
                    ' Each article element becomes one candidate row. Child elements are matched
                    ' by name, a missing child leaves its field as an empty string, and a repeated
                    ' child name keeps its last value.
                    For Each xScan As XmlNode In xmlnode
                        If xScan.NodeType <> XmlNodeType.XmlDeclaration Then
                            Dim o_controller_reference As String = ""
                            Dim o_controller_uuid As String = ""
                            Dim o_controller_tcp_ip_address As String = ""
                            Dim o_controller_ui_name As String = ""
                            Dim o_controller_bridge_name As String = ""
                            Dim o_controller_brand As String = ""
                            Dim o_last_firmware_update_body As String = ""

                            For y = 0 To xScan.ChildNodes.Count - 1
                                xScan.ChildNodes.Item(y).Name.ToString()
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_reference" Then
                                    o_controller_reference = xScan.ChildNodes.Item(y).InnerText
                                End If
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_uuid" Then
                                    o_controller_uuid = xScan.ChildNodes.Item(y).InnerText
                                End If
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_tcp_ip_address" Then
                                    o_controller_tcp_ip_address = xScan.ChildNodes.Item(y).InnerText
                                End If
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_ui_name" Then
                                    ' The ui name, brand and firmware body are stored encrypted
                                    ' and decrypted here, while reference, uuid, address and
                                    ' bridge_name are taken as plain text.
                                    o_controller_ui_name = RijndaelSimple.Decrypt(xScan.ChildNodes.Item(y).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_brand" Then
                                    ' The decrypted controller_brand text goes into
                                    ' o_controller_bridge_name, which is added as the fifth column
                                    ' (index 4). read_controller_xml matches that column against
                                    ' DEVICE_HUE.
                                    o_controller_bridge_name = RijndaelSimple.Decrypt(xScan.ChildNodes.Item(y).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_bridge_name" Then
                                    o_controller_brand = xScan.ChildNodes.Item(y).InnerText
                                End If
                                If xScan.ChildNodes.Item(y).Name.ToString() = "controller_last_firmware_update_body" Then
                                    o_last_firmware_update_body = xScan.ChildNodes.Item(y).InnerText
                                    o_last_firmware_update_body = RijndaelSimple.Decrypt(o_last_firmware_update_body, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                Select Case xScan.ChildNodes.Item(y).Name.ToString()
                                    Case "controller_tcp_ip_address"
                                End Select
                            Next y
                            ' row_exists becomes -1 on a match, and the test below compares it
                            ' with False, which converts to 0. A row is therefore added only when
                            ' no existing row has the same reference in column 0. For example, two
                            ' articles that both have reference A yield one row, taken from the
                            ' first.
                            Dim row_exists = 0
                            For row_position = 0 To NodeGrid.o_controller_list.Rows.Count - 1
                                If NodeGrid.o_controller_list(0, row_position).Value = o_controller_reference Then
                                    row_exists = -1
                                    Exit For
                                End If
                            Next
                            If row_exists = False Then
                                ' Every row from the temp file gets this same fixed string in its
                                ' eighth column, whereas read_controller_xml adds only seven
                                ' values.
                                Dim o_update_time As String = "08/01/2015 01:01 AM"
                                Dim n = NodeGrid.o_controller_list.Rows.Add(o_controller_reference, o_controller_uuid, o_controller_tcp_ip_address, o_controller_ui_name, o_controller_bridge_name, o_controller_brand, o_last_firmware_update_body, o_update_time)
                            End If
                        End If
                    Next

                    ' This is reached only when the whole document was processed without an
                    ' exception. Exit For then ends the retries and also skips the debug end log
                    ' for this attempt.
                    file_loaded = True
                    Exit For
                Catch ex As Exception
                    log("", "EXCEPTION ERROR read_controller_xml(" & xyz & ")")
                    Threading.Thread.Sleep(500)
                End Try
                If LOG_LEVEL.ToUpper = "DEBUG" Then
                    log("", "end 2 of read_controller_xml(" & xyz & ")")
                End If
            Next

            ' The file is deleted only after a successful attempt. If the delete fails it is
            ' ignored, and the next call reads the file again.
            If file_loaded Then
                Try ' delete the xml file we read from
                    Kill(APPLICATION_XML_FILE_PATH & "\" & temp_file_name)
                Catch ex As Exception
                    'do nothing...
                End Try
            End If
        End If
    End Sub




    ''' <summary>
    ''' Merges controllers.xml into the grid without clearing it. Rows already present, for example
    ''' those from read_controller_update_xml, are kept, and articles whose reference is already in
    ''' the grid are skipped.
    ''' </summary>
    Public Shared Sub read_controller_xml()
        Dim bridge_ip_address As String
        Dim file_path As String = "controllers.xml"
        Dim row_position As Integer
        Dim file_updated As Integer
        ' device starts at -1 and is incremented before use, so the first newly added row fills
        ' index 0 of ZWAVE_CONTROLLER_STATUS, the second index 1, and so on. Rows skipped as
        ' duplicates take no index. Because it is declared outside the retry loop, the index keeps
        ' counting across attempts.
        Dim device As Integer = -1
        For xyz As Integer = 1 To 3
            If LOG_LEVEL.ToUpper = "DEBUG" Then
                log("", "START 1 OF read_controller_xml(" & xyz & ")")
            End If
            Try
                Dim firmware_version_xml As XmlDocument = New XmlDocument()
                firmware_version_xml.Load(APPLICATION_XML_FILE_PATH & "\" & file_path)
                Dim xmlnode As XmlNodeList
                xmlnode = firmware_version_xml.GetElementsByTagName("article")
                For Each xScan As XmlNode In xmlnode
                    If xScan.NodeType <> XmlNodeType.XmlDeclaration Then
                        Dim o_controller_reference As String = ""
                        Dim o_controller_uuid As String = ""
                        Dim o_controller_tcp_ip_address As String = ""
                        Dim o_controller_ui_name As String = ""
                        Dim o_controller_bridge_name As String = ""
                        Dim o_controller_brand As String = ""
                        Dim o_last_firmware_update_body As String = ""
                        For y = 0 To xScan.ChildNodes.Count - 1
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_reference" Then
                                o_controller_reference = xScan.ChildNodes.Item(y).InnerText
                            End If
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_uuid" Then
                                o_controller_uuid = xScan.ChildNodes.Item(y).InnerText
                            End If
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_tcp_ip_address" Then
                                o_controller_tcp_ip_address = xScan.ChildNodes.Item(y).InnerText
                            End If
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_ui_name" Then
                                o_controller_ui_name = RijndaelSimple.Decrypt(xScan.ChildNodes.Item(y).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                            End If
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_brand" Then
                                o_controller_bridge_name = RijndaelSimple.Decrypt(xScan.ChildNodes.Item(y).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                            End If
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_bridge_name" Then
                                o_controller_brand = xScan.ChildNodes.Item(y).InnerText
                            End If
                            If xScan.ChildNodes.Item(y).Name.ToString() = "controller_last_firmware_update_body" Then
                                o_last_firmware_update_body = xScan.ChildNodes.Item(y).InnerText
                                o_last_firmware_update_body = RijndaelSimple.Decrypt(o_last_firmware_update_body, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                            End If
                        Next y
                        Dim row_exists = 0
                        For row_position = 0 To NodeGrid.o_controller_list.Rows.Count - 1
                            If NodeGrid.o_controller_list(0, row_position).Value = o_controller_reference Then
                                row_exists = -1
                                Exit For
                            End If
                        Next
                        If row_exists = False Then
                            Dim n = NodeGrid.o_controller_list.Rows.Add(o_controller_reference, o_controller_uuid, o_controller_tcp_ip_address,
                                                                        o_controller_ui_name, o_controller_bridge_name, o_controller_brand, o_last_firmware_update_body)
                            device = device + 1
                            ' Each new controller's status entry starts with its address, an empty
                            ' second field, 0, and the text NOT SET.
                            AlertState.ZWAVE_CONTROLLER_STATUS(device, 0) = o_controller_tcp_ip_address
                            AlertState.ZWAVE_CONTROLLER_STATUS(device, 1) = ""
                            AlertState.ZWAVE_CONTROLLER_STATUS(device, 2) = 0
                            AlertState.ZWAVE_CONTROLLER_STATUS(device, 3) = "NOT SET"
                        End If
                    End If
                Next

                ' This second pass covers every grid row, including rows added before this call,
                ' and checks each one whose reference is not empty.
                file_updated = 0
                For row_position = 0 To NodeGrid.o_controller_list.Rows.Count - 1
                    If NodeGrid.o_controller_list(0, row_position).Value <> "" Then
                        Dim r = NodeGrid.o_controller_list(4, row_position).Value.ToString().ToUpper()
                        ' Column 4 holds the decrypted controller_brand value, and only DEVICE_HUE
                        ' rows are refreshed; ToUpper makes the match case-insensitive. A Nothing
                        ' value in that column makes ToString throw, which sends the whole attempt
                        ' to the retry path.
                        Select Case NodeGrid.o_controller_list(4, row_position).Value.ToString().ToUpper()
                            Case "DEVICE_HUE"
                                ' bridge_ip_address is never assigned in this method, so the
                                ' comparison below sees an address only if this call writes one
                                ' into it.
                                AlertState.update_bridge_ip_address(NodeGrid.o_controller_list(0, row_position).Value, bridge_ip_address)
                                If NodeGrid.o_controller_list(2, row_position).Value <> bridge_ip_address Then
                                    If bridge_ip_address <> "" Then
                                        NodeGrid.o_controller_list(2, row_position).Value = bridge_ip_address
                                        ' file_updated is an Integer, so True stores -1. The later
                                        ' comparison with True converts the same way, so it
                                        ' matches.
                                        file_updated = True
                                    End If
                                End If
                        End Select
                    End If
                Next
                If file_updated = True Then
                    ' The file is written back at most once per call, after all rows have been
                    ' checked.
                    soltazo_general1.save_controller_xml()
                End If

                ' Success ends the retries. An exception anywhere above, including during the
                ' save, logs, waits 500 ms and reloads the file, for at most three attempts.
                Exit For
            Catch ex As Exception
                log("", "EXCEPTION ERROR read_controller_xml(" & xyz & ")")
                Threading.Thread.Sleep(500)
            End Try
            If LOG_LEVEL.ToUpper = "DEBUG" Then
                log("", "end 2 of read_controller_xml(" & xyz & ")")
            End If
        Next
    End Sub
End Class
