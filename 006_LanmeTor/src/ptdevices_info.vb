''' <summary>
''' Wraps a single ptdevices_data value in a public data field.
''' </summary>
Public Class ptdevices_info

    Public data As ptdevices_data

End Class
