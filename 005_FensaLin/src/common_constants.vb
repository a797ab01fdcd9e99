' The readable setting values generic.set_configuration_variables fills the setup controls with.
Public Class common_constants
    Public Const TRUE_CONST As String = "TRUE"
    Public Const FALSE_CONST As String = "FALSE"
    Public Const NO_VALUE As String = "NO_VALUE"
    Public Const DEFAULT_SCAN_DELAY As String = "5"
    Public Const DEFAULT_LOG_LEVEL As String = "INFO"
    Public Const DEFAULT_EMAIL_PER_ALERT As String = "10"
    Public Const DEFAULT_CAMERA_ALERT_MIN As String = "5"
    Public Const DEFAULT_CAMERA_ALERTS As String = "5"
    Public Const DEFAULT_ZWAVE_CONTROLLER As String = "DEFAULT_ZWAVE_CONTROLLER"
End Class
