Partial Public Class soltazo_windows_service
    ' What get_service_status gives for a running service (006 scanner_tick compares with it).
    Public Const STATE_RUNNING As String = "RUNNING"
End Class
