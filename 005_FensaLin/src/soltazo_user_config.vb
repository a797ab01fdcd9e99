' Loads and saves one row of application settings between the grid o_user_config and the XML file
' user_config.settings in a given folder. Many fields pass through RijndaelSimple with the shared
' key parameters on the way in and out. read_configuration_xml clears the grid, parses the
' innermost soltazo_user_config element into a 43-slot array in fixed column order, applies
' defaults, copies a few values to globals and adds the row. save_configuration_xml writes row 0
' back through a temporary file. set_config6 and get_config6_status_dont_use reuse column 6 as a
' "timestamp~counter" pair, and each re-reads the file first.
Imports System.Xml
Imports Messaging.Forms2.AlertGridHolder.NodeGrid

Public Class soltazo_user_config
    Public Shared Sub read_configuration_xml(pth As String)
        Dim elem(99) As String
        Dim cnfg_fn As String
        Dim app_name As String
        Dim app_client_id As String
        Dim appWebSecretKey As String
        Dim cfg_log_level As String
        Dim user_agent As String
        Dim APP_URL As String
        Dim app_logon_url As String
        Dim app_main_url As String
        Dim mutex_wait As String
        Dim smtp_username As String
        Dim login_password As String
        Dim data_directory As String
        Dim working_directory As String
        Dim report_smtp_server As String
        Dim report_smtp_port As String
        Dim log_directory As String
        Dim app_file_path As String
        Dim app_version As String
        Dim db_host As String
        Dim db_name As String
        Dim machine_ip_address As String
        Dim logic_node_ip As String
        Dim db_user As String
        Dim db_password As String
        Dim machine_name As String
        Dim brand As String
        Dim cell_phone As String
        Dim twilio_token As String
        Dim social_login_password As String
        Dim social_login_id As String
        Dim moodle_password As String
        Dim twilio_account_id As String
        Dim twilio_phone_number As String
        Dim img_url As String
        Dim msgwheel_acct_id As String
        Dim msgwheel_user As String
        Dim msgwheel_pass As String
        Dim my_version As String
        Dim try_ctr As Integer
        Dim quantity As XmlNodeList
        Try
            ' Cleared once before the retry loop, so a successful read replaces the grid contents
            ' instead of appending to them.
            o_user_config.Rows.Clear()
            cnfg_fn = "user_config.settings"
            ' Any exception inside an attempt (missing file, malformed XML, a failed Decrypt) is
            ' caught below and followed by a 500 ms wait and another try, up to three attempts in
            ' total.
            For try_ctr = 1 To 3
                ' This uses the global LOG_LEVEL as it stood before the read; the file's value
                ' only takes effect once the LOG_LEVEL element is parsed.
                If LOG_LEVEL.ToUpper = "VERBOSE" Then
                    soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "ATTEMPT CTR " & try_ctr & ": reading the user_config XML file.")
                End If
                Try
                    Dim doc As New System.Xml.XmlDocument
                    ' pth is joined with a backslash, so callers pass the folder without a
                    ' trailing separator.
                    doc.Load(pth & "\" & cnfg_fn)
                    ' save_configuration_xml nests one soltazo_user_config element inside another;
                    ' only the innermost one holds the settings, so only it fills row 0. Each node
                    ' adds its own grid row, and the parsed variables are not reset between nodes.
                    quantity = doc.SelectNodes("//soltazo_user_config[not(soltazo_user_config)]")
                    Dim node As XmlNode
                    For Each node In quantity
                        If node.NodeType <> XmlNodeType.XmlDeclaration Then
                            Dim i As Integer
                            ' Each child is matched by exact, case-sensitive element name. Names
                            ' not listed are ignored, and if a name repeats, its last occurrence
                            ' wins.
                            For i = 0 To node.ChildNodes.Count - 1
                                If node.ChildNodes.Item(i).Name.ToString = "description" Then
                                    app_name = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebUsername" Then
                                    ' Encrypted fields are decrypted here. An exception from
                                    ' Decrypt abandons the whole attempt and sends control to the
                                    ' retry wait.
                                    app_client_id = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebPassphrase" Then
                                    appWebSecretKey = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "LOG_LEVEL" Then
                                    cfg_log_level = node.ChildNodes.Item(i).InnerText
                                    ' The global is updated as soon as the element is seen, so the
                                    ' verbose checks after this read follow the file's setting.
                                    LOG_LEVEL = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebUserAgent" Then
                                    user_agent = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebDefaultURL" Then
                                    APP_URL = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebLogonURL" Then
                                    app_logon_url = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebFirstPageURL" Then
                                    app_main_url = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appWebNewsletterList" Then
                                    ' The appWebNewsletterList element is held in mutex_wait and
                                    ' ends up in column 8.
                                    mutex_wait = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appEmailSMTPUsername" Then
                                    smtp_username = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appEmailSMTPPassphrase" Then
                                    login_password = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appFileDataDirectory" Then
                                    data_directory = node.ChildNodes.Item(i).InnerText
                                    ' "." and an empty value are both replaced by the relative
                                    ' folder name datafiles; the log folder below follows the same
                                    ' rule with logfiles.
                                    If data_directory = "." Then
                                        data_directory = "datafiles"
                                    End If
                                    If data_directory = "" Then
                                        data_directory = "datafiles"
                                    End If
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appFileWorkingDirectory" Then
                                    working_directory = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "report_smtp_server" Then
                                    report_smtp_server = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "report_smtp_port" Then
                                    report_smtp_port = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appFileLogsDirectory" Then
                                    log_directory = node.ChildNodes.Item(i).InnerText
                                    If log_directory = "." Then
                                        log_directory = "logfiles"
                                    End If
                                    If log_directory = "" Then
                                        log_directory = "logfiles"
                                    End If
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appFileName" Then
                                    app_file_path = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appFileVersion" Then
                                    app_version = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appMySQLDatabaseHost" Then
                                    db_host = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appMySQLDatabaseName" Then
                                    db_name = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "machine_ip_address" Then
                                    ' The element's text is not used; its presence alone makes the
                                    ' column take the address returned by
                                    ' common_osl.get_my_ip_address. save_configuration_xml never
                                    ' writes this element, so after a save, column 24 keeps
                                    ' whatever value the variable already had.
                                    machine_ip_address = common_osl.get_my_ip_address
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "logic_node" Then
                                    ' As with machine_ip_address, the stored logic_node text is
                                    ' replaced by the current address, even though the save writes
                                    ' column 25 under this name.
                                    logic_node_ip = common_osl.get_my_ip_address
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appMySQLDatabaseUsername" Then
                                    db_user = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "appMySQLDatabasePassphrase" Then
                                    db_password = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "machine_name" Then
                                    machine_name = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "user_agent" Then
                                    ' The plain user_agent element fills column 30 (brand). This
                                    ' is separate from the encrypted appWebUserAgent element,
                                    ' which fills column 4.
                                    brand = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "admin_cell_phone" Then
                                    cell_phone = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "twilio_token" Then
                                    twilio_token = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "social_login_password" Then
                                    social_login_password = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "social_login_id" Then
                                    social_login_id = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "moodle_support_password" Then
                                    moodle_password = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "twilio_account_id" Then
                                    twilio_account_id = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "twilio_phone_number" Then
                                    twilio_phone_number = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "image_url" Then
                                    img_url = node.ChildNodes.Item(i).InnerText
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "msgwheel_account_id" Then
                                    msgwheel_acct_id = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "msgwheel_username" Then
                                    msgwheel_user = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "msgwheel_password" Then
                                    msgwheel_pass = RijndaelSimple.Decrypt(node.ChildNodes.Item(i).InnerText, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize)
                                End If
                                If node.ChildNodes.Item(i).Name.ToString = "xml_version" Then
                                    my_version = node.ChildNodes.Item(i).InnerText
                                End If
                            Next
                            ' This second default covers a file with no directory element at all:
                            ' the variable is then Nothing, which VB treats as equal to "".
                            If data_directory = "" Then
                                data_directory = "datafiles"
                            End If
                            If log_directory = "" Then
                                log_directory = "logfiles"
                            End If
                            ' These globals are set from the parsed values on every node pass,
                            ' before the row is added to the grid.
                            ADMIN_CELL_PHONE = cell_phone
                            ' ADMIN_EMAIL_ADDRESS receives the decrypted appWebUserAgent value,
                            ' the same value that goes into column 4.
                            ADMIN_EMAIL_ADDRESS = user_agent
                            MSGWHEEL_ACCOUNT_ID = msgwheel_acct_id
                            MSGWHEEL_USERID = msgwheel_user
                            MSGWHEEL_PASSWORD = msgwheel_pass
                            ' When the msgwheel user or password is empty, five other fields are
                            ' blanked before the row is built. The next save then writes them as
                            ' encrypted empty strings; social_login_id is not cleared.
                            If msgwheel_user = "" Or msgwheel_pass = "" Then
                                twilio_account_id = ""
                                twilio_token = ""
                                twilio_phone_number = ""
                                moodle_password = ""
                                social_login_password = ""
                            End If
                            ' The array position becomes the grid column: 0 description, 6 logon
                            ' URL or counter, 14 SMTP passphrase, 24 machine IP, 42 xml_version.
                            ' Slots 9, 10, 12, 13 and 26 are always empty and are never saved.
                            elem = {app_name, app_client_id, appWebSecretKey, cfg_log_level, user_agent, APP_URL, app_logon_url, app_main_url, mutex_wait, "",
                            "", smtp_username, "", "", login_password, data_directory, working_directory, report_smtp_server, report_smtp_port, log_directory,
                            app_file_path, app_version, db_host, db_name, machine_ip_address, logic_node_ip, "", db_user, db_password, machine_name, brand,
                            cell_phone, twilio_account_id, social_login_id, twilio_token, twilio_phone_number, moodle_password, social_login_password, img_url,
                            msgwheel_acct_id, msgwheel_user, msgwheel_pass, my_version}
                            ' ctr is the index of the new row, but the default checks below always
                            ' address row 0. They are correct when only one node is read, which
                            ' the XPath query normally ensures.
                            Dim ctr As Integer = o_user_config.Rows.Add(elem)
                            ' An empty column 6 is seeded as "<current time>~0" so that
                            ' set_config6 and get_config6_status_dont_use can split it on "~" into
                            ' a date and a run counter.
                            If o_user_config(6, 0).Value = "" Then
                                o_user_config(6, 0).Value = Now() & "~0"
                            End If
                            If o_user_config(14, 0).Value = "" Then
                                ' An empty SMTP passphrase column is filled from
                                ' soltazo_www.get_page_value. The lookup key is NEWSLETTER_LIST
                                ' wrapped in [data_key]…[/data_key].
                                o_user_config(14, 0).Value = soltazo_www.get_page_value("[data_key" & "]" & soltazo_public_variables.NEWSLETTER_LIST & "[/data_key]", "", "", 0, "appEmailSMTPPassphrase")
                            End If
                            ' Empty columns 18 and 21 get fixed literal defaults, which are
                            ' written to the file at the next save.
                            If o_user_config(18, 0).Value = "" Then
                                o_user_config(18, 0).Value = "fusion"
                            End If
                            If o_user_config(21, 0).Value = "" Then
                                o_user_config(21, 0).Value = "vindicia"
                            End If
                        End If
                    Next
                    ' Leaving the loop after the first complete pass stops further retries. This
                    ' line is reached even when the query matched no nodes, which leaves the grid
                    ' empty.
                    Exit For
                Catch ex As Exception
                    ' A failed attempt is not logged; the method only waits before the next try.
                    ' If all three attempts fail, the grid stays cleared.
                    System.Threading.Thread.Sleep(500)
                End Try
            Next try_ctr
        Catch ex As Exception
            ' This outer handler only sees errors raised outside the per-attempt Try, such as from
            ' Rows.Clear or the verbose check.
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "xml error = " & ex.ToString)
        End Try
        If LOG_LEVEL.ToUpper = "VERBOSE" Then
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "DONE Reading user_config_XML")
        End If
    End Sub

    Public Shared Sub save_configuration_xml(pth As String)
        Dim log_name As String = "user_config.settings"
        ' The XML is written to tmp.settings first and copied over the real file only after the
        ' document is complete. An exception part-way through therefore leaves the previous
        ' user_config.settings in place.
        Dim cnfg_fn As String = "tmp.settings"
        If LOG_LEVEL.ToUpper = "VERBOSE" Then
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "BEGIN Updating the user_config XML file")
        End If
        Try
            Dim xtw As XmlTextWriter = New XmlTextWriter(pth & "\" & cnfg_fn, Nothing)

            xtw.Indentation = 2

            xtw.Formatting = Formatting.Indented
            xtw.WriteStartDocument()

            ' The outer element carries the format version as an attribute. The reader's XPath
            ' skips this element because it contains another soltazo_user_config.
            xtw.WriteStartElement("soltazo_user_config")
            xtw.WriteStartAttribute("xml_version")
            xtw.WriteString(soltazo_public_variables.XML_VERSION)
            xtw.WriteEndAttribute()

            ' The inner element holds the fields, so the outer/inner nesting has to stay as it is
            ' for read_configuration_xml to find them.
            xtw.WriteStartElement("soltazo_user_config")
            xtw.WriteElementString("description", o_user_config(0, 0).Value)

            xtw.WriteElementString("appWebUsername", RijndaelSimple.Encrypt(o_user_config(1, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            Try
                ' Only this field has its own fallback: if encrypting column 2 throws, an
                ' encrypted empty string is written and the element is still present. Every other
                ' Encrypt failure goes to the outer handler.
                xtw.WriteElementString("appWebPassphrase", RijndaelSimple.Encrypt(o_user_config(2, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            Catch ex As Exception
                xtw.WriteElementString("appWebPassphrase", RijndaelSimple.Encrypt("", passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            End Try
            xtw.WriteElementString("LOG_LEVEL", o_user_config(3, 0).Value)
            ' This check uses the grid's column 3 value, not the global LOG_LEVEL.
            If o_user_config(3, 0).Value.ToUpper = "VERBOSE" Then
                soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "TRACE- extended login info.")
            End If
            xtw.WriteElementString("appWebUserAgent", RijndaelSimple.Encrypt(o_user_config(4, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("appWebDefaultURL", o_user_config(5, 0).Value)
            xtw.WriteElementString("appWebLogonURL", RijndaelSimple.Encrypt(o_user_config(6, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("appWebFirstPageURL", RijndaelSimple.Encrypt(o_user_config(7, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("appWebNewsletterList", o_user_config(8, 0).Value)
            ' Columns 9, 10, 12 and 13 are skipped, and column 24 is skipped further down. These
            ' columns have no element in the file.
            xtw.WriteElementString("appEmailSMTPUsername", o_user_config(11, 0).Value)
            xtw.WriteElementString("appEmailSMTPPassphrase", RijndaelSimple.Encrypt(o_user_config(14, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("appFileDataDirectory", o_user_config(15, 0).Value)
            xtw.WriteElementString("appFileWorkingDirectory", o_user_config(16, 0).Value)
            xtw.WriteElementString("report_smtp_server", o_user_config(17, 0).Value)
            xtw.WriteElementString("report_smtp_port", o_user_config(18, 0).Value)
            xtw.WriteElementString("appFileLogsDirectory", o_user_config(19, 0).Value)
            xtw.WriteElementString("appFileName", o_user_config(20, 0).Value)
            xtw.WriteElementString("appFileVersion", o_user_config(21, 0).Value)
            xtw.WriteElementString("appMySQLDatabaseHost", o_user_config(22, 0).Value)
            xtw.WriteElementString("appMySQLDatabaseName", o_user_config(23, 0).Value)
            ' Column 25 is stored as logic_node, but on the next read that text is replaced by the
            ' current IP address.
            xtw.WriteElementString("logic_node", o_user_config(25, 0).Value)
            xtw.WriteElementString("appMySQLDatabaseUsername", o_user_config(27, 0).Value)
            xtw.WriteElementString("appMySQLDatabasePassphrase", o_user_config(28, 0).Value)
            xtw.WriteElementString("machine_name", o_user_config(29, 0).Value)
            xtw.WriteElementString("user_agent", o_user_config(30, 0).Value)
            xtw.WriteElementString("admin_cell_phone", RijndaelSimple.Encrypt(o_user_config(31, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("twilio_account_id", RijndaelSimple.Encrypt(o_user_config(32, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("social_login_id", RijndaelSimple.Encrypt(o_user_config(33, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("twilio_token", RijndaelSimple.Encrypt(o_user_config(34, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("twilio_phone_number", RijndaelSimple.Encrypt(o_user_config(35, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("moodle_support_password", RijndaelSimple.Encrypt(o_user_config(36, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("social_login_password", RijndaelSimple.Encrypt(o_user_config(37, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("image_url", o_user_config(38, 0).Value)
            xtw.WriteElementString("msgwheel_account_id", RijndaelSimple.Encrypt(o_user_config(39, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("msgwheel_username", RijndaelSimple.Encrypt(o_user_config(40, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            xtw.WriteElementString("msgwheel_password", RijndaelSimple.Encrypt(o_user_config(41, 0).Value, passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize))
            ' Column 42 is also written as a child element named xml_version. This is separate
            ' from the outer attribute, which takes soltazo_public_variables.XML_VERSION.
            xtw.WriteElementString("xml_version", o_user_config(42, 0).Value)
            xtw.WriteEndElement()
            xtw.WriteEndElement()
            xtw.WriteEndDocument()
            xtw.Close()
            ' FileCopy overwrites the real settings file with the finished temporary file, and
            ' Kill then deletes the temporary copy.
            FileCopy(pth & "\" & cnfg_fn, pth & "\" & log_name)
            Kill(pth & "\" & cnfg_fn)
        Catch ex As Exception
            ' On failure the method only logs and waits 500 ms. Callers get no signal that the
            ' save did not happen.
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "Error-- Could not modify the user_config settings file")
            System.Threading.Thread.Sleep(500)
        End Try
        If LOG_LEVEL.ToUpper = "VERBOSE" Then
            soltazo_logger.log(soltazo_public_variables.LOG_TYPE, "COMPLETE Updating the user_config XML file")
        End If
    End Sub


    ''' <summary>
    ''' Re-reads the file, then compares the run counter stored after "~" in column 6 with the limit
    ''' in o_finger(11, 0). It returns False while the counter is below the limit and True once the
    ''' counter reaches it.
    ''' </summary>
    Public Shared Function get_config6_status_dont_use()
        Dim tmp(9) As String
        Try
            ' Re-reading clears and rebuilds o_user_config, so any unsaved edits to the grid are
            ' lost before the counter is read.
            soltazo_user_config.read_configuration_xml(APPLICATION_XML_FILE_PATH)
            ' The part after the first "~" is converted to Integer. For "<time>~3", run_count is
            ' 3, and with a limit of 5 the function returns False.
            Dim run_count As Integer = CStr(o_user_config(6, 0).Value).Split("~"c)(1)
            Dim run_limit As Integer = o_finger(11, 0).Value

            ' A limit of 3 with run_count 3 gives True, so the limit counts as reached when the
            ' two values are equal.
            If run_count < run_limit Then
                get_config6_status_dont_use = False
            Else
                get_config6_status_dont_use = True
            End If
        Catch ex As Exception
            ' Any exception, such as a missing "~" or a non-numeric counter, leaves the function
            ' with no assigned value, so it returns Nothing rather than True or False.
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Re-reads the file, advances the daily run counter in column 6 and saves it. The counter
    ''' restarts at 1 on a new calendar day and otherwise goes up by one.
    ''' </summary>
    Public Shared Sub set_config6()
        Dim now_date As Date
        Dim sav_date As Date
        Dim run_ctr As Integer
        Dim sav_dt(9) As String
        Try
            soltazo_user_config.read_configuration_xml(APPLICATION_XML_FILE_PATH)
            ' Column 6 is expected to look like "<date>~<count>", as seeded by
            ' read_configuration_xml. sav_dt(0) is the date part and sav_dt(1) the count.
            sav_dt = CStr(o_user_config(6, 0).Value).Split("~"c)
            ' The stored date text is converted implicitly to a Date. If that conversion fails,
            ' the exception is swallowed below and nothing is saved.
            now_date = FormatDateTime(sav_dt(0))
            sav_date = Now()
            ' DateDiff with DateInterval.Day counts calendar-day boundaries crossed, so a stored
            ' time late on the previous day still counts as 1 and resets the counter.
            If DateDiff(DateInterval.Day, now_date, sav_date) > 0 Then
                now_date = Now()
                run_ctr = 1
            Else
                now_date = sav_dt(0)
                ' The string count is converted and incremented, so a stored "~2" becomes 3.
                run_ctr = CInt(sav_dt(1) + 1)
            End If
            ' The stored timestamp is always replaced with the current time; only the counter
            ' depends on the day comparison above.
            o_user_config(6, 0).Value = Now() & "~" & run_ctr
            ' The save writes every column of row 0, so it also persists the defaults applied
            ' during the re-read, and any exception it raises is absorbed by the empty handler.
            soltazo_user_config.save_configuration_xml(APPLICATION_XML_FILE_PATH)

        Catch ex As Exception
        End Try
    End Sub

End Class
