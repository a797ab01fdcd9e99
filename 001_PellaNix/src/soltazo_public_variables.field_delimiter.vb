' The member of soltazo_public_variables (linked from 008_TalriVo) that only this part reads.
Partial Public Class soltazo_public_variables
    ' Separates the two halves of get_camera_info's search terms, as "~" separates the two halves
    ' of the program's argument.
    Public Shared FIELD_DELIMITER As String = "~"
End Class
