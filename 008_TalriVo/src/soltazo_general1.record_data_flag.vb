' Sets the stored data type of one device's records in RCD_TAB. When the requested flag is
' DATA_FLAG, it first scans the shared node grid NodeTables.o_node_list to decide whether to write
' AUX_DATA_FLAG instead. Any other flag is written unchanged. On a database error the connection
' is closed and the error propagates to the caller.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class soltazo_general1

    Shared Sub update_record_data_flag(ByVal account_id As String, ByVal customer_account_id As String, ByVal command_class As String, ByVal device_id As String, ByVal flag As String)
        Dim sSql As String
        Dim cn_soltazo As SqlClient.SqlConnection

        Try
            cn_soltazo = New SqlClient.SqlConnection(common_database.SOLTAZO_ADMIN_CONNECTIONSTRING)
            cn_soltazo.Open()


            'Some nodes will return a value that is greater than the max values record_sub_types tab of the COMPLTYPE column.
            'This code compares these values and overrides the set the records so they are mapped to a specific type so
            'they will appear in the database.

            If flag = "DATA_FLAG" Then

                ' The first matching row wins. For example, a row with column 11 equal to
                ' customer_account_id, column 5 equal to device_id, column 3 "7" while
                ' command_class is "5", and column 59 "notification" turns the flag into
                ' AUX_DATA_FLAG and ends the scan.
                For rec As Integer = 0 To NodeTables.o_node_list.Rows.Count - 1

                    If (NodeTables.o_node_list(0, rec).Value <> "") Then
                        If (NodeTables.o_node_list(11, rec).Value = customer_account_id) Then
                            If (NodeTables.o_node_list(5, rec).Value = device_id) Then
                                If (NodeTables.o_node_list(3, rec).Value <> command_class) Then
                                    ' Only column 59 is compared without regard to case, through
                                    ' ToUpper.
                                    If (NodeTables.o_node_list(59, rec).Value.ToString.ToUpper = "NOTIFICATION") Then
                                        flag = "AUX_DATA_FLAG"
                                        Exit For
                                    ElseIf (NodeTables.o_node_list(59, rec).Value.ToString.ToUpper = "PARAMETERS") Then
                                        flag = "AUX_DATA_FLAG"
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

            End If

            ' Every row matching all three keys gets the same type. When no row matches, nothing
            ' is updated and no error is raised.
            sSql = "UPDATE RCD_TAB SET DATA_TYPE = @data_type"
            sSql = sSql & " WHERE ACCOUNT_ID = @account_id"
            sSql = sSql & " AND MSG_ACCOUNT_ID = @msg_account_id"
            sSql = sSql & " AND DEVICE_ID = @device_id;"
            Dim cmd_soltazo As New SqlClient.SqlCommand(sSql, cn_soltazo)
            ' If(x, "") sends an empty string, because a Nothing value would leave the parameter
            ' unsupplied.
            cmd_soltazo.Parameters.AddWithValue("@data_type", If(flag, ""))
            cmd_soltazo.Parameters.AddWithValue("@account_id", If(account_id, ""))
            cmd_soltazo.Parameters.AddWithValue("@msg_account_id", If(customer_account_id, ""))
            cmd_soltazo.Parameters.AddWithValue("@device_id", If(device_id, ""))
            cmd_soltazo.ExecuteNonQuery()
            cn_soltazo.Close()
        Catch ex As Exception
            ' Throw with no argument rethrows the original exception, with its stack trace, after
            ' the connection is released.
            If cn_soltazo IsNot Nothing Then cn_soltazo.Close()
            Throw
        End Try

    End Sub


End Class
