' Holds process-wide shared state: the current contact, user and site identifiers as strings, plus
' a colour palette for buttons, panels, tabs, status bar, dropdowns and device panels. Every
' member is Shared, so all callers read and write the same values.
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Management
Imports Newtonsoft.Json.Linq
Imports Twilio.Rest.Api.V2010.Account
Imports System.Drawing.Imaging
Imports System.Security.Cryptography

Partial Public Class generic
    ''' <summary>
    ''' The session identifiers stay Nothing until assigned.
    ''' </summary>
    Public Shared session_contact_id As String
    Public Shared session_userid As String
    Public Shared session_site_id As String
    Public Shared button_background_updated As System.Drawing.Color = Color.Red
    ''' <summary>
    ''' FromHtml parses each hex string into a colour once, when the class's shared fields are
    ''' initialised.
    ''' </summary>
    Public Shared button_background_selected As System.Drawing.Color = ColorTranslator.FromHtml("#C5C3C3")
    Public Shared button_background_normal As System.Drawing.Color = ColorTranslator.FromHtml("#3d4855")
    Public Shared panel_background_normal As System.Drawing.Color = ColorTranslator.FromHtml("#37414e")
    Public Shared tab_body_background_normal As System.Drawing.Color = Color.AliceBlue
    Public Shared tab_background_normal As System.Drawing.Color = Color.AliceBlue
    Public Shared statusbar_background_normal As System.Drawing.Color = Color.WhiteSmoke
    Public Shared dropdown_list_background_normal As System.Drawing.Color = Color.Chocolate
    Public Shared device_panel_background As System.Drawing.Color = ColorTranslator.FromHtml("#4D5661")
End Class
