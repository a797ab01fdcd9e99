' The routine file's name and the element of one routine, which soltazo_routine reads and writes.
Partial Public Class soltazo_routine
    Public Const ROUTINE_XML_FILE_NAME As String = "routine.xml"
    Public Const _ROUTINE_XML_SESSION_NODE As String = "ROUTINE"
End Class
