' Saves the in-memory device grid to an XML file on disk, with credentials and most identifying
' fields passed through RijndaelSimple.Encrypt and the rest written as plain text. The single
' method builds the whole document in a temporary file named with a trailing tilde. It swaps that
' file in for the live list only when every row was written without error and at least one Device
' element was produced. If the save is skipped, the existing list is left alone and the temporary
' file is removed. Opening or finishing the file is retried up to ten times, one second apart, and
' every outcome ends in a log line rather than an exception.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.IO.Compression
Imports System.Math
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.ServiceProcess.ServiceController
Imports Twilio
Imports Messaging.Forms2

Partial Public Class generic
    ''' <summary>
    ''' Writes every non-removed grid row to SOLTAZO_Device_List.xml~, then swaps it in for
    ''' SOLTAZO_Device_List.xml. src_call is only used to label a debug log line. Failures are logged
    ''' and never raised to the caller.
    ''' </summary>
    Public Shared Sub save_device_xml(ByVal src_call)
        ' LOG_LEVEL is upper-cased before the comparison, so any casing of "debug" turns on this
        ' and the other debug-only log lines.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "save_device_xml():start")
        ' Saving needs more than one grid row. A grid with exactly one row takes the Else branch
        ' and only logs at debug level, the same as an empty grid.
        If AlertGridHolder.NodeGrid.o_node_list.Rows.Count > 1 Then
            ' While the o_first_scan checkbox is ticked, the whole save is skipped silently.
            ' Unlike the empty-grid case, no log line is written for this.
            If AlertState.o_first_scan.Checked = False Then
                'this next block of code will overwrite the SOLTAZO_Device_List.xml file located in the application execution folder w/ new version as-necessary
                Dim ln_file_name As String = "SOLTAZO_Device_List.xml"
                ' Every attempt writes to this tilde-suffixed name first, so the live list is
                ' never left half-written by a failed pass.
                Dim soltazo_xml_backup_file_name As String = "SOLTAZO_Device_List.xml~"
                ' This 0/-1 flag is set by either row-level handler. It is declared outside the
                ' retry loop, so a -1 set in one attempt is still -1 in any later attempt.
                Dim lb_xml_write_error As Integer = 0

                'We will now write the new data to the SOLTAZO_Device_List.xml
                'this next block of code will attempt to write the content of each node_list containing :
                For xct = 1 To 10
                    ' Up to 10 attempts, numbered by xct in the logs. An attempt is repeated only
                    ' when an exception escapes the row handlers, for example when the temp file
                    ' can't be opened or when Close, Dir or Kill fails. The Catch below then waits
                    ' one second before the next pass.
                    If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "save_device_xml():try #" & xct & " to obtain non write locked file handle to SOLTAZO_Device_List.xml")
                    Try

                        ' The row count is checked again at the start of each attempt. If the grid
                        ' has emptied meanwhile, nothing is written and the Exit For below ends
                        ' the retries.
                        If AlertGridHolder.NodeGrid.o_node_list.Rows.Count > 0 Then
                            ' XmlTextWriter creates the temp file, or truncates it if a previous
                            ' attempt left one behind. A Nothing encoding makes it write UTF-8 and
                            ' leave the encoding out of the XML declaration.
                            Dim macVb As New Xml.XmlTextWriter(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & soltazo_xml_backup_file_name, Nothing)
                            With macVb
                                ' The two-space indentation only takes effect because Formatting
                                ' is set to Indented on the next line.
                                .Indentation = 2
                                .Formatting = Xml.Formatting.Indented
                                .WriteStartDocument()
                                ' The root element carries XML_VERSION as a plain-text attribute
                                ' taken from soltazo_public_variables.
                                .WriteStartElement("SOLTAZO_Device_List")
                                .WriteStartAttribute("XML_VERSION")
                                .WriteString(soltazo_public_variables.XML_VERSION)
                                .WriteEndAttribute()
                                ' This collects the column 0 value of every row actually written,
                                ' each followed by a comma, only for the debug log after Close.
                                ' For example, rows "A" and "B" give "A,B,".
                                Dim ln_save_device_xml_catch_value As String = ""
                                ' This starts at 0, the Integer default, and becomes -1 once a
                                ' complete Device element has been written. It is the second
                                ' condition for the swap.
                                Dim ln_save_device_error_code As Integer
                                Try
                                    ' The grid's indexer is (column, row). The For bound
                                    ' Rows.Count - 1 is evaluated once, so rows added during the
                                    ' save are not written. A row removed during the save makes a
                                    ' later index fail, and that failure is caught per row.
                                    For a = 0 To AlertGridHolder.NodeGrid.o_node_list.Rows.Count - 1
                                        Try
                                            ' Rows marked "REMOVED" in column 36 are left out
                                            ' entirely. Any other value in that column is saved
                                            ' below under the element Offline.
                                            If AlertGridHolder.NodeGrid.o_node_list(36, a).Value <> "REMOVED" Then
                                                ' Rows with a blank column 0 are also skipped. For
                                                ' example, with three rows, one marked REMOVED, one
                                                ' with a blank column 0 and one complete, only one
                                                ' Device element is written.
                                                If AlertGridHolder.NodeGrid.o_node_list(0, a).Value <> "" Then
                                                    ln_save_device_xml_catch_value = ln_save_device_xml_catch_value & AlertGridHolder.NodeGrid.o_node_list(0, a).Value & ","
                                                    ' The child elements are written in a fixed order,
                                                    ' and each is taken from a fixed column index.
                                                    ' Inserting or reordering grid columns therefore
                                                    ' changes which value lands under which element
                                                    ' name.
                                                    .WriteStartElement("Device")
                                                    If AlertGridHolder.NodeGrid.o_node_list(0, a).Value = "" Then
                                                        .WriteElementString("IP_Address", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        ' Every encrypted field is encrypted with the same
                                                        ' seven settings from encryption_variables: pass
                                                        ' phrase, salt, hash algorithm, iterations, IV and
                                                        ' key size.
                                                        .WriteElementString("IP_Address", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(0, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If

                                                    ' In each If/Else pair like this one, both branches
                                                    ' write the same element name, and a blank cell is
                                                    ' sent through Encrypt as an empty string. As a
                                                    ' result, every Device element has the same set of
                                                    ' children in the same order.
                                                    If AlertGridHolder.NodeGrid.o_node_list(1, a).Value = "" Then
                                                        .WriteElementString("UserName", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("UserName", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(1, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    If AlertGridHolder.NodeGrid.o_node_list(2, a).Value = "" Then
                                                        .WriteElementString("Password", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("Password", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(2, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    If AlertGridHolder.NodeGrid.o_node_list(3, a).Value = "" Then
                                                        ' Test_Port is the one encrypted field with a
                                                        ' default: a blank cell is saved as encrypted "22"
                                                        ' rather than as an empty value.
                                                        .WriteElementString("Test_Port", RijndaelSimple.Encrypt("22", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("Test_Port", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(3, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    ' OS_Type, URL, Location, Service_Contract and
                                                    ' Created_by are encrypted directly from the cell
                                                    ' value, with no blank check.
                                                    .WriteElementString("OS_Type", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(4, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    If AlertGridHolder.NodeGrid.o_node_list(5, a).Value = "" Then
                                                        .WriteElementString("Serial_Number", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("Serial_Number", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(5, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    ' Device_Type through Scan_Date, columns 6 to 11,
                                                    ' are written as plain text straight from the grid.
                                                    .WriteElementString("Device_Type", AlertGridHolder.NodeGrid.o_node_list(6, a).Value)
                                                    .WriteElementString("Hostname", AlertGridHolder.NodeGrid.o_node_list(7, a).Value)
                                                    .WriteElementString("NodeDesc", AlertGridHolder.NodeGrid.o_node_list(8, a).Value)
                                                    .WriteElementString("Ping", AlertGridHolder.NodeGrid.o_node_list(9, a).Value)
                                                    .WriteElementString("Port_22_Test", AlertGridHolder.NodeGrid.o_node_list(10, a).Value)
                                                    .WriteElementString("Scan_Date", AlertGridHolder.NodeGrid.o_node_list(11, a).Value)
                                                    .WriteElementString("URL", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(12, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    .WriteElementString("Location", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(13, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    .WriteElementString("Device_Assembly", AlertGridHolder.NodeGrid.o_node_list(14, a).Value)
                                                    .WriteElementString("Device_Model", AlertGridHolder.NodeGrid.o_node_list(15, a).Value)
                                                    ' Company_Asset_Tag is always written empty, and
                                                    ' column 16 is never read. Support_Asset_Tag
                                                    ' continues from column 17.
                                                    .WriteElementString("Company_Asset_Tag", "")
                                                    .WriteElementString("Support_Asset_Tag", AlertGridHolder.NodeGrid.o_node_list(17, a).Value)
                                                    .WriteElementString("Warranty_Type", AlertGridHolder.NodeGrid.o_node_list(18, a).Value)
                                                    .WriteElementString("Warranty_Status", AlertGridHolder.NodeGrid.o_node_list(19, a).Value)
                                                    .WriteElementString("Environment", AlertGridHolder.NodeGrid.o_node_list(20, a).Value)
                                                    .WriteElementString("Classification", AlertGridHolder.NodeGrid.o_node_list(21, a).Value)
                                                    .WriteElementString("Notes", AlertGridHolder.NodeGrid.o_node_list(22, a).Value)
                                                    .WriteElementString("Service_Contract", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(23, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    .WriteElementString("Date_In_Service", AlertGridHolder.NodeGrid.o_node_list(24, a).Value)
                                                    .WriteElementString("Solution_Architect", AlertGridHolder.NodeGrid.o_node_list(25, a).Value)
                                                    .WriteElementString("Office_421", AlertGridHolder.NodeGrid.o_node_list(26, a).Value)
                                                    .WriteElementString("Created_by", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(27, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    ' ILO_IP, ILO_LOGIN, Return_Anchor_Link, Group_Type,
                                                    ' Axcient_Alert_Flags, LastBootUpTime and
                                                    ' VM_Guest_State all test for a non-blank cell
                                                    ' first. Both branches still encrypt, so the output
                                                    ' shape does not depend on the cell.
                                                    If AlertGridHolder.NodeGrid.o_node_list(28, a).Value <> "" Then
                                                        .WriteElementString("ILO_IP", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(28, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("ILO_IP", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    If AlertGridHolder.NodeGrid.o_node_list(29, a).Value <> "" Then
                                                        .WriteElementString("ILO_LOGIN", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(29, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("ILO_LOGIN", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If

                                                    ' Device_Status and TestSum, columns 30 and 31, are
                                                    ' written as plain text.
                                                    .WriteElementString("Device_Status", AlertGridHolder.NodeGrid.o_node_list(30, a).Value)

                                                    .WriteElementString("TestSum", AlertGridHolder.NodeGrid.o_node_list(31, a).Value)
                                                    If AlertGridHolder.NodeGrid.o_node_list(32, a).Value <> "" Then
                                                        .WriteElementString("Return_Anchor_Link", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(32, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("Return_Anchor_Link", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    If AlertGridHolder.NodeGrid.o_node_list(33, a).Value <> "" Then
                                                        .WriteElementString("Group_Type", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(33, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("Group_Type", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    ' Column 34 is not read. Cloud_Connector comes from
                                                    ' column 35.
                                                    .WriteElementString("Cloud_Connector", AlertGridHolder.NodeGrid.o_node_list(35, a).Value)
                                                    ' Because of the filter above, the Offline element
                                                    ' never contains "REMOVED".
                                                    .WriteElementString("Offline", AlertGridHolder.NodeGrid.o_node_list(36, a).Value)
                                                    .WriteElementString("Domain_Name", AlertGridHolder.NodeGrid.o_node_list(37, a).Value)
                                                    .WriteElementString("CASTest_Results", AlertGridHolder.NodeGrid.o_node_list(38, a).Value)
                                                    .WriteElementString("OS_Version", AlertGridHolder.NodeGrid.o_node_list(39, a).Value)
                                                    ' The Axcient fields in columns 40 to 45 are plain
                                                    ' text. Only Axcient_Alert_Flags, column 46, is
                                                    ' encrypted.
                                                    .WriteElementString("Axcient_UUID", AlertGridHolder.NodeGrid.o_node_list(40, a).Value)
                                                    .WriteElementString("Axcient_Last_Sync", AlertGridHolder.NodeGrid.o_node_list(41, a).Value)
                                                    .WriteElementString("Axcient_Name", AlertGridHolder.NodeGrid.o_node_list(42, a).Value)
                                                    .WriteElementString("Axcient_Last_ScreenShot", AlertGridHolder.NodeGrid.o_node_list(43, a).Value)
                                                    .WriteElementString("Axcient_Last_Screenshot_Verification", AlertGridHolder.NodeGrid.o_node_list(44, a).Value)
                                                    .WriteElementString("Axcient_BytesUsed", AlertGridHolder.NodeGrid.o_node_list(45, a).Value)
                                                    If AlertGridHolder.NodeGrid.o_node_list(46, a).Value <> "" Then
                                                        .WriteElementString("Axcient_Alert_Flags", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(46, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("Axcient_Alert_Flags", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    ' MER_Name and macAddress test for a blank cell
                                                    ' rather than a non-blank one, and like the pairs
                                                    ' above they write encrypted output either way.
                                                    If AlertGridHolder.NodeGrid.o_node_list(47, a).Value = "" Then
                                                        .WriteElementString("MER_Name", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("MER_Name", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(47, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    If AlertGridHolder.NodeGrid.o_node_list(48, a).Value = "" Then
                                                        .WriteElementString("macAddress", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("macAddress", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(48, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    If AlertGridHolder.NodeGrid.o_node_list(49, a).Value <> "" Then
                                                        .WriteElementString("LastBootUpTime", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(49, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("LastBootUpTime", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    ' Columns 50 to 53 are written as plain text, with
                                                    ' no substitution for blanks.
                                                    .WriteElementString("Serial_Number_2", AlertGridHolder.NodeGrid.o_node_list(50, a).Value)
                                                    .WriteElementString("os_install_date", AlertGridHolder.NodeGrid.o_node_list(51, a).Value)
                                                    .WriteElementString("hyperv_vm_state", AlertGridHolder.NodeGrid.o_node_list(52, a).Value)
                                                    .WriteElementString("Last_Activity_Date", AlertGridHolder.NodeGrid.o_node_list(53, a).Value)
                                                    ' For hyperv_cluster_name, a blank cell becomes the
                                                    ' literal text "Not_Applicable", so a reader of the
                                                    ' file never sees an empty value here.
                                                    If AlertGridHolder.NodeGrid.o_node_list(54, a).Value = "" Then
                                                        .WriteElementString("hyperv_cluster_name", "Not_Applicable")
                                                    Else
                                                        .WriteElementString("hyperv_cluster_name", AlertGridHolder.NodeGrid.o_node_list(54, a).Value)
                                                    End If
                                                    .WriteElementString("device_manufacturer", AlertGridHolder.NodeGrid.o_node_list(55, a).Value)
                                                    ' Is_Windows_VM tests for the text "0", not for
                                                    ' blank: "0" is saved as "Not_Applicable", while an
                                                    ' empty cell is saved as empty.
                                                    If AlertGridHolder.NodeGrid.o_node_list(56, a).Value = "0" Then
                                                        .WriteElementString("Is_Windows_VM", "Not_Applicable")
                                                    Else
                                                        .WriteElementString("Is_Windows_VM", AlertGridHolder.NodeGrid.o_node_list(56, a).Value)
                                                    End If
                                                    .WriteElementString("Customer_Support_Tags", AlertGridHolder.NodeGrid.o_node_list(57, a).Value)
                                                    If AlertGridHolder.NodeGrid.o_node_list(58, a).Value <> "" Then
                                                        .WriteElementString("VM_Guest_State", RijndaelSimple.Encrypt(AlertGridHolder.NodeGrid.o_node_list(58, a).Value, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    Else
                                                        .WriteElementString("VM_Guest_State", RijndaelSimple.Encrypt("", encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize))
                                                    End If
                                                    ' Column 62 is the highest index read. A grid with
                                                    ' fewer columns makes every row throw, and the row
                                                    ' handler below catches each one.
                                                    .WriteElementString("Device_Identifier_Method", AlertGridHolder.NodeGrid.o_node_list(59, a).Value)
                                                    .WriteElementString("Device_Identifier", AlertGridHolder.NodeGrid.o_node_list(60, a).Value)
                                                    .WriteElementString("Device_Last_Identified", AlertGridHolder.NodeGrid.o_node_list(61, a).Value)
                                                    .WriteElementString("Linux_Check_Results", AlertGridHolder.NodeGrid.o_node_list(62, a).Value)
                                                    ' This closes the Device element. It is reached only
                                                    ' when every field of the row was written without an
                                                    ' exception.
                                                    .WriteEndElement()

                                                    ' The value stays -1 for the rest of the attempt
                                                    ' even if a later row fails. The error flag then
                                                    ' blocks the swap instead.
                                                    ln_save_device_error_code = -1
                                                End If
                                            End If

                                        Catch ex As System.Exception
                                            ' An exception in any cell leaves the rest of that row
                                            ' unwritten and sets the flag, and the loop carries on
                                            ' with the next row. The flag blocks the swap, so the
                                            ' partly written temp file is deleted and the previous
                                            ' list stays in place.
                                            lb_xml_write_error = -1
                                            soltazo_logger.log("", "save_device_xml():The current instance_managed_devices.managed_devices.o_node_list(field,row) call has failed, generally this is due to an incomplete row being addressd by the current pass through the loop, this is generally due to the device having been newly discovered mid-scan.")

                                        End Try
                                    Next
                                Catch ex As System.Exception
                                    ' This outer handler covers failures of the row loop itself,
                                    ' outside any single row, and has the same effect on the swap
                                    ' as a row error.
                                    lb_xml_write_error = -1
                                    soltazo_logger.log("", "save_device_xml():An unrecoverable error has occurred on the current write attempt. This usually indicates that one of the devices being discovered has been discovered partially during the active process and that an attempt to write it to XML has therefore resulted in an Exception")

                                End Try
                                ' The root is closed even after row errors, because both handlers
                                ' above let execution fall through to here. WriteEndDocument then
                                ' closes any element that is still open.
                                .WriteEndElement()
                                .WriteEndDocument()
                                ' Close releases the handle on the temp file. The rename below
                                ' needs the file unlocked.
                                .Close()
                                If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then
                                    ' Written only at debug level. The trailing list is the column
                                    ' 0 values collected in ln_save_device_xml_catch_value, not
                                    ' values from column 36.
                                    soltazo_logger.log("", "save_device_xml():<" & src_call & "> at this point in the process SOLTAZO_Device_List.xml should be completely re-written, completed stage 2 of tkt# 60 content.rows.count=" & AlertGridHolder.NodeGrid.o_node_list.Rows.Count & "  node (36,a).value=" & ln_save_device_xml_catch_value)

                                End If
                                ' The swap needs both flags: no row or loop error on this attempt,
                                ' and at least one Device element written. If every row was
                                ' removed or had a blank IP, the old file stays and the temp file
                                ' is deleted further down. A missing original (the first save) is
                                ' not deleted, so the new file still takes its name.
                                If lb_xml_write_error = 0 And ln_save_device_error_code = -1 Then
                                    'Delete the original SOLTAZO_Device_List.xml
                                    If Dir(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & ln_file_name) <> "" Then Kill(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & ln_file_name)
                                    'Rename this new XML from SOLTAZO_Device_List.xml~ to SOLTAZO_Device_List.xml
                                    'Continue to loop until SOLTAZO_Device_List.xml is created.
                                    Do
                                        ' The Do has no attempt limit and ends only when the
                                        ' rename succeeds. DoEvents keeps the form responsive
                                        ' between 100 ms waits. Until the rename succeeds, no file
                                        ' named SOLTAZO_Device_List.xml exists.
                                        Application.DoEvents()
                                        ' Rename throws while the target name still exists or the
                                        ' temp file is locked. The empty Catch swallows that, and
                                        ' the loop tries again after the sleep.
                                        Try
                                            Rename(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & soltazo_xml_backup_file_name, soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & ln_file_name)
                                            ' This Exit For leaves the outer retry For, not the
                                            ' Do. After a successful rename, the end-of-block
                                            ' logs, the temp-file Kill and the retry debug line
                                            ' are all skipped, and control goes straight to the
                                            ' final log line.
                                            Exit For
                                        Catch ex As Exception
                                        End Try
                                        ' The pause between rename attempts is 100 ms.
                                        Threading.Thread.Sleep(100)
                                    Loop
                                End If

                                ' These three log lines and the Kill after them run only when the
                                ' swap was skipped, because a successful rename exits the retry
                                ' loop before reaching them. They record both flags, so the log
                                ' shows which condition blocked the swap.
                                soltazo_logger.log("", "save_device_xml():reached the end of the active code block, ln_save_device_error_code=" & ln_save_device_error_code)
                                soltazo_logger.log("", "save_device_xml():reached the end of the active code block, lb_xml_write_error=" & lb_xml_write_error)
                                soltazo_logger.log("", "save_device_xml():we are going to attempt to remove the file called :")
                                ' This removes the unused temp file. If Kill throws, for instance
                                ' because the file is locked, the Catch below treats it like any
                                ' other attempt failure and the whole write is repeated.
                                Kill(soltazo_public_variables.APPLICATION_XML_FILE_PATH & "\" & soltazo_xml_backup_file_name)

                            End With
                        End If
                        ' An attempt that got this far without an escaping exception ends the
                        ' retries, whether or not the swap happened.
                        Exit For
                    Catch ex As System.Exception
                        ' The full exception text is logged for each failed attempt. After the
                        ' tenth failure the loop simply ends, and the caller gets no signal beyond
                        ' the log.
                        soltazo_logger.log("", "save_device_xml():try # " & xct & " failed, re-trying after 1 second with the exception returned to the log file next :" & ex.ToString)
                        ' This one-second wait is far longer than the 100 ms rename wait, giving
                        ' whatever holds the file time to release it before the whole write is
                        ' redone.
                        Threading.Thread.Sleep(1000)
                    End Try
                    ' This runs only after a failed attempt, since a completed attempt has already
                    ' left the loop through one of the Exit For statements.
                    If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "save_device_xml():try # " & xct & " to obtain non write locked file handle to SOLTAZO_Device_List.xml to re-write the xml")
                Next
            End If
        Else
            ' This is reached when the grid has one row or none. The first-scan skip above does
            ' not reach this line.
            If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "save_device_xml():no entries in our node_list , populate a node_list on scan check")

        End If

        ' This is logged on every path: after a swap, after a skipped swap, after ten failed
        ' attempts, and when saving was skipped.
        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "save_device_xml():finished")

    End Sub


End Class
