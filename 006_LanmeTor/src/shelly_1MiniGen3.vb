' Newtonsoft.Json targets for a status reply: data carries an online flag and a device_status
' holding the first switch's output and the Wi-Fi station IP.
Imports Newtonsoft.Json

Public Class shelly_1MiniGen3_info

    Public data As shelly_1MiniGen3_device_data

End Class

Public Class shelly_1MiniGen3_device_data

    Public Property online As String

    Public device_status As shelly_1MiniGen3_device_status

End Class


Public Class shelly_1MiniGen3_device_status

    ''' <summary>
    ''' Maps the "switch:0" key, whose colon no VB name can hold.
    ''' </summary>
    <JsonProperty("switch:0")>
    Public switch As shelly_1MiniGen3_switch0
    Public wifi As shelly_1MiniGen3_device_status_wifi

End Class

Public Class shelly_1MiniGen3_switch0

    Public Property output As String

End Class
Public Class shelly_1MiniGen3_device_status_wifi

    Public Property sta_ip As String

End Class
