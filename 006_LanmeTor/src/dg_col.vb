''' <summary>
''' Marks kept in the node grid's cells: true_value flags a node (column 51) and is the flag handed
''' to get_url_content; s_completed marks an acknowledged action.
''' </summary>
Public Class dg_col
    Public Shared true_value As String = "T"
    Public Shared s_completed As String = "COMPLETED"
End Class
