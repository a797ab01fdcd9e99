' Newtonsoft.Json targets for a sensor status reply: data carries an online flag and a
' device_status with humidity, battery, temperature, Wi-Fi IP and cloud connection parts.
Imports Newtonsoft.Json

Public Class shelly_HTGen3_info

    Public data As shelly_HTGen3_device_data

End Class

Public Class shelly_HTGen3_device_data

    Public Property online As String

    Public device_status As shelly_HTGen3_device_status

End Class


Public Class shelly_HTGen3_device_status

    ''' <summary>
    ''' These attributes map keys such as "humidity:0", whose colons no VB field name can hold.
    ''' </summary>
    <JsonProperty("humidity:0")>
    Public humidity As shelly_HTGen3_device_status_humidity

    <JsonProperty("devicepower:0")>
    Public devicepower As shelly_HTGen3_device_status_devicepower

    <JsonProperty("temperature:0")>
    Public temperature As shelly_HTGen3_device_status_temperature

    Public wifi As shelly_HTGen3_device_status_wifi
    Public cloud As shelly_HTGen3_device_cloud

End Class

Public Class shelly_HTGen3_device_status_humidity

    ''' <summary>
    ''' Humidity binds as a Double, while the battery percent and temperatures below stay text.
    ''' </summary>
    Public Property rh As Double

End Class

Public Class shelly_HTGen3_device_status_devicepower

    Public battery As shelly_HTGen3_device_status_battery

End Class

Public Class shelly_HTGen3_device_status_battery

    Public Property percent As String

End Class


Public Class shelly_HTGen3_device_status_temperature

    ''' <summary>
    ''' Temperature arrives in both Celsius and Fahrenheit, and each is kept as text.
    ''' </summary>
    Public Property tC As String

    Public Property tF As String

End Class

Public Class shelly_HTGen3_device_status_wifi

    Public Property sta_ip As String

End Class

Public Class shelly_HTGen3_device_cloud
    Public Property connected As String
End Class
