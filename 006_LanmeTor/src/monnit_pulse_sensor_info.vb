''' <summary>
''' Holds a method string and a monnit_pulse_sensor_result as plain public data.
''' </summary>
Public Class monnit_pulse_sensor_info

    Private mmethod As String
    Public Property method As String
        Get
            method = mmethod
        End Get
        Set(ByVal value As String)
            mmethod = value
        End Set
    End Property
    Public result As monnit_pulse_sensor_result

End Class
