' Newtonsoft.Json targets for a status reply: data holds an online flag and a device_status with
' the switch output and the Wi-Fi station IP.
Imports Newtonsoft.Json

Public Class shelly_1Gen3_info

    Public data As shelly_1Gen3_data

End Class

Public Class shelly_1Gen3_data

    Public Property online As String

    ''' <summary>
    ''' Typed with the 1PMGen3 status class, whose switch also carries power and energy fields.
    ''' </summary>
    Public device_status As shelly_1PMGen3_device_status

End Class

Public Class shelly_1Gen3_device_status

    <JsonProperty("switch:0")>
    Public switch As shelly_1Gen3_switch0
    Public wifi As shelly_1Gen3_wifi

End Class

Public Class shelly_1Gen3_switch0

    Public Property output As String

End Class


Public Class shelly_1Gen3_wifi

    Public Property sta_ip As String

End Class
