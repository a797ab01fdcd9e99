Imports System.IO
Imports System.Xml
Imports FensaLin
Imports Messaging.Forms2.AlertGridHolder

' The settings and inventory files under APPLICATION_XML_FILE_PATH and their grids. Each
' test writes its files in its own folder; tags that come from hidden strings are placeholders.
Public Class SettingsFilesTests
    Implements IDisposable
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "fensalin_i9_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

    Public Sub New()
        Directory.CreateDirectory(folder)
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.UPDATE_PATH = folder
        soltazo_public_variables.LOG_FILE_PATH = folder
        soltazo_public_variables.LOG_LEVEL = ""
        For Each grid As DataGridView In {NodeGrid.o_user_config, NodeGrid.o_node_list, NodeGrid.o_controller_list, NodeGrid.o_event_list, NodeGrid.o_device_specification, FensaLin.My.MyProject.Forms.frm_Data.o_category_list, FensaLin.My.MyProject.Forms.frm_Data.o_routine_data}
            grid.Rows.Clear()
        Next
        FensaLin.My.MyProject.Forms.frm_main.o_first_scan.Checked = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function enc(ByVal s As String) As String
        Return RijndaelSimple.Encrypt(s, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
    End Function

    Private Shared Function dec(ByVal s As String) As String
        Return RijndaelSimple.Decrypt(s, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
    End Function

    Private Shared Function cells(ByVal grid As DataGridView, ByVal row As Integer, ByVal ParamArray cols() As Integer) As String()
        Dim r(cols.Length - 1) As String
        For i As Integer = 0 To cols.Length - 1
            r(i) = Convert.ToString(grid(cols(i), row).Value)
        Next
        Return r
    End Function

    Private Shared Function rows(ByVal grid As DataGridView) As Integer
        Return grid.Rows.Count - If(grid.AllowUserToAddRows, 1, 0)
    End Function

    ' The settings row saved to user_config.settings (secrets encrypted) reads back into row
    ' 0; empty fields get their defaults.
    <Fact>
    Public Sub UserConfigSavesAndReadsBackRowZero()
        Dim values(42) As Object
        For c As Integer = 0 To 42
            values(c) = "v" & c
        Next
        values(3) = "INFO"
        values(18) = ""
        NodeGrid.o_user_config.Rows.Add(values)
        soltazo_user_config.save_configuration_xml(folder)

        Dim text As String = File.ReadAllText(folder & "user_config.settings")
        Assert.DoesNotContain("<appWebPassphrase>v2<", text)
        Assert.Contains("<appWebDefaultURL>v5<", text)
        Assert.False(File.Exists(folder & "tmp.settings"))

        soltazo_user_config.read_configuration_xml(folder)
        Dim same() As Integer = {0, 1, 2, 3, 4, 5, 6, 7, 8, 11, 14, 15, 16, 17, 19, 20, 21, 22, 23, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 41, 42}
        Assert.Equal(same.Select(Function(c) "" & values(c)).ToArray(), cells(NodeGrid.o_user_config, 0, same))
        Assert.Equal("fusion", NodeGrid.o_user_config(18, 0).Value)
        Assert.Equal("v40", soltazo_public_variables.MSGWHEEL_USERID)
        Assert.Equal("INFO", soltazo_public_variables.LOG_LEVEL)
    End Sub

    Private Sub save_settings(ByVal values() As Object)
        NodeGrid.o_user_config.Rows.Clear()
        NodeGrid.o_user_config.Rows.Add(values)
        soltazo_user_config.save_configuration_xml(folder)
        NodeGrid.o_user_config.Rows.Clear()
    End Sub

    ' Set_configuration_variables fills the setup controls and globals from the file;
    ' set_config6 counts today's sends and starts again at 1 on a later day.
    <Fact>
    Public Sub SetupControlsFilledAndDailyCounterBumped()
        Dim values(42) As Object
        For c As Integer = 0 To 42
            values(c) = ""
        Next
        values(1) = "ACC9"
        values(6) = Now & "~2"
        values(4) = "admin@mail.example"
        values(42) = "Eastern"
        save_settings(values)
        Dim form As frm_main = FensaLin.My.MyProject.Forms.frm_main
        generic.set_configuration_variables()
        Assert.Equal({"ACC9", "ACC9", "Eastern", "admin@mail.example", common_constants.FALSE_CONST},
                     {soltazo_public_variables.ACCOUNT_ID, form.o_diy_account_id.Text, soltazo_public_variables.TIME_ZONE_NAME, form.o_setup_admin_email_address.Text, form.o_setup_heartbeat_alerts.Text})
        Assert.Equal(20, form.o_setup_scan_delay.Items.Count)

        soltazo_user_config.set_config6()
        soltazo_user_config.read_configuration_xml(folder)
        Assert.EndsWith("~3", CStr(NodeGrid.o_user_config(6, 0).Value))

        values(6) = Now.AddDays(-1) & "~7"
        save_settings(values)
        soltazo_user_config.set_config6()
        soltazo_user_config.read_configuration_xml(folder)
        Assert.EndsWith("~1", CStr(NodeGrid.o_user_config(6, 0).Value))
    End Sub

    Private Shared Function article(ByVal ref As String, ByVal uuid As String, ByVal ip As String, ByVal ui_name As String, ByVal bridge As String, ByVal brand As String) As String
        Return "<article><controller_reference>" & ref & "</controller_reference><controller_uuid>" & uuid & "</controller_uuid><controller_tcp_ip_address>" & ip &
            "</controller_tcp_ip_address><controller_ui_name>" & enc(ui_name) & "</controller_ui_name><controller_brand>" & enc(bridge) & "</controller_brand><controller_bridge_name>" & brand &
            "</controller_bridge_name><controller_last_firmware_update_body>" & enc("fw") & "</controller_last_firmware_update_body></article>"
    End Function

    ' Controllers.xml fills o_controller_list; the Hue bridge's new address from the local
    ' bridge list is saved back and reads back the same (a bridge the list lacks keeps its own);
    ' Temp_controllers.xml replaces the table once.
    <Fact>
    Public Sub ControllersLoadAndHueAddressSavedBack()
        Dim port As Integer = free_port()
        Dim listener As System.Net.HttpListener = serve_http(port, Sub(ctx)
                                                                       Dim body = Text.Encoding.ASCII.GetBytes(If(ctx.Request.Url.AbsolutePath = "/api/nupnp", "[{""id"":""001788fffe0a"",""internalipaddress"":""127.0.0.1""}]", "[]"))
                                                                       ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                                   End Sub)
        Environment.SetEnvironmentVariable("LOCAL_HTTP_HOST", "127.0.0.1:" & port)
        Try
            File.WriteAllText(folder & "controllers.xml", "<controllers>" & article("HUE1", "001788FFFE0A", "127.0.0.9", "Hall bridge", "DEVICE_HUE", "Philips") & article("HUE2", "OTHER", "127.0.0.6", "Attic bridge", "DEVICE_HUE", "Philips") & article("ZW1", "u2", "127.0.0.8", "Z-Wave", "DEVICE_ZWAVE", "Maker") & "</controllers>")
            generic.read_controller_xml()
            Assert.Equal(3, rows(NodeGrid.o_controller_list))
            Assert.Equal({"HUE1", "001788FFFE0A", "127.0.0.1", "Hall bridge", "DEVICE_HUE", "Philips", "fw"}, cells(NodeGrid.o_controller_list, 0, 0, 1, 2, 3, 4, 5, 6))
            Assert.Equal("127.0.0.8", frm_main.ZWAVE_CONTROLLER_STATUS(2, 0))
            NodeGrid.o_controller_list.Rows.Clear()
            generic.read_controller_xml()
            Assert.Equal({"HUE1", "127.0.0.1", "HUE2", "127.0.0.6", "ZW1", "127.0.0.8", "DEVICE_ZWAVE"}, {cells(NodeGrid.o_controller_list, 0, 0, 2), cells(NodeGrid.o_controller_list, 1, 0, 2), cells(NodeGrid.o_controller_list, 2, 0, 2, 4)}.SelectMany(Function(a) a).ToArray())
        Finally
            listener.Close()
            Environment.SetEnvironmentVariable("LOCAL_HTTP_HOST", Nothing)
        End Try

        File.WriteAllText(folder & "Temp_controllers.xml", "<controllers>" & article("NEW1", "u3", "127.0.0.7", "Cellar", "DEVICE_ZWAVE", "Maker") & "</controllers>")
        generic.read_controller_update_xml()
        Assert.Equal(1, rows(NodeGrid.o_controller_list))
        Assert.Equal({"NEW1", "127.0.0.7", "Cellar", "08/01/2015 01:01 AM"}, cells(NodeGrid.o_controller_list, 0, 0, 2, 3, 7))
        Assert.False(File.Exists(folder & "Temp_controllers.xml"))
    End Sub

    ' One devices.xml CONFIG element: tags are the StringTable placeholders "s" & n.
    Private Shared Function config(ByVal name As String, ByVal ref As String, ByVal value As String, ByVal feature As String) As String
        Return "<CONFIG><s134830>" & enc(name) & "</s134830><s20567>" & enc(ref) & "</s20567><s30919>" & value & "</s30919><s135358>" & enc(feature) & "</s135358><s99089>cam</s99089></CONFIG>"
    End Function

    ' Devices.xml fills o_node_list and LAST_EMAIL_ALERT; update_OT_code.generic rewrites
    ' the matching row and saves SOLTAZO_Device_List.xml (its first save too), which holds the rows.
    <Fact>
    Public Sub DevicesLoadUpdateAndSave()
        Environment.SetEnvironmentVariable("SQL_DATABASE_FILE", folder & "soltazo.db")
        File.WriteAllText(folder & "devices.xml", "<devices>" & config("Front door", "REF1", "ON", "F1") & config("No key", " ", "OFF", "F2") & config("Porch", "REF2", "OFF", "F3") & "</devices>")
        generic.read_device_xml()
        Assert.Equal(2, rows(NodeGrid.o_node_list))
        Assert.Equal({"Front door", "REF1", "ON", "cam", "ON", "F1", "alerts@mail.example"}, cells(NodeGrid.o_node_list, 0, 0, 4, 7, 15, 16, 49, 52))
        Assert.Equal({"REF1", "REF2"}, {frm_main.LAST_EMAIL_ALERT(0, 0), frm_main.LAST_EMAIL_ALERT(1, 0)})

        File.WriteAllText(folder & "update_OT_code.generic", "<update><data_element><DATA_TYPE>Back door</DATA_TYPE><ENCRYPTED_ELEMENT_VALUE>" & enc("REF2") &
                          "</ENCRYPTED_ELEMENT_VALUE><FEATURE_VALUE>F3</FEATURE_VALUE><LONG_DESCRIPTION>Garden</LONG_DESCRIPTION></data_element></update>")
        generic.read_device_update_xml()
        Environment.SetEnvironmentVariable("SQL_DATABASE_FILE", Nothing)
        Assert.Equal({"Back door", "Garden"}, cells(NodeGrid.o_node_list, 1, 0, 23))
        Assert.False(File.Exists(folder & "update_OT_code.generic"))

        Dim doc As New XmlDocument
        doc.Load(folder & "SOLTAZO_Device_List.xml")
        Dim devices As XmlNodeList = doc.GetElementsByTagName("Device")
        Assert.Equal(2, devices.Count)
        Assert.Equal({"Front door", "REF1", "ON", "F1"}, {dec(devices(0)("IP_Address").InnerText), dec(devices(0)("OS_Type").InnerText), devices(0)("Hostname").InnerText, dec(devices(0)("LastBootUpTime").InnerText)})
        Assert.Equal({"Back door", "Garden"}, {dec(devices(1)("IP_Address").InnerText), dec(devices(1)("Service_Contract").InnerText)})
        Assert.False(File.Exists(folder & "SOLTAZO_Device_List.xml~"))
    End Sub

    ' Device_specification.xml fills o_device_specification (secrets decrypted); the save
    ' writes each row under the hidden names' placeholders, secrets encrypted.
    <Fact>
    Public Sub DeviceSpecificationReadAndSave()
        File.WriteAllText(folder & "device_specification.xml", "<specs><o_device_specification><o_strId>7</o_strId><uuid>U-1</uuid><key>" & enc("k1") & "</key><host_name>" & enc("host1") &
                          "</host_name><client_sourced_uuid>c1</client_sourced_uuid><loc_gps_lat>" & enc("45.5") & "</loc_gps_lat><last_reboot>r1</last_reboot><modified_uuid>m1</modified_uuid></o_device_specification></specs>")
        generic.read_device_specification_xml()
        Dim spec As DataGridView = NodeGrid.o_device_specification
        Assert.Equal(1, rows(spec))
        Assert.Equal({"7", "U-1", "k1", "host1", "c1", "45.5", "r1", "", "m1"}, cells(spec, 0, 0, 1, 4, 6, 14, 23, 29, 34, 35))

        frm_main.save_device_specification_xml()
        Dim doc As New XmlDocument
        doc.Load(folder & language.language_constant_58 & language.language_constant_300)
        Dim record As XmlNode = doc.DocumentElement(language.language_constant_112)
        Assert.Equal(language.language_constant_182, doc.DocumentElement.Name)
        Assert.Equal({"7", "k1", "host1", "c1", "m1"}, {record(language.language_constant_67).InnerText, dec(record(language.language_constant_98).InnerText), dec(record(language.language_constant_100).InnerText),
                                                         record(language.language_constant_108).InnerText, record(language.language_constant_189).InnerText})
    End Sub

    ' Category.xml goes through update_category_list into o_category_list and is saved back;
    ' the folder is given without a closing separator, as the program's start folder is.
    <Fact>
    Public Sub CategoriesReadSaveAndReadBack()
        Dim categories As DataGridView = FensaLin.My.MyProject.Forms.frm_Data.o_category_list
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder.TrimEnd(Path.DirectorySeparatorChar)
        File.WriteAllText(folder & "category.xml", "<category_data><category_entry><category_name>LIGHTS</category_name><subcategory_name>DIMMER</subcategory_name><category_display>Dimmers</category_display></category_entry>" &
                          "<category_entry><category_name>LIGHTS</category_name><subcategory_name>DIMMER</subcategory_name><category_display>Dim lights</category_display></category_entry>" &
                          "<category_entry><category_name>DOORS</category_name><category_display>Doors</category_display></category_entry></category_data>")
        generic.read_category_xml()
        Assert.Equal(2, rows(categories))
        Assert.Equal({"LIGHTS", "DIMMER", "Dim lights", "DOORS", "", "Doors"}, cells(categories, 0, 0, 1, 2).Concat(cells(categories, 1, 0, 1, 2)).ToArray())

        categories(2, 1).Value = "Entry doors"
        generic.save_category_xml()
        categories.Rows.Clear()
        generic.read_category_xml()
        Assert.Equal({"LIGHTS", "DIMMER", "Dim lights", "DOORS", "", "Entry doors"}, cells(categories, 0, 0, 1, 2).Concat(cells(categories, 1, 0, 1, 2)).ToArray())
    End Sub

    Private Shared Function grid_text(ByVal grid As DataGridView) As String()
        Dim all As New List(Of String)
        For r As Integer = 0 To rows(grid) - 1
            all.Add(String.Join("|", cells(grid, r, Enumerable.Range(0, grid.Columns.Count).ToArray())))
        Next
        Return all.ToArray()
    End Function

    ' Action.xml (events, actions, schedules) flattens into o_event_list; a schedule or an
    ' action linked to a device that is gone is dropped and its event's started mark cleared; the
    ' save reads back the same rows. remove_invalid_actions drops only the row whose device is gone
    ' and saves.
    <Fact>
    Public Sub ActionsReadSaveReadBackAndInvalidRemoved()
        For Each ref As String In {"DEV1", "DEV2"}
            Dim r As Integer = NodeGrid.o_node_list.Rows.Add()
            NodeGrid.o_node_list(0, r).Value = "Device " & ref
            NodeGrid.o_node_list(4, r).Value = ref
        Next
        File.WriteAllText(folder & "action.xml", "<c13a46ac1d2b8c5>" &
            "<event><Temp_ID>" & enc("E1") & "</Temp_ID><field1>" & enc("Morning") & "</field1><field2>" & enc("x") & "</field2><started>S</started><Triggered>0</Triggered><package>" & enc("GRP") & "</package><remote_pc>pc1</remote_pc>" &
            "<action><Temp_ID>" & enc("A1") & "</Temp_ID><action_id>" & enc("DEV1") & "</action_id><next_action_id>A2</next_action_id><timer_id>5</timer_id></action>" &
            "<date_time_trigger><Temp_ID>" & enc("T1") & "</Temp_ID><date_time_trigger_id>" & enc("DEV2") & "</date_time_trigger_id><time_start>" & enc("07:00") & "</time_start><run_once></run_once><repeatN /><repeatTimes /><specific_days_of_week>1,2</specific_days_of_week></date_time_trigger></event>" &
            "<event><Temp_ID>" & enc("E2") & "</Temp_ID><field1>" & enc("Night") & "</field1><field2>" & enc("y") & "</field2><started>S2</started><package>" & enc("GRP") & "</package>" &
            "<action><Temp_ID>" & enc("A3") & "</Temp_ID><action_id>" & enc("GONE") & "</action_id></action>" &
            "<date_time_trigger><Temp_ID>" & enc("T2") & "</Temp_ID><date_time_trigger_id>" & enc("GONE2") & "</date_time_trigger_id></date_time_trigger></event></c13a46ac1d2b8c5>")
        soltazo_action.read_action_xml()
        Dim events As DataGridView = NodeGrid.o_event_list
        Dim loaded() As String = grid_text(events)
        Assert.Equal(4, loaded.Length)
        Assert.Equal({"E1", "Morning", "S", "GRP", "pc1"}, cells(events, 0, 0, 1, 4, 12, 14))
        Assert.Equal({"E1", "A1", "DEV1", "A2", "5"}, cells(events, 1, 0, 15, 16, 17, 19))
        Assert.Equal({"E1", "T1", "DEV2", "07:00", "1,2", "0"}, cells(events, 2, 0, 25, 26, 37, 42, 44))
        Assert.Equal({"E2", ""}, cells(events, 3, 0, 4))

        soltazo_action.save_action_xml()
        Assert.False(File.Exists(folder & "action_temp.xml") OrElse File.Exists(folder & "action_save.xml"))
        Assert.DoesNotContain(">DEV1<", File.ReadAllText(folder & "action.xml"))
        soltazo_action.read_action_xml()
        ' E2 is left with no action or schedule, and an event without children reads back as no row.
        Assert.Equal(loaded.Take(3).ToArray(), grid_text(events))

        NodeGrid.o_node_list.Rows.RemoveAt(0) ' DEV1 is gone
        soltazo_action.remove_invalid_actions()
        Assert.Equal({loaded(0), loaded(2)}, grid_text(events))
        soltazo_action.read_action_xml()
        Assert.Equal({loaded(0), loaded(2)}, grid_text(events))
    End Sub

    ' The routine file fills o_routine_data for routines whose device exists (names from the
    ' device row) and is saved back; the saved file reads back into the same rows. A routine file
    ' that does not parse is logged and leaves the rows as they were, so a save keeps the routines.
    <Fact>
    Public Sub RoutinesReadSaveAndReadBack()
        Dim routines As DataGridView = FensaLin.My.MyProject.Forms.frm_Data.o_routine_data
        Dim r As Integer = NodeGrid.o_node_list.Rows.Add()
        NodeGrid.o_node_list(0, r).Value = "Backup PC"
        NodeGrid.o_node_list(1, r).Value = "pc-01"
        NodeGrid.o_node_list(4, r).Value = "DEV9"
        File.WriteAllText(folder & soltazo_routine.ROUTINE_XML_FILE_NAME, "<ROUTINETRANSFER><ROUTINE><ROUTINE_SESSION>DEV9</ROUTINE_SESSION><ROUTINE_SESSION_NAME>Nightly</ROUTINE_SESSION_NAME>" &
                          "<ROUTINE_COMPONENT_EXE_NAME>job.exe</ROUTINE_COMPONENT_EXE_NAME><ROUTINE_COMPONENT_PARAMETERS>-a</ROUTINE_COMPONENT_PARAMETERS><ROUTINE_SHEDULE>02:00</ROUTINE_SHEDULE>" &
                          "<ROUTINE_SESSION_ROOT_FOLDER_NAME>C:\jobs</ROUTINE_SESSION_ROOT_FOLDER_NAME><ROUTINE_PROCESS>job</ROUTINE_PROCESS></ROUTINE>" &
                          "<ROUTINE><ROUTINE_SESSION>GONE</ROUTINE_SESSION><ROUTINE_SESSION_NAME>Old</ROUTINE_SESSION_NAME></ROUTINE></ROUTINETRANSFER>")
        soltazo_routine.read_routine_xml()
        Dim loaded() As String = grid_text(routines)
        Assert.Equal({"DEV9|Backup PC|pc-01|Nightly||job.exe|-a|||||02:00|||C:\jobs|job"}, loaded)

        soltazo_routine.save_routine_xml()
        soltazo_routine.read_routine_xml()
        Assert.Equal(loaded, grid_text(routines))
        Assert.DoesNotContain("GONE", File.ReadAllText(folder & soltazo_routine.ROUTINE_XML_FILE_NAME))

        Directory.CreateDirectory(folder & "SOLTAZO")
        File.WriteAllText(folder & soltazo_routine.ROUTINE_XML_FILE_NAME, "<ROUTINETRANSFER><ROUTINE><ROUTINE_SESSION>DEV9</ROUTINE_SESSION>")
        soltazo_routine.read_routine_xml()
        Assert.Equal(loaded, grid_text(routines))
        Assert.Contains("routine.xml", File.ReadAllText(Directory.GetFiles(folder & "SOLTAZO", "*.log").Single()))
        soltazo_routine.save_routine_xml()
        soltazo_routine.read_routine_xml()
        Assert.Equal(loaded, grid_text(routines))
    End Sub

    ' Fault paths: an unreachable bridge list keeps the stored Hue address and leaves
    ' controllers.xml as it was; a broken update file changes no device and is still deleted; a
    ' missing settings file leaves the settings grid empty.
    <Fact>
    Public Sub FaultPathsKeepStoredData()
        Environment.SetEnvironmentVariable("LOCAL_HTTP_HOST", "127.0.0.1:" & free_port()) ' nothing listens there
        Dim text As String = "<controllers>" & article("HUE1", "001788FFFE0A", "127.0.0.9", "Hall bridge", "DEVICE_HUE", "Philips") & "</controllers>"
        File.WriteAllText(folder & "controllers.xml", text)
        generic.read_controller_xml()
        Environment.SetEnvironmentVariable("LOCAL_HTTP_HOST", Nothing)
        Assert.Equal("127.0.0.9", NodeGrid.o_controller_list(2, 0).Value)
        Assert.Equal(text, File.ReadAllText(folder & "controllers.xml"))

        File.WriteAllText(folder & "devices.xml", "<devices>" & config("Front door", "REF1", "ON", "F1") & "</devices>")
        generic.read_device_xml()
        File.WriteAllText(folder & "update_OT_code.generic", "<update><data_element><DATA_TYPE>Back door</DATA_TYPE><ENCRYPTED_ELEMENT_VALUE>not encrypted</ENCRYPTED_ELEMENT_VALUE><FEATURE_VALUE>F1</FEATURE_VALUE></data_element></update>")
        generic.read_device_update_xml()
        Assert.Equal("Front door", NodeGrid.o_node_list(0, 0).Value)
        Assert.False(File.Exists(folder & "update_OT_code.generic"))

        soltazo_user_config.read_configuration_xml(folder)
        Assert.Equal(0, rows(NodeGrid.o_user_config))
    End Sub
End Class
