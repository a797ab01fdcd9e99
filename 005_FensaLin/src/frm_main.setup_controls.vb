' Declares, as one part of the main form class, the setup controls for message token counts,
' distribution lists, alert targets, speaker and camera choices, admin contact and network
' details, and the ffmpeg executable name. WithEvents lets methods with Handles clauses in other
' parts of frm_main receive these controls' events.
Imports System
Imports System.IO.Compression
Imports System.Net.NetworkInformation
Imports System.Web
Imports System.Net.WebClient
Imports System.ServiceProcess
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Twilio
Imports Twilio.Rest.Api.V2010.Account

Imports System.Security.AccessControl
Imports System.Data.Odbc

Partial Public Class frm_main
    Inherits Form
    Friend WithEvents Label164 As Label
    ''' <summary>
    ''' Token counts are held in TextBox fields, so their values are strings and must be converted
    ''' before any arithmetic.
    ''' </summary>
    Friend WithEvents o_setup_sms_token_count As TextBox
    Friend WithEvents Label166 As Label
    Friend WithEvents o_setup_mms_token_count As TextBox
    Friend WithEvents Label165 As Label
    Friend WithEvents o_setup_voice_token_count As TextBox
    Friend WithEvents o_setup_email_dlist As ComboBox
    Friend WithEvents o_setup_sms_mms_dlist As ComboBox
    Friend WithEvents o_setup_voice_dlist As ComboBox
    Friend WithEvents o_setup_alert_sms_mms As TextBox
    Friend WithEvents o_setup_alert_voice As TextBox
    Friend WithEvents o_setup_alert_email As TextBox
    Friend WithEvents o_setup_default_speaker As ComboBox
    Friend WithEvents o_setup_rapid_camera_scan As ComboBox
    Friend WithEvents Label45 As Label
    Friend WithEvents event_criteria As ComboBox
    Friend WithEvents msgwheel_password As TextBox
    Friend WithEvents msgwheel_userid As TextBox
    Friend WithEvents admin_email_address As TextBox
    Friend WithEvents o_diy_account_id As TextBox
    Friend WithEvents o_uuid As TextBox
    Friend WithEvents admin_cell_phone As TextBox
    Friend WithEvents o_admin_ip_address As TextBox
    Friend WithEvents o_setup_webserver_ip_address As TextBox
    Friend WithEvents o_setup_ffmpeg_exe_name As TextBox

    ''' <summary>
    ''' Pairs an integer position with its text; as a Structure it is copied by value.
    ''' </summary>
    Private Structure ConfigEntry
        Public Index As Integer
        Public Text As String
    End Structure
End Class
