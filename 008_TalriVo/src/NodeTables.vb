' The grid holders soltazo_general1 names: ProjectInfo.Database.NodeTables and NodeTables. Both
' hand on frm_Data's grids.
Public Class node_tables_of_frm_Data
    Public Shared ReadOnly Property o_node_list As DataGridView
        Get
            Return frm_Data.o_node_list
        End Get
    End Property

    Public Shared ReadOnly Property o_node_commands As DataGridView
        Get
            Return frm_Data.o_node_commands
        End Get
    End Property

    Public Shared ReadOnly Property o_event_list As DataGridView
        Get
            Return frm_Data.o_event_list
        End Get
    End Property
End Class

Public Class NodeTables
    Inherits node_tables_of_frm_Data
End Class

Namespace ProjectInfo.Database
    Public Class NodeTables
        Inherits node_tables_of_frm_Data
    End Class
End Namespace
