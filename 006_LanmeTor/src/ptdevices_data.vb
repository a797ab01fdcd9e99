''' <summary>
''' Plain data holders for one device record: scalar properties on the outer class, plus two nested
''' objects for level, battery and setup readings.
''' </summary>
Public Class ptdevices_data

    Public Property id() As Integer
    Public Property device_id() As String
    Public Property device_type() As String
    Public Property title() As String
    Public Property address() As String
    Public Property status() As String
    Public Property units() As String
    Public Property wifi_signal() As String
    ''' <summary>
    ''' These are public fields, not properties, and stay Nothing until assigned, so check them
    ''' before reading their members.
    ''' </summary>
    Public device_data As ptdevices_ptdevice_data
    Public device_setup As ptdevices_ptdevice_setup

End Class

Public Class ptdevices_ptdevice_data

    Public Property percent_level() As Integer
    Public Property battery_voltage() As Double
    Public Property battery_status() As String

End Class

Public Class ptdevices_ptdevice_setup

    Public Property depth() As Double
    Public Property battery_voltage() As Double
    Public Property battery_status() As String


End Class
