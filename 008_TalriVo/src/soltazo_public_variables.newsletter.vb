' Members that 005_FensaLin reads from soltazo_public_variables and the class's file lacks.
Partial Public Class soltazo_public_variables
    ''' <summary>The newsletter list key that soltazo_user_config reads the default uuid under.</summary>
    Public Shared NEWSLETTER_LIST As String = ""
End Class
