' Newtonsoft.Json targets for a button device status: data carries an online flag and a
' device_status with a battery value, the Wi-Fi IP under wifi_sta, and an inputs array.
Imports Newtonsoft.Json

Public Class shelly_button1_info

    Public data As shelly_button1_device_data

End Class

Public Class shelly_button1_device_data

    Public Property online As String

    Public device_status As shelly_button1_device_status

End Class


Public Class shelly_button1_device_status

    Public bat As shelly_button1_device_status_battery
    Public wifi_sta As shelly_button1_device_status_wifi
    Public inputs As shelly_button1_device_status_inputs()

End Class

Public Class shelly_button1_device_status_battery

    Public Property value As String

End Class


Public Class shelly_button1_device_status_wifi

    Public Property ip As String

End Class

Public Class shelly_button1_device_status_inputs

    ''' <summary>
    ''' Renamed by attribute because Event is a VB keyword; the JSON key stays "event".
    ''' </summary>
    <JsonProperty("event")>
    Public button_event As String

    Public Property event_count As Integer

End Class
