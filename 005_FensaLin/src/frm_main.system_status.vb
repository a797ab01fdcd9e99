' Copies global enable flags from soltazo_public_variables into the grid frm_Data.o_config_list,
' and copies category values onto matching rows of frm_Data.o_node_list. Each status routine turns
' a Boolean into "Enabled" or "Disabled". It writes that text into column 1 of the first row whose
' column 0 holds the matching label, then sets column 2 of that row to "Not Reported". Log lines
' about enabling or disabling are skipped while o_first_scan is checked. Each routine writes
' "Started" and "Completed" log entries only when LOG_LEVEL equals DEBUG, ignoring case.
Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caption of the selected tab names the system in the "System disabled" log message.
    ''' </summary>
    Friend WithEvents o_tabcontrol As System.Windows.Forms.TabControl
    ''' <summary>
    ''' While checked, the enable and disable log messages are not written.
    ''' </summary>
    Friend WithEvents o_first_scan As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Updates only the "System Enabled" row, using the same steps as the first section of
    ''' system_status_changed.
    ''' </summary>
    Public Sub system_armed_status_changed()

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Started")

        Try
            Dim o_value As String = ""

            If soltazo_public_variables.SYSTEM_ENABLED = True Then
                o_value = "Enabled"
                If o_first_scan.Checked = False Then soltazo_logger.log("", "System enabled.")
            Else
                o_value = "Disabled"
                If o_first_scan.Checked = False Then soltazo_logger.log("", "System disabled for system: " & o_tabcontrol.SelectedTab.Text & ".")
            End If

            ' With zero rows the loop body never runs and nothing is written. Rows with an empty
            ' label are skipped, and Exit For stops at the first match, so any later row with the
            ' same label is left unchanged.
            For o_row As Integer = 0 To frm_Data.o_config_list.Rows.Count - 1

                If frm_Data.o_config_list.Item(0, o_row).Value <> "" Then
                    If frm_Data.o_config_list.Item(0, o_row).Value = "System Enabled" Then
                        frm_Data.o_config_list.Item(1, o_row).Value = o_value
                        ' Column 2 is set on every call, even when column 1 already held the same
                        ' text.
                        frm_Data.o_config_list.Item(2, o_row).Value = "Not Reported"
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ' A failure in the grid loop or the logging is passed to
            ' soltazo_trycatch.try_catch_error along with the account, the admin email, the cloud
            ' status setting and the global error counters.
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, "Started", ex.ToString)
        End Try

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Completed")

    End Sub

    ''' <summary>
    ''' Refreshes four config rows in this order: System Enabled, System Alerts Enabled, System
    ''' Events Enabled and System Cameras Enabled. Each section has its own Try, so a failure in one
    ''' still lets the later ones run. Only the first section reports its errors; the other three
    ''' discard theirs.
    ''' </summary>
    Public Sub system_status_changed()

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Started")

        '   System Enabled
        Dim o_value As String = ""
        ' o_value is shared by all four sections, and each section assigns it before using it.
        Try
            If soltazo_public_variables.SYSTEM_ENABLED = True Then
                o_value = "Enabled"
                If o_first_scan.Checked = False Then soltazo_logger.log("", "System enabled.")
            Else
                o_value = "Disabled"
                If o_first_scan.Checked = False Then soltazo_logger.log("", "System disabled for system: " & o_tabcontrol.SelectedTab.Text & ".")
            End If

            For o_row As Integer = 0 To frm_Data.o_config_list.Rows.Count - 1

                If frm_Data.o_config_list.Item(0, o_row).Value <> "" Then
                    If frm_Data.o_config_list.Item(0, o_row).Value = "System Enabled" Then
                        frm_Data.o_config_list.Item(1, o_row).Value = o_value
                        frm_Data.o_config_list.Item(2, o_row).Value = "Not Reported"
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            soltazo_trycatch.try_catch_error(soltazo_public_variables.ACCOUNT_ID, o_setup_admin_email_address.Text, o_cloud_status.Checked, soltazo_public_variables.CRITICAL_ERROR_COUNT, soltazo_public_variables.ERROR_COUNT, soltazo_public_variables.ERROR_TIME, "", Err.Number, Err.Description, "Started", ex.ToString)
        End Try

        '   Alerts Enabled
        Try
            ' For example, if ALERTS_ENABLED is False, "Disabled" goes into column 1 of the
            ' "System Alerts Enabled" row.
            If soltazo_public_variables.ALERTS_ENABLED = True Then
                o_value = "Enabled"
            Else
                o_value = "Disabled"
            End If

            For o_row As Integer = 0 To frm_Data.o_config_list.Rows.Count - 1

                If frm_Data.o_config_list.Item(0, o_row).Value <> "" Then
                    If frm_Data.o_config_list.Item(0, o_row).Value = "System Alerts Enabled" Then
                        frm_Data.o_config_list.Item(1, o_row).Value = o_value
                        frm_Data.o_config_list.Item(2, o_row).Value = "Not Reported"
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        '   Events Enabled
        Try
            If soltazo_public_variables.EVENTS_ENABLED = True Then
                o_value = "Enabled"
            Else
                o_value = "Disabled"
            End If

            For o_row As Integer = 0 To frm_Data.o_config_list.Rows.Count - 1

                If frm_Data.o_config_list.Item(0, o_row).Value <> "" Then
                    If frm_Data.o_config_list.Item(0, o_row).Value = "System Events Enabled" Then
                        frm_Data.o_config_list.Item(1, o_row).Value = o_value
                        frm_Data.o_config_list.Item(2, o_row).Value = "Not Reported"
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


        '   Cameras Enabled
        Try
            ' Both branches send the same "Processor is starting up..." text to
            ' ExecuteUpdateCommand before the grid is touched.
            If soltazo_public_variables.CAMERAS_ENABLED = True Then
                o_value = "Enabled"
                ExecuteUpdateCommand("Processor is starting up...")
            Else
                o_value = "Disabled"
                ExecuteUpdateCommand("Processor is starting up...")
            End If

            For o_row As Integer = 0 To frm_Data.o_config_list.Rows.Count - 1

                If frm_Data.o_config_list.Item(0, o_row).Value <> "" Then
                    If frm_Data.o_config_list.Item(0, o_row).Value = "System Cameras Enabled" Then
                        frm_Data.o_config_list.Item(1, o_row).Value = o_value
                        frm_Data.o_config_list.Item(2, o_row).Value = "Not Reported"
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Completed")

    End Sub

    ''' <summary>
    ''' For each category with a non-empty name, scans every node row, so the work grows with
    ''' categories times nodes. When node column 23 matches the category name, category column 2 is
    ''' copied into node column 50 and column 36 is set to "Not Reported". Errors are discarded, and
    ''' any writes made before the failure stay in place.
    ''' </summary>
    Private Sub ApplyCategoryValues()

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Started")

        Try
            For o_category_row As Integer = 0 To frm_Data.o_category_list.Rows.Count - 1
                If frm_Data.o_category_list.Item(0, o_category_row).Value <> "" Then
                    For o_node_row As Integer = 0 To frm_Data.o_node_list.Rows.Count - 1
                        ' Runs once per node inside the nested loop, so the form keeps handling
                        ' messages during long scans.
                        Application.DoEvents()
                        If frm_Data.o_node_list.Item(23, o_node_row).Value <> "" Then
                            ' Both sides are upper-cased, so a node holding "garage" matches a
                            ' category named "Garage".
                            If frm_Data.o_node_list.Item(23, o_node_row).Value.ToString.ToUpper = frm_Data.o_category_list.Item(0, o_category_row).Value.ToString.ToUpper Then
                                frm_Data.o_node_list.Item(50, o_node_row).Value = frm_Data.o_category_list.Item(2, o_category_row).Value
                                frm_Data.o_node_list.Item(36, o_node_row).Value = "Not Reported"
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try

        If soltazo_public_variables.LOG_LEVEL.ToUpper = "DEBUG" Then soltazo_logger.log("", "Completed")

    End Sub

End Class
