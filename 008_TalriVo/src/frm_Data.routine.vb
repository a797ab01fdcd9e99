' The routine grid that 005's soltazo_routine reads and fills (16 columns: session, component and
' add-in names and parameters, schedule, root folder, process), built like the designer's grids.
Partial Class frm_Data
    Friend WithEvents o_routine_data As System.Windows.Forms.DataGridView = new_routine_grid()

    Private Shared Function new_routine_grid() As System.Windows.Forms.DataGridView
        Dim grid As New System.Windows.Forms.DataGridView
        grid.Name = "o_routine_data"
        grid.AllowUserToAddRows = False
        For c As Integer = 0 To 15
            grid.Columns.Add("o_routine_column" & c, "")
        Next
        Return grid
    End Function
End Class
