' Newtonsoft.Json targets for a status reply: data carries an online flag and a device_status
' whose first switch reports output, active power, voltage and an energy counter.
Imports Newtonsoft.Json

Public Class shelly_1PMGen3_info

    Public data As shelly_1PMGen3_data

End Class

Public Class shelly_1PMGen3_data

    Public Property online As String

    Public device_status As shelly_1PMGen3_device_status

End Class

Public Class shelly_1PMGen3_device_status

    <JsonProperty("switch:0")>
    Public switch As shelly_1PMGen3_switch0
    Public wifi As shelly_1PMGen3_wifi

End Class

Public Class shelly_1PMGen3_switch0

    Public aenergy As shelly_1PMGen3_aenergy
    Public Property output As String
    Public Property apower As String
    Public Property voltage As String

End Class


Public Class shelly_1PMGen3_aenergy

    ''' <summary>
    ''' Only minute_ts binds as a number; total, like the switch readings, stays text for callers to
    ''' convert.
    ''' </summary>
    Public Property minute_ts As Double
    Public Property total As String
End Class

Public Class shelly_1PMGen3_wifi

    Public Property sta_ip As String

End Class
