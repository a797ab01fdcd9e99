' Newtonsoft.Json targets for a four-input status reply: data carries an online flag and a
' device_status with each input's state, the Wi-Fi station IP and the cloud connection.
Imports Newtonsoft.Json

Public Class shelly_i4DC_info

    Public data As shelly_i4DC_data

End Class

Public Class shelly_i4DC_data

    Public Property online As String

    Public device_status As shelly_i4DC_device_status

End Class


Public Class shelly_i4DC_device_status

    ''' <summary>
    ''' Attributes bind the keys "input:0" through "input:3", whose colons no VB name can hold, to
    ''' four separate classes of the same shape.
    ''' </summary>
    <JsonProperty("input:0")>
    Public input0 As shelly_i4DC_input0

    <JsonProperty("input:1")>
    Public input1 As shelly_i4DC_input1

    <JsonProperty("input:2")>
    Public input2 As shelly_i4DC_input2

    <JsonProperty("input:3")>
    Public input3 As shelly_i4DC_input3

    Public wifi As shelly_i4DC_wifi
    Public cloud As shelly_i4DC_cloud

End Class

Public Class shelly_i4DC_input0

    Public Property state As String

End Class

Public Class shelly_i4DC_input1

    Public Property state As String

End Class

Public Class shelly_i4DC_input2

    Public Property state As String

End Class

Public Class shelly_i4DC_input3

    Public Property state As String

End Class

Public Class shelly_i4DC_wifi

    Public Property sta_ip As String

End Class

Public Class shelly_i4DC_cloud
    ''' <summary>
    ''' Kept as text, as are the input states.
    ''' </summary>
    Public Property connected As String
End Class
