' The Hue bridge's JSON replies as soltazo_philips and frm_main read them: /api/<user>/lights and
' /sensors entries (keyed by id) and the reply to a new user.
Public Class philips_hue_light_data
    Public Property name As String
    Public Property uniqueid As String
    Public Property type As String
    Public Property manufacturername As String
    Public Property modelid As String
    Public Property state As philips_hue_state
End Class

Public Class philips_hue_state
    Public Property [on] As String
    Public Property reachable As String
    Public Property bri As String
    Public Property presence As String
    Public Property lightlevel As String
    Public Property temperature As String
End Class

Public Class philips_hue_config
    Public Property reachable As String
    Public Property battery As String
End Class

Public Class philips_hue_swupdate
    Public Property lastinstall As String
End Class

Public Class philips_hue_motion_data
    Public Property name As String
    Public Property uniqueid As String
    Public Property type As String
    Public Property state As philips_hue_state
    Public Property config As philips_hue_config
    Public Property swupdate As philips_hue_swupdate
End Class

Public Class philips_hue_motion_temperature_data
    Inherits philips_hue_motion_data
End Class

Public Class philips_hue_motion_lightlevel_data
    Inherits philips_hue_motion_data
End Class

Public Class philips_hue_user_data_container
    Public Property SUCCESS As philips_hue_user_data
End Class

Public Class philips_hue_user_data
    Public Property USERNAME As String
End Class

' The device classes GetHueSensorState matches (upper case, as the Hue replies name them).
Public Class P_UL
    Public Class BARC_OBJ
        Public Const device_light As String = "LIGHT"
        Public Const device_light_2 As String = "TEMPERATURE"
        Public Const device_socket As String = "LIGHTLEVEL"
        Public Const device_socket_2 As String = "BATTERY"
        Public Const device_motion As String = "OCCUPANCY"
        Public Const device_temp As String = "ZLLTEMPERATURE"
        Public Const device_lightlevel As String = "ZLLLIGHTLEVEL"
    End Class
End Class
