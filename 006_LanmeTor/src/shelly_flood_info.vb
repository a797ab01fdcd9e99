''' <summary>
''' Classes shaped like a flood sensor status reply: data has an online flag and a device_status
''' with temperature value and units, a flood flag, the Wi-Fi IP and a battery value. Every reading
''' is a string for callers to convert.
''' </summary>
Public Class shelly_flood_info

    Public data As shelly_flood_device_data

End Class

Public Class shelly_flood_device_data

    Public Property online As String

    Public device_status As shelly_flood_device_status

End Class


Public Class shelly_flood_device_status

    Public tmp As shelly_flood_device_status_tmp
    Public Property flood As String
    Public wifi_sta As shelly_flood_device_status_wifi
    Public bat As shelly_flood_device_status_battery

End Class

Public Class shelly_flood_device_status_battery

    Public Property value As String

End Class


Public Class shelly_flood_device_status_wifi

    Public Property ip As String

End Class

Public Class shelly_flood_device_status_tmp

    Public Property value As String
    Public Property units As String

End Class
