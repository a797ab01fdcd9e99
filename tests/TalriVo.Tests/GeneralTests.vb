Imports System.IO
Imports System.Xml

Public Class GeneralTests
    Private Function node_values(ByVal refid As String) As Object()
        Dim v(62) As Object
        For c As Integer = 0 To 62
            v(c) = "v" & c
        Next
        v(4) = refid
        Return v
    End Function

    Private Function decrypt(ByVal s As String) As String
        Return RijndaelSimple.Decrypt(s, encryption_variables.passPhrase, encryption_variables.saltValue, encryption_variables.hashAlgorithm, encryption_variables.passwordIterations, encryption_variables.initVector, encryption_variables.keySize)
    End Function

    ' Add_node_list_record fills o_node_list; save_console_node_status_xml writes the row of
    ' refid only while the named process runs.
    <Fact>
    Public Sub Node_status_xml_is_written_while_the_process_runs()
        soltazo_public_variables.LOG_LEVEL = ""
        Dim folder As String = temp_folder()
        soltazo_public_variables.UPDATE_PATH = folder & "/"
        Dim v As Object() = node_values("site/7")
        GetType(soltazo_general1).GetMethod("add_node_list_record").Invoke(Nothing, v)
        Dim grid As DataGridView = ProjectInfo.Database.NodeTables.o_node_list
        Assert.Equal("v62", grid(62, 0).Value)

        soltazo_general1.save_console_node_status_xml("site/7", soltazo_public_variables.UPDATE_PATH, "g1")
        Assert.Empty(Directory.GetFiles(folder))

        Dim helper As String = Path.Combine(folder, soltazo_constants.c_ss6OVFZiILqRWRaotfPgkI)
        File.Copy("/bin/sleep", helper)
        Dim p As Process = Process.Start(helper, "30")
        Try
            soltazo_general1.save_console_node_status_xml("site/7", soltazo_public_variables.UPDATE_PATH, "g1")
        Finally
            p.Kill()
        End Try
        Dim written As String = Directory.GetFiles(folder, soltazo_constants.c_dqfzJHe7SGAzJEU1iHNP & "*").Single()
        Assert.Contains(soltazo_constants.c_qxn0ToathUBd9z7rOIRR & "g1", written)
        Dim doc As New XmlDocument
        doc.Load(written)
        Dim node As XmlNode = doc.DocumentElement(soltazo_constants.c_wQW0A0fDaZOVpT76KGAA)
        Assert.Equal("site/7", decrypt(node(soltazo_constants.c_esmOcDy62xPtV75EY1qL).InnerText))
        Assert.Equal("v15", decrypt(node(soltazo_constants.c_W1ohY1pkFO2i5Pksrt0T).InnerText))
    End Sub

    ' The command row of a maker, model and class; no match leaves the values alone.
    <Fact>
    Public Sub Operand_and_commands_come_from_the_matching_row()
        Dim grid As DataGridView = ProjectInfo.Database.NodeTables.o_node_commands
        grid.Rows.Add("1", "", "Acme", "M1", "SWITCH", "", "", "", "", "", "ops", "opts", "on", "on,off")
        Dim operand As String = "-", opt As String = "-", status As String = "-", default_status As String = "-"
        soltazo_general1.get_operand_and_commands(" acme", "m1 ", "switch", operand, opt, status, default_status)
        Assert.Equal({"ops", "opts", "on,off", "on"}, {operand, opt, status, default_status})
        operand = "-"
        soltazo_general1.get_operand_and_commands("acme", "m2", "switch", operand, opt, status, default_status)
        Assert.Equal("-", operand)
    End Sub

    ' Get_http_status and check_cloud_status against a local server.
    <Fact>
    Public Sub Http_and_cloud_status_read_a_local_server()
        Dim port As Integer = free_port()
        Dim listener = start_status_server(port)
        Try
            Assert.Equal("200", soltazo_general1.get_http_status("http://127.0.0.1:" & port & "/status" & vbLf))
            Assert.Equal("0", soltazo_general1.get_http_status("http://127.0.0.1:" & port & "/missing"))
            Environment.SetEnvironmentVariable("CLOUD_STATUS_HOST", "127.0.0.1:" & port)
            soltazo_general1.check_cloud_status()
            Assert.Equal(0, soltazo_public_variables.CLOUD_STATUS)
            Environment.SetEnvironmentVariable("CLOUD_STATUS_HOST", "127.0.0.1:" & free_port())
            soltazo_general1.check_cloud_status()
            Assert.Equal(-1, soltazo_public_variables.CLOUD_STATUS)
        Finally
            Environment.SetEnvironmentVariable("CLOUD_STATUS_HOST", Nothing)
            listener.Stop()
        End Try
    End Sub

    ' Create_folders, save_json_file and save_controller_xml write under the application folder.
    <Fact>
    Public Sub Folders_json_and_controllers_are_written()
        Dim folder As String = temp_folder()
        soltazo_public_variables.APPLICATION_XML_FILE_PATH = folder
        soltazo_public_variables.LOG_FILE_PATH = folder & "\logs"
        File.WriteAllText(Path.Combine(folder, "0111_events_schema.xml"), "<schema/>")
        soltazo_general1.create_folders()
        Assert.Equal(13, Directory.GetDirectories(folder).Length)
        Assert.True(File.Exists(Path.Combine(folder, "0000_manual", "0111_events_schema.xml")))

        soltazo_general1.save_json_file("{""lights"":1}", "philips-hue-data.json")
        Assert.Equal("{""lights"":1}", File.ReadAllText(Path.Combine(folder, "philips-hue-data.json")).Trim())

        Dim grid As DataGridView = TalriVo.My.MyProject.Forms.frm_Data.o_controller_list
        grid.Rows.Add("ref1", "uuid1", "127.0.0.1", "Hall", "DEVICE_HUE", "bridge", "fw", "08/01/2015 01:01 AM")
        soltazo_general1.save_controller_xml()
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(folder, "controllers.xml"))
        Dim article As XmlNode = doc.GetElementsByTagName("article").Cast(Of XmlNode).Single()
        Assert.Equal("127.0.0.1", article("controller_tcp_ip_address").InnerText)
        Assert.Equal("DEVICE_HUE", decrypt(article("controller_brand").InnerText))
        Assert.Equal("bridge", article("controller_bridge_name").InnerText)
    End Sub
End Class
