' The grid holder that the linked 005 files (soltazo_philips) name
' Messaging.Forms2.AlertGridHolder.NodeGrid: in this program it hands on frm_Data's controller grid.
Namespace Global.Messaging.Forms2.AlertGridHolder
    Public Class NodeGrid
        Public Shared ReadOnly Property o_controller_list As DataGridView
            Get
                Return Global.LanmeTor.My.Forms.frm_Data.o_controller_list
            End Get
        End Property
    End Class
End Namespace
