' Holds application-wide shared settings: button colours, the log, XML, update and signing paths,
' and one Random instance reused by every caller.
Imports System.Drawing
Public Class shared_public_variables
    Public Shared button_background_updated As Color = Color.Red       ' used when the button is updated
    Public Shared button_background_normal As Color = ColorTranslator.FromHtml("#FFFFFF")

    Public Shared LOG_TYPE As String
    ''' <summary>
    ''' Filled by shared_logger.log on first use while it is still empty.
    ''' </summary>
    Public Shared LOG_FILE_PATH As String
    Public Shared APPLICATION_XML_FILE_PATH As String
    Public Shared UPDATE_PATH As String
    Public Shared CERTIFICATE_PATH As String = "c:\certificates\certificate.pfx"
    Public Shared SIGNTOOL As String = "C:\Users\builduser\AppData\Local\Microsoft\ClickOnce Application Publishing\Updates\SignTool\signtool.exe"

    Public Shared RND As Random = New Random()

End Class
