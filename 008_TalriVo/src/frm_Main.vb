' Runs a hidden form that starts a web server only while the service named by SERVICE_NAME reports
' as running, and ends the process once it no longer does. On load, the log level and then the
' server's root folder, IP address and port are read from the system node of the same application
' XML file. A one-minute timer then rechecks the service status. With a debugger attached, the
' status check is skipped and treated as running. A shared logger appends timestamped lines to a
' log file named after the assembly.
Imports System.Net
Imports System.IO


Public Class frm_Main
    ''' <summary>
    ''' Filled by start_web_server from the XML file and kept as text until the server is started.
    ''' </summary>
    Public root_folder As String
    Public ip_address As String
    Public port As String
    Dim svr As New Server
    ''' <summary>
    ''' Makes the start-up block in Load run only once per form instance, because it is set before
    ''' the service check.
    ''' </summary>
    Dim IsAppExiting As Boolean = False
    Private Sub frm_Main_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Minimizing and then hiding keeps the form off screen, so all work happens through Load
        ' and the timer.
        Me.WindowState = FormWindowState.Minimized
        Me.Hide()

    End Sub
    Private Sub frm_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Reset before reading, so a missing log level node leaves debug logging off; every check
        ' upper-cases the value and compares it with DEBUG.
        LOG_LEVEL = ""
        set_path("")
        get_application_log_level()
        If Not IsAppExiting Then
            IsAppExiting = True

            ' If we are running in Visual Studio, assume debug mode and pretend that the service is running
            Dim service_status As String
            If (System.Diagnostics.Debugger.IsAttached) Then
                service_status = SERVICE_RUNNING
            Else
                service_status = get_service_status(SERVICE_NAME)
            End If

            If LOG_LEVEL.ToUpper = "DEBUG" Then
                soltazo_logger.log("", "SERVICE STATUS [" & service_status)
            End If

            ' Only the exact SERVICE_RUNNING value counts, and any other status, including an
            ' empty one, ends the process immediately.
            If service_status = SERVICE_RUNNING Then
                ' 60000 ms gives one status check per minute, so the first recheck comes a minute
                ' after start-up rather than at once.
                t_scanner.Interval = 60000
                t_scanner.Enabled = True
                If LOG_LEVEL.ToUpper = "DEBUG" Then
                    soltazo_logger.log("", "Scan timer started, next scan in 60 seconds")
                End If
                If LOG_LEVEL.ToUpper = "DEBUG" Then
                    soltazo_logger.log("", "Started with the service")
                End If

                start_web_server()
            Else
                If LOG_LEVEL.ToUpper = "DEBUG" Then
                    soltazo_logger.log("", "The service is not running, aborting start up processes")
                End If

                End
            End If
        End If
    End Sub

    Private Sub start_web_server()
        ' Cleared first so that a value missing from the XML stays empty instead of keeping an
        ' earlier one.
        root_folder = ""
        ip_address = ""
        port = ""
        get_system_value(root_folder, ip_address, port)
        Dim addr As System.Net.IPAddress = System.Net.IPAddress.Parse(Me.ip_address)
        ' The port text goes through Convert.ToInt32, so "8080" becomes 8080; a failed start is
        ' logged whatever the log level.
        If svr.start(addr, Convert.ToInt32(Me.port), 100, Me.root_folder) Then
            If LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Started the web server")
        Else
            soltazo_logger.log("", "Failed to start the server")
        End If
    End Sub

    ''' <summary>
    ''' Walks every element named XML_NODE_SYSTEM and copies the inner text of matching children
    ''' into the ByRef arguments, so a later match overwrites an earlier one. Load or parse errors
    ''' are swallowed, which leaves the arguments as they were passed in.
    ''' </summary>
    Private Sub get_system_value(ByRef root_folder As Object, ByRef ip_address As Object, ByRef port As Object)
        Dim system_xml As System.Xml.XmlNodeList
        Dim system_xml_node As System.Xml.XmlNode
        Dim system_xml_file As String = APPLICATION_XML_FILE_NAME
        Try
            Dim xml_doc As New System.Xml.XmlDocument

            xml_doc.Load(APPLICATION_XML_FILE_PATH & "\" & system_xml_file)
            system_xml = xml_doc.GetElementsByTagName(XML_NODE_SYSTEM)
            For Each system_xml_node In system_xml
                If system_xml_node.NodeType <> System.Xml.XmlNodeType.XmlDeclaration Then
                    For xi As Integer = 0 To system_xml_node.ChildNodes.Count - 1
                        If system_xml_node.ChildNodes.Item(xi).Name.ToString = XML_NODE_SYSTEM_ROOT_FOLDER Then root_folder = system_xml_node.ChildNodes.Item(xi).InnerText
                        If system_xml_node.ChildNodes.Item(xi).Name.ToString = XML_NODE_SYSTEM_IP_ADDRESS Then ip_address = system_xml_node.ChildNodes.Item(xi).InnerText
                        If system_xml_node.ChildNodes.Item(xi).Name.ToString = XML_NODE_SYSTEM_PORT Then port = system_xml_node.ChildNodes.Item(xi).InnerText
                    Next
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Repeats the status check from Load; once the service stops, pending messages are pumped and
    ''' End terminates the process without the normal form closing events.
    ''' </summary>
    Private Sub t_scanner_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles t_scanner.Tick
        ' OK, confirm service is running
        Dim service_status As String
        If (System.Diagnostics.Debugger.IsAttached) Then
            service_status = SERVICE_RUNNING
        Else
            service_status = get_service_status(SERVICE_NAME)
        End If

        If LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "SERVICE STATUS [" & service_status)
        End If

        If Not service_status = SERVICE_RUNNING Then
            ' No longer running, time to shut down get out and do nothing more.
            Application.DoEvents()

            ' Logged whatever the log level, unlike the per-tick status line above.
            soltazo_logger.log("", "No longer running, time to shut down")

            End
        End If
    End Sub
    ''' <summary>
    ''' Takes the first matching log level child of each system node, so if several system nodes
    ''' exist, the last one that has the child wins.
    ''' </summary>
    Private Sub get_application_log_level()
        Dim application_xml As System.Xml.XmlNodeList
        Dim application_xml_node As System.Xml.XmlNode
        Dim application_xml_file As String = APPLICATION_XML_FILE_NAME
        If LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "Setting up Application")
        End If
        Try
            Dim xml_doc As New System.Xml.XmlDocument

            xml_doc.Load(APPLICATION_XML_FILE_PATH & "\" & application_xml_file)
            application_xml = xml_doc.GetElementsByTagName(XML_NODE_SYSTEM)
            For Each application_xml_node In application_xml
                If application_xml_node.NodeType <> System.Xml.XmlNodeType.XmlDeclaration Then
                    For x_loop As Integer = 0 To application_xml_node.ChildNodes.Count - 1
                        If application_xml_node.ChildNodes.Item(x_loop).Name.ToString = XML_NODE_APPLICATION_LOG_LEVEL Then
                            LOG_LEVEL = application_xml_node.ChildNodes.Item(x_loop).InnerText
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            If LOG_LEVEL.ToUpper = "DEBUG" Then
                soltazo_logger.log("", "Error get_application_log_level: ")
            End If

            ' On a read error the log level keeps its previous value, and start-up pauses half a
            ' second before continuing.
            Threading.Thread.Sleep(500)
        End Try
        If LOG_LEVEL.ToUpper = "DEBUG" Then
            soltazo_logger.log("", "Application log level = ")
        End If
    End Sub

End Class
Public Class soltazo_logger
    ''' <summary>
    ''' Writes "timestamp - type - message" to a log file in LOG_FILE_PATH named after the assembly,
    ''' and silently ignores any failure.
    ''' </summary>
    Public Shared Sub log(ByVal log_type As Object, ByVal msg As Object)
        Try
            Dim log_file As String
            Dim objWriter As System.IO.StreamWriter
            ' InStr is 1-based, so the -1 keeps everything before the marker. For
            ' "abc</\">x", InStr is 4 and "abc" is kept.
            If InStr(CStr(msg), "</"">") > 0 Then
                msg = CStr(msg).Substring(0, InStr(CStr(msg), "</"">") - 1)
            End If


            log_file = LOG_FILE_PATH & "\" & My.Application.Info.AssemblyName & ".log"

            ' Dir returns an empty string when no file matches, so an existing log is appended to
            ' and a missing one is created.
            If Dir(log_file) <> "" Then
                objWriter = IO.File.AppendText(log_file)
            Else
                objWriter = IO.File.CreateText(log_file)
            End If
            objWriter.WriteLine(Now & " - " & log_type & " - " & msg)
            ' Closing after each line flushes it and releases the file for the next call.
            objWriter.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
