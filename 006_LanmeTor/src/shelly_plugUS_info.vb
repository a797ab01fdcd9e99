' Newtonsoft.Json targets for a plug status reply: data carries an online flag and a device_status
' with the Wi-Fi IP and a first switch giving output, active power and total energy.
Imports Newtonsoft.Json

Public Class shelly_plugUS_info

    Public data As shelly_plugUS_device_data

End Class

Public Class shelly_plugUS_device_data

    Public Property online As String

    Public device_status As shelly_plugUS_device_status

End Class


Public Class shelly_plugUS_device_status

    Public Property plugUS As String
    Public wifi As shelly_plugUS_device_status_wifi

    ''' <summary>
    ''' Maps "switch:0", whose colon no VB name allows; its readings stay text.
    ''' </summary>
    <JsonProperty("switch:0")>
    Public switch0 As shelly_plugUS_device_status_switch0


End Class

Public Class shelly_plugUS_device_status_wifi

    Public Property sta_ip As String

End Class

Public Class shelly_plugUS_device_status_switch0

    Public aenergy As shelly_plugUS_device_status_switch0_aenergy
    Public Property output As String
    Public Property apower As String


End Class

Public Class shelly_plugUS_device_status_switch0_aenergy

    Public Property total As String

End Class
