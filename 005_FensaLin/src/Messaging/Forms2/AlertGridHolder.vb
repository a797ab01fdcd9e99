' The grid holder the files name Messaging.Forms2.AlertGridHolder.NodeGrid (imported as a type, used
' as an alias and as an object in With): each Shared member hands on the grid of frm_Data, the one
' grid store. Forms2.AppInfo.Info is the program's own My.Application.Info.
Namespace Global.Messaging.Forms2.AlertGridHolder
    Public Class NodeGrid
        Inherits Form

        Public Shared ReadOnly Property o_node_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_node_list
            End Get
        End Property

        Public Shared ReadOnly Property o_device_command_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_device_command_list
            End Get
        End Property

        Public Shared ReadOnly Property o_event_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_event_list
            End Get
        End Property

        Public Shared ReadOnly Property o_email_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_email_list
            End Get
        End Property

        Public Shared ReadOnly Property o_config_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_config_list
            End Get
        End Property

        Public Shared ReadOnly Property o_log_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_log_list
            End Get
        End Property

        Public Shared ReadOnly Property o_controller_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_controller_list
            End Get
        End Property

        Public Shared ReadOnly Property o_category_list As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_category_list
            End Get
        End Property

        Public Shared ReadOnly Property o_user_config As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_user_config
            End Get
        End Property

        Public Shared ReadOnly Property o_finger As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_finger
            End Get
        End Property

        Public Shared ReadOnly Property o_device_specification As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_device_specification
            End Get
        End Property

        Public Shared ReadOnly Property o_node_commands As DataGridView
            Get
                Return Global.FensaLin.My.Forms.frm_Data.o_node_commands
            End Get
        End Property

        Public Shared ReadOnly Property event_save_list As ListBox
            Get
                Return Global.FensaLin.My.Forms.frm_Data.event_save_list
            End Get
        End Property

        Public Shared ReadOnly Property msgwheel_distribution_lists As ComboBox
            Get
                Return Global.FensaLin.My.Forms.frm_Data.msgwheel_distribution_lists
            End Get
        End Property
    End Class
End Namespace

Namespace Global.Messaging.Forms2
    Public Class AppInfo
        Public Shared ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
            Get
                Return Global.FensaLin.My.Application.Info
            End Get
        End Property
    End Class
End Namespace
