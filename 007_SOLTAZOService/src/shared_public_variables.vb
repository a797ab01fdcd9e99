''' <summary>
''' Holds shared settings for the whole process: a log type, the log folder, XML and update paths,
''' certificate and signing-tool paths, two button colours and one shared Random instance.
''' </summary>
Public Class shared_public_variables
    Public Shared LOG_TYPE As String
    Public Shared LOG_FILE_PATH As String
    Public Shared APPLICATION_XML_FILE_PATH As String
    Public Shared UPDATE_PATH As String
    Public Shared CERTIFICATE_PATH As String = "software_certificate/drabevia.pfx"
    Public Shared SIGNTOOL As String = "setup/signtool.exe"
    Public Shared button_background_updated As System.Drawing.Color = System.Drawing.Color.Red
    Public Shared button_background_normal As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml("#2DB9C1")
    Public Shared RND As New Random()

End Class
