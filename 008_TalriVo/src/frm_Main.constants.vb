' The constants frm_Main reads: the watched service, its status text and the application XML file
' beside the program with its system element.
Partial Class frm_Main
    ' get_service_status returns the status name in upper case.
    Const SERVICE_RUNNING As String = "RUNNING"
    Const SERVICE_NAME As String = "SOLTAZOService"
    Const APPLICATION_XML_FILE_NAME As String = "application.xml"
    Const XML_NODE_SYSTEM As String = "system"
    Const XML_NODE_SYSTEM_ROOT_FOLDER As String = "root_folder"
    Const XML_NODE_SYSTEM_IP_ADDRESS As String = "ip_address"
    Const XML_NODE_SYSTEM_PORT As String = "port"
    Const XML_NODE_APPLICATION_LOG_LEVEL As String = "log_level"
End Class
